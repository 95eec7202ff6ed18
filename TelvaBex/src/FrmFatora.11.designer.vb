Partial Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    Friend WithEvents BtnSmartDeviceOFF As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SmartOpenGeam As DevExpress.XtraEditors.ToggleSwitch
    Friend WithEvents colSmartDeviceID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents EndGeamTime As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl60 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GroupSmartDevice As DevExpress.XtraEditors.GroupControl
    Friend WithEvents BarDockControl4 As DevExpress.XtraBars.BarDockControl
    Friend WithEvents BarManager2 As DevExpress.XtraBars.BarManager
    Friend WithEvents BarDockControl1 As DevExpress.XtraBars.BarDockControl
    Friend WithEvents BarDockControl2 As DevExpress.XtraBars.BarDockControl
    Friend WithEvents BarDockControl3 As DevExpress.XtraBars.BarDockControl
    Friend WithEvents BarDockControl5 As DevExpress.XtraBars.BarDockControl
    Friend WithEvents colAltol As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colAlard As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colAlertefa As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colAladad As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colAlhozma As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colCysarexBarcode As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents CysarexBarcode As DevExpress.XtraEditors.TextEdit
    Friend WithEvents Alhozma As DevExpress.XtraEditors.TextEdit
    Friend WithEvents colCysarexBarcodeID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents CysarexBarcodeID As DevExpress.XtraEditors.TextEdit

    Friend WithEvents BtnPrintAsGroup As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnPrint_Recipt As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BaUpdateItemName As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents TreeID_Khazena As DevExpress.XtraEditors.LabelControl
    Friend WithEvents colItemBayan As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents LabelItemLastSarShra As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ItemLastSarShra As DevExpress.XtraEditors.TextEdit
    Friend WithEvents BtnReportDesigner As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnMardodPayShra As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BarCreateHozma As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents XtraTabControl1 As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents XtraTabPageFatoraDetails As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents XtraTabPageFatoraDetails2 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents OrderPathCombo As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelOrderPath As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BtnOrderPathHistory As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents TypeFatora As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl65 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents AltasnefFatora As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl63 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GroupFatora As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl64 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GroupControl2 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents GroupControl11 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents SidePaneHeader As DevExpress.XtraEditors.SidePanel
    Friend WithEvents FatoraDetailsNote As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl9 As DevExpress.XtraEditors.LabelControl
End Class
