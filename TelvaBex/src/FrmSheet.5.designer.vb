Partial Class FrmSheet
    Inherits DevExpress.XtraEditors.XtraForm

    Friend WithEvents QaidTreeCostID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl16 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents QaidDocumentSing As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl17 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents QaidBottomNote As DevExpress.XtraEditors.TextEdit
    Friend WithEvents IsQaidFirst As DevExpress.XtraEditors.ToggleSwitch
    Friend WithEvents QaidHiddenFields As DevExpress.XtraEditors.GroupControl
    Friend WithEvents XtraTabPageWelvezoEsalHajez As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents HajezGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents HajezLayout As TableLayoutPanel
    Friend WithEvents LabelControl20 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents WelvezoHajezType As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl15 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents EsalHajezPrintCopy As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents LabelControl21 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents EsalHajezCurrName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents EsalHajezCurrID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl19 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents EsalHajezTreeCostName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents EsalHajezTreeCostID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelHajezMa As DevExpress.XtraEditors.LabelControl
    Friend WithEvents EsalHajezTreeName_ma As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents EsalHajezTreeID_ma As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelHajezDa As DevExpress.XtraEditors.LabelControl
    Friend WithEvents EsalHajezTreeName_da As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents EsalHajezTreeID_da As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelHajezMa2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents EsalHajezTreeName_ma2 As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents EsalHajezTreeID_ma2 As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelHajezDa2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents EsalHajezTreeName_da2 As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents EsalHajezTreeID_da2 As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelNaqabaNisba As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TreeName_NaqabaNisba As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents TreeID_NaqabaNisba As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelBaladyNisba As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TreeName_BaladyNisba As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents TreeID_BaladyNisba As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelDriverNisba As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TreeName_DriverNisba As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents TreeID_DriverNisba As DevExpress.XtraEditors.TextEdit
    Friend WithEvents HajezHiddenFields As DevExpress.XtraEditors.GroupControl
End Class
