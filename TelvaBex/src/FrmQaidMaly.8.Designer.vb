Imports Bunifu.Framework.UI
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Columns
Partial Class FrmQaidMaly
    Inherits DevExpress.XtraEditors.XtraForm

    Friend WithEvents BtnClearQaidRow As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnQaidDon As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents TarhelQaidLable As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DocumentWait As DevExpress.XtraEditors.LabelControl
    Friend WithEvents UserKhazenaMelsavel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TxtUserKhazenaQema As DevExpress.XtraEditors.TextEdit
    Friend WithEvents BtnClearTalabyaNo As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents KhazenaMelsavelAlbaky As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl8 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents colTreeParentName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents BtnArsheef As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents TreeCostID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TreeCostName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl27 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents colTreeCostName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GroupDefultCurrQema As DevExpress.XtraEditors.GroupControl
    Friend WithEvents CurrSarf As DevExpress.XtraEditors.TextEdit
    Friend WithEvents CurrID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents CurrName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents da As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl11 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl12 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ma As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl10 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents colCurrID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colCurrName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colCurrSarf As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colma As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colda As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents BtnKashfHesab As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnAddTreeHesab As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DonDocumentLable As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents GarmetraAmalState As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl37 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GarmetraAmalID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents GarmetraAmalName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents colGarmetraAmalName As GridColumn
    Friend WithEvents colGarmetraAmalHarakaType As GridColumn
    Friend WithEvents colGarmetraAmalID As GridColumn
    Friend WithEvents RepositoryItemQaidTree As RepositoryItemButtonEdit
    Friend WithEvents RepositoryItemQaidTreeCost As RepositoryItemButtonEdit
    Friend WithEvents colProjectName As GridColumn
    Friend WithEvents RepositoryItemQaidProject As RepositoryItemButtonEdit
    Friend WithEvents colProjectItemName As GridColumn
End Class
