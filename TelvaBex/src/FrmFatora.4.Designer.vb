Partial Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    Friend WithEvents DocumentID As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GroupSar As DevExpress.XtraEditors.GroupControl
    Friend WithEvents LabelControl33 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ItemSar As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ItemSarJ As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ItemSarJJ As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl15 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GroupSlahiaDate As DevExpress.XtraEditors.GroupControl
    Friend WithEvents SlahiaDate As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl14 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents StoreName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents StoreID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents colStoreID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GroupStore As DevExpress.XtraEditors.GroupControl
    Friend WithEvents ToStoreID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl17 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ToStoreName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents FromStoreID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl16 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents FromStoreName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents BtnPrev As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnNext As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents ShowItemCost As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelBottom As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ShowCost As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents TimerShowItemCost As System.Windows.Forms.Timer
    Friend WithEvents ShowRebah As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents ShowFatoraRebah As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl19 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TimerShowFatoraRebah As System.Windows.Forms.Timer
    Friend WithEvents SaveTime As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ChSkipAddKmia As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents BtnPrintTaslem As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents GroupFatoraDetails As DevExpress.XtraEditors.GroupControl
    Friend WithEvents XtraTabControlDetails As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents XtraTabPageUnity As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents GroupUnity As DevExpress.XtraEditors.GroupControl
    Friend WithEvents GridControl2 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView2 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents GridColumn1 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn2 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn3 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colUnitSar As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colUnitMelsavel As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents XtraTabPageStore As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents GroupItemStore As DevExpress.XtraEditors.GroupControl
    Friend WithEvents GridControl5 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView5 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colItemStoreID As DevExpress.XtraGrid.Columns.GridColumn

End Class
