' Maps clinical field keys to the form's editor controls, loads a patient's stored clinical
' profile into those editors, and adds a right-click suggestion menu to each text editor.
' Key-to-editor dictionaries are built fresh on each call by resolving control names through
' MedicalEditorByName, with the first editor registered for a key kept.
' HookMedicalSuggestionEvents runs once, guarded by MedicalSuggestionEventsHooked, and attaches a
' BeforeShowMenu handler that appends two menu items carrying a MedicalSuggestionMenuContext in
' their Tag. Clicking those items reads the context back and either opens
' FrmMedicalTextSuggestionSearch to insert stored text or saves the editor's text through
' MedicalTemplateService. Both paths record the active field in CurrentMedicalSuggestionFieldKey
' and CurrentMedicalSuggestionEditor.
Imports System.Drawing.Drawing2D
Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Text.RegularExpressions
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.Utils.Svg
Imports MessagingToolkit.QRCode.Codec.Data
Imports Newtonsoft.Json
Partial Public Class FrmDoctorCard
    Inherits XtraForm

    ''' <summary>
    ''' Builds a new map on every call from a specialty name to its header control and body control.
    ''' Keys compare OrdinalIgnoreCase, so "eye" and "Eye" find the same entry. Dictionary.Add
    ''' throws on a repeated key, so each specialty name may appear only once in this list.
    ''' </summary>
    Private Function SpecialtyBlocks() As Dictionary(Of String, Control())
        Dim Blocks As New Dictionary(Of String, Control())(StringComparer.OrdinalIgnoreCase)

        Blocks.Add("Eye", {SpecialtyEyeHeader, EyeGrid})
        Blocks.Add("Orthopedic", {SpecialtyOrthopedicHeader, OrthopedicGrid})
        Blocks.Add("GynecologyObstetrics", {SpecialtyGynecologyObstetricsHeader, GynecologyObstetricsGrid})
        Blocks.Add("Ent", {SpecialtyEntHeader, EntGrid})
        Blocks.Add("Dental", {SpecialtyDentalHeader, DentalGrid})
        Blocks.Add("Pediatrics", {SpecialtyPediatricsHeader, PediatricsGrid})
        Blocks.Add("Dermatology", {SpecialtyDermatologyHeader, DermatologyGrid})
        Blocks.Add("GeneralMedicine", {SpecialtyGeneralMedicineHeader, GeneralMedicineGrid})
        Blocks.Add("GeneralSurgery", {SpecialtyGeneralSurgeryHeader, SpecialtyGeneralSurgery})
        Blocks.Add("Urology", {SpecialtyUrologyHeader, SpecialtyUrology})
        Blocks.Add("Vascular", {SpecialtyVascularHeader, SpecialtyVascular})
        Blocks.Add("Neurosurgery", {SpecialtyNeurosurgeryHeader, SpecialtyNeurosurgery})
        Blocks.Add("Cardiorespiratory", {SpecialtyCardiorespiratoryHeader, SpecialtyCardiorespiratory})
        Blocks.Add("Operations", {SpecialtyOperationsHeader, SpecialtyOperations})
        Blocks.Add("Pathology", {SpecialtyPathologyHeader, SpecialtyPathology})
        Blocks.Add("Radiology", {SpecialtyRadiologyHeader, SpecialtyRadiology})
        Blocks.Add("Emergency", {SpecialtyEmergencyHeader, SpecialtyEmergency})
        Blocks.Add("IntensiveCare", {SpecialtyIntensiveCareHeader, SpecialtyIntensiveCare})
        Blocks.Add("Inpatient", {SpecialtyInpatientHeader, SpecialtyInpatient})
        Blocks.Add("Physiotherapy", {SpecialtyPhysiotherapyHeader, SpecialtyPhysiotherapy})
        Blocks.Add("Endoscopy", {SpecialtyEndoscopyHeader, SpecialtyEndoscopy})
        Blocks.Add("HomeCare", {SpecialtyHomeCareHeader, SpecialtyHomeCare})

        Return Blocks
    End Function
    ''' <summary>
    ''' Skips a null editor and keeps the first editor registered for a key. A later duplicate key
    ''' is ignored silently instead of throwing as Dictionary.Add would. Because of this,
    ''' registration order decides which editor owns a key.
    ''' </summary>
    Private Sub AddMedicalField(Fields As Dictionary(Of String, BaseEdit), FieldKey As String, Editor As BaseEdit)
        Dim CurrentEditor = Editor
        If CurrentEditor Is Nothing Then Return
        If Fields.ContainsKey(FieldKey) Then Return

        Fields.Add(FieldKey, CurrentEditor)
    End Sub

    ''' <summary>
    ''' TryCast yields Nothing both when no control has that name and when it is not a BaseEdit.
    ''' Either way the key is skipped, so listed names with no matching editor on the form cause no
    ''' error.
    ''' </summary>
    Private Sub AddMedicalFieldByName(Fields As Dictionary(Of String, BaseEdit), FieldKey As String, ControlName As String)
        Dim CurrentEditor As BaseEdit = TryCast(MedicalEditorByName(ControlName), BaseEdit)
        If CurrentEditor Is Nothing Then Return

        AddMedicalField(Fields, FieldKey, CurrentEditor)
    End Sub

    ''' <summary>
    ''' Used where the field key and the control name are identical.
    ''' </summary>
    Private Sub AddMedicalFieldsByName(Fields As Dictionary(Of String, BaseEdit), FieldNames As String())
        For Each FieldName In FieldNames
            AddMedicalFieldByName(Fields, FieldName, FieldName)
        Next
    End Sub

    ''' <summary>
    ''' Patient-level history fields that belong to the person rather than to one visit. Only keys
    ''' whose editor exists on the form end up in the result. The dictionary uses the default
    ''' case-sensitive comparer, unlike SpecialtyBlocks.
    ''' </summary>
    Private Function GetPatientClinicalProfileControls() As Dictionary(Of String, BaseEdit)
        Dim Controls As New Dictionary(Of String, BaseEdit)

        Dim PatientKeys() As String =
        {
            "PatientHistory",
            "ClinicalAlerts",
            "MajorAllergies",
            "ChronicConditionsSummary",
            "CurrentMedicationsSummary",
            "SurgicalHistorySummary",
            "PregnancyStatusSummary",
            "ImportantFamilyHistory",
            "SmokingStatus",
            "LastVerifiedDate",
            "ChronicDiseases",
            "PastMedicalHistory",
            "PastSurgicalHistory",
            "SurgicalHistory",
            "HospitalizationHistory",
            "CurrentMedications",
            "DrugHistory",
            "DrugAllergies",
            "OtherAllergies",
            "AllergyHistory",
            "ImmunizationStatus",
            "FamilyHistory",
            "FamilyHistoryMedical",
            "SocialHistory",
            "Occupation",
            "SmokingHistory",
            "AlcoholHistory",
            "SubstanceUseHistory",
            "MenstrualHistorySummary",
            "LMP",
            "CyclePattern",
            "ContraceptionHistory",
            "SexualHistoryRelevant",
            "ObstetricHistoryGTPAL",
            "PreviousPregnancyComplications",
            "MenopauseStatus",
            "BirthHistory",
            "NeonatalHistory",
            "FeedingHistory",
            "ImmunizationRecord",
            "DevelopmentalHistory",
            "SchoolHistory",
            "BehavioralHistory",
            "PreviousVisitsSummary"
        }

        AddMedicalFieldsByName(Controls, PatientKeys)

        Return Controls
    End Function

    Private Function GetDoctorVisitMedicalControls() As Dictionary(Of String, BaseEdit)
        Dim Controls As New Dictionary(Of String, BaseEdit)

        ' These four keys point at controls with different names, for example the key
        ' "ChiefComplaint" is bound to the editor named "MainComplain". They are registered first,
        ' so they would win over the same key appearing later in the list.
        AddMedicalFieldByName(Controls, "ChiefComplaint", "MainComplain")
        AddMedicalFieldByName(Controls, "FocusedExamination", "Examination")
        AddMedicalFieldByName(Controls, "Assessment", "UltraSound")
        AddMedicalFieldByName(Controls, "PatientAdvice", "Advice")

        ' For every remaining visit field, the key doubles as the control name.
        Dim VisitKeys() As String =
        {
            "HistoryOfPresentIllness",
            "RelevantReviewOfSystems",
            "VitalSignsSummary",
            "InvestigationsReviewed",
            "DifferentialDiagnosis",
            "ProcedureNote",
            "Prescription",
            "FollowUpPlan",
            "ConsentNote",
            "SoapSubjective",
            "SoapObjective",
            "SoapAssessment",
            "SoapPlan",
            "EyeVisualAcuity",
            "VisualAcuityUncorrectedOD",
            "VisualAcuityUncorrectedOS",
            "VisualAcuityCorrectedOD",
            "VisualAcuityCorrectedOS",
            "EyeIop",
            "IOP_OD",
            "IOP_OS",
            "EyeRefraction",
            "RefractionOD",
            "RefractionOS",
            "Pupils",
            "ExtraOcularMovements",
            "ConfrontationVisualFields",
            "EyeSlitLamp",
            "EyeFundus",
            "CupDiscRatioOD",
            "CupDiscRatioOS",
            "Gonioscopy",
            "OCTFindings",
            "VisualFieldFindings",
            "EyeDiagnosis",
            "EyePlan",
            "BodyRegion",
            "Side",
            "MechanismOfInjury",
            "OrthoTraumaHistory",
            "OrthoPainSite",
            "PainSeverity",
            "Swelling",
            "Deformity",
            "WeightBearingStatus",
            "GaitAssessment",
            "InspectionFindings",
            "PalpationFindings",
            "ActiveRangeOfMotion",
            "PassiveRangeOfMotion",
            "OrthoRom",
            "StrengthAssessment",
            "OrthoNeurovascular",
            "SpecialTests",
            "OrthoXrayFindings",
            "MRIFindings",
            "OrthoDiagnosis",
            "OrthoTreatment",
            "GyneVisitType",
            "CycleLength",
            "CycleRegularity",
            "MenstrualFlowAmount",
            "Dysmenorrhea",
            "ContraceptionMethod",
            "PregnancyStatus",
            "EDD",
            "GestationalAge",
            "FundalHeight",
            "FetalHeartRate",
            "PresentationLie",
            "PelvicExamExternal",
            "SpeculumExam",
            "BimanualExam",
            "UltrasoundFindings",
            "GynecologyDiagnosis",
            "GynecologyPlan",
            "GynecologyNote",
            "EntNote",
            "Laterality",
            "HearingLoss",
            "Tinnitus",
            "Vertigo",
            "Otalgia",
            "Otorrhea",
            "NasalObstruction",
            "Rhinorrhea",
            "Epistaxis",
            "FacialPainOrPressure",
            "SoreThroat",
            "Dysphagia",
            "Hoarseness",
            "NeckMass",
            "OtoscopyFindings",
            "NasalExam",
            "OralCavityExam",
            "OropharynxExam",
            "NeckLymphNodes",
            "CranialNerveExam",
            "AudiogramResults",
            "Tympanometry",
            "NasalEndoscopy",
            "Laryngoscopy",
            "EntDiagnosis",
            "EntPlan",
            "DentalNote",
            "DentalChiefComplaint",
            "MedicalDentalHistoryReview",
            "DentalHistory",
            "PainHistory",
            "OralHygieneHabits",
            "TobaccoUse",
            "ExtraOralHeadNeckExam",
            "TMJAssessment",
            "OralMucosaAssessment",
            "TeethFindingsSummary",
            "MissingTeeth",
            "CariesRiskAssessment",
            "PeriodontalAssessment",
            "OcclusionAssessment",
            "RadiographsTaken",
            "RadiographInterpretation",
            "DentalDiagnosis",
            "DentalTreatmentPlan",
            "PostTreatmentInstructions",
            "DentalPrescription",
            "PediatricsNote",
            "Informant",
            "GrowthWeight",
            "GrowthWeightPercentile",
            "GrowthHeight",
            "GrowthHeightPercentile",
            "HeadCircumference",
            "HeadCircumferencePercentile",
            "BMI",
            "BMIPercentile",
            "PediatricVitalSigns",
            "PediatricChiefComplaint",
            "PediatricExamination",
            "DevelopmentalScreening",
            "PediatricAssessment",
            "PediatricPlan",
            "AnticipatoryGuidance",
            "SkinComplaint",
            "OnsetDuration",
            "InitialSite",
            "SpreadPattern",
            "Pruritus",
            "Pain",
            "DrugExposure",
            "OccupationalExposure",
            "SunExposure",
            "TravelHistory",
            "PrimaryMorphology",
            "SecondaryChanges",
            "Color",
            "Shape",
            "Arrangement",
            "Distribution",
            "ScalpFindings",
            "NailFindings",
            "MucosalFindings",
            "BodySurfaceArea",
            "DermoscopyFindings",
            "DermatologyDiagnosis",
            "DermatologyPlan",
            "GeneralMedicineSummary",
            "RiskFactors",
            "ClinicalImpression",
            "GeneralMedicinePlan"
        }

        AddMedicalFieldsByName(Controls, VisitKeys)

        Return Controls
    End Function

    ''' <summary>
    ''' Merges three sources into one key-to-editor map: profile editors first, then visit editors,
    ''' then text fields from the two field tables. Because existing keys are never replaced, an
    ''' earlier source wins. For example, a key found in both the profile and visit maps keeps the
    ''' profile editor.
    ''' </summary>
    Private Function GetMedicalSuggestionControls() As Dictionary(Of String, BaseEdit)
        Dim Controls As New Dictionary(Of String, BaseEdit)

        For Each Item In GetPatientClinicalProfileControls()
            If Controls.ContainsKey(Item.Key) = False Then
                Controls.Add(Item.Key, Item.Value)
            End If
        Next

        For Each Item In GetDoctorVisitMedicalControls()
            If Controls.ContainsKey(Item.Key) = False Then
                Controls.Add(Item.Key, Item.Value)
            End If
        Next

        ' Only fields whose Kind is "Text" receive suggestions. Fields of other kinds are left out
        ' even when they have an editor.
        For Each Field In GeneralHistoryPhysicalFields.All.Concat(ClinicalSpecialtyFields.All).Where(Function(f) f.Kind = "Text")
            AddMedicalFieldByName(Controls, Field.Key, Field.EditorName)
        Next

        Return Controls
    End Function

    ''' <summary>
    ''' Looks up the caption in the general history/physical table first, then in the specialty
    ''' table. After that it tries a few hard-coded captions, and as a last resort derives one from
    ''' the key itself.
    ''' </summary>
    Private Function GetMedicalFieldCaption(FieldKey As String) As String
        Dim Field As GeneralHistoryPhysicalField = GeneralHistoryPhysicalFields.Find(FieldKey)
        If Field Is Nothing Then Field = ClinicalSpecialtyFields.Find(FieldKey)

        If Field IsNot Nothing Then
            Return Field.Caption
        End If

        Select Case FieldKey
            Case "ChiefComplaint"
                Return "Chief Complaint"
            Case "IOP_OD"
                Return "IOP OD"
            Case "IOP_OS"
                Return "IOP OS"
            Case "OrthoRom"
                Return "Range of Motion"
            Case "OrthoXrayFindings"
                Return "X-Ray Findings"
        End Select

        ' Inserts a space wherever a lowercase letter is followed by an uppercase one, then turns
        ' underscores into spaces. "CycleLength" becomes "Cycle Length", and
        ' "VisualAcuityUncorrectedOD" becomes "Visual Acuity Uncorrected OD". A run of capitals is
        ' not split, so "OCTFindings" stays unchanged.
        Return Regex.Replace(FieldKey, "([a-z])([A-Z])", "$1 $2").Replace("_", " ")
    End Function
    ''' <summary>
    ''' Blanks every profile editor, then calls ClearHistoryPhysical with True; the visit-clearing
    ''' counterpart below passes False.
    ''' </summary>
    Private Sub ClearPatientClinicalProfileControls()
        For Each Item In GetPatientClinicalProfileControls()
            Item.Value.Text = ""
        Next
        ClearHistoryPhysical(True)
    End Sub
    Private Sub ClearDoctorVisitMedicalDataControls()
        For Each Item In GetDoctorVisitMedicalControls()
            ' The prescription editor is the one visit editor that keeps its text when visit data
            ' is cleared. It is matched by object reference, not by key.
            If Item.Value Is Prescription Then
                Continue For
            End If

            Item.Value.Text = ""
        Next
        ClearHistoryPhysical(False)
    End Sub

    ''' <summary>
    ''' Editors are cleared before anything else. As a result, a zero patient number, a schema
    ''' failure or a load failure all leave the profile editors empty rather than showing the
    ''' previous patient's values.
    ''' </summary>
    Private Sub LoadPatientClinicalProfile(SickNoValue As Long)
        Try
            ClearPatientClinicalProfileControls()
            ' Zero means no patient is selected, so nothing is read from the database.
            If SickNoValue = 0 Then Exit Sub
            If ClinicalSchemaReady() = False Then Throw New InvalidOperationException("تعذر قراءة جداول السجل السريري. تحقق من الاتصال وتحديث قاعدة البيانات.")

            ' Asks the service only for the keys returned by MedicalProfileKeys(). The result is
            ' then applied with the True flag, matching the profile-side clear.
            Dim Values = GeneralHistoryPhysicalService.LoadProfile(MedicalClinicalSql.ConnectionString(), SickNoValue, MedicalProfileKeys())

            ApplyMedicalValues(Values, True)

        Catch ex As Exception
            ' Every failure, including the schema check above, is rethrown with its message
            ' appended and the original kept as InnerException. The caller must handle it.
            Throw New InvalidOperationException("تعذر تحميل التاريخ المرضي للحالة." & vbCrLf & ex.Message, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Decides whether a chosen suggestion is appended or replaces the text. A MemoEdit always
    ''' counts as long, and any other editor counts as long only when it is at least 45 pixels tall.
    ''' For example, a 20-pixel TextEdit gives False and a 60-pixel one gives True.
    ''' </summary>
    Private Function IsLongMedicalEditor(Editor As BaseEdit) As Boolean
        If Editor Is Nothing Then Return False
        If TypeOf Editor Is MemoEdit Then Return True

        Return Editor.Height >= 45
    End Function

    Private Sub ConfigureMedicalSuggestionEditor(Editor As BaseEdit)
        If Editor Is Nothing Then Exit Sub
        ' A standard text-edit style lets the user type free text into a combo box as well as pick
        ' from its list.
        If TypeOf Editor Is ComboBoxEdit Then
            CType(CType(Editor, ComboBoxEdit).Properties, RepositoryItemButtonEdit).TextEditStyle = TextEditStyles.Standard
        End If
        Editor.ToolTip = "Right click to add or select medical suggestions"
    End Sub

    Private Sub LoadFieldTemplates(FieldKey As String, Editor As BaseEdit, Optional SearchText As String = "")
        OpenMedicalSuggestionSearch(FieldKey, Editor, SearchText)
    End Sub

    ''' <summary>
    ''' Opens the suggestion search dialog and writes the chosen text into the editor. Read-only
    ''' editors are rejected before the dialog opens.
    ''' </summary>
    Private Sub OpenMedicalSuggestionSearch(FieldKey As String, Editor As BaseEdit, Optional SearchText As String = "")
        Try
            If Editor Is Nothing Then Exit Sub
            If Editor.Properties.ReadOnly Then Exit Sub

            ' The dialog receives the field key and caption, the values from GetCurrentEiadaTypeNo
            ' and GetCurrentEiadaNo, and the DocNo, SickNo and FatoraID numbers converted with
            ' OBJ.ToDec. It also receives the trimmed text to start searching with.
            Using Form As New FrmMedicalTextSuggestionSearch With {
                .FieldKey = FieldKey,
                .FieldCaption = GetMedicalFieldCaption(FieldKey),
                .EiadaTypeNo = GetCurrentEiadaTypeNo(),
                .EiadaNo = GetCurrentEiadaNo(),
                .DocNo = OBJ.ToDec(DocNo.Text),
                .SickNo = OBJ.ToDec(SickNo.Text),
                .FatoraID = OBJ.ToDec(FatoraID.Text),
                .InitialSearchText = SearchText.Trim
            }
                If Form.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
                ' Read-only is checked again because the editor's state can change while the modal
                ' dialog is open.
                If Editor.Properties.ReadOnly Then Exit Sub
                If Form.SelectedText.Trim = "" Then Exit Sub

                ' Long editors append the choice on a new line, while short ones are overwritten.
                ' For example, a memo holding "Fever" plus the choice "Cough" becomes "Fever",
                ' CRLF, "Cough". An empty memo simply receives "Cough".
                If IsLongMedicalEditor(Editor) Then
                    If Editor.Text.Trim = "" Then
                        Editor.Text = Form.SelectedText
                    Else
                        Editor.Text &= vbCrLf & Form.SelectedText
                    End If
                Else
                    Editor.Text = Form.SelectedText
                End If

                ' The usage count is raised only after text was actually applied. Cancel, a blank
                ' choice or a read-only editor all return before this point.
                MedicalTemplateService.IncreaseTemplateUse(Form.SelectedTemplateID)
            End Using
        Catch ex As Exception
            ' Errors are shown through the error-details form and are not passed to the caller.
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmDoctorCard.OpenMedicalSuggestionSearch", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

    Private Sub HookMedicalSuggestionEvents()
        ' The flag makes repeated calls add no further BeforeShowMenu handlers to the same
        ' editors.
        If MedicalSuggestionEventsHooked Then Exit Sub

        MedicalSuggestionEventsHooked = True

        For Each field In GetMedicalSuggestionControls()
            ConfigureMedicalSuggestionEditor(field.Value)

            ' The handler lambda captures these per-iteration locals, so each editor's menu
            ' reports its own key and editor.
            Dim CurrentKey As String = field.Key
            Dim CurrentEditor As BaseEdit = field.Value

            ' Every editor gets its combo style and tooltip set. Only those whose Properties is a
            ' RepositoryItemTextEdit also get the context-menu hook.
            If TypeOf CurrentEditor.Properties Is RepositoryItemTextEdit Then
                AddHandler DirectCast(CurrentEditor.Properties, RepositoryItemTextEdit).BeforeShowMenu,
                New BeforeShowMenuEventHandler(Sub(sender, e)
                                                   AddMedicalSuggestionItemsToMenu(e, CurrentKey, CurrentEditor)
                                               End Sub)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Draws the image stretched into a new 16×16 transparent bitmap using bicubic interpolation,
    ''' so the aspect ratio is not preserved. The returned bitmap is a new object owned by the
    ''' caller.
    ''' </summary>
    Private Function ResizeMedicalSuggestionIcon(SourceImage As Image) As Image
        If SourceImage Is Nothing Then Return Nothing

        Dim Result As New Bitmap(16, 16)
        Using g As Graphics = Graphics.FromImage(Result)
            g.Clear(System.Drawing.Color.Transparent)
            g.InterpolationMode = InterpolationMode.HighQualityBicubic
            g.DrawImage(SourceImage, New Rectangle(0, 0, 16, 16))
        End Using

        Return Result
    End Function

    Private Sub RemoveOldMedicalSuggestionMenuItems(Menu As DXPopupMenu)
        If Menu Is Nothing Then Exit Sub

        ' Walks backwards so that RemoveAt does not shift the indexes still to be visited. Items
        ' are recognised as this code's own by the type of their Tag.
        For i As Integer = Menu.Items.Count - 1 To 0 Step -1
            Dim Item As DXMenuItem = Menu.Items(i)
            If Item IsNot Nothing AndAlso TypeOf Item.Tag Is MedicalSuggestionMenuContext Then
                Menu.Items.RemoveAt(i)
            End If
        Next
    End Sub

    Private Sub AddMedicalSuggestionItemsToMenu(e As BeforeShowMenuEventArgs, FieldKey As String, Editor As BaseEdit)
        If e Is Nothing OrElse e.Menu Is Nothing Then Exit Sub
        If Editor Is Nothing Then Exit Sub
        If FieldKey.Trim = "" Then Exit Sub

        ' Removing earlier suggestion items first keeps them from piling up if the same menu
        ' object is shown again.
        RemoveOldMedicalSuggestionMenuItems(e.Menu)

        CurrentMedicalSuggestionFieldKey = FieldKey
        CurrentMedicalSuggestionEditor = Editor

        Dim FieldCaption As String = GetMedicalFieldCaption(FieldKey)

        Dim MenuContext As New MedicalSuggestionMenuContext With {
            .FieldKey = FieldKey,
            .Editor = Editor
        }

        ' The two SVG icons are stored as strings in the form's resources. They are encoded as
        ' UTF-8 and loaded through a stream.
        Dim res As New System.ComponentModel.ComponentResourceManager(GetType(FrmDoctorCard))
        Dim SuggestionAddMenuItem As New DXMenuItem("إضافة إلى الاقتراحات: " & FieldCaption, AddressOf MedicalSuggestionAddMenuItem_Click)
        SuggestionAddMenuItem.ImageOptions.SvgImage = SvgImage.FromStream(New MemoryStream(System.Text.Encoding.UTF8.GetBytes(res.GetString("MedicalSuggestionAddSvg"))))

        Dim SuggestionSelectMenuItem As New DXMenuItem("اختيار اقتراح: " & FieldCaption, AddressOf MedicalSuggestionSelectMenuItem_Click)
        SuggestionSelectMenuItem.ImageOptions.SvgImage = SvgImage.FromStream(New MemoryStream(System.Text.Encoding.UTF8.GetBytes(res.GetString("MedicalSuggestionPickSvg"))))

        ' Both items share one context object, which the click handlers read back from Tag instead
        ' of relying on the Current* fields.
        SuggestionAddMenuItem.Tag = MenuContext
        SuggestionSelectMenuItem.Tag = MenuContext

        SuggestionAddMenuItem.BeginGroup = True

        ' "Add" is enabled only when there is non-blank text to save and the editor is writable.
        ' "Select" needs only a writable editor.
        SuggestionAddMenuItem.Enabled = GetMedicalSuggestionTextToSave(Editor).Trim <> ""
        SuggestionAddMenuItem.Enabled = SuggestionAddMenuItem.Enabled AndAlso Editor.Properties.ReadOnly = False

        SuggestionSelectMenuItem.Enabled = Editor.Properties.ReadOnly = False

        e.Menu.Items.Add(SuggestionAddMenuItem)
        e.Menu.Items.Add(SuggestionSelectMenuItem)
    End Sub

    ''' <summary>
    ''' Returns Nothing when the sender is not a DXMenuItem or its Tag holds no suggestion context.
    ''' </summary>
    Private Function GetMedicalSuggestionMenuContext(sender As Object) As MedicalSuggestionMenuContext
        Dim Menu As DXMenuItem = TryCast(sender, DXMenuItem)
        If Menu Is Nothing Then Return Nothing

        Return TryCast(Menu.Tag, MedicalSuggestionMenuContext)
    End Function

    ''' <summary>
    ''' Prefers the selected part of a TextEdit, so only a highlighted phrase is saved. For example,
    ''' "Cough for 3 days" with "Cough" selected gives "Cough". With no selection, or for editors
    ''' that are not TextEdit, the whole trimmed text is used.
    ''' </summary>
    Private Function GetMedicalSuggestionTextToSave(Editor As BaseEdit) As String
        If Editor Is Nothing Then Return ""

        Dim TextEdit As TextEdit = TryCast(Editor, TextEdit)
        If TextEdit IsNot Nothing AndAlso TextEdit.SelectedText.Trim <> "" Then
            Return TextEdit.SelectedText.Trim
        End If

        Return Editor.Text.Trim
    End Function

    Private Sub MedicalSuggestionSelectMenuItem_Click(sender As Object, e As EventArgs)
        Dim Context As MedicalSuggestionMenuContext = GetMedicalSuggestionMenuContext(sender)

        If Context Is Nothing Then Exit Sub
        If Context.FieldKey.Trim = "" Then Exit Sub
        If Context.Editor Is Nothing Then Exit Sub

        CurrentMedicalSuggestionFieldKey = Context.FieldKey
        CurrentMedicalSuggestionEditor = Context.Editor

        ' The editor's current text becomes the initial search, so the dialog opens already
        ' filtered by what was typed.
        LoadFieldTemplates(Context.FieldKey, Context.Editor, Context.Editor.Text.Trim)
    End Sub

    Private Sub MedicalSuggestionAddMenuItem_Click(sender As Object, e As EventArgs)
        Try

            Dim Context As MedicalSuggestionMenuContext = GetMedicalSuggestionMenuContext(sender)

            If Context Is Nothing Then Exit Sub
            If Context.FieldKey.Trim = "" Then Exit Sub
            If Context.Editor Is Nothing Then Exit Sub

            If Context.Editor.Properties.ReadOnly Then Exit Sub

            CurrentMedicalSuggestionFieldKey = Context.FieldKey
            CurrentMedicalSuggestionEditor = Context.Editor

            Dim TextToSave As String = GetMedicalSuggestionTextToSave(Context.Editor)

            If TextToSave.Trim = "" Then
                XtraMessageBox.Show(
                "لا يوجد نص لإضافته إلى قائمة الاقتراحات",
                "Medical Suggestions",
                MessageBoxButtons.OK,
                MessageBoxIcon.Information
            )
                Exit Sub
            End If

            ' Before saving, the text is checked by IsTemplateTextSafe together with the patient
            ' number, patient name and invoice ID. A False result blocks the save and shows a
            ' warning.
            If MedicalTemplateService.IsTemplateTextSafe(
            TextToSave,
            OBJ.ToDec(SickNo.Text),
            SickName.Text,
            OBJ.ToDec(FatoraID.Text)
        ) = False Then

                XtraMessageBox.Show(
                "لا يمكن حفظ هذا النص كاقتراح لأنه فارغ أو يحتوي بيانات خاصة بالمريض",
                "Medical Suggestions",
                MessageBoxButtons.OK,
                MessageBoxIcon.Warning
            )
                Exit Sub
            End If

            Dim FieldCaption As String = GetMedicalFieldCaption(Context.FieldKey)

            Dim SaveResult As MedicalTemplateSaveResult = MedicalTemplateService.SaveTemplate(
            Context.FieldKey,
            FieldCaption,
            TextToSave,
            GetCurrentEiadaTypeNo(),
            GetCurrentEiadaNo(),
            OBJ.ToDec(DocNo.Text),
            False
        )

            ' A zero TemplateID counts as failure even when Success is True, and the service's
            ' message is shown as a warning.
            If SaveResult.Success = False OrElse SaveResult.TemplateID = 0 Then

                XtraMessageBox.Show(
                SaveResult.Message,
                "Medical Suggestions",
                MessageBoxButtons.OK,
                MessageBoxIcon.Warning
            )
                Exit Sub
            End If

            ' When the service returns an empty message, a default confirmation is shown instead.
            XtraMessageBox.Show(
            If(SaveResult.Message.Trim = "", "تمت إضافة الاقتراح", SaveResult.Message),
            "Medical Suggestions",
            MessageBoxButtons.OK,
            MessageBoxIcon.Information
        )
        Catch ex As Exception
            ' Any exception is reported through the error-details form rather than propagated to
            ' the menu.
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmDoctorCard.MedicalSuggestionAddMenuItem_Click", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub
End Class
