Partial Class UcGeneralPhysicalChecklist
    Inherits DevExpress.XtraEditors.XtraUserControl

    Friend WithEvents HpWeightKg As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents LabelHpHeightCm As DevExpress.XtraEditors.LabelControl
    Friend WithEvents HpHeightCm As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents LabelHpBmi As DevExpress.XtraEditors.LabelControl
    Friend WithEvents HpBmi As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents Section11 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Title11 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelHpExamRespiratory As DevExpress.XtraEditors.LabelControl
    Friend WithEvents HpExamRespiratory As DevExpress.XtraEditors.CheckedListBoxControl
    Friend WithEvents LabelHpExamCardiovascular As DevExpress.XtraEditors.LabelControl
    Friend WithEvents HpExamCardiovascular As DevExpress.XtraEditors.CheckedListBoxControl
    Friend WithEvents LabelHpExamAbdomen As DevExpress.XtraEditors.LabelControl
    Friend WithEvents HpExamAbdomen As DevExpress.XtraEditors.CheckedListBoxControl
    Friend WithEvents LabelHpExamNeurological As DevExpress.XtraEditors.LabelControl
    Friend WithEvents HpExamNeurological As DevExpress.XtraEditors.CheckedListBoxControl
    Friend WithEvents LabelHpExamMusculoskeletal As DevExpress.XtraEditors.LabelControl
    Friend WithEvents HpExamMusculoskeletal As DevExpress.XtraEditors.CheckedListBoxControl
    Friend WithEvents LabelHpExamSkin As DevExpress.XtraEditors.LabelControl
    Friend WithEvents HpExamSkin As DevExpress.XtraEditors.CheckedListBoxControl
    Friend WithEvents LabelHpExamHeadNeck As DevExpress.XtraEditors.LabelControl
    Friend WithEvents HpExamHeadNeck As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelHpExamHeadNeckNotes As DevExpress.XtraEditors.LabelControl
    Friend WithEvents HpExamHeadNeckNotes As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelHpExamRespiratoryOther As DevExpress.XtraEditors.LabelControl
    Friend WithEvents HpExamRespiratoryOther As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents Section12 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Title12 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelHpPainPresent As DevExpress.XtraEditors.LabelControl
    Friend WithEvents HpPainPresent As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelHpPainSite As DevExpress.XtraEditors.LabelControl
    Friend WithEvents HpPainSite As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelHpPainScore As DevExpress.XtraEditors.LabelControl
    Friend WithEvents HpPainScore As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents LabelHpMobility As DevExpress.XtraEditors.LabelControl
    Friend WithEvents HpMobility As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents Section14 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Title14 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelHpPlanActions As DevExpress.XtraEditors.LabelControl
    Friend WithEvents HpPlanActions As DevExpress.XtraEditors.CheckedListBoxControl
    Friend WithEvents LabelHpPlanOther As DevExpress.XtraEditors.LabelControl
    Friend WithEvents HpPlanOther As DevExpress.XtraEditors.MemoEdit
End Class
