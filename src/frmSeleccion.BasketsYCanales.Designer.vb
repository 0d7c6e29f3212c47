Partial Class frmSeleccion
    Inherits DevExpress.XtraEditors.XtraForm

    Friend WithEvents chkExcel_PromoActiv As DevExpress.XtraBars.BarCheckItem
    Friend WithEvents btnExcel_PromoActiv As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarCheckItem1 As DevExpress.XtraBars.BarCheckItem
    Friend WithEvents Dev_TabChannels As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents grpChannels As DevExpress.XtraEditors.GroupControl
    Friend WithEvents Dev_LstChannels As DevExpress.XtraEditors.ListBoxControl
    Friend WithEvents grpTargets As DevExpress.XtraEditors.GroupControl
    Friend WithEvents Dev_LstTargets As DevExpress.XtraEditors.ListBoxControl
    Friend WithEvents btnPPTX_AveragePromoBenef As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents chkPPTX_AveragePromoBenef As DevExpress.XtraBars.BarCheckItem
End Class
