Partial Class FrmTreeStatic
    Inherits DevExpress.XtraEditors.XtraForm

    Friend WithEvents TreeName_MardodShra As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents GroupControl11 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TreeID_AlKhasmAlMasmoh As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TreeName_AlKhasmAlMasmoh As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents GroupControl12 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TreeID_AlKhasmAlMoktasab As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TreeName_AlKhasmAlMoktasab As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents GroupControl13 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TreeID_MakhzonFirst As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TreeName_MakhzonFirst As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents GroupControl14 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TreeID_Alrebah As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TreeName_Alrebah As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents GroupControl15 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TreeID_AjezFaied As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TreeName_AjezFaied As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents GroupControl16 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TreeID_EradKhazena As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TreeName_EradKhazena As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents GroupControl17 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TreeID_Mandob As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TreeName_Mandob As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents GroupControl18 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TreeID_MandobMasrof As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TreeName_MandobMasrof As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents XtraTabControl1 As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents XtraTabPage1 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents XtraTabPage2 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents GroupControl23 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TreeID_Makhzon As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TreeName_Makhzon As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents GroupControl24 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TreeID_CostSale As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TreeName_CostSale As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents GroupControl25 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TreeID_AjezFaiedStore As DevExpress.XtraEditors.TextEdit
End Class
