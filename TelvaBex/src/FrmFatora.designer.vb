Partial Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    Friend WithEvents BtnPrint As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnDelete As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As VelratoInvoiceGridView
    Friend WithEvents colItemID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colSlahiaDate As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colUnitName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colFatoraKmia As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colCurrSar As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colSum As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GroupControlSide As DevExpress.XtraEditors.GroupControl
    Friend WithEvents ItemBarcode As VelratoItemEntryEdit
    Friend WithEvents LabelItemBarcode As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl3 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents UnitID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl36 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents UnitName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelSar As DevExpress.XtraEditors.LabelControl
    Friend WithEvents CurrSar As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl8 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents FatoraKmia As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl10 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Sum As DevExpress.XtraEditors.TextEdit
    Friend WithEvents BtnEnter As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents LabelControl11 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GroupControl3 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents BtnComma As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents Btn0 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnDel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents Btn1 As DevExpress.XtraEditors.SimpleButton
End Class
