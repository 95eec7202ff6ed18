Partial Class FrmSheet
    Inherits DevExpress.XtraEditors.XtraForm

    Friend WithEvents Fatora_POS As DevExpress.XtraEditors.ToggleSwitch
    Friend WithEvents Fatora_Resturant As DevExpress.XtraEditors.ToggleSwitch
    Friend WithEvents Fatora_DeviceFix As DevExpress.XtraEditors.ToggleSwitch
    Friend WithEvents Fatora_Hajez As DevExpress.XtraEditors.ToggleSwitch
    Friend WithEvents Fatora_Hotel As DevExpress.XtraEditors.ToggleSwitch
    Friend WithEvents Fatora_Masrof As DevExpress.XtraEditors.ToggleSwitch
    Friend WithEvents XtraTabPageEsal As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents ReceiptsGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents ReceiptsLayout As TableLayoutPanel
    Friend WithEvents LabelEsalMa As DevExpress.XtraEditors.LabelControl
    Friend WithEvents EsalTreeName_ma As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelEsalDa As DevExpress.XtraEditors.LabelControl
    Friend WithEvents EsalTreeName_da As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelEsalMa2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents EsalTreeName_ma2 As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelEsalDa2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents EsalTreeName_da2 As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl8 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents EsalTreeCostName_ma As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl9 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents EsalTreeCostName_da As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl3 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents EsalCurrName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents ChEsalSarfDriver As DevExpress.XtraEditors.ToggleSwitch
    Friend WithEvents EsalTreeID_ma As DevExpress.XtraEditors.TextEdit
    Friend WithEvents EsalTreeID_da As DevExpress.XtraEditors.TextEdit
    Friend WithEvents EsalTreeID_ma2 As DevExpress.XtraEditors.TextEdit
    Friend WithEvents EsalTreeID_da2 As DevExpress.XtraEditors.TextEdit
    Friend WithEvents EsalTreeCostID_ma As DevExpress.XtraEditors.TextEdit
    Friend WithEvents EsalTreeCostID_da As DevExpress.XtraEditors.TextEdit
    Friend WithEvents EsalCurrID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents EsalHiddenFields As DevExpress.XtraEditors.GroupControl
    Friend WithEvents XtraTabPageQaidMaly As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents JournalGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents JournalLayout As TableLayoutPanel
    Friend WithEvents QaidSignatureCell As TableLayoutPanel
    Friend WithEvents BtnSpaceQaid As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents LabelControl6 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents QaidCurrName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents QaidCurrID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl10 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents QaidTreeCostName As DevExpress.XtraEditors.ComboBoxEdit
End Class
