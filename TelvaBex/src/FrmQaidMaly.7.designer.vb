Partial Class FrmQaidMaly
    Inherits DevExpress.XtraEditors.XtraForm

    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colIDNumber As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colQaidID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDocumentType As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDocumentID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDocumentWait As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDel As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colCurrma As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colCurrda As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTreeID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTreeName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colPartyName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colNote As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colLineDate As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents RepositoryItemQaidLineDate As DevExpress.XtraEditors.Repository.RepositoryItemDateEdit
    Friend WithEvents PanelControl2 As DevExpress.XtraEditors.PanelControl
    Friend WithEvents GroupControl2 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl3 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SumDa As DevExpress.XtraEditors.TextEdit
    Friend WithEvents SumMa As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LblAlfarqAlmaly As DevExpress.XtraEditors.LabelControl
    Friend WithEvents AlfarqAlmaly As DevExpress.XtraEditors.TextEdit
    Friend WithEvents GroupQaidRow As DevExpress.XtraEditors.GroupControl
    Friend WithEvents LabelControl6 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelMa As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Currda As DevExpress.XtraEditors.TextEdit
    Friend WithEvents Currma As DevExpress.XtraEditors.TextEdit
    Friend WithEvents BtnAddQaidRow As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents LabelControl9 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Note As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelQaidProject As DevExpress.XtraEditors.LabelControl
    Friend WithEvents QaidProjectName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents QaidProjectID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents QaidProjectItemID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents BtnGridOptions As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnPasteExcel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnExportSila As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents colGridIndex As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colQaidMalyID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents IDNumber As DevExpress.XtraEditors.TextEdit
End Class
