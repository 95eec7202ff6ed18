Partial Class FrmSickFatora
    Inherits DevExpress.XtraEditors.XtraForm

    Friend WithEvents PayMethod As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents lbl_doc_total_almadfo As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lbl_doc_total As DevExpress.XtraEditors.LabelControl
    Friend WithEvents total_almadfo As DevExpress.XtraEditors.TextEdit
    Friend WithEvents btn_search As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnPrint As DevExpress.XtraEditors.DropDownButton
    Friend WithEvents DonDocumentLable As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents ChAjel As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents InvoicePrintMenu As DevExpress.XtraBars.PopupMenu
    Friend WithEvents PrintSummaryCommand As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents PreviewInvoiceCommand As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents PreviewSummaryCommand As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnNew As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnDelete As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSave As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents LabelControl20 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SaveDate As DevExpress.XtraEditors.DateEdit
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents G_i As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colEiadaTypeNo As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colEiadaTypeName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDocNo As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents G_exam_no As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents G_kmia As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents G_ItemSar As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents G_sum As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents G_almadfo As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents G_sum_almadfo As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colEiadaNo As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colEiadaName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDocName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents PopupMenu1 As DevExpress.XtraBars.PopupMenu
    Friend WithEvents Bar_makhzon_haraka As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents Bar_item_haraka As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents Bar_item_card As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents Bar_item_delete As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarManager1 As DevExpress.XtraBars.BarManager
    Friend WithEvents barDockControlTop As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlBottom As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlLeft As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlRight As DevExpress.XtraBars.BarDockControl
    Friend WithEvents LabelControl50 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ComName As DevExpress.XtraEditors.TextEdit

End Class
