Partial Class FrmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    Friend WithEvents BarEsalHaraka As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents RibbonPageGroup_EsalReports As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents BarUserHistory As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents CloseTimer As System.Windows.Forms.Timer
    Friend WithEvents BarQaidMaly As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarPayrollRun As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarFixedAssetTypes As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarFixedAssetCard As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarFixedAssetMovement As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarFixedAssetDepreciation As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarFixedAssetDisposal As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarFixedAssetInventoryTransfer As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarFixedAssetReports As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarWhatsApp As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarMakhzonHaraka As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarFinalReport As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarFinancialStatements As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarReportStudio As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents ReportStudioPage As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents ReportStudioGroup As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents BarQaidTaswya As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents SidePanelLeft As DevExpress.XtraEditors.SidePanel
    Friend WithEvents PictureBoxQR As PictureBox
    Friend WithEvents BarHelp As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarGuide As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarTreeCost As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarProject As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarProjectAllocation As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarProjectHaraka As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarProjectVariance As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarOrderTrackingShra As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarOrderTrackingPay As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarOrderQueueFulfil As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarOrderQueueProduce As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarOrderProductionTracking As DevExpress.XtraBars.BarButtonItem
End Class
