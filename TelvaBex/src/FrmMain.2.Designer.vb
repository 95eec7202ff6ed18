Partial Class FrmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    Friend WithEvents BarItemJard As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarItemJardMemo As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents RibbonPageHesabat As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents RibbonPageGroup_Hesabat As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents RibbonPageGroup_Projects As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents RibbonPageGroup_Branches As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents BarTree As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarTreeHaraka As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarMojmalDakhl As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarFatoraHaraka As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents RibbonPageAlEsalat As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents RibbonPageGroup_Esal As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents RibbonPageGroup_EsalPayments As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents RibbonPageGroup_EsalSettlements As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents RibbonPageGroup_FinancialVouchers As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents BarEsalQabd As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarEsalSarf As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarTreeMelsavel As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarItemMelsavel As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents RibbonPageGroup_MakhzonReports As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents RibbonPageGroup_HesabatReport As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents RibbonPageGroup_QaidAndPayroll As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents BarInfo As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarTreeStatic As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarSubLedgerSetup As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarSubLedgerParties As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarParty As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarSubLedger As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarAccountTransactions As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarFinancialTxn As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarKhazena As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarBackups As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents RecordingStatusTimer As System.Windows.Forms.Timer
    Friend WithEvents RecordingIndicator As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BarArchiveCenter As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarBank As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarQuery As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarBarcodeReader As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarFatoraStore As DevExpress.XtraBars.BarButtonItem
End Class
