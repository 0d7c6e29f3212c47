Partial Class frmSeleccion
    Inherits DevExpress.XtraEditors.XtraForm

    Friend WithEvents BarManager1 As DevExpress.XtraBars.BarManager
    Friend WithEvents Bar2 As DevExpress.XtraBars.Bar
    Friend WithEvents barDockControlTop As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlBottom As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlLeft As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlRight As DevExpress.XtraBars.BarDockControl
    Friend WithEvents BtnGenerar As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents Img48 As System.Windows.Forms.ImageList
    Friend WithEvents GrpHasta As DevExpress.XtraEditors.GroupControl
    Friend WithEvents Dev_LstMesHasta As DevExpress.XtraEditors.ListBoxControl
    Friend WithEvents Dev_LstAñoHasta As DevExpress.XtraEditors.ListBoxControl
    Friend WithEvents GrpDesde As DevExpress.XtraEditors.GroupControl
    Friend WithEvents Dev_LstMesDesde As DevExpress.XtraEditors.ListBoxControl
    Friend WithEvents Dev_LstAñoDesde As DevExpress.XtraEditors.ListBoxControl
    Friend WithEvents GrpPromociones As DevExpress.XtraEditors.GroupControl
    Friend WithEvents Dev_LstPromociones As DevExpress.XtraEditors.ListBoxControl
    Friend WithEvents GrpPais As DevExpress.XtraEditors.GroupControl
    Friend WithEvents Dev_LstPais As DevExpress.XtraEditors.ListBoxControl
    Friend WithEvents BarEditItem1 As DevExpress.XtraBars.BarEditItem
    Friend WithEvents BgW As System.ComponentModel.BackgroundWorker
    Friend WithEvents BtnFord As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnAudi As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarTxtBelow As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarBelow As DevExpress.XtraBars.BarSubItem
    Friend WithEvents BtnCmt As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btnFordBMW As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents grpCV As DevExpress.XtraEditors.GroupControl
    Friend WithEvents Dev_LstCV As DevExpress.XtraEditors.ListBoxControl
    Friend WithEvents grpTraccion As DevExpress.XtraEditors.GroupControl
    Friend WithEvents Dev_LstTraccion As DevExpress.XtraEditors.ListBoxControl
    Friend WithEvents grpCo2 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents Dev_LstCo2 As DevExpress.XtraEditors.ListBoxControl
    Friend WithEvents grpFuel As DevExpress.XtraEditors.GroupControl
    Friend WithEvents Dev_LstFuel As DevExpress.XtraEditors.ListBoxControl
    Friend WithEvents grpPlazas As DevExpress.XtraEditors.GroupControl
    Friend WithEvents Dev_LstPlazas As DevExpress.XtraEditors.ListBoxControl
    Friend WithEvents grpBodytype As DevExpress.XtraEditors.GroupControl
    Friend WithEvents Dev_LstBodyType As DevExpress.XtraEditors.ListBoxControl
    Friend WithEvents grpModelYear As DevExpress.XtraEditors.GroupControl
    Friend WithEvents Dev_LstModelYear As DevExpress.XtraEditors.ListBoxControl
    Friend WithEvents grpModelo As DevExpress.XtraEditors.GroupControl
    Friend WithEvents Dev_LstModelo As DevExpress.XtraEditors.ListBoxControl
    Friend WithEvents grpMarca As DevExpress.XtraEditors.GroupControl
End Class
