Partial Class FrmEsalHajez
    Inherits DevExpress.XtraEditors.XtraForm

    Friend WithEvents SaveDate As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BtnCopyEsal As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnArsheef As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnPrint As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnNew As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnDelete As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSave As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DocumentDate As DevExpress.XtraEditors.DateEdit
    Friend WithEvents LabelControl7 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents EsalID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents GroupControl1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BtnImageEdit As DevExpress.XtraEditors.Repository.RepositoryItemImageEdit
    Friend WithEvents GroupControl2 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents LabelControl4 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents WelvezoHajezType As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl12 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents WelvezoAlsefa As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl14 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl15 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents NaqabaQema As DevExpress.XtraEditors.TextEdit
    Friend WithEvents WelvezoNaqlQema As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl16 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl17 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BaladyQema As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ChDriverCost As DevExpress.XtraEditors.ToggleSwitch
    Friend WithEvents LabelControl18 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents WelvezoFatoraNo As DevExpress.XtraEditors.TextEdit
    Friend WithEvents BtnMardodPayShra As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents LabelControl20 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents WelvezoNaqlListName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents WelvezoHajezKmia As DevExpress.XtraEditors.TextEdit
    Friend WithEvents WelvezoNaqlListID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl21 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DriverQema As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl11 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents WelvezoNaqlCityID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents WelvezoNaqlCityName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents WelvezoFactory As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl22 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents WelvezoReturnQaidID As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TreeMobile2 As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelProject As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ProjectName As DevExpress.XtraEditors.ComboBoxEdit
End Class
