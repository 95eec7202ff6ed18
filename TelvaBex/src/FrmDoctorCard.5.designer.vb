Partial Class FrmDoctorCard
    Inherits DevExpress.XtraEditors.XtraForm

    Friend WithEvents ActiveRangeOfMotion As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LblActiveRangeOfMotion As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PassiveRangeOfMotion As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LblPassiveRangeOfMotion As DevExpress.XtraEditors.LabelControl
    Friend WithEvents StrengthAssessment As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LblStrengthAssessment As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpecialTests As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LblSpecialTests As DevExpress.XtraEditors.LabelControl
    Friend WithEvents MRIFindings As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LblMRIFindings As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GynecologyObstetricsGrid As Windows.Forms.TableLayoutPanel
    Friend WithEvents GynecologyNote As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LblGynecologyNote As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GyneVisitType As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LblGyneVisitType As DevExpress.XtraEditors.LabelControl
    Friend WithEvents CycleLength As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LblCycleLength As DevExpress.XtraEditors.LabelControl
    Friend WithEvents CycleRegularity As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LblCycleRegularity As DevExpress.XtraEditors.LabelControl
    Friend WithEvents MenstrualFlowAmount As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LblMenstrualFlowAmount As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Dysmenorrhea As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LblDysmenorrhea As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ContraceptionMethod As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LblContraceptionMethod As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PregnancyStatus As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LblPregnancyStatus As DevExpress.XtraEditors.LabelControl
    Friend WithEvents EDD As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LblEDD As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GestationalAge As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LblGestationalAge As DevExpress.XtraEditors.LabelControl
    Friend WithEvents FundalHeight As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LblFundalHeight As DevExpress.XtraEditors.LabelControl
    Friend WithEvents FetalHeartRate As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LblFetalHeartRate As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PresentationLie As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LblPresentationLie As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PelvicExamExternal As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LblPelvicExamExternal As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpeculumExam As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LblSpeculumExam As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BimanualExam As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LblBimanualExam As DevExpress.XtraEditors.LabelControl
    Friend WithEvents UltrasoundFindings As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LblUltrasoundFindings As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GynecologyDiagnosis As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LblGynecologyDiagnosis As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GynecologyPlan As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LblGynecologyPlan As DevExpress.XtraEditors.LabelControl

    Friend WithEvents EntGrid As Windows.Forms.TableLayoutPanel

    Friend WithEvents EntNote As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LblEntNote As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Laterality As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LblLaterality As DevExpress.XtraEditors.LabelControl
    Friend WithEvents HearingLoss As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LblHearingLoss As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Tinnitus As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LblTinnitus As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Vertigo As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LblVertigo As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Otalgia As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LblOtalgia As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Otorrhea As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LblOtorrhea As DevExpress.XtraEditors.LabelControl
    Friend WithEvents NasalObstruction As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LblNasalObstruction As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Rhinorrhea As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LblRhinorrhea As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Epistaxis As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LblEpistaxis As DevExpress.XtraEditors.LabelControl
    Friend WithEvents FacialPainOrPressure As DevExpress.XtraEditors.MemoEdit

End Class
