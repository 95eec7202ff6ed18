Partial Class FrmTreeStatic
    Inherits DevExpress.XtraEditors.XtraForm

    Friend WithEvents TreeName_AjezFaiedStore As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents GroupControl26 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TreeID_AlKhasmAlMoktasab1 As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TreeName_AlKhasmAlMoktasab1 As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents XtraTabPage3 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents GroupControl20 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TreeID_MawadCost As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TreeName_MawadCost As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents GroupControl19 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TreeID_TahtAltashgelCost As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TreeName_TahtAltashgelCost As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents GroupControl28 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TreeID_AlmohamalaCost As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TreeName_AlmohamalaCost As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents GroupControl27 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TreeID_AlfealyaCost As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TreeName_AlfealyaCost As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents GroupControl22 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TreeID_AlamalCost As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TreeName_AlamalCost As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents GroupControl21 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TreeID_AltamCost As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TreeName_AltamCost As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents GroupControl29 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TreeID_AlmoqadaraCost As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TreeName_AlmoqadaraCost As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl10 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents EntajCostQema As DevExpress.XtraEditors.TextEdit
    Friend WithEvents AsasAltahmel As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl16 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents WahadatAsasAltahmel As DevExpress.XtraEditors.TextEdit
    Friend WithEvents GroupControl30 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TreeID_CardKhazena As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TreeName_CardKhazena As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents GroupControl32 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TreeID_CurrencyRebah As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TreeName_CurrencyRebah As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents GroupControl31 As DevExpress.XtraEditors.GroupControl
End Class
