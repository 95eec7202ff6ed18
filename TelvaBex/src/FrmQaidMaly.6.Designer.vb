Partial Class FrmQaidMaly
    Inherits DevExpress.XtraEditors.XtraForm

    Friend WithEvents BtnImageEdit As DevExpress.XtraEditors.Repository.RepositoryItemImageEdit
    Friend WithEvents PanelControl1 As DevExpress.XtraEditors.PanelControl
    Friend WithEvents SaveStatus As SilaSaveStatusBar
    Friend WithEvents DeletedDocumentLable As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents GroupInVisibleField As DevExpress.XtraEditors.GroupControl
    Friend WithEvents DocumentType As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DocumentID As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Del As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SaveUser As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SaveDate As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BtnPrint As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnNew As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnDelete As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents PanelTop As DevExpress.XtraEditors.PanelControl
    Friend WithEvents GroupControl1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents QaidHeaderTable As TableLayoutPanel
    Friend WithEvents QaidSequencePanel As DevExpress.XtraEditors.PanelControl
    Friend WithEvents SaveTime As DevExpress.XtraEditors.TextEdit
    Friend WithEvents BtnPrev As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnNext As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents QaidID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl13 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BtnSearchQaid As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents TreeID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents DocumentDate As DevExpress.XtraEditors.DateEdit
    Friend WithEvents ReminderDate As DevExpress.XtraEditors.DateEdit
    Friend WithEvents ReminderTime As DevExpress.XtraEditors.TimeEdit
    Friend WithEvents ReminderNote As DevExpress.XtraEditors.MemoExEdit
    Friend WithEvents LabelBranch As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BranchName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents BranchID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelReminderDate As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelReminderNote As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl7 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl5 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl4 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents QaidMalyID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TreeName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents QaidNote As DevExpress.XtraEditors.TextEdit
    Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl

End Class
