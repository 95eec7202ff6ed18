Partial Class FrmSheet
    Inherits DevExpress.XtraEditors.XtraForm

    Friend WithEvents TreeID_MardodPay As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TreeID_AlKhasmAlMasmoh As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TreeID_CostSale As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TreeName_Customer As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents TreeID_Customer As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TreeName_Customer2 As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents TreeID_Customer2 As DevExpress.XtraEditors.TextEdit
    Friend WithEvents XtraTabPage_Shra As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents PurchaseAccountsGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents PurchaseAccountsLayout As TableLayoutPanel
    Friend WithEvents LabelTotalShra As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TreeName_TotalShra As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelMardodShra As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TreeName_MardodShra As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelAlKhasmAlMoktasab As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TreeName_AlKhasmAlMoktasab As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelAlKhasmAlMoktasab1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TreeName_AlKhasmAlMoktasab1 As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents ShraHiddenFields As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TreeID_TotalShra As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TreeID_MardodShra As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TreeID_AlKhasmAlMoktasab As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TreeID_AlKhasmAlMoktasab1 As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TreeName_Supplier As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents TreeID_Supplier As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TreeName_Supplier2 As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents TreeID_Supplier2 As DevExpress.XtraEditors.TextEdit
    Friend WithEvents XtraTabPage_Entaj As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents EntajGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents EntajLayout As TableLayoutPanel
    Friend WithEvents LabelControl11 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents FatoraEntajStoreName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents FatoraEntajStoreID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents EntajHiddenFields As DevExpress.XtraEditors.GroupControl
    Friend WithEvents XtraTabPage_Jard As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents JardGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents JardLayout As TableLayoutPanel
    Friend WithEvents LabelAjezFaiedStore As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TreeName_AjezFaiedStore As DevExpress.XtraEditors.ComboBoxEdit
End Class
