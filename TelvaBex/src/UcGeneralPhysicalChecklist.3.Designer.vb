Partial Class UcGeneralPhysicalChecklist
    Inherits DevExpress.XtraEditors.XtraUserControl

    Friend WithEvents HpRosSkin As DevExpress.XtraEditors.CheckedListBoxControl
    Friend WithEvents LabelHpRosPsychiatric As DevExpress.XtraEditors.LabelControl
    Friend WithEvents HpRosPsychiatric As DevExpress.XtraEditors.CheckedListBoxControl
    Friend WithEvents Section10 As TableLayoutPanel
    Friend WithEvents Title10 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelHpGeneralAppearance As DevExpress.XtraEditors.LabelControl
    Friend WithEvents HpGeneralAppearance As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelHpConsciousness As DevExpress.XtraEditors.LabelControl
    Friend WithEvents HpConsciousness As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelHpNutrition As DevExpress.XtraEditors.LabelControl
    Friend WithEvents HpNutrition As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelHpPallor As DevExpress.XtraEditors.LabelControl
    Friend WithEvents HpPallor As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelHpJaundice As DevExpress.XtraEditors.LabelControl
    Friend WithEvents HpJaundice As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelHpCyanosis As DevExpress.XtraEditors.LabelControl
    Friend WithEvents HpCyanosis As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelHpClubbing As DevExpress.XtraEditors.LabelControl
    Friend WithEvents HpClubbing As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelHpEdema As DevExpress.XtraEditors.LabelControl
    Friend WithEvents HpEdema As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelHpLymphNodes As DevExpress.XtraEditors.LabelControl
    Friend WithEvents HpLymphNodes As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelHpSystolicBp As DevExpress.XtraEditors.LabelControl
    Friend WithEvents HpSystolicBp As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents LabelHpDiastolicBp As DevExpress.XtraEditors.LabelControl
    Friend WithEvents HpDiastolicBp As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents LabelHpHeartRate As DevExpress.XtraEditors.LabelControl
    Friend WithEvents HpHeartRate As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents LabelHpRespiratoryRate As DevExpress.XtraEditors.LabelControl
    Friend WithEvents HpRespiratoryRate As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents LabelHpTemperature As DevExpress.XtraEditors.LabelControl
    Friend WithEvents HpTemperature As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents LabelHpSpo2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents HpSpo2 As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents LabelHpWeightKg As DevExpress.XtraEditors.LabelControl
End Class
