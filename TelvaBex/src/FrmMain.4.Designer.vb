Partial Class FrmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    Friend WithEvents BarOrderQueueBillShra As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarOrderQueueBillPay As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarPurchaseAnalysis As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarSupplierPerformance As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarSupplierPriceList As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarWebSyncCenter As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarBranch As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarBranchReports As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarSwitchBranch As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarEsalTahweel As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarSheet As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarUpdate As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarMezanAlmoraja As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarQaidHaraka As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BGW_CheckXPath As System.ComponentModel.BackgroundWorker
    Friend WithEvents BarButtonItem1 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarMandob As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarClearPrinting As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarGarmetraAmal As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarScheduler As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarFatoraTempShra As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarCustomerGroup As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents RibbonPageGroup_Customer As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents SkinPaletteRibbonGalleryBarItem1 As DevExpress.XtraBars.SkinPaletteRibbonGalleryBarItem
    Friend WithEvents SkinRibbonGalleryBarItem1 As DevExpress.XtraBars.SkinRibbonGalleryBarItem
    Friend WithEvents BarWorkspaceSkin As DevExpress.XtraBars.SkinDropDownButtonItem
    Friend WithEvents BarWorkspacePalette As DevExpress.XtraBars.SkinPaletteDropDownButtonItem
    Friend WithEvents BarWorkspaceShortcut As DevExpress.XtraBars.BarCheckItem
    Friend WithEvents BarTreeHarakaKhazena As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarFatoraEntaj As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarTreeMelsavel_Madenon As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarFatoraSarf As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarFatoraEstelam As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents RibbonPage_GarmetraAmal As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents RibbonPageGroup_GarmetraAmal As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents RibbonPageGroup_Pay As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents BarMarbleCatalog As DevExpress.XtraBars.BarButtonItem
End Class
