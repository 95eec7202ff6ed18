Partial Class FrmGarmetraAmal
    Inherits DevExpress.XtraEditors.XtraForm

    Friend WithEvents ReminderNote As DevExpress.XtraEditors.MemoExEdit
    Friend WithEvents LabelProject As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ProjectName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents ProjectID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ProjectItemID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelReminderDate As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelReminderNote As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DocumentNo As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl13 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BtnGarmetraAmalReport As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents TreeMelsavel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents MobileNo As System.Windows.Forms.Label
    Friend WithEvents AmarAmalWasf As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents EntajLine As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl15 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BtnEsal As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnAddTreeName As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DefultAsasUnit As DevExpress.XtraEditors.TextEdit
    Friend WithEvents GarmetraAmalTahmelValue As DevExpress.XtraEditors.TextEdit
    Friend WithEvents AsasAltahmel As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl16 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents AltahmelQema As DevExpress.XtraEditors.TextEdit
    Friend WithEvents BtnGarmetraAmalTahmelCost As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnGarmetraAmalClose As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnKashfHesab As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents ItemID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ItemName As DevExpress.XtraEditors.ButtonEdit
    Friend WithEvents AmarAmalNote As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelBranch As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BranchName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents BranchID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents QaidID_GarmetraAmalClose As DevExpress.XtraEditors.LabelControl
    Friend WithEvents QaidID_GarmetraAmalCost As System.Windows.Forms.Label
    Friend WithEvents LabelControl18 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents DefultCurrName2 As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl19 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GroupEntaj As DevExpress.XtraEditors.GroupControl
    Friend WithEvents BtnEntajSearchItem As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents Sar As DevExpress.XtraEditors.TextEdit
    Friend WithEvents BtnEntajClearItemDetails As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents Sum As DevExpress.XtraEditors.TextEdit
    Friend WithEvents StoreID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents StoreName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl45 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Kmia As DevExpress.XtraEditors.TextEdit
    Friend WithEvents UnitID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents FatoraKmia As DevExpress.XtraEditors.TextEdit

End Class
