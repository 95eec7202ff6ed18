Partial Class FrmDoctorCard
    Inherits DevExpress.XtraEditors.XtraForm

    Friend WithEvents LblArrangement As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Distribution As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LblDistribution As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ScalpFindings As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LblScalpFindings As DevExpress.XtraEditors.LabelControl
    Friend WithEvents NailFindings As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LblNailFindings As DevExpress.XtraEditors.LabelControl
    Friend WithEvents MucosalFindings As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LblMucosalFindings As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BodySurfaceArea As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LblBodySurfaceArea As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DermoscopyFindings As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LblDermoscopyFindings As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DermatologyDiagnosis As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LblDermatologyDiagnosis As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DermatologyPlan As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LblDermatologyPlan As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GeneralMedicineGrid As TableLayoutPanel
    Friend WithEvents GeneralMedicineSummary As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LblGeneralMedicineSummary As DevExpress.XtraEditors.LabelControl
    Friend WithEvents RiskFactors As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LblRiskFactors As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ClinicalImpression As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LblClinicalImpression As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GeneralMedicinePlan As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LblGeneralMedicinePlan As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpecialtyGeneralSurgery As UcSpecialtyGeneralSurgery
    Friend WithEvents SpecialtyUrology As UcSpecialtyUrology
    Friend WithEvents SpecialtyVascular As UcSpecialtyVascular
    Friend WithEvents SpecialtyNeurosurgery As UcSpecialtyNeurosurgery
    Friend WithEvents SpecialtyCardiorespiratory As UcSpecialtyCardiorespiratory
    Friend WithEvents SpecialtyOperations As UcSpecialtyOperations
    Friend WithEvents SpecialtyPathology As UcSpecialtyPathology
    Friend WithEvents SpecialtyRadiology As UcSpecialtyRadiology
    Friend WithEvents SpecialtyEmergency As UcSpecialtyEmergency
    Friend WithEvents SpecialtyIntensiveCare As UcSpecialtyIntensiveCare
    Friend WithEvents SpecialtyInpatient As UcSpecialtyInpatient
    Friend WithEvents SpecialtyPhysiotherapy As UcSpecialtyPhysiotherapy
    Friend WithEvents SpecialtyEndoscopy As UcSpecialtyEndoscopy
    Friend WithEvents SpecialtyHomeCare As UcSpecialtyHomeCare
    Friend WithEvents HiddenFields As DevExpress.XtraEditors.GroupControl
    Friend WithEvents sick_barcode As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ClinicalDetailsLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SickNo As DevExpress.XtraEditors.TextEdit
    Friend WithEvents DocNo As DevExpress.XtraEditors.TextEdit
    Friend WithEvents EiadaNo As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ComNo As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ComName As DevExpress.XtraEditors.TextEdit
    Friend WithEvents SickName As DevExpress.XtraEditors.TextEdit
    Friend WithEvents FatoraID As Label
    Friend WithEvents del As Label
    Friend WithEvents visit_don As Label
    Friend WithEvents ori_doc As Label
    Friend WithEvents doc_tree_num As Label
    Friend WithEvents DocumentType As Label

    Friend WithEvents BtnPrint As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnPrintHistoryPhysical As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnClinicalReport As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnMedicalModules As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnShowVisits As DevExpress.XtraEditors.SimpleButton

End Class
