Partial Class FrmTreeStatic
    Inherits DevExpress.XtraEditors.XtraForm

    Friend WithEvents GroupControl1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TreeID_Customer As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TreeName_Customer As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents PanelControl1 As DevExpress.XtraEditors.PanelControl
    Friend WithEvents BtnDelete As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSave As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnClassAuto As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnClassSave As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents TabAccountClass As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents ClassGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents ClassView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents ClassPickerEditor As DevExpress.XtraEditors.Repository.RepositoryItemImageComboBox
    Friend WithEvents ClassStatusLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BtnNew As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents GroupControl2 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TreeID_Supplier As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TreeName_Supplier As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents GroupControl3 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TreeID_Employee As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TreeName_Employee As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents GroupControl4 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TreeID_Masrof As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TreeName_Masrof As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents GroupControl5 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TreeID_Khazena As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TreeName_Khazena As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents GroupControl6 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TreeID_Bank As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TreeName_Bank As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents GroupControl7 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TreeID_TotalPay As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TreeName_TotalPay As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents GroupControl8 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TreeID_MardodPay As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TreeName_MardodPay As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents GroupControl9 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TreeID_TotalShra As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TreeName_TotalShra As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents GroupControl10 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TreeID_MardodShra As DevExpress.XtraEditors.TextEdit
End Class
