Partial Class FrmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    Friend WithEvents BarMarbleWorkerStatement As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarMarbleSettings As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarMarbleSlabs As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents RibbonPageGroup_Marble As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents RibbonPageGroup_Shra As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents RibbonPageGroup_ٍStore As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents RibbonPageGroup_MakhzonFatora As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents BarLogout As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarTreeMelsavel_Supplier As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents ToastNotificationsManager1 As DevExpress.XtraBars.ToastNotifications.ToastNotificationsManager
    Friend WithEvents Timer_CheckPermissionUpdate As System.Windows.Forms.Timer
    Friend WithEvents Background_CheckSystemDate As System.ComponentModel.BackgroundWorker
    Friend WithEvents BackGround_CheckActivationStatus As System.ComponentModel.BackgroundWorker
    Friend WithEvents Timer_CheckRemainTrail As System.Windows.Forms.Timer
    Public WithEvents Timer_CheckActivationStatus As System.Windows.Forms.Timer
    Friend WithEvents Background_checkPermissionUpdate As System.ComponentModel.BackgroundWorker
    Friend WithEvents lblTrailTitle As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents lblTrailRemain As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarActiveInfo As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarFatoraGarmetraPayNo As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarFatoraGarmetraShraNo As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarGarmetraAmalHaraka As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents RibbonPageGroup_Factory As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents BarTarkeba As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents WarningTimer As System.Windows.Forms.Timer
    Friend WithEvents BarCurrencyEsalShra As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarCurrencyEsalPay As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarRoom As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarRoomHaraka As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents RibbonPageRoom As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents RibbonPageGroup_Rooms As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents RibbonPageGroup_RoomReports As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents RibbonPageGroup_Curr As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents BarFatoraHajez As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BackgroundWorker_AdManager As System.ComponentModel.BackgroundWorker
    Public WithEvents Timer_CheckAd As System.Windows.Forms.Timer
    Friend WithEvents LblSysCompanyName As System.Windows.Forms.Label
    Friend WithEvents BarSysCompanyName As DevExpress.XtraBars.BarStaticItem
    Friend WithEvents BarQaidTaswyaCard As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents SidePanel2 As DevExpress.XtraEditors.SidePanel
    Friend WithEvents SidePanel3 As DevExpress.XtraEditors.SidePanel
    Friend WithEvents PictureSideLogo As DevExpress.XtraEditors.PictureEdit
    Friend WithEvents SidePanel1 As DevExpress.XtraEditors.SidePanel

    Friend WithEvents BarBioTime As DevExpress.XtraBars.BarButtonItem
End Class
