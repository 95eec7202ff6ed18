' Holds only declarations for a partial DevExpress XtraForm: private fields recording doctor,
' clinic, admission, patient and encounter state, plus WithEvents label and button controls. The
' state fields come in four kinds: Boolean flags, Long identifiers, nullable dates, and references
' to a session, a DataTable, schema readiness results and a control array. Nothing here runs on
' its own; these fields and controls are meant to be set and read by the class's methods.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Columns
Imports System.ComponentModel
Imports System.Drawing.Printing

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmDoctorCard
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Every Boolean flag in this block starts as False and the Long identifiers start at 0, so a
    ''' zero identifier cannot be told apart from one that was never assigned.
    ''' </summary>
    Private InternalMedicalNavigation As Boolean
    Private RequestedDoctorNo As Long
    Private RequestedClinicNo As Long
    Private MedicalWorkspaceReady As Boolean
    Private MedicalWorklistsLoading As Boolean
    Private AdmissionBeforeId As Long
    ''' <summary>
    ''' Starts as Nothing, so code that reads this table before any assignment must test for Nothing
    ''' first.
    ''' </summary>
    Private LastWorklistLoad As DataTable
    Private WorkspaceSession As MedicalWorkspaceSession
    Private ShowingPatient As Boolean
    Private ShowingClinicalDetails As Boolean
    ''' <summary>
    ''' Date? lets Nothing mean no known value; a plain Date would instead hold its default of
    ''' 1/1/0001 and look like a real date.
    ''' </summary>
    Private PatientBirthDate As Date?
    Private PatientOverviewOnly As Boolean
    Private LastEncounterSavedAt As Date?
    Private HasUnsavedClinicalInput As Boolean
    ''' <summary>
    ''' Both readiness fields share one type but are kept apart, so a readiness result and a
    ''' diagnostic result can be held at once without one replacing the other.
    ''' </summary>
    Private EncounterReadiness As MedicalSchemaReadinessResult
    Private LastMedicalDiagnostic As MedicalSchemaReadinessResult
    ''' <summary>
    ''' Array of control references that is Nothing until assigned, so indexing or looping over it
    ''' first needs a Nothing check.
    ''' </summary>
    Private SheetDesignOrder() As Control
    Private MedicalDataLoadFailed As Boolean
    Private ApplyingHistoryPhysicalValues As Boolean

    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets this class's methods bind to these controls' events through Handles clauses,
    ''' and assigning a different control to one of these fields moves those handlers to the new
    ''' control.
    ''' </summary>
    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents WorkingIdentityLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents WorkflowGuidance As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Commands As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents BtnWorklistOpen As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSearchSick As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnDepartmentWorkspace As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnAdmissionOlder As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnChangeWorkplace As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSettingsMenu As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnWorklistRefresh As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSchemaDetails As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSave As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btn_sick_fatora As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btn_prescription As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SectionDetailedHistoryHeader As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SectionNotesHeader As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpecialtyEyeHeader As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpecialtyOrthopedicHeader As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpecialtyGynecologyObstetricsHeader As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpecialtyEntHeader As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpecialtyDentalHeader As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpecialtyPediatricsHeader As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpecialtyDermatologyHeader As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpecialtyGeneralMedicineHeader As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpecialtyGeneralSurgeryHeader As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpecialtyUrologyHeader As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpecialtyVascularHeader As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpecialtyNeurosurgeryHeader As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpecialtyCardiorespiratoryHeader As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpecialtyOperationsHeader As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpecialtyPathologyHeader As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpecialtyRadiologyHeader As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpecialtyEmergencyHeader As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpecialtyIntensiveCareHeader As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpecialtyInpatientHeader As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpecialtyPhysiotherapyHeader As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpecialtyEndoscopyHeader As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpecialtyHomeCareHeader As DevExpress.XtraEditors.LabelControl

    Private _Frm_load As Long
    Private _SelectedSickNo As Long
    ''' <summary>
    ''' Typed as BaseEdit, the shared DevExpress editor base class, so it can point at any kind of
    ''' editor control, such as a text, memo or combo editor.
    ''' </summary>
    Private CurrentMedicalSuggestionEditor As BaseEdit

End Class
