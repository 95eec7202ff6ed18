Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid

Partial Class FrmItemJardMemo
    Inherits DevExpress.XtraEditors.XtraForm

    Friend WithEvents FilterAll As DevExpress.XtraEditors.CheckButton
    Friend WithEvents FilterUncounted As DevExpress.XtraEditors.CheckButton
    Friend WithEvents FilterCounted As DevExpress.XtraEditors.CheckButton
    Friend WithEvents FilterShortage As DevExpress.XtraEditors.CheckButton
    Friend WithEvents FilterSurplus As DevExpress.XtraEditors.CheckButton
    Friend WithEvents FilterMatched As DevExpress.XtraEditors.CheckButton
    Friend WithEvents FilterMoved As DevExpress.XtraEditors.CheckButton
    Friend WithEvents BtnRefreshDiff As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents JardItemCategoryFilter As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents JardItemFilterGroup As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents JardItemFilterClassification As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents GridControl1 As GridControl
    Friend WithEvents GridView1 As GridView
    Friend WithEvents RepoQuantity As Repository.RepositoryItemTextEdit
    Friend WithEvents colItemCode As GridColumn
    Friend WithEvents G_ItemName As GridColumn
    Friend WithEvents colUnitName As GridColumn
    Friend WithEvents colSlahiaDate As GridColumn
    Friend WithEvents colBookUnit As GridColumn
    Friend WithEvents G_PhysicalKmia As GridColumn
    Friend WithEvents colDiffUnit As GridColumn
    Friend WithEvents G_ItemCost As GridColumn
    Friend WithEvents colDiffValue As GridColumn
    Friend WithEvents colCountStatus As GridColumn
    Friend WithEvents colSaveState As GridColumn
    Friend WithEvents colItemID As GridColumn
    Friend WithEvents colItemCategory As GridColumn
    Friend WithEvents colItemFilterGroup As GridColumn
    Friend WithEvents colItemFilterClassification As GridColumn
    Friend WithEvents colCurrentStoreMelsavel As GridColumn
    Friend WithEvents colMovementAfterCount As GridColumn
    Friend WithEvents colSourceKind As GridColumn
    Friend WithEvents colCountDate As GridColumn
    Friend WithEvents colNote As GridColumn
    Friend WithEvents FooterBar As TableLayoutPanel
    Friend WithEvents ProgressLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents CountProgress As DevExpress.XtraEditors.ProgressBarControl
    Friend WithEvents ShortageLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SurplusLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents NetLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Commands As FlowLayoutPanel
    Friend WithEvents BtnNew As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnCreateBook As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnOpenSession As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnPrint As DevExpress.XtraEditors.DropDownButton
End Class
