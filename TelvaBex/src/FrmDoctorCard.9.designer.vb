Partial Class FrmDoctorCard
    Inherits DevExpress.XtraEditors.XtraForm

    Friend WithEvents BtnAdmissions As DevExpress.XtraEditors.SimpleButton

    Friend WithEvents BtnNew As DevExpress.XtraEditors.SimpleButton

    Friend WithEvents btn_scan As DevExpress.XtraEditors.SimpleButton

    Friend WithEvents btn_kashf_hesab As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btn_visit_doc_count As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnToggleWorklist As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnClinicalDetails As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnComplaintDetails As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnHistoryDetails As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnExaminationDetails As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnPlanDetails As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents MedicalMenuManager As DevExpress.XtraBars.BarManager
    Friend WithEvents MedicalPrintPopup As DevExpress.XtraBars.PopupMenu
    Friend WithEvents MedicalSettingsPopup As DevExpress.XtraBars.PopupMenu
    Friend WithEvents MenuClinicalReport As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents MenuHistoryPhysical As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents MenuLegacyReport As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents MenuPatientFileReport As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents MenuMedicalModules As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents MenuInvoiceAttachments As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents MenuSchemaDetails As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents PatientViewSwitch As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents ViewSheetButton As DevExpress.XtraEditors.CheckButton
    Friend WithEvents ViewOrdersButton As DevExpress.XtraEditors.CheckButton
    Friend WithEvents ViewHistoryButton As DevExpress.XtraEditors.CheckButton
    Friend WithEvents PatientBody As DevExpress.XtraEditors.PanelControl
    Friend WithEvents SheetScroll As DevExpress.XtraEditors.XtraScrollableControl
    Friend WithEvents ComplaintGrid As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents HistoryGrid As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ExaminationGrid As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents AssessmentGrid As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PlanGrid As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ComplaintLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents HpiLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PastMedicalHistoryLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents CurrentMedicationsLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DrugAllergiesLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ExaminationLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents VitalsLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents AssessmentLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents AdviceLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PrescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SectionComplaintHeader As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SectionHistoryHeader As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SectionExaminationHeader As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SectionSpecialtyHeader As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SectionAssessmentHeader As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SectionPlanHeader As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SectionStructuredHeader As DevExpress.XtraEditors.LabelControl
End Class
