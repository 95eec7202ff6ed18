Partial Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    Friend WithEvents Btn2 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents Btn3 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents Btn4 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents Btn5 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents Btn6 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents Btn7 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents Btn8 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents Btn9 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents GroupControl4 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents BtnDeleteItem As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSearchItem As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnMinusFatoraKmia As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnAddFatoraKmia As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents colKmia As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colGridIndex As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents PanelTop As DevExpress.XtraEditors.PanelControl
    Friend WithEvents GroupControl1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents DocumentDate As DevExpress.XtraEditors.DateEdit
    Friend WithEvents LabelControl7 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TreeMelsavel As DevExpress.XtraEditors.TextEdit
    Friend WithEvents FatoraSarType As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LblTreeName As DevExpress.XtraEditors.LabelControl
    Friend WithEvents FatoraID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TreeName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents TreeID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents UnitKmia As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LblTitel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents InvoiceBalanceScopeLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GroupTotal As DevExpress.XtraEditors.GroupControl
    Friend WithEvents CurrFatoraAlsafy As DevExpress.XtraEditors.TextEdit
    Friend WithEvents lbl_alkhasm As DevExpress.XtraEditors.LabelControl
    Friend WithEvents CurrFatoraTotal As DevExpress.XtraEditors.TextEdit
    Friend WithEvents CurrFatoraAlkhasm As DevExpress.XtraEditors.TextEdit
    Friend WithEvents lbl_total As DevExpress.XtraEditors.LabelControl
    Friend WithEvents FatoraPCs As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl22 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelAddSarNisba As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DocumentType As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ItemID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents BtnSaveItem As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents Kmia As DevExpress.XtraEditors.TextEdit
    Friend WithEvents colUnitKmia As DevExpress.XtraGrid.Columns.GridColumn
End Class
