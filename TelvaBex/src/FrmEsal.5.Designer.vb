Partial Class FrmEsal
    Inherits DevExpress.XtraEditors.XtraForm


    Friend WithEvents CurrID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents CurrName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl4 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GroupDefultCurrQema As DevExpress.XtraEditors.GroupControl
    Friend WithEvents EsalAlQema As DevExpress.XtraEditors.TextEdit
    Friend WithEvents EsalAlkhasm As DevExpress.XtraEditors.TextEdit
    Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colCurrName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colCurrMelsavel As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents FatoraMasrofID As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BtnKashfHesab_da As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnKashfHesab_ma As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DonDocumentLable As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents ItemID As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GarmetraAmalState As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl37 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GarmetraAmalID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents GarmetraAmalName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents GarmetraAmalHarakaType As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl56 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ChHideTreeMelsavel As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents LabelControl10 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DocumentNo As DevExpress.XtraEditors.TextEdit
    Friend WithEvents CustomerMaxMelsavel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DocumentWait As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BtnWaithigEsalMesg As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnCopyEsal As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnPasteExcel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnExportSila As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents XtraTabControl1 As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents XtraTabPageNote As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents XtraTabPageWelvezo As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents WelvezoDriverID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl11 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents WelvezoDriverName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl14 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents WelvezoAlwaznCard As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl12 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents WelvezoHomola As DevExpress.XtraEditors.TextEdit
    Friend WithEvents WelvezoTotal As DevExpress.XtraEditors.TextEdit
    Friend WithEvents WelvezoNaqlListPrice As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl18 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents WelvezoNaqlCityName As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl15 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents WelvezoFatoraNo As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl20 As DevExpress.XtraEditors.LabelControl
End Class
