' Provides the encounter's clinical-module editors, each implementing IClinicalModule so a host
' can load, save, validate, summarize and check them the same way. Most modules derive from
' ClinicalFieldModuleControl, whose constructor registers captioned text or memo editors under
' string keys; those keys pair each editor with the key-value pairs MedicalObservationService
' loads and saves for an owner id. The diagnosis and medical-history modules instead bind a
' DevExpress grid to a DataTable from their own service and hand that table back on save.
' Summaries are plain text, one line per filled field or diagnosis row.
Imports System.Text
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid

''' <summary>
''' Base for the form-style modules: a subclass constructor only calls AddTextField or AddMemoField,
''' and loading, saving and summarizing then work over whatever keys were registered.
''' </summary>
Public MustInherit Class ClinicalFieldModuleControl
    Inherits XtraUserControl
    Implements IClinicalModule

    ''' <summary>
    ''' Maps each field key to its editor; the key doubles as the storage key sent to and matched
    ''' against MedicalObservationService.
    ''' </summary>
    Private ReadOnly Fields As New Dictionary(Of String, BaseEdit)()
    ''' <summary>
    ''' Captions under the same keys as Fields, reused as line labels in BuildClinicalSummary.
    ''' </summary>
    Private ReadOnly Captions As New Dictionary(Of String, String)()
    ''' <summary>
    ''' Scrollable host that every field group is docked into, so long forms such as the daily
    ''' encounter scroll instead of clipping.
    ''' </summary>
    Protected ReadOnly Body As New XtraScrollableControl()
    ''' <summary>
    ''' True only while LoadData is filling editors; reset in a Finally block so an exception cannot
    ''' leave it set.
    ''' </summary>
    Private Loading As Boolean = False

    Protected Sub New(moduleCaption As String)
        MyBase.New()
        Me.Dock = DockStyle.Fill
        Body.Dock = DockStyle.Fill
        Me.Controls.Add(Body)
        ' The control name becomes the module name passed on save, with spaces removed, so "Daily
        ' Encounter" would become "DailyEncounter".
        Name = moduleCaption.Replace(" ", "")
    End Sub

    Protected Sub AddMemoField(fieldKey As String, caption As String, Optional height As Integer = 86)
        Dim g As New GroupControl()
        Dim memo As New MemoEdit()
        g.Text = caption
        g.Dock = DockStyle.Top
        g.Height = height
        g.Padding = New Padding(4)
        memo.Dock = DockStyle.Fill
        memo.Name = fieldKey
        memo.Properties.NullText = ""
        g.Controls.Add(memo)
        Body.Controls.Add(g)
        ' Docked controls are laid out from the back of the z-order, so bringing each new group to
        ' the front docks it last and places it below the earlier ones; fields appear top to
        ' bottom in the order they were added.
        g.BringToFront()
        ' A repeated key replaces the dictionary entry, so only the newer editor is loaded, saved
        ' and summarized while the earlier group stays on screen.
        Fields(fieldKey) = memo
        Captions(fieldKey) = caption
    End Sub

    Protected Sub AddTextField(fieldKey As String, caption As String)
        Dim g As New GroupControl()
        Dim txt As New TextEdit()
        g.Text = caption
        g.Dock = DockStyle.Top
        ' Single-line fields get a fixed 52-pixel group, unlike memo fields, whose height defaults
        ' to 86.
        g.Height = 52
        g.Padding = New Padding(4)
        txt.Dock = DockStyle.Fill
        txt.Name = fieldKey
        g.Controls.Add(txt)
        Body.Controls.Add(g)
        g.BringToFront()
        Fields(fieldKey) = txt
        Captions(fieldKey) = caption
    End Sub

    Public Overridable Sub LoadData(ownerId As Long) Implements IClinicalModule.LoadData
        Loading = True
        Try
            ' Clears every editor first so a field with no stored value for this owner does not
            ' keep text from the previously loaded owner.
            For Each kv In Fields
                kv.Value.Text = ""
            Next
            Dim values = MedicalObservationService.LoadEncounterFields(ownerId)
            For Each kv In values
                ' Stored keys with no registered editor are ignored, so one owner's value set can
                ' be shared by several modules that each pick out their own keys.
                If Fields.ContainsKey(kv.Key) Then Fields(kv.Key).Text = kv.Value
            Next
        Finally
            Loading = False
        End Try
    End Sub

    Public Overridable Sub SaveData(ownerId As Long) Implements IClinicalModule.SaveData
        Dim values As New Dictionary(Of String, String)()
        For Each kv In Fields
            ' Every registered key is written, including blank ones as empty strings, so clearing
            ' a field is sent to the service like any other value.
            values(kv.Key) = kv.Value.Text.Trim()
        Next
        MedicalObservationService.SaveEncounterFields(ownerId, values, Name)
    End Sub

    ''' <summary>
    ''' The base accepts any content; UcDailyEncounter overrides this to require at least one filled
    ''' field.
    ''' </summary>
    Public Overridable Function ValidateForFinalize(ByRef message As String) As Boolean Implements IClinicalModule.ValidateForFinalize
        message = ""
        Return True
    End Function

    Public Overridable Function BuildClinicalSummary() As String Implements IClinicalModule.BuildClinicalSummary
        Dim sb As New StringBuilder()
        For Each kv In Fields
            Dim v = kv.Value.Text.Trim()
            ' Blank fields are skipped; for example, a Chief Complaint editor holding " cough "
            ' yields the line "Chief Complaint: cough", and the final Trim drops the trailing
            ' newline.
            If v <> "" Then sb.AppendLine(Captions(kv.Key) & ": " & v)
        Next
        Return sb.ToString().Trim()
    End Function

    Public Overridable Function HasUnsavedChanges() As Boolean Implements IClinicalModule.HasUnsavedChanges
        ' False And anything is False, so this returns False for every call whatever the state of
        ' Loading.
        Return False And Loading
    End Function
End Class

''' <summary>
''' General encounter form holding complaint, history, vital signs, examination, assessment and plan
''' fields.
''' </summary>
Public Class UcDailyEncounter : Inherits ClinicalFieldModuleControl
    Sub New()
        MyBase.New("DailyEncounter")
        AddTextField("EncounterType", "Encounter Type")
        AddMemoField("ChiefComplaint", "Chief Complaint")
        AddMemoField("HistoryOfPresentIllness", "History of Present Illness")
        AddMemoField("ReviewOfSystems", "Review of Systems")
        AddTextField("BloodPressureSystolic", "BP Systolic")
        AddTextField("BloodPressureDiastolic", "BP Diastolic")
        AddTextField("PulseRate", "Pulse")
        AddTextField("RespiratoryRate", "Respiratory Rate")
        AddTextField("Temperature", "Temperature")
        AddTextField("OxygenSaturation", "Oxygen Saturation")
        AddTextField("PainScore", "Pain Score")
        AddMemoField("GeneralExamination", "General Examination")
        AddMemoField("FocusedExamination", "Focused Examination")
        AddMemoField("AssessmentSummary", "Assessment")
        AddMemoField("TreatmentPlan", "Treatment Plan")
        AddMemoField("PatientInstructions", "Patient Instructions")
        AddTextField("FollowUpDate", "Follow Up Date")
    End Sub

    Public Overrides Function ValidateForFinalize(ByRef message As String) As Boolean
        ' The summary contains only non-blank fields, so an empty result means every field is
        ' blank or whitespace, and finalizing is refused with a message.
        If BuildClinicalSummary().Trim() = "" Then
            message = "Daily encounter is empty."
            Return False
        End If
        Return True
    End Function
End Class

''' <summary>
''' Diagnosis list edited in a grid bound directly to a DataTable, which is loaded and saved whole.
''' </summary>
Public Class UcDiagnosisGrid
    Inherits XtraUserControl
    Implements IClinicalModule

    Private ReadOnly Grid As New GridControl()
    Private ReadOnly View As New GridView()

    Sub New()
        Me.Dock = DockStyle.Fill
        Grid.Dock = DockStyle.Fill
        Grid.MainView = View
        Grid.ViewCollection.Add(View)
        ' Binds an empty table at construction so the grid has columns before LoadData runs.
        Grid.DataSource = MedicalDiagnosisService.CreateDiagnosisTable()
        ' Shows an append row at the bottom so new diagnoses can be typed straight into the grid.
        View.OptionsView.NewItemRowPosition = NewItemRowPosition.Bottom
        View.OptionsView.ShowGroupPanel = False
        Me.Controls.Add(Grid)
    End Sub

    Public Sub LoadData(ownerId As Long) Implements IClinicalModule.LoadData
        Grid.DataSource = MedicalDiagnosisService.LoadDiagnoses(ownerId)
    End Sub

    Public Sub SaveData(ownerId As Long) Implements IClinicalModule.SaveData
        ' Closing the editor and committing the current row push a cell still being edited into
        ' the DataTable; without these two calls the last typed value would not be saved.
        View.CloseEditor()
        View.UpdateCurrentRow()
        ' TryCast gives Nothing when the data source is not a DataTable, and that Nothing is
        ' passed on to the service as is.
        Dim dt = TryCast(Grid.DataSource, DataTable)
        MedicalDiagnosisService.SaveDiagnoses(ownerId, 0L, dt)
    End Sub

    Public Function ValidateForFinalize(ByRef message As String) As Boolean Implements IClinicalModule.ValidateForFinalize
        message = ""
        Return True
    End Function

    Public Function BuildClinicalSummary() As String Implements IClinicalModule.BuildClinicalSummary
        Dim dt = TryCast(Grid.DataSource, DataTable)
        If dt Is Nothing Then Return ""
        Dim sb As New StringBuilder()
        For Each row As DataRow In dt.Rows
            ' Each row with non-blank DiagnosisText adds one line of its text, so the table must
            ' contain a DiagnosisText column.
            If row("DiagnosisText").ToString().Trim() <> "" Then sb.AppendLine(row("DiagnosisText").ToString())
        Next
        Return sb.ToString().Trim()
    End Function

    Public Function HasUnsavedChanges() As Boolean Implements IClinicalModule.HasUnsavedChanges
        Return False
    End Function
End Class

''' <summary>
''' Problem-list grid that follows the same load and save pattern as the diagnosis grid.
''' </summary>
Public Class UcMedicalHistory
    Inherits XtraUserControl
    Implements IClinicalModule

    Private ReadOnly Grid As New GridControl()
    Private ReadOnly View As New GridView()

    Sub New()
        Me.Dock = DockStyle.Fill
        Grid.Dock = DockStyle.Fill
        Grid.MainView = View
        Grid.ViewCollection.Add(View)
        ' Starts with an empty problem table so columns exist before any owner is loaded.
        Grid.DataSource = MedicalHistoryService.CreateProblemTable()
        View.OptionsView.NewItemRowPosition = NewItemRowPosition.Bottom
        View.OptionsView.ShowGroupPanel = False
        Me.Controls.Add(Grid)
    End Sub

    Public Sub LoadData(ownerId As Long) Implements IClinicalModule.LoadData
        Grid.DataSource = MedicalHistoryService.LoadProblems(ownerId)
    End Sub

    Public Sub SaveData(ownerId As Long) Implements IClinicalModule.SaveData
        ' Commits an in-progress cell edit to the table before it is saved, as in UcDiagnosisGrid.
        View.CloseEditor()
        View.UpdateCurrentRow()
        MedicalHistoryService.SaveProblems(ownerId, TryCast(Grid.DataSource, DataTable))
    End Sub

    Public Function ValidateForFinalize(ByRef message As String) As Boolean Implements IClinicalModule.ValidateForFinalize
        message = ""
        Return True
    End Function

    Public Function BuildClinicalSummary() As String Implements IClinicalModule.BuildClinicalSummary
        ' Problems add nothing to the clinical summary; this module always returns an empty
        ' string.
        Return ""
    End Function

    Public Function HasUnsavedChanges() As Boolean Implements IClinicalModule.HasUnsavedChanges
        Return False
    End Function
End Class

''' <summary>
''' Eye examination form with per-eye acuity and pressure fields plus free-text findings.
''' </summary>
Public Class UcEyeExamination : Inherits ClinicalFieldModuleControl
    Sub New()
        MyBase.New("EyeExamination")
        AddTextField("VisualAcuityOD", "Visual Acuity OD")
        AddTextField("VisualAcuityOS", "Visual Acuity OS")
        AddTextField("IOP_OD", "IOP OD")
        AddTextField("IOP_OS", "IOP OS")
        AddMemoField("SlitLamp", "Slit Lamp")
        AddMemoField("Fundus", "Fundus")
        AddMemoField("EyeDiagnosis", "Diagnosis")
        AddMemoField("EyePlan", "Plan")
    End Sub
End Class

''' <summary>
''' Spectacle prescription form with sphere, cylinder and axis per eye and a shared add power.
''' </summary>
Public Class UcVisionPrescription : Inherits ClinicalFieldModuleControl
    Sub New()
        MyBase.New("VisionPrescription")
        AddTextField("RightSphere", "Right Sphere")
        AddTextField("RightCylinder", "Right Cylinder")
        AddTextField("RightAxis", "Right Axis")
        AddTextField("LeftSphere", "Left Sphere")
        AddTextField("LeftCylinder", "Left Cylinder")
        AddTextField("LeftAxis", "Left Axis")
        AddTextField("AddPower", "Add Power")
        AddMemoField("LensNotes", "Lens Notes")
    End Sub
End Class

''' <summary>
''' Dental charting form recording one tooth, surface and condition code with free-text notes.
''' </summary>
Public Class UcDentalOdontogram : Inherits ClinicalFieldModuleControl
    Sub New()
        MyBase.New("DentalOdontogram")
        AddTextField("ToothNo", "FDI Tooth No")
        AddTextField("SurfaceCode", "Surface Code")
        AddTextField("ConditionCode", "Condition Code")
        AddMemoField("DentalChartNotes", "Chart Notes")
        AddMemoField("DentalTreatmentPlan", "Treatment Plan")
    End Sub
End Class

Public Class UcPeriodontalChart : Inherits ClinicalFieldModuleControl
    Sub New()
        MyBase.New("PeriodontalChart")
        ' ToothNo is also registered by UcDentalOdontogram; since loading matches only owner id
        ' and key, a stored ToothNo fills both modules.
        AddTextField("ToothNo", "FDI Tooth No")
        AddTextField("SiteCode", "Site")
        AddTextField("PocketDepth", "Pocket Depth")
        AddTextField("BleedingOnProbing", "Bleeding On Probing")
        AddTextField("MobilityGrade", "Mobility")
        AddMemoField("PeriodontalNotes", "Notes")
    End Sub
End Class

''' <summary>
''' Musculoskeletal form recording region, side and free-text injury findings.
''' </summary>
Public Class UcMusculoskeletalBodyMap : Inherits ClinicalFieldModuleControl
    Sub New()
        MyBase.New("MusculoskeletalBodyMap")
        AddTextField("BodyRegion", "Body Region")
        AddTextField("Side", "Side")
        AddMemoField("PainMapNotes", "Pain / Injury Map")
        AddMemoField("RangeOfMotion", "Range of Motion")
        AddMemoField("NeurovascularStatus", "Neurovascular Status")
    End Sub
End Class

''' <summary>
''' Antenatal form recording gestational age, fundal height, fetal heart rate and presentation.
''' </summary>
Public Class UcPregnancyFlowSheet : Inherits ClinicalFieldModuleControl
    Sub New()
        MyBase.New("PregnancyFlowSheet")
        AddTextField("GestationalAge", "Gestational Age")
        AddTextField("FundalHeight", "Fundal Height")
        AddTextField("FetalHeartRate", "Fetal Heart Rate")
        AddTextField("PresentationLie", "Presentation / Lie")
        AddMemoField("PregnancyNotes", "Pregnancy Notes")
    End Sub
End Class

''' <summary>
''' Growth form recording weight, height and head circumference with their percentiles as plain
''' text.
''' </summary>
Public Class UcPediatricGrowthChart : Inherits ClinicalFieldModuleControl
    Sub New()
        MyBase.New("PediatricGrowthChart")
        AddTextField("Weight", "Weight")
        AddTextField("WeightPercentile", "Weight Percentile")
        AddTextField("Height", "Height")
        AddTextField("HeightPercentile", "Height Percentile")
        AddTextField("HeadCircumference", "Head Circumference")
        AddMemoField("GrowthNotes", "Growth Notes")
    End Sub
End Class

''' <summary>
''' Hearing test form recording one ear and frequency with air and bone conduction levels.
''' </summary>
Public Class UcAudiogram : Inherits ClinicalFieldModuleControl
    Sub New()
        MyBase.New("Audiogram")
        AddTextField("EarSide", "Ear")
        AddTextField("FrequencyHz", "Frequency Hz")
        AddTextField("AirConductionDb", "Air Conduction dB")
        AddTextField("BoneConductionDb", "Bone Conduction dB")
        AddMemoField("AudiogramNotes", "Notes")
    End Sub
End Class

''' <summary>
''' Lung function form with FEV1, FVC, their ratio and PEF entered as text, not computed.
''' </summary>
Public Class UcSpirometry : Inherits ClinicalFieldModuleControl
    Sub New()
        MyBase.New("Spirometry")
        AddTextField("FEV1", "FEV1")
        AddTextField("FVC", "FVC")
        AddTextField("FEV1FVC", "FEV1/FVC")
        AddTextField("PEF", "PEF")
        AddMemoField("SpirometryInterpretation", "Interpretation")
    End Sub
End Class

''' <summary>
''' Skin lesion form recording site, type and distribution with dermoscopy findings.
''' </summary>
Public Class UcDermatologyBodyMap : Inherits ClinicalFieldModuleControl
    Sub New()
        MyBase.New("DermatologyBodyMap")
        AddTextField("BodySite", "Body Site")
        AddTextField("LesionType", "Lesion Type")
        AddTextField("Distribution", "Distribution")
        AddMemoField("DermoscopyFindings", "Dermoscopy Findings")
        AddMemoField("DermatologyPlan", "Plan")
    End Sub
End Class

''' <summary>
''' Wound form recording site and three dimensions as free text plus bed description and plan.
''' </summary>
Public Class UcWoundChart : Inherits ClinicalFieldModuleControl
    Sub New()
        MyBase.New("WoundChart")
        AddTextField("WoundSite", "Wound Site")
        AddTextField("WoundLength", "Length")
        AddTextField("WoundWidth", "Width")
        AddTextField("WoundDepth", "Depth")
        AddMemoField("WoundBed", "Wound Bed")
        AddMemoField("WoundPlan", "Plan")
    End Sub
End Class
