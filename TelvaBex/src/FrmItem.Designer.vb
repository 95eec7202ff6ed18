Partial Class FrmItem
    Inherits DevExpress.XtraEditors.XtraForm

    Friend WithEvents GroupControl1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents ItemFilterContextMenu As DevExpress.XtraBars.PopupMenu
    Friend WithEvents MenuRenameItemFilter As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents MenuToggleItemFilter As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents ItemID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colItemID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemCode As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemCategory As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents RecordStatus As Global.TelvaBex.SilaSaveStatusBar
    Friend WithEvents PanelControl1 As DevExpress.XtraEditors.PanelControl
    Friend WithEvents GroupInVisibleField As DevExpress.XtraEditors.GroupControl
    Friend WithEvents Del As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SaveUser As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SaveTime As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SaveDate As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BtnPrint As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnNew As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnDelete As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSave As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents ItemFilterGroupName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents ItemCode As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ItemCategoryName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents ItemCategoryID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ItemFilterGroupID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ItemFilterClassificationID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ItemCodeSeriesName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents ItemCodeSeriesID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelItemCategory As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelItemCodeSeries As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelItemCode As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelItemSarJ As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ItemMelsavel As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl11 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ItemSarJ As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ItemSar As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelItemSar As DevExpress.XtraEditors.LabelControl
    Friend WithEvents colItemGroup As DevExpress.XtraGrid.Columns.GridColumn
End Class
