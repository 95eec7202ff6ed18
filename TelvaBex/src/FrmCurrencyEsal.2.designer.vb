Partial Class FrmCurrencyEsal
    Inherits DevExpress.XtraEditors.XtraForm

    Friend WithEvents GroupControl1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents BtnImageEdit As DevExpress.XtraEditors.Repository.RepositoryItemImageEdit
    Friend WithEvents LblTitel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ReceiptPostingAction As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents QaidID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl13 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DocumentDate As DevExpress.XtraEditors.DateEdit
    Friend WithEvents LabelControl7 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents EsalID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl8 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents EsalNote As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents CurrEsalAlQema_da As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl9 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents CurrencyBalanceScopeDa As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GroupDa As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TreeID_da As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl5 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TreeName_da As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents CurrencyBalanceScopeMa As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GroupMa As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TreeID_ma As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TreeName_ma As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents SaveTime As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelProject As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ProjectName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents ProjectID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ProjectItemID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TreeCostID_da As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TreeCostName_da As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl27 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents AlqemaText_da As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelBranch As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BranchName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents BranchID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TreeCostID_ma As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TreeCostName_ma As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl3 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents CurrSarf_da As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LblCurrSarf_da As DevExpress.XtraEditors.LabelControl
    Friend WithEvents CurrID_da As DevExpress.XtraEditors.TextEdit
    Friend WithEvents CurrName_da As DevExpress.XtraEditors.ComboBoxEdit
End Class
