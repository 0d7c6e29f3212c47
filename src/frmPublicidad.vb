Imports DevExpress.XtraEditors
Imports DevExpress.XtraBars
Imports AnalyzingPromotions.Declaraciones
Public Class frmPublicidad

    Public pais As String
    Public id_Promocion As String

    Private Sub frmPublicidad_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim web As String = WebDs.Url
        Dim partesUrl As String() = web.Split("/"c)
        Dim servidor As String = partesUrl(2)
        ' Callers must set pais and id_Promocion before the form loads.
        Dim urlCmt As String = "http://" & servidor & "/CMT/AnalyzingProm.aspx?Pais=" & pais & "&IdPro=" & id_Promocion

        webBrw.Navigate(urlCmt)

    End Sub

    Private Sub BarBtnVolver_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarBtnVolver.ItemClick
        ' Does nothing when the browser has no earlier page.
        webBrw.GoBack()
    End Sub
    Private Sub BarBtnVistaPrevia_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarBtnVistaPrevia.ItemClick
        webBrw.ShowPrintPreviewDialog()
    End Sub

End Class
