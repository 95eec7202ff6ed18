Partial Class FrmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    Friend WithEvents BarFatoraAndHajez As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents RibbonPageGroup_Hajez As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents BarOtherMaden As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarOtherDaen As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarWelvezoEsalHajez As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents RibbonPageGroup_Welvezo As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents BarWelvezoNaqlList As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarWelvezoDriver As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents RibbonPageSecurity As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents RibbonPageGroup_Security As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents BarCurrencySarf As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents SidePanelFill As DevExpress.XtraEditors.SidePanel
    Friend WithEvents pnlClassicReligiousHost As DevExpress.XtraEditors.PanelControl
    Friend WithEvents religiousPanelClassic As UcSilaReligiousPanelHorizontal
    Friend WithEvents pnlNewShell As DevExpress.XtraEditors.PanelControl
    Friend WithEvents workspaceHome As UcSilaWorkspaceHome
    Friend WithEvents XtraTabbedMdiManager1 As DevExpress.XtraTabbedMdi.XtraTabbedMdiManager
    Friend WithEvents BarHospitalCompany As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents RibbonPageHospitalCard As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents RibbonPageGroup_HosbitalCards As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents BarHospitalDoctor As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarHospitalEiada As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarButtonItem2 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents SidePanel4 As DevExpress.XtraEditors.SidePanel
    Friend WithEvents BtnNotification As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnWarning As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SidePanel5 As DevExpress.XtraEditors.SidePanel
    Friend WithEvents BarHospitalItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarHospitalDoctorEiada As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarHospitalRooms As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarHospitalPriceNisba As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarHospitalDoctorNisba As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarHospitalCompanyNisba As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarHospitalDoctorItemNisba As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarHospitalLabDevice As DevExpress.XtraBars.BarButtonItem
End Class
