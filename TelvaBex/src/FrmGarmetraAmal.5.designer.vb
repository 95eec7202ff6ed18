Partial Class FrmGarmetraAmal
    Inherits DevExpress.XtraEditors.XtraForm

    Friend WithEvents UnitKmia As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ItemType As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl44 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents UnitName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl17 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GarmetraAmalType As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl20 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GarmetraAmalCostQema As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl21 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents FatoraID As DevExpress.XtraEditors.LabelControl
    Friend WithEvents FatoraType As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BarManager1 As DevExpress.XtraBars.BarManager
    Friend WithEvents barDockControlTop As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlBottom As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlLeft As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlRight As DevExpress.XtraBars.BarDockControl
    Friend WithEvents BarFatoraEstelam As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarFatoraEntaj As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarFatoraSarf As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarGarmetraAmalTahmeel As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarFatoraTemp As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarGarmetraAmalClose As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents PopupMenu1 As DevExpress.XtraBars.PopupMenu
    Friend WithEvents XtraTabControl1 As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents XtraTabPageGarmetraAmal As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents XtraTabPageAmalCost As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents GridControl2 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView2 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colAmalTreeID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTreeParentID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTreeNum As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTreeNumDoted As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colAmalTreeName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTreeParentName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colAmalQema As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GroupControl4 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents GroupAmalCost As DevExpress.XtraEditors.GroupControl
    Friend WithEvents GarmetraAmalName_2 As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl35 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl43 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents AmarAmalWasf_2 As DevExpress.XtraEditors.TextEdit
    Friend WithEvents GroupControl5 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents BtnAmalCostTahmel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents AmalQema As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl22 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents AmalNote As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl23 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl24 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents AmalTreeID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents AmalTreeName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents BtnRemoveAmalCost As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnAddAmalCost As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents colAmalNote As DevExpress.XtraGrid.Columns.GridColumn

End Class
