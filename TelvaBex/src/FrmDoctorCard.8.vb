' Builds the clinical data-entry pages of the doctor card form. It creates every clinical editor
' and caption, then fills ten two-column TableLayoutPanel grids with caption-over-editor field
' pairs. It also creates two checklist controls and fourteen specialty user controls, which
' receive only a Name here. All the work happens in one method that makes two passes: first it
' instantiates every control, then it configures and places them, so no helper or grid call ever
' sees a field that is still Nothing. Each field goes through ConfigureFieldLabel and then
' ConfigureFieldMemo or ConfigureFieldCombo, and lands with its caption on an even row and its
' editor on the next row of the same column. The integer passed to the memo and combo helpers runs
' unbroken from 1 to 208 across all ten grids, and the Single array given to ConfigureFieldGrid
' holds one value for each row the grid fills.
Partial Class FrmDoctorCard
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Takes the form's ComponentResourceManager, but nothing in this body reads it; every caption,
    ''' item list and grid value is a literal. Until this method runs, every clinical editor,
    ''' caption, grid and specialty control is Nothing, so any code that touches these fields has to
    ''' run after it. It never adds the ten grids or the user controls to a parent container.
    ''' Calling it a second time would assign a fresh instance to every field and fill the new grids
    ''' again.
    ''' </summary>
    Private Sub InitializeClinicalPages(ByVal resources As System.ComponentModel.ComponentResourceManager)
        ' First pass: every control is constructed before any is configured, so the later
        ' ConfigureField calls, Controls.Add and SetColumnSpan never receive Nothing. A field
        ' added to a grid must be instantiated in this block as well as configured below.
        Me.GeneralPhysicalChecklist = New TelvaBex.UcGeneralPhysicalChecklist()
        Me.GeneralHistoryChecklist = New TelvaBex.UcGeneralHistoryChecklist()
        ' The clinical profile grid holds 41 fields, numbered 1 to 41, in 25 caption/editor row
        ' pairs covering rows 0 to 49. Its ConfigureFieldGrid array has exactly 50 values, one per
        ' row. Each even caption row gets 22. The six odd rows holding combos (17, 25, 29, 33, 37
        ' and 41) get 32. Every other odd row holds memos and gets 66.
        Me.ClinicalProfileGrid = New System.Windows.Forms.TableLayoutPanel()
        ' PatientHistory through BehavioralHistory are created in the same order in which they are
        ' numbered and placed below, so this list reads as the grid does: left to right, then top
        ' to bottom.
        Me.PatientHistory = New DevExpress.XtraEditors.MemoEdit()
        Me.LblPatientHistory = New DevExpress.XtraEditors.LabelControl()
        Me.ChronicDiseases = New DevExpress.XtraEditors.MemoEdit()
        Me.LblChronicDiseases = New DevExpress.XtraEditors.LabelControl()
        Me.SurgicalHistory = New DevExpress.XtraEditors.MemoEdit()
        Me.LblSurgicalHistory = New DevExpress.XtraEditors.LabelControl()
        Me.DrugHistory = New DevExpress.XtraEditors.MemoEdit()
        Me.LblDrugHistory = New DevExpress.XtraEditors.LabelControl()
        Me.AllergyHistory = New DevExpress.XtraEditors.MemoEdit()
        Me.LblAllergyHistory = New DevExpress.XtraEditors.LabelControl()
        Me.FamilyHistoryMedical = New DevExpress.XtraEditors.MemoEdit()
        Me.LblFamilyHistoryMedical = New DevExpress.XtraEditors.LabelControl()
        Me.SocialHistory = New DevExpress.XtraEditors.MemoEdit()
        Me.LblSocialHistory = New DevExpress.XtraEditors.LabelControl()
        Me.PreviousVisitsSummary = New DevExpress.XtraEditors.MemoEdit()
        Me.LblPreviousVisitsSummary = New DevExpress.XtraEditors.LabelControl()
        Me.ClinicalAlerts = New DevExpress.XtraEditors.MemoEdit()
        Me.LblClinicalAlerts = New DevExpress.XtraEditors.LabelControl()
        Me.MajorAllergies = New DevExpress.XtraEditors.MemoEdit()
        Me.LblMajorAllergies = New DevExpress.XtraEditors.LabelControl()
        Me.ChronicConditionsSummary = New DevExpress.XtraEditors.MemoEdit()
        Me.LblChronicConditionsSummary = New DevExpress.XtraEditors.LabelControl()
        Me.CurrentMedicationsSummary = New DevExpress.XtraEditors.MemoEdit()
        Me.LblCurrentMedicationsSummary = New DevExpress.XtraEditors.LabelControl()
        Me.SurgicalHistorySummary = New DevExpress.XtraEditors.MemoEdit()
        Me.LblSurgicalHistorySummary = New DevExpress.XtraEditors.LabelControl()
        Me.PregnancyStatusSummary = New DevExpress.XtraEditors.MemoEdit()
        Me.LblPregnancyStatusSummary = New DevExpress.XtraEditors.LabelControl()
        Me.ImportantFamilyHistory = New DevExpress.XtraEditors.MemoEdit()
        Me.LblImportantFamilyHistory = New DevExpress.XtraEditors.LabelControl()
        ' SmokingStatus and LastVerifiedDate are ComboBoxEdit rather than MemoEdit. The type
        ' chosen here must match the helper used below, ConfigureFieldCombo, and the 32 value on
        ' row 17, which the two share.
        Me.SmokingStatus = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblSmokingStatus = New DevExpress.XtraEditors.LabelControl()
        Me.LastVerifiedDate = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblLastVerifiedDate = New DevExpress.XtraEditors.LabelControl()
        Me.PastSurgicalHistory = New DevExpress.XtraEditors.MemoEdit()
        Me.LblPastSurgicalHistory = New DevExpress.XtraEditors.LabelControl()
        Me.HospitalizationHistory = New DevExpress.XtraEditors.MemoEdit()
        Me.LblHospitalizationHistory = New DevExpress.XtraEditors.LabelControl()
        Me.OtherAllergies = New DevExpress.XtraEditors.MemoEdit()
        Me.LblOtherAllergies = New DevExpress.XtraEditors.LabelControl()
        Me.ImmunizationStatus = New DevExpress.XtraEditors.MemoEdit()
        Me.LblImmunizationStatus = New DevExpress.XtraEditors.LabelControl()
        Me.FamilyHistory = New DevExpress.XtraEditors.MemoEdit()
        Me.LblFamilyHistory = New DevExpress.XtraEditors.LabelControl()
        ' Occupation is created as a combo although it sits between memos. It later occupies rows
        ' 24/25 on its own, giving the 32 at index 25 of the array.
        Me.Occupation = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblOccupation = New DevExpress.XtraEditors.LabelControl()
        Me.SmokingHistory = New DevExpress.XtraEditors.MemoEdit()
        Me.LblSmokingHistory = New DevExpress.XtraEditors.LabelControl()
        Me.AlcoholHistory = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblAlcoholHistory = New DevExpress.XtraEditors.LabelControl()
        Me.SubstanceUseHistory = New DevExpress.XtraEditors.MemoEdit()
        Me.LblSubstanceUseHistory = New DevExpress.XtraEditors.LabelControl()
        Me.MenstrualHistorySummary = New DevExpress.XtraEditors.MemoEdit()
        Me.LblMenstrualHistorySummary = New DevExpress.XtraEditors.LabelControl()
        ' LMP, CyclePattern and ObstetricHistoryGTPAL are combos among mostly memo history fields;
        ' their editor rows 33 and 37 are two of the six 32 entries.
        Me.LMP = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblLMP = New DevExpress.XtraEditors.LabelControl()
        Me.CyclePattern = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblCyclePattern = New DevExpress.XtraEditors.LabelControl()
        Me.ContraceptionHistory = New DevExpress.XtraEditors.MemoEdit()
        Me.LblContraceptionHistory = New DevExpress.XtraEditors.LabelControl()
        Me.SexualHistoryRelevant = New DevExpress.XtraEditors.MemoEdit()
        Me.LblSexualHistoryRelevant = New DevExpress.XtraEditors.LabelControl()
        Me.ObstetricHistoryGTPAL = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblObstetricHistoryGTPAL = New DevExpress.XtraEditors.LabelControl()
        Me.PreviousPregnancyComplications = New DevExpress.XtraEditors.MemoEdit()
        Me.LblPreviousPregnancyComplications = New DevExpress.XtraEditors.LabelControl()
        ' MenopauseStatus is the last combo in the profile grid; every field created after it up
        ' to BehavioralHistory is a memo, so rows 43 to 49 alternate 22 and 66.
        Me.MenopauseStatus = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblMenopauseStatus = New DevExpress.XtraEditors.LabelControl()
        Me.BirthHistory = New DevExpress.XtraEditors.MemoEdit()
        Me.LblBirthHistory = New DevExpress.XtraEditors.LabelControl()
        Me.NeonatalHistory = New DevExpress.XtraEditors.MemoEdit()
        Me.LblNeonatalHistory = New DevExpress.XtraEditors.LabelControl()
        Me.FeedingHistory = New DevExpress.XtraEditors.MemoEdit()
        Me.LblFeedingHistory = New DevExpress.XtraEditors.LabelControl()
        Me.ImmunizationRecord = New DevExpress.XtraEditors.MemoEdit()
        Me.LblImmunizationRecord = New DevExpress.XtraEditors.LabelControl()
        Me.DevelopmentalHistory = New DevExpress.XtraEditors.MemoEdit()
        Me.LblDevelopmentalHistory = New DevExpress.XtraEditors.LabelControl()
        Me.SchoolHistory = New DevExpress.XtraEditors.MemoEdit()
        Me.LblSchoolHistory = New DevExpress.XtraEditors.LabelControl()
        Me.BehavioralHistory = New DevExpress.XtraEditors.MemoEdit()
        Me.LblBehavioralHistory = New DevExpress.XtraEditors.LabelControl()
        ' The SOAP grid holds 11 memo fields, numbered 42 to 52, in six row pairs on rows 0 to 11.
        ' Because no combo sits on it, its array is six plain 22/66 pairs.
        Me.SoapGrid = New System.Windows.Forms.TableLayoutPanel()
        Me.SoapSubjective = New DevExpress.XtraEditors.MemoEdit()
        Me.LblSoapSubjective = New DevExpress.XtraEditors.LabelControl()
        Me.SoapObjective = New DevExpress.XtraEditors.MemoEdit()
        Me.LblSoapObjective = New DevExpress.XtraEditors.LabelControl()
        Me.SoapAssessment = New DevExpress.XtraEditors.MemoEdit()
        Me.LblSoapAssessment = New DevExpress.XtraEditors.LabelControl()
        Me.SoapPlan = New DevExpress.XtraEditors.MemoEdit()
        Me.LblSoapPlan = New DevExpress.XtraEditors.LabelControl()
        Me.RelevantReviewOfSystems = New DevExpress.XtraEditors.MemoEdit()
        Me.LblRelevantReviewOfSystems = New DevExpress.XtraEditors.LabelControl()
        Me.VitalSignsSummary = New DevExpress.XtraEditors.MemoEdit()
        Me.LblVitalSignsSummary = New DevExpress.XtraEditors.LabelControl()
        Me.InvestigationsReviewed = New DevExpress.XtraEditors.MemoEdit()
        Me.LblInvestigationsReviewed = New DevExpress.XtraEditors.LabelControl()
        Me.DifferentialDiagnosis = New DevExpress.XtraEditors.MemoEdit()
        Me.LblDifferentialDiagnosis = New DevExpress.XtraEditors.LabelControl()
        Me.ProcedureNote = New DevExpress.XtraEditors.MemoEdit()
        Me.LblProcedureNote = New DevExpress.XtraEditors.LabelControl()
        Me.FollowUpPlan = New DevExpress.XtraEditors.MemoEdit()
        Me.LblFollowUpPlan = New DevExpress.XtraEditors.LabelControl()
        Me.ConsentNote = New DevExpress.XtraEditors.MemoEdit()
        Me.LblConsentNote = New DevExpress.XtraEditors.LabelControl()
        ' The eye grid holds 23 fields, numbered 53 to 75, on rows 0 to 25, and its array has 26
        ' values. Odd rows 9, 11, 13, 15 and 21 hold combos and get 32. Odd rows 1, 3, 5, 7, 17,
        ' 19, 23 and 25 hold memos and get 66.
        Me.EyeGrid = New System.Windows.Forms.TableLayoutPanel()
        ' The seven memos created here come first in the eye grid. The first six fill rows 0 to 5
        ' two per row; EyePlan, the seventh, takes rows 6/7 alone.
        Me.EyeVisualAcuity = New DevExpress.XtraEditors.MemoEdit()
        Me.LblEyeVisualAcuity = New DevExpress.XtraEditors.LabelControl()
        Me.EyeIop = New DevExpress.XtraEditors.MemoEdit()
        Me.LblEyeIop = New DevExpress.XtraEditors.LabelControl()
        Me.EyeRefraction = New DevExpress.XtraEditors.MemoEdit()
        Me.LblEyeRefraction = New DevExpress.XtraEditors.LabelControl()
        Me.EyeSlitLamp = New DevExpress.XtraEditors.MemoEdit()
        Me.LblEyeSlitLamp = New DevExpress.XtraEditors.LabelControl()
        Me.EyeFundus = New DevExpress.XtraEditors.MemoEdit()
        Me.LblEyeFundus = New DevExpress.XtraEditors.LabelControl()
        Me.EyeDiagnosis = New DevExpress.XtraEditors.MemoEdit()
        Me.LblEyeDiagnosis = New DevExpress.XtraEditors.LabelControl()
        Me.EyePlan = New DevExpress.XtraEditors.MemoEdit()
        Me.LblEyePlan = New DevExpress.XtraEditors.LabelControl()
        ' The acuity, IOP, refraction and cup-disc fields are created as OD/OS combo twins. Below,
        ' each OD control goes in column 0 and its OS twin in column 1 of the same rows, so the
        ' two sides line up.
        Me.VisualAcuityUncorrectedOD = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblVisualAcuityUncorrectedOD = New DevExpress.XtraEditors.LabelControl()
        Me.VisualAcuityUncorrectedOS = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblVisualAcuityUncorrectedOS = New DevExpress.XtraEditors.LabelControl()
        Me.VisualAcuityCorrectedOD = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblVisualAcuityCorrectedOD = New DevExpress.XtraEditors.LabelControl()
        Me.VisualAcuityCorrectedOS = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblVisualAcuityCorrectedOS = New DevExpress.XtraEditors.LabelControl()
        Me.IOP_OD = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblIOP_OD = New DevExpress.XtraEditors.LabelControl()
        Me.IOP_OS = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblIOP_OS = New DevExpress.XtraEditors.LabelControl()
        Me.RefractionOD = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblRefractionOD = New DevExpress.XtraEditors.LabelControl()
        Me.RefractionOS = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblRefractionOS = New DevExpress.XtraEditors.LabelControl()
        ' Pupils, ExtraOcularMovements and ConfrontationVisualFields are memos between the combo
        ' twins, which is why rows 17 and 19 of the eye array are 66 while rows 15 and 21 are 32.
        Me.Pupils = New DevExpress.XtraEditors.MemoEdit()
        Me.LblPupils = New DevExpress.XtraEditors.LabelControl()
        Me.ExtraOcularMovements = New DevExpress.XtraEditors.MemoEdit()
        Me.LblExtraOcularMovements = New DevExpress.XtraEditors.LabelControl()
        Me.ConfrontationVisualFields = New DevExpress.XtraEditors.MemoEdit()
        Me.LblConfrontationVisualFields = New DevExpress.XtraEditors.LabelControl()
        Me.CupDiscRatioOD = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblCupDiscRatioOD = New DevExpress.XtraEditors.LabelControl()
        Me.CupDiscRatioOS = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblCupDiscRatioOS = New DevExpress.XtraEditors.LabelControl()
        Me.Gonioscopy = New DevExpress.XtraEditors.MemoEdit()
        Me.LblGonioscopy = New DevExpress.XtraEditors.LabelControl()
        Me.OCTFindings = New DevExpress.XtraEditors.MemoEdit()
        Me.LblOCTFindings = New DevExpress.XtraEditors.LabelControl()
        Me.VisualFieldFindings = New DevExpress.XtraEditors.MemoEdit()
        Me.LblVisualFieldFindings = New DevExpress.XtraEditors.LabelControl()
        ' The orthopedic grid holds 22 fields, numbered 76 to 97, on rows 0 to 23, and its array
        ' has 24 values. Only odd rows 9, 13 and 15 hold combos and get 32; the other odd rows
        ' hold memos and get 66.
        Me.OrthopedicGrid = New System.Windows.Forms.TableLayoutPanel()
        Me.OrthoTraumaHistory = New DevExpress.XtraEditors.MemoEdit()
        Me.LblOrthoTraumaHistory = New DevExpress.XtraEditors.LabelControl()
        Me.OrthoPainSite = New DevExpress.XtraEditors.MemoEdit()
        Me.LblOrthoPainSite = New DevExpress.XtraEditors.LabelControl()
        Me.OrthoRom = New DevExpress.XtraEditors.MemoEdit()
        Me.LblOrthoRom = New DevExpress.XtraEditors.LabelControl()
        Me.OrthoNeurovascular = New DevExpress.XtraEditors.MemoEdit()
        Me.LblOrthoNeurovascular = New DevExpress.XtraEditors.LabelControl()
        Me.OrthoXrayFindings = New DevExpress.XtraEditors.MemoEdit()
        Me.LblOrthoXrayFindings = New DevExpress.XtraEditors.LabelControl()
        Me.OrthoDiagnosis = New DevExpress.XtraEditors.MemoEdit()
        Me.LblOrthoDiagnosis = New DevExpress.XtraEditors.LabelControl()
        Me.OrthoTreatment = New DevExpress.XtraEditors.MemoEdit()
        Me.LblOrthoTreatment = New DevExpress.XtraEditors.LabelControl()
        ' BodyRegion, Side and the severity combos below fill rows 9, 13 and 15, the three 32
        ' entries of the orthopedic array. MechanismOfInjury, between them, is a memo on row 11
        ' and so gets 66.
        Me.BodyRegion = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblBodyRegion = New DevExpress.XtraEditors.LabelControl()
        Me.Side = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblSide = New DevExpress.XtraEditors.LabelControl()
        Me.MechanismOfInjury = New DevExpress.XtraEditors.MemoEdit()
        Me.LblMechanismOfInjury = New DevExpress.XtraEditors.LabelControl()
        Me.PainSeverity = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblPainSeverity = New DevExpress.XtraEditors.LabelControl()
        Me.Swelling = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblSwelling = New DevExpress.XtraEditors.LabelControl()
        Me.Deformity = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblDeformity = New DevExpress.XtraEditors.LabelControl()
        Me.WeightBearingStatus = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblWeightBearingStatus = New DevExpress.XtraEditors.LabelControl()
        Me.GaitAssessment = New DevExpress.XtraEditors.MemoEdit()
        Me.LblGaitAssessment = New DevExpress.XtraEditors.LabelControl()
        Me.InspectionFindings = New DevExpress.XtraEditors.MemoEdit()
        Me.LblInspectionFindings = New DevExpress.XtraEditors.LabelControl()
        Me.PalpationFindings = New DevExpress.XtraEditors.MemoEdit()
        Me.LblPalpationFindings = New DevExpress.XtraEditors.LabelControl()
        ' The active and passive range-of-motion memos are separate from OrthoRom, which is
        ' created earlier and placed at rows 2/3.
        Me.ActiveRangeOfMotion = New DevExpress.XtraEditors.MemoEdit()
        Me.LblActiveRangeOfMotion = New DevExpress.XtraEditors.LabelControl()
        Me.PassiveRangeOfMotion = New DevExpress.XtraEditors.MemoEdit()
        Me.LblPassiveRangeOfMotion = New DevExpress.XtraEditors.LabelControl()
        Me.StrengthAssessment = New DevExpress.XtraEditors.MemoEdit()
        Me.LblStrengthAssessment = New DevExpress.XtraEditors.LabelControl()
        Me.SpecialTests = New DevExpress.XtraEditors.MemoEdit()
        Me.LblSpecialTests = New DevExpress.XtraEditors.LabelControl()
        Me.MRIFindings = New DevExpress.XtraEditors.MemoEdit()
        Me.LblMRIFindings = New DevExpress.XtraEditors.LabelControl()
        ' The gynecology/obstetrics grid holds 19 fields, numbered 98 to 116, on rows 0 to 19, and
        ' its array has 20 values. Six consecutive combo rows, 3 through 13, get 32; memo rows 1,
        ' 15, 17 and 19 get 66.
        Me.GynecologyObstetricsGrid = New System.Windows.Forms.TableLayoutPanel()
        Me.GynecologyNote = New DevExpress.XtraEditors.MemoEdit()
        Me.LblGynecologyNote = New DevExpress.XtraEditors.LabelControl()
        ' GyneVisitType through PresentationLie are twelve combos that fill rows 2 to 13 two per
        ' row. This is why the array carries six 22/32 pairs in a row.
        Me.GyneVisitType = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblGyneVisitType = New DevExpress.XtraEditors.LabelControl()
        Me.CycleLength = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblCycleLength = New DevExpress.XtraEditors.LabelControl()
        Me.CycleRegularity = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblCycleRegularity = New DevExpress.XtraEditors.LabelControl()
        Me.MenstrualFlowAmount = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblMenstrualFlowAmount = New DevExpress.XtraEditors.LabelControl()
        Me.Dysmenorrhea = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblDysmenorrhea = New DevExpress.XtraEditors.LabelControl()
        Me.ContraceptionMethod = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblContraceptionMethod = New DevExpress.XtraEditors.LabelControl()
        Me.PregnancyStatus = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblPregnancyStatus = New DevExpress.XtraEditors.LabelControl()
        Me.EDD = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblEDD = New DevExpress.XtraEditors.LabelControl()
        Me.GestationalAge = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblGestationalAge = New DevExpress.XtraEditors.LabelControl()
        Me.FundalHeight = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblFundalHeight = New DevExpress.XtraEditors.LabelControl()
        Me.FetalHeartRate = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblFetalHeartRate = New DevExpress.XtraEditors.LabelControl()
        Me.PresentationLie = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblPresentationLie = New DevExpress.XtraEditors.LabelControl()
        Me.PelvicExamExternal = New DevExpress.XtraEditors.MemoEdit()
        Me.LblPelvicExamExternal = New DevExpress.XtraEditors.LabelControl()
        Me.SpeculumExam = New DevExpress.XtraEditors.MemoEdit()
        Me.LblSpeculumExam = New DevExpress.XtraEditors.LabelControl()
        Me.BimanualExam = New DevExpress.XtraEditors.MemoEdit()
        Me.LblBimanualExam = New DevExpress.XtraEditors.LabelControl()
        Me.UltrasoundFindings = New DevExpress.XtraEditors.MemoEdit()
        Me.LblUltrasoundFindings = New DevExpress.XtraEditors.LabelControl()
        Me.GynecologyDiagnosis = New DevExpress.XtraEditors.MemoEdit()
        Me.LblGynecologyDiagnosis = New DevExpress.XtraEditors.LabelControl()
        Me.GynecologyPlan = New DevExpress.XtraEditors.MemoEdit()
        Me.LblGynecologyPlan = New DevExpress.XtraEditors.LabelControl()
        ' The ENT grid holds 27 fields, numbered 117 to 143, on rows 0 to 29, and its array has 30
        ' values. Odd rows 3, 5, 7, 9, 11, 15 and 17 hold combos and get 32. Row 13, for
        ' FacialPainOrPressure, and rows 19 to 29 hold memos and get 66.
        Me.EntGrid = New System.Windows.Forms.TableLayoutPanel()
        Me.EntNote = New DevExpress.XtraEditors.MemoEdit()
        Me.LblEntNote = New DevExpress.XtraEditors.LabelControl()
        ' Thirteen symptom and side combos are created from here. HearingLoss through Epistaxis
        ' and SoreThroat through NeckMass, twelve controls in all, each receive the same
        ' three-item list below; Laterality gets its own list.
        Me.Laterality = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblLaterality = New DevExpress.XtraEditors.LabelControl()
        Me.HearingLoss = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblHearingLoss = New DevExpress.XtraEditors.LabelControl()
        Me.Tinnitus = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblTinnitus = New DevExpress.XtraEditors.LabelControl()
        Me.Vertigo = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblVertigo = New DevExpress.XtraEditors.LabelControl()
        Me.Otalgia = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblOtalgia = New DevExpress.XtraEditors.LabelControl()
        Me.Otorrhea = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblOtorrhea = New DevExpress.XtraEditors.LabelControl()
        Me.NasalObstruction = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblNasalObstruction = New DevExpress.XtraEditors.LabelControl()
        Me.Rhinorrhea = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblRhinorrhea = New DevExpress.XtraEditors.LabelControl()
        Me.Epistaxis = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblEpistaxis = New DevExpress.XtraEditors.LabelControl()
        ' FacialPainOrPressure is a memo in the middle of the symptom combos, which is why row 13
        ' of the ENT array is 66 while its neighbours, rows 11 and 15, are 32.
        Me.FacialPainOrPressure = New DevExpress.XtraEditors.MemoEdit()
        Me.LblFacialPainOrPressure = New DevExpress.XtraEditors.LabelControl()
        Me.SoreThroat = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblSoreThroat = New DevExpress.XtraEditors.LabelControl()
        Me.Dysphagia = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblDysphagia = New DevExpress.XtraEditors.LabelControl()
        Me.Hoarseness = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblHoarseness = New DevExpress.XtraEditors.LabelControl()
        Me.NeckMass = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblNeckMass = New DevExpress.XtraEditors.LabelControl()
        ' From OtoscopyFindings on, every ENT control is a memo; the twelve memos fill rows 18 to
        ' 29 two per row, matching the six closing 22/66 pairs of the array.
        Me.OtoscopyFindings = New DevExpress.XtraEditors.MemoEdit()
        Me.LblOtoscopyFindings = New DevExpress.XtraEditors.LabelControl()
        Me.NasalExam = New DevExpress.XtraEditors.MemoEdit()
        Me.LblNasalExam = New DevExpress.XtraEditors.LabelControl()
        Me.OralCavityExam = New DevExpress.XtraEditors.MemoEdit()
        Me.LblOralCavityExam = New DevExpress.XtraEditors.LabelControl()
        Me.OropharynxExam = New DevExpress.XtraEditors.MemoEdit()
        Me.LblOropharynxExam = New DevExpress.XtraEditors.LabelControl()
        Me.NeckLymphNodes = New DevExpress.XtraEditors.MemoEdit()
        Me.LblNeckLymphNodes = New DevExpress.XtraEditors.LabelControl()
        Me.CranialNerveExam = New DevExpress.XtraEditors.MemoEdit()
        Me.LblCranialNerveExam = New DevExpress.XtraEditors.LabelControl()
        Me.AudiogramResults = New DevExpress.XtraEditors.MemoEdit()
        Me.LblAudiogramResults = New DevExpress.XtraEditors.LabelControl()
        Me.Tympanometry = New DevExpress.XtraEditors.MemoEdit()
        Me.LblTympanometry = New DevExpress.XtraEditors.LabelControl()
        Me.NasalEndoscopy = New DevExpress.XtraEditors.MemoEdit()
        Me.LblNasalEndoscopy = New DevExpress.XtraEditors.LabelControl()
        Me.Laryngoscopy = New DevExpress.XtraEditors.MemoEdit()
        Me.LblLaryngoscopy = New DevExpress.XtraEditors.LabelControl()
        Me.EntDiagnosis = New DevExpress.XtraEditors.MemoEdit()
        Me.LblEntDiagnosis = New DevExpress.XtraEditors.LabelControl()
        Me.EntPlan = New DevExpress.XtraEditors.MemoEdit()
        Me.LblEntPlan = New DevExpress.XtraEditors.LabelControl()
        ' The dental grid holds 21 fields, numbered 144 to 164, on rows 0 to 23, and its array has
        ' 24 values. Odd rows 7, 13 and 17 hold combos and get 32; the other odd rows hold memos
        ' and get 66.
        Me.DentalGrid = New System.Windows.Forms.TableLayoutPanel()
        Me.DentalNote = New DevExpress.XtraEditors.MemoEdit()
        Me.LblDentalNote = New DevExpress.XtraEditors.LabelControl()
        Me.DentalChiefComplaint = New DevExpress.XtraEditors.MemoEdit()
        Me.LblDentalChiefComplaint = New DevExpress.XtraEditors.LabelControl()
        Me.MedicalDentalHistoryReview = New DevExpress.XtraEditors.MemoEdit()
        Me.LblMedicalDentalHistoryReview = New DevExpress.XtraEditors.LabelControl()
        Me.DentalHistory = New DevExpress.XtraEditors.MemoEdit()
        Me.LblDentalHistory = New DevExpress.XtraEditors.LabelControl()
        Me.PainHistory = New DevExpress.XtraEditors.MemoEdit()
        Me.LblPainHistory = New DevExpress.XtraEditors.LabelControl()
        Me.OralHygieneHabits = New DevExpress.XtraEditors.MemoEdit()
        Me.LblOralHygieneHabits = New DevExpress.XtraEditors.LabelControl()
        ' TobaccoUse is the first dental combo and takes rows 6/7 alone. It is a separate control
        ' from SmokingStatus in the profile grid, and its item list differs.
        Me.TobaccoUse = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblTobaccoUse = New DevExpress.XtraEditors.LabelControl()
        Me.ExtraOralHeadNeckExam = New DevExpress.XtraEditors.MemoEdit()
        Me.LblExtraOralHeadNeckExam = New DevExpress.XtraEditors.LabelControl()
        Me.TMJAssessment = New DevExpress.XtraEditors.MemoEdit()
        Me.LblTMJAssessment = New DevExpress.XtraEditors.LabelControl()
        Me.OralMucosaAssessment = New DevExpress.XtraEditors.MemoEdit()
        Me.LblOralMucosaAssessment = New DevExpress.XtraEditors.LabelControl()
        Me.TeethFindingsSummary = New DevExpress.XtraEditors.MemoEdit()
        Me.LblTeethFindingsSummary = New DevExpress.XtraEditors.LabelControl()
        ' MissingTeeth and CariesRiskAssessment are combos paired on rows 12/13. RadiographsTaken,
        ' further down, is the only other dental combo.
        Me.MissingTeeth = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblMissingTeeth = New DevExpress.XtraEditors.LabelControl()
        Me.CariesRiskAssessment = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblCariesRiskAssessment = New DevExpress.XtraEditors.LabelControl()
        Me.PeriodontalAssessment = New DevExpress.XtraEditors.MemoEdit()
        Me.LblPeriodontalAssessment = New DevExpress.XtraEditors.LabelControl()
        Me.OcclusionAssessment = New DevExpress.XtraEditors.MemoEdit()
        Me.LblOcclusionAssessment = New DevExpress.XtraEditors.LabelControl()
        Me.RadiographsTaken = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblRadiographsTaken = New DevExpress.XtraEditors.LabelControl()
        Me.RadiographInterpretation = New DevExpress.XtraEditors.MemoEdit()
        Me.LblRadiographInterpretation = New DevExpress.XtraEditors.LabelControl()
        Me.DentalDiagnosis = New DevExpress.XtraEditors.MemoEdit()
        Me.LblDentalDiagnosis = New DevExpress.XtraEditors.LabelControl()
        Me.DentalTreatmentPlan = New DevExpress.XtraEditors.MemoEdit()
        Me.LblDentalTreatmentPlan = New DevExpress.XtraEditors.LabelControl()
        Me.PostTreatmentInstructions = New DevExpress.XtraEditors.MemoEdit()
        Me.LblPostTreatmentInstructions = New DevExpress.XtraEditors.LabelControl()
        Me.DentalPrescription = New DevExpress.XtraEditors.MemoEdit()
        Me.LblDentalPrescription = New DevExpress.XtraEditors.LabelControl()
        ' The pediatrics grid holds 17 fields, numbered 165 to 181, on rows 0 to 19, and its array
        ' has 20 values. The nine measurement combos fill odd rows 3 through 11, which get 32;
        ' memo rows 1, 13, 15, 17 and 19 get 66.
        Me.PediatricsGrid = New System.Windows.Forms.TableLayoutPanel()
        Me.PediatricsNote = New DevExpress.XtraEditors.MemoEdit()
        Me.LblPediatricsNote = New DevExpress.XtraEditors.LabelControl()
        ' Informant and the eight growth measurements are combos. None of them gets an AddRange in
        ' this method, so their item lists are not filled here.
        Me.Informant = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblInformant = New DevExpress.XtraEditors.LabelControl()
        Me.GrowthWeight = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblGrowthWeight = New DevExpress.XtraEditors.LabelControl()
        Me.GrowthWeightPercentile = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblGrowthWeightPercentile = New DevExpress.XtraEditors.LabelControl()
        Me.GrowthHeight = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblGrowthHeight = New DevExpress.XtraEditors.LabelControl()
        Me.GrowthHeightPercentile = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblGrowthHeightPercentile = New DevExpress.XtraEditors.LabelControl()
        Me.HeadCircumference = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblHeadCircumference = New DevExpress.XtraEditors.LabelControl()
        Me.HeadCircumferencePercentile = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblHeadCircumferencePercentile = New DevExpress.XtraEditors.LabelControl()
        Me.BMI = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblBMI = New DevExpress.XtraEditors.LabelControl()
        Me.BMIPercentile = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblBMIPercentile = New DevExpress.XtraEditors.LabelControl()
        Me.PediatricVitalSigns = New DevExpress.XtraEditors.MemoEdit()
        Me.LblPediatricVitalSigns = New DevExpress.XtraEditors.LabelControl()
        Me.PediatricChiefComplaint = New DevExpress.XtraEditors.MemoEdit()
        Me.LblPediatricChiefComplaint = New DevExpress.XtraEditors.LabelControl()
        Me.PediatricExamination = New DevExpress.XtraEditors.MemoEdit()
        Me.LblPediatricExamination = New DevExpress.XtraEditors.LabelControl()
        Me.DevelopmentalScreening = New DevExpress.XtraEditors.MemoEdit()
        Me.LblDevelopmentalScreening = New DevExpress.XtraEditors.LabelControl()
        Me.PediatricAssessment = New DevExpress.XtraEditors.MemoEdit()
        Me.LblPediatricAssessment = New DevExpress.XtraEditors.LabelControl()
        Me.PediatricPlan = New DevExpress.XtraEditors.MemoEdit()
        Me.LblPediatricPlan = New DevExpress.XtraEditors.LabelControl()
        Me.AnticipatoryGuidance = New DevExpress.XtraEditors.MemoEdit()
        Me.LblAnticipatoryGuidance = New DevExpress.XtraEditors.LabelControl()
        ' The dermatology grid holds 23 fields, numbered 182 to 204, on rows 0 to 27, and its
        ' array has 28 values. Combo rows 3, 7, 13, 15, 17 and 23 get 32; memo rows 1, 5, 9, 11,
        ' 19, 21, 25 and 27 get 66.
        Me.DermatologyGrid = New System.Windows.Forms.TableLayoutPanel()
        Me.SkinComplaint = New DevExpress.XtraEditors.MemoEdit()
        Me.LblSkinComplaint = New DevExpress.XtraEditors.LabelControl()
        Me.OnsetDuration = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblOnsetDuration = New DevExpress.XtraEditors.LabelControl()
        Me.InitialSite = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblInitialSite = New DevExpress.XtraEditors.LabelControl()
        Me.SpreadPattern = New DevExpress.XtraEditors.MemoEdit()
        Me.LblSpreadPattern = New DevExpress.XtraEditors.LabelControl()
        Me.Pruritus = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblPruritus = New DevExpress.XtraEditors.LabelControl()
        Me.Pain = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblPain = New DevExpress.XtraEditors.LabelControl()
        Me.DrugExposure = New DevExpress.XtraEditors.MemoEdit()
        Me.LblDrugExposure = New DevExpress.XtraEditors.LabelControl()
        Me.OccupationalExposure = New DevExpress.XtraEditors.MemoEdit()
        Me.LblOccupationalExposure = New DevExpress.XtraEditors.LabelControl()
        Me.SunExposure = New DevExpress.XtraEditors.MemoEdit()
        Me.LblSunExposure = New DevExpress.XtraEditors.LabelControl()
        Me.TravelHistory = New DevExpress.XtraEditors.MemoEdit()
        Me.LblTravelHistory = New DevExpress.XtraEditors.LabelControl()
        ' The six morphology combos created from here, PrimaryMorphology through Distribution,
        ' fill rows 12 to 17 two per row. They produce three consecutive 32 entries in the
        ' dermatology array.
        Me.PrimaryMorphology = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblPrimaryMorphology = New DevExpress.XtraEditors.LabelControl()
        Me.SecondaryChanges = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblSecondaryChanges = New DevExpress.XtraEditors.LabelControl()
        Me.Color = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblColor = New DevExpress.XtraEditors.LabelControl()
        Me.Shape = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblShape = New DevExpress.XtraEditors.LabelControl()
        Me.Arrangement = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblArrangement = New DevExpress.XtraEditors.LabelControl()
        Me.Distribution = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblDistribution = New DevExpress.XtraEditors.LabelControl()
        Me.ScalpFindings = New DevExpress.XtraEditors.MemoEdit()
        Me.LblScalpFindings = New DevExpress.XtraEditors.LabelControl()
        Me.NailFindings = New DevExpress.XtraEditors.MemoEdit()
        Me.LblNailFindings = New DevExpress.XtraEditors.LabelControl()
        Me.MucosalFindings = New DevExpress.XtraEditors.MemoEdit()
        Me.LblMucosalFindings = New DevExpress.XtraEditors.LabelControl()
        Me.BodySurfaceArea = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblBodySurfaceArea = New DevExpress.XtraEditors.LabelControl()
        Me.DermoscopyFindings = New DevExpress.XtraEditors.MemoEdit()
        Me.LblDermoscopyFindings = New DevExpress.XtraEditors.LabelControl()
        Me.DermatologyDiagnosis = New DevExpress.XtraEditors.MemoEdit()
        Me.LblDermatologyDiagnosis = New DevExpress.XtraEditors.LabelControl()
        Me.DermatologyPlan = New DevExpress.XtraEditors.MemoEdit()
        Me.LblDermatologyPlan = New DevExpress.XtraEditors.LabelControl()
        ' The general medicine grid holds four memo fields, numbered 205 to 208, on rows 0 to 3,
        ' so its array is just two 22/66 pairs.
        Me.GeneralMedicineGrid = New System.Windows.Forms.TableLayoutPanel()
        Me.GeneralMedicineSummary = New DevExpress.XtraEditors.MemoEdit()
        Me.LblGeneralMedicineSummary = New DevExpress.XtraEditors.LabelControl()
        Me.RiskFactors = New DevExpress.XtraEditors.MemoEdit()
        Me.LblRiskFactors = New DevExpress.XtraEditors.LabelControl()
        Me.ClinicalImpression = New DevExpress.XtraEditors.MemoEdit()
        Me.LblClinicalImpression = New DevExpress.XtraEditors.LabelControl()
        Me.GeneralMedicinePlan = New DevExpress.XtraEditors.MemoEdit()
        Me.LblGeneralMedicinePlan = New DevExpress.XtraEditors.LabelControl()
        ' The fourteen specialty user controls are constructed here but receive only a Name
        ' further down. Nothing in this method adds them to a container or sets any other property
        ' on them.
        Me.SpecialtyGeneralSurgery = New TelvaBex.UcSpecialtyGeneralSurgery()
        Me.SpecialtyUrology = New TelvaBex.UcSpecialtyUrology()
        Me.SpecialtyVascular = New TelvaBex.UcSpecialtyVascular()
        Me.SpecialtyNeurosurgery = New TelvaBex.UcSpecialtyNeurosurgery()
        Me.SpecialtyCardiorespiratory = New TelvaBex.UcSpecialtyCardiorespiratory()
        Me.SpecialtyOperations = New TelvaBex.UcSpecialtyOperations()
        Me.SpecialtyPathology = New TelvaBex.UcSpecialtyPathology()
        Me.SpecialtyRadiology = New TelvaBex.UcSpecialtyRadiology()
        Me.SpecialtyEmergency = New TelvaBex.UcSpecialtyEmergency()
        Me.SpecialtyIntensiveCare = New TelvaBex.UcSpecialtyIntensiveCare()
        Me.SpecialtyInpatient = New TelvaBex.UcSpecialtyInpatient()
        Me.SpecialtyPhysiotherapy = New TelvaBex.UcSpecialtyPhysiotherapy()
        Me.SpecialtyEndoscopy = New TelvaBex.UcSpecialtyEndoscopy()
        ' This is the last control constructed. Everything after it only configures and places
        ' objects built above.
        Me.SpecialtyHomeCare = New TelvaBex.UcSpecialtyHomeCare()
        '
        'GeneralPhysicalChecklist
        '
        Me.GeneralPhysicalChecklist.Name = "GeneralPhysicalChecklist"
        '
        'ClinicalProfileGrid
        '
        Me.ConfigureFieldGrid(Me.ClinicalProfileGrid, "ClinicalProfileGrid", New Single(){22.0!, 66.0!, 22.0!, 66.0!, 22.0!, 66.0!, 22.0!, 66.0!, 22.0!, 66.0!, 22.0!, 66.0!, 22.0!, 66.0!, 22.0!, 66.0!, 22.0!, 32.0!, 22.0!, 66.0!, 22.0!, 66.0!, 22.0!, 66.0!, 22.0!, 32.0!, 22.0!, 66.0!, 22.0!, 32.0!, 22.0!, 66.0!, 22.0!, 32.0!, 22.0!, 66.0!, 22.0!, 32.0!, 22.0!, 66.0!, 22.0!, 32.0!, 22.0!, 66.0!, 22.0!, 66.0!, 22.0!, 66.0!, 22.0!, 66.0!})
        '
        'LblPatientHistory
        '
        Me.ConfigureFieldLabel(Me.LblPatientHistory, "LblPatientHistory", "Patient History")
        '
        'PatientHistory
        '
        Me.ConfigureFieldMemo(Me.PatientHistory, "PatientHistory", 1)
        ' Captions sit on even rows and editors directly beneath them in the same column, so each
        ' field's rows r and r+1 match a 22 and then a 66 or 32 in the grid array. Here rows 0 and
        ' 1 take 22 and 66.
        Me.ClinicalProfileGrid.Controls.Add(Me.LblPatientHistory, 0, 0)
        ' TableLayoutPanel.Controls.Add takes the column before the row, so (0, 1) means column 0,
        ' row 1, under the caption just added.
        Me.ClinicalProfileGrid.Controls.Add(Me.PatientHistory, 0, 1)
        '
        'LblChronicDiseases
        '
        Me.ConfigureFieldLabel(Me.LblChronicDiseases, "LblChronicDiseases", "Chronic Diseases")
        '
        'ChronicDiseases
        '
        Me.ConfigureFieldMemo(Me.ChronicDiseases, "ChronicDiseases", 2)
        ' ChronicDiseases, field 2, takes column 1 of rows 0/1. A field goes in column 1 only when
        ' its column 0 partner uses the same two rows and is not spanned.
        Me.ClinicalProfileGrid.Controls.Add(Me.LblChronicDiseases, 1, 0)
        Me.ClinicalProfileGrid.Controls.Add(Me.ChronicDiseases, 1, 1)
        '
        'LblSurgicalHistory
        '
        Me.ConfigureFieldLabel(Me.LblSurgicalHistory, "LblSurgicalHistory", "Surgical History")
        '
        'SurgicalHistory
        '
        Me.ConfigureFieldMemo(Me.SurgicalHistory, "SurgicalHistory", 3)
        ' Each full pair of fields advances two rows. SurgicalHistory, field 3, starts at row 2
        ' because fields 1 and 2 filled both columns of rows 0 and 1.
        Me.ClinicalProfileGrid.Controls.Add(Me.LblSurgicalHistory, 0, 2)
        Me.ClinicalProfileGrid.Controls.Add(Me.SurgicalHistory, 0, 3)
        '
        'LblDrugHistory
        '
        Me.ConfigureFieldLabel(Me.LblDrugHistory, "LblDrugHistory", "Drug History")
        '
        'DrugHistory
        '
        Me.ConfigureFieldMemo(Me.DrugHistory, "DrugHistory", 4)
        ' DrugHistory, field 4, completes row pair 2/3; its number is one more than that of its
        ' column 0 neighbour.
        Me.ClinicalProfileGrid.Controls.Add(Me.LblDrugHistory, 1, 2)
        Me.ClinicalProfileGrid.Controls.Add(Me.DrugHistory, 1, 3)
        '
        'LblAllergyHistory
        '
        Me.ConfigureFieldLabel(Me.LblAllergyHistory, "LblAllergyHistory", "Allergy")
        '
        'AllergyHistory
        '
        Me.ConfigureFieldMemo(Me.AllergyHistory, "AllergyHistory", 5)
        ' The caption here is the short "Allergy" rather than the control's name. Captions are
        ' free text passed to ConfigureFieldLabel and need not match the Name string.
        Me.ClinicalProfileGrid.Controls.Add(Me.LblAllergyHistory, 0, 4)
        Me.ClinicalProfileGrid.Controls.Add(Me.AllergyHistory, 0, 5)
        '
        'LblFamilyHistoryMedical
        '
        Me.ConfigureFieldLabel(Me.LblFamilyHistoryMedical, "LblFamilyHistoryMedical", "Family History")
        '
        'FamilyHistoryMedical
        '
        Me.ConfigureFieldMemo(Me.FamilyHistoryMedical, "FamilyHistoryMedical", 6)
        ' FamilyHistoryMedical is captioned "Family History", the same caption that FamilyHistory
        ' shows at rows 22/23. They are separate controls with separate names and numbers, 6 and
        ' 22.
        Me.ClinicalProfileGrid.Controls.Add(Me.LblFamilyHistoryMedical, 1, 4)
        Me.ClinicalProfileGrid.Controls.Add(Me.FamilyHistoryMedical, 1, 5)
        '
        'LblSocialHistory
        '
        Me.ConfigureFieldLabel(Me.LblSocialHistory, "LblSocialHistory", "Social History")
        '
        'SocialHistory
        '
        Me.ConfigureFieldMemo(Me.SocialHistory, "SocialHistory", 7)
        ' SocialHistory, field 7, opens row pair 6/7 in column 0, and PreviousVisitsSummary, field
        ' 8, closes it.
        Me.ClinicalProfileGrid.Controls.Add(Me.LblSocialHistory, 0, 6)
        Me.ClinicalProfileGrid.Controls.Add(Me.SocialHistory, 0, 7)
        '
        'LblPreviousVisitsSummary
        '
        Me.ConfigureFieldLabel(Me.LblPreviousVisitsSummary, "LblPreviousVisitsSummary", "Previous Visits Summary")
        '
        'PreviousVisitsSummary
        '
        Me.ConfigureFieldMemo(Me.PreviousVisitsSummary, "PreviousVisitsSummary", 8)
        Me.ClinicalProfileGrid.Controls.Add(Me.LblPreviousVisitsSummary, 1, 6)
        Me.ClinicalProfileGrid.Controls.Add(Me.PreviousVisitsSummary, 1, 7)
        '
        'LblClinicalAlerts
        '
        Me.ConfigureFieldLabel(Me.LblClinicalAlerts, "LblClinicalAlerts", "Clinical Alerts")
        '
        'ClinicalAlerts
        '
        Me.ConfigureFieldMemo(Me.ClinicalAlerts, "ClinicalAlerts", 9)
        ' ClinicalAlerts, field 9, and MajorAllergies, field 10, share rows 8/9. MajorAllergies is
        ' a different control from AllergyHistory and OtherAllergies.
        Me.ClinicalProfileGrid.Controls.Add(Me.LblClinicalAlerts, 0, 8)
        Me.ClinicalProfileGrid.Controls.Add(Me.ClinicalAlerts, 0, 9)
        '
        'LblMajorAllergies
        '
        Me.ConfigureFieldLabel(Me.LblMajorAllergies, "LblMajorAllergies", "Major Allergies")
        '
        'MajorAllergies
        '
        Me.ConfigureFieldMemo(Me.MajorAllergies, "MajorAllergies", 10)
        Me.ClinicalProfileGrid.Controls.Add(Me.LblMajorAllergies, 1, 8)
        Me.ClinicalProfileGrid.Controls.Add(Me.MajorAllergies, 1, 9)
        '
        'LblChronicConditionsSummary
        '
        Me.ConfigureFieldLabel(Me.LblChronicConditionsSummary, "LblChronicConditionsSummary", "Chronic Conditions Summary")
        '
        'ChronicConditionsSummary
        '
        Me.ConfigureFieldMemo(Me.ChronicConditionsSummary, "ChronicConditionsSummary", 11)
        ' Up to field 13, a column 0 field numbered n sits at row n-1 (field 11 at row 10, field
        ' 13 at row 12). After the first span that rule stops holding, so positions must be read
        ' from these calls rather than computed.
        Me.ClinicalProfileGrid.Controls.Add(Me.LblChronicConditionsSummary, 0, 10)
        Me.ClinicalProfileGrid.Controls.Add(Me.ChronicConditionsSummary, 0, 11)
        '
        'LblCurrentMedicationsSummary
        '
        Me.ConfigureFieldLabel(Me.LblCurrentMedicationsSummary, "LblCurrentMedicationsSummary", "Current Medications Summary")
        '
        'CurrentMedicationsSummary
        '
        Me.ConfigureFieldMemo(Me.CurrentMedicationsSummary, "CurrentMedicationsSummary", 12)
        ' CurrentMedicationsSummary, field 12, is the column 1 partner on rows 10/11.
        Me.ClinicalProfileGrid.Controls.Add(Me.LblCurrentMedicationsSummary, 1, 10)
        Me.ClinicalProfileGrid.Controls.Add(Me.CurrentMedicationsSummary, 1, 11)
        '
        'LblSurgicalHistorySummary
        '
        Me.ConfigureFieldLabel(Me.LblSurgicalHistorySummary, "LblSurgicalHistorySummary", "Surgical History Summary")
        '
        'SurgicalHistorySummary
        '
        Me.ConfigureFieldMemo(Me.SurgicalHistorySummary, "SurgicalHistorySummary", 13)
        ' SurgicalHistorySummary, field 13, is separate from both SurgicalHistory at rows 2/3 and
        ' PastSurgicalHistory at rows 18/19.
        Me.ClinicalProfileGrid.Controls.Add(Me.LblSurgicalHistorySummary, 0, 12)
        Me.ClinicalProfileGrid.Controls.Add(Me.SurgicalHistorySummary, 0, 13)
        '
        'LblPregnancyStatusSummary
        '
        Me.ConfigureFieldLabel(Me.LblPregnancyStatusSummary, "LblPregnancyStatusSummary", "Pregnancy Status Summary")
        '
        'PregnancyStatusSummary
        '
        Me.ConfigureFieldMemo(Me.PregnancyStatusSummary, "PregnancyStatusSummary", 14)
        ' PregnancyStatusSummary, field 14, is a memo in this grid. The gynecology grid also has a
        ' PregnancyStatus combo; the two are separate controls.
        Me.ClinicalProfileGrid.Controls.Add(Me.LblPregnancyStatusSummary, 1, 12)
        Me.ClinicalProfileGrid.Controls.Add(Me.PregnancyStatusSummary, 1, 13)
        '
        'LblImportantFamilyHistory
        '
        Me.ConfigureFieldLabel(Me.LblImportantFamilyHistory, "LblImportantFamilyHistory", "Important Family History")
        '
        'ImportantFamilyHistory
        '
        Me.ConfigureFieldMemo(Me.ImportantFamilyHistory, "ImportantFamilyHistory", 15)
        ' ImportantFamilyHistory, field 15, takes column 0 of rows 14/15 and has no column 1
        ' partner.
        Me.ClinicalProfileGrid.Controls.Add(Me.LblImportantFamilyHistory, 0, 14)
        Me.ClinicalProfileGrid.Controls.Add(Me.ImportantFamilyHistory, 0, 15)
        ' SetColumnSpan 2 stretches the caption over columns 0 and 1. Nothing else is placed in
        ' column 1 of rows 14 and 15, which is why SmokingStatus opens a fresh row pair at 16.
        Me.ClinicalProfileGrid.SetColumnSpan(Me.LblImportantFamilyHistory, 2)
        ' The memo is spanned the same way as its caption; otherwise a caption across both columns
        ' would sit over an editor that covers only column 0.
        Me.ClinicalProfileGrid.SetColumnSpan(Me.ImportantFamilyHistory, 2)
        '
        'LblSmokingStatus
        '
        Me.ConfigureFieldLabel(Me.LblSmokingStatus, "LblSmokingStatus", "Smoking Status")
        '
        'SmokingStatus
        '
        Me.ConfigureFieldCombo(Me.SmokingStatus, "SmokingStatus", 16)
        ' The list has five items, and the first is an empty string, so the drop-down offers a
        ' blank entry ahead of the four statuses. Every AddRange in this method begins with that
        ' empty entry.
        Me.SmokingStatus.Properties.Items.AddRange(New Object() {"", "Never smoker", "Former smoker", "Current smoker", "Unknown"})
        ' SmokingStatus is field 16. As a combo, its editor row 17 is the first 32 in the profile
        ' grid array.
        Me.ClinicalProfileGrid.Controls.Add(Me.LblSmokingStatus, 0, 16)
        Me.ClinicalProfileGrid.Controls.Add(Me.SmokingStatus, 0, 17)
        '
        'LblLastVerifiedDate
        '
        Me.ConfigureFieldLabel(Me.LblLastVerifiedDate, "LblLastVerifiedDate", "Last Verified Date")
        '
        'LastVerifiedDate
        '
        Me.ConfigureFieldCombo(Me.LastVerifiedDate, "LastVerifiedDate", 17)
        ' LastVerifiedDate gets no AddRange in this method, unlike SmokingStatus beside it; it
        ' shares rows 16/17 as field 17.
        Me.ClinicalProfileGrid.Controls.Add(Me.LblLastVerifiedDate, 1, 16)
        Me.ClinicalProfileGrid.Controls.Add(Me.LastVerifiedDate, 1, 17)
        '
        'LblPastSurgicalHistory
        '
        Me.ConfigureFieldLabel(Me.LblPastSurgicalHistory, "LblPastSurgicalHistory", "Past Surgical History")
        '
        'PastSurgicalHistory
        '
        Me.ConfigureFieldMemo(Me.PastSurgicalHistory, "PastSurgicalHistory", 18)
        ' PastSurgicalHistory, field 18, is a memo on rows 18/19, so the array returns to 66 at
        ' index 19.
        Me.ClinicalProfileGrid.Controls.Add(Me.LblPastSurgicalHistory, 0, 18)
        Me.ClinicalProfileGrid.Controls.Add(Me.PastSurgicalHistory, 0, 19)
        '
        'LblHospitalizationHistory
        '
        Me.ConfigureFieldLabel(Me.LblHospitalizationHistory, "LblHospitalizationHistory", "Hospitalization History")
        '
        'HospitalizationHistory
        '
        Me.ConfigureFieldMemo(Me.HospitalizationHistory, "HospitalizationHistory", 19)
        ' HospitalizationHistory, field 19, pairs with PastSurgicalHistory in column 1.
        Me.ClinicalProfileGrid.Controls.Add(Me.LblHospitalizationHistory, 1, 18)
        Me.ClinicalProfileGrid.Controls.Add(Me.HospitalizationHistory, 1, 19)
        '
        'LblOtherAllergies
        '
        Me.ConfigureFieldLabel(Me.LblOtherAllergies, "LblOtherAllergies", "Other Allergies")
        '
        'OtherAllergies
        '
        Me.ConfigureFieldMemo(Me.OtherAllergies, "OtherAllergies", 20)
        ' OtherAllergies, field 20, and ImmunizationStatus, field 21, share rows 20/21.
        Me.ClinicalProfileGrid.Controls.Add(Me.LblOtherAllergies, 0, 20)
        Me.ClinicalProfileGrid.Controls.Add(Me.OtherAllergies, 0, 21)
        '
        'LblImmunizationStatus
        '
        Me.ConfigureFieldLabel(Me.LblImmunizationStatus, "LblImmunizationStatus", "Immunization Status")
        '
        'ImmunizationStatus
        '
        Me.ConfigureFieldMemo(Me.ImmunizationStatus, "ImmunizationStatus", 21)
        ' ImmunizationStatus is separate from ImmunizationRecord at rows 44/45, which carries
        ' number 38.
        Me.ClinicalProfileGrid.Controls.Add(Me.LblImmunizationStatus, 1, 20)
        Me.ClinicalProfileGrid.Controls.Add(Me.ImmunizationStatus, 1, 21)
        '
        'LblFamilyHistory
        '
        Me.ConfigureFieldLabel(Me.LblFamilyHistory, "LblFamilyHistory", "Family History")
        '
        'FamilyHistory
        '
        Me.ConfigureFieldMemo(Me.FamilyHistory, "FamilyHistory", 22)
        ' FamilyHistory, field 22, opens a run of four full-width fields. Rows 22 to 29 each hold
        ' one field across both columns.
        Me.ClinicalProfileGrid.Controls.Add(Me.LblFamilyHistory, 0, 22)
        Me.ClinicalProfileGrid.Controls.Add(Me.FamilyHistory, 0, 23)
        ' With the caption spanned, column 1 of rows 22/23 stays empty, and Occupation must start
        ' at row 24.
        Me.ClinicalProfileGrid.SetColumnSpan(Me.LblFamilyHistory, 2)
        Me.ClinicalProfileGrid.SetColumnSpan(Me.FamilyHistory, 2)
        '
        'LblOccupation
        '
        Me.ConfigureFieldLabel(Me.LblOccupation, "LblOccupation", "Occupation")
        '
        'Occupation
        '
        Me.ConfigureFieldCombo(Me.Occupation, "Occupation", 23)
        ' Occupation, field 23, is a combo with no AddRange here. Its editor row 25 gets 32 in the
        ' array.
        Me.ClinicalProfileGrid.Controls.Add(Me.LblOccupation, 0, 24)
        Me.ClinicalProfileGrid.Controls.Add(Me.Occupation, 0, 25)
        ' The second full-width field in the run; it is spanned like its neighbours above and
        ' below.
        Me.ClinicalProfileGrid.SetColumnSpan(Me.LblOccupation, 2)
        Me.ClinicalProfileGrid.SetColumnSpan(Me.Occupation, 2)
        '
        'LblSmokingHistory
        '
        Me.ConfigureFieldLabel(Me.LblSmokingHistory, "LblSmokingHistory", "Smoking History")
        '
        'SmokingHistory
        '
        Me.ConfigureFieldMemo(Me.SmokingHistory, "SmokingHistory", 24)
        ' SmokingHistory, field 24, is a memo, so row 27 gets 66. It is separate from the
        ' SmokingStatus combo on rows 16/17.
        Me.ClinicalProfileGrid.Controls.Add(Me.LblSmokingHistory, 0, 26)
        Me.ClinicalProfileGrid.Controls.Add(Me.SmokingHistory, 0, 27)
        Me.ClinicalProfileGrid.SetColumnSpan(Me.LblSmokingHistory, 2)
        Me.ClinicalProfileGrid.SetColumnSpan(Me.SmokingHistory, 2)
        '
        'LblAlcoholHistory
        '
        Me.ConfigureFieldLabel(Me.LblAlcoholHistory, "LblAlcoholHistory", "Alcohol History")
        '
        'AlcoholHistory
        '
        Me.ConfigureFieldCombo(Me.AlcoholHistory, "AlcoholHistory", 25)
        ' The five entries begin with the blank, so index 0 of this list is the empty string and
        ' "Unknown" is index 4.
        Me.AlcoholHistory.Properties.Items.AddRange(New Object() {"", "None", "Occasional", "Regular", "Unknown"})
        ' AlcoholHistory, field 25, on rows 28/29; the array gets 32 at index 29.
        Me.ClinicalProfileGrid.Controls.Add(Me.LblAlcoholHistory, 0, 28)
        Me.ClinicalProfileGrid.Controls.Add(Me.AlcoholHistory, 0, 29)
        ' This closes the run of four spanned fields; row 30 brings back two-up placement.
        Me.ClinicalProfileGrid.SetColumnSpan(Me.LblAlcoholHistory, 2)
        Me.ClinicalProfileGrid.SetColumnSpan(Me.AlcoholHistory, 2)
        '
        'LblSubstanceUseHistory
        '
        Me.ConfigureFieldLabel(Me.LblSubstanceUseHistory, "LblSubstanceUseHistory", "Substance Use History")
        '
        'SubstanceUseHistory
        '
        Me.ConfigureFieldMemo(Me.SubstanceUseHistory, "SubstanceUseHistory", 26)
        ' SubstanceUseHistory, field 26, is not spanned, which leaves column 1 of rows 30/31 free
        ' for MenstrualHistorySummary.
        Me.ClinicalProfileGrid.Controls.Add(Me.LblSubstanceUseHistory, 0, 30)
        Me.ClinicalProfileGrid.Controls.Add(Me.SubstanceUseHistory, 0, 31)
        '
        'LblMenstrualHistorySummary
        '
        Me.ConfigureFieldLabel(Me.LblMenstrualHistorySummary, "LblMenstrualHistorySummary", "Menstrual History Summary")
        '
        'MenstrualHistorySummary
        '
        Me.ConfigureFieldMemo(Me.MenstrualHistorySummary, "MenstrualHistorySummary", 27)
        ' MenstrualHistorySummary, field 27, completes rows 30/31.
        Me.ClinicalProfileGrid.Controls.Add(Me.LblMenstrualHistorySummary, 1, 30)
        Me.ClinicalProfileGrid.Controls.Add(Me.MenstrualHistorySummary, 1, 31)
        '
        'LblLMP
        '
        Me.ConfigureFieldLabel(Me.LblLMP, "LblLMP", "LMP")
        '
        'LMP
        '
        Me.ConfigureFieldCombo(Me.LMP, "LMP", 28)
        ' LMP, field 28, is a combo on rows 32/33. With CyclePattern also a combo in column 1, row
        ' 33 gets 32.
        Me.ClinicalProfileGrid.Controls.Add(Me.LblLMP, 0, 32)
        Me.ClinicalProfileGrid.Controls.Add(Me.LMP, 0, 33)
        '
        'LblCyclePattern
        '
        Me.ConfigureFieldLabel(Me.LblCyclePattern, "LblCyclePattern", "Cycle Pattern")
        '
        'CyclePattern
        '
        Me.ConfigureFieldCombo(Me.CyclePattern, "CyclePattern", 29)
        ' CyclePattern, field 29, receives no AddRange in this method.
        Me.ClinicalProfileGrid.Controls.Add(Me.LblCyclePattern, 1, 32)
        Me.ClinicalProfileGrid.Controls.Add(Me.CyclePattern, 1, 33)
        '
        'LblContraceptionHistory
        '
        Me.ConfigureFieldLabel(Me.LblContraceptionHistory, "LblContraceptionHistory", "Contraception History")
        '
        'ContraceptionHistory
        '
        Me.ConfigureFieldMemo(Me.ContraceptionHistory, "ContraceptionHistory", 30)
        ' ContraceptionHistory, field 30, is a memo on rows 34/35. The gynecology grid's
        ' ContraceptionMethod combo is a separate control.
        Me.ClinicalProfileGrid.Controls.Add(Me.LblContraceptionHistory, 0, 34)
        Me.ClinicalProfileGrid.Controls.Add(Me.ContraceptionHistory, 0, 35)
        '
        'LblSexualHistoryRelevant
        '
        Me.ConfigureFieldLabel(Me.LblSexualHistoryRelevant, "LblSexualHistoryRelevant", "Sexual History Relevant")
        '
        'SexualHistoryRelevant
        '
        Me.ConfigureFieldMemo(Me.SexualHistoryRelevant, "SexualHistoryRelevant", 31)
        ' SexualHistoryRelevant, field 31, pairs with ContraceptionHistory.
        Me.ClinicalProfileGrid.Controls.Add(Me.LblSexualHistoryRelevant, 1, 34)
        Me.ClinicalProfileGrid.Controls.Add(Me.SexualHistoryRelevant, 1, 35)
        '
        'LblObstetricHistoryGTPAL
        '
        Me.ConfigureFieldLabel(Me.LblObstetricHistoryGTPAL, "LblObstetricHistoryGTPAL", "Obstetric History GTPAL")
        '
        'ObstetricHistoryGTPAL
        '
        Me.ConfigureFieldCombo(Me.ObstetricHistoryGTPAL, "ObstetricHistoryGTPAL", 32)
        ' ObstetricHistoryGTPAL, field 32, is a combo with no AddRange here; it occupies rows
        ' 36/37 alone, and the array gets 32 at index 37.
        Me.ClinicalProfileGrid.Controls.Add(Me.LblObstetricHistoryGTPAL, 0, 36)
        Me.ClinicalProfileGrid.Controls.Add(Me.ObstetricHistoryGTPAL, 0, 37)
        ' Spanned, so the next field starts at row 38 in column 0.
        Me.ClinicalProfileGrid.SetColumnSpan(Me.LblObstetricHistoryGTPAL, 2)
        Me.ClinicalProfileGrid.SetColumnSpan(Me.ObstetricHistoryGTPAL, 2)
        '
        'LblPreviousPregnancyComplications
        '
        Me.ConfigureFieldLabel(Me.LblPreviousPregnancyComplications, "LblPreviousPregnancyComplications", "Previous Pregnancy Complications")
        '
        'PreviousPregnancyComplications
        '
        Me.ConfigureFieldMemo(Me.PreviousPregnancyComplications, "PreviousPregnancyComplications", 33)
        ' PreviousPregnancyComplications, field 33, is a full-width memo on rows 38/39, giving 66
        ' at index 39.
        Me.ClinicalProfileGrid.Controls.Add(Me.LblPreviousPregnancyComplications, 0, 38)
        Me.ClinicalProfileGrid.Controls.Add(Me.PreviousPregnancyComplications, 0, 39)
        ' The span pair keeps the caption and the memo the same width.
        Me.ClinicalProfileGrid.SetColumnSpan(Me.LblPreviousPregnancyComplications, 2)
        Me.ClinicalProfileGrid.SetColumnSpan(Me.PreviousPregnancyComplications, 2)
        '
        'LblMenopauseStatus
        '
        Me.ConfigureFieldLabel(Me.LblMenopauseStatus, "LblMenopauseStatus", "Menopause Status")
        '
        'MenopauseStatus
        '
        Me.ConfigureFieldCombo(Me.MenopauseStatus, "MenopauseStatus", 34)
        ' Five entries again, starting with the blank, so the four statuses sit at indexes 1 to 4.
        Me.MenopauseStatus.Properties.Items.AddRange(New Object() {"", "Premenopausal", "Perimenopausal", "Postmenopausal", "Unknown"})
        ' MenopauseStatus, field 34, on rows 40/41, is the sixth and last 32 row of the profile
        ' grid.
        Me.ClinicalProfileGrid.Controls.Add(Me.LblMenopauseStatus, 0, 40)
        Me.ClinicalProfileGrid.Controls.Add(Me.MenopauseStatus, 0, 41)
        ' The last spanned combo in this grid; rows from 42 on return to memo pairs.
        Me.ClinicalProfileGrid.SetColumnSpan(Me.LblMenopauseStatus, 2)
        Me.ClinicalProfileGrid.SetColumnSpan(Me.MenopauseStatus, 2)
        '
        'LblBirthHistory
        '
        Me.ConfigureFieldLabel(Me.LblBirthHistory, "LblBirthHistory", "Birth History")
        '
        'BirthHistory
        '
        Me.ConfigureFieldMemo(Me.BirthHistory, "BirthHistory", 35)
        ' BirthHistory, field 35, opens rows 42/43; the remaining eight fields are all paired
        ' memos or a final spanned one.
        Me.ClinicalProfileGrid.Controls.Add(Me.LblBirthHistory, 0, 42)
        Me.ClinicalProfileGrid.Controls.Add(Me.BirthHistory, 0, 43)
        '
        'LblNeonatalHistory
        '
        Me.ConfigureFieldLabel(Me.LblNeonatalHistory, "LblNeonatalHistory", "Neonatal History")
        '
        'NeonatalHistory
        '
        Me.ConfigureFieldMemo(Me.NeonatalHistory, "NeonatalHistory", 36)
        ' NeonatalHistory, field 36, shares rows 42/43.
        Me.ClinicalProfileGrid.Controls.Add(Me.LblNeonatalHistory, 1, 42)
        Me.ClinicalProfileGrid.Controls.Add(Me.NeonatalHistory, 1, 43)
        '
        'LblFeedingHistory
        '
        Me.ConfigureFieldLabel(Me.LblFeedingHistory, "LblFeedingHistory", "Feeding History")
        '
        'FeedingHistory
        '
        Me.ConfigureFieldMemo(Me.FeedingHistory, "FeedingHistory", 37)
        ' FeedingHistory, field 37, opens rows 44/45.
        Me.ClinicalProfileGrid.Controls.Add(Me.LblFeedingHistory, 0, 44)
        Me.ClinicalProfileGrid.Controls.Add(Me.FeedingHistory, 0, 45)
        '
        'LblImmunizationRecord
        '
        Me.ConfigureFieldLabel(Me.LblImmunizationRecord, "LblImmunizationRecord", "Immunization Record")
        '
        'ImmunizationRecord
        '
        Me.ConfigureFieldMemo(Me.ImmunizationRecord, "ImmunizationRecord", 38)
        ' ImmunizationRecord, field 38, is the column 1 partner on rows 44/45.
        Me.ClinicalProfileGrid.Controls.Add(Me.LblImmunizationRecord, 1, 44)
        Me.ClinicalProfileGrid.Controls.Add(Me.ImmunizationRecord, 1, 45)
        '
        'LblDevelopmentalHistory
        '
        Me.ConfigureFieldLabel(Me.LblDevelopmentalHistory, "LblDevelopmentalHistory", "Developmental History")
        '
        'DevelopmentalHistory
        '
        Me.ConfigureFieldMemo(Me.DevelopmentalHistory, "DevelopmentalHistory", 39)
        ' DevelopmentalHistory, field 39, opens rows 46/47. DevelopmentalScreening in the
        ' pediatrics grid is a separate control.
        Me.ClinicalProfileGrid.Controls.Add(Me.LblDevelopmentalHistory, 0, 46)
        Me.ClinicalProfileGrid.Controls.Add(Me.DevelopmentalHistory, 0, 47)
        '
        'LblSchoolHistory
        '
        Me.ConfigureFieldLabel(Me.LblSchoolHistory, "LblSchoolHistory", "School History")
        '
        'SchoolHistory
        '
        Me.ConfigureFieldMemo(Me.SchoolHistory, "SchoolHistory", 40)
        ' SchoolHistory, field 40, completes rows 46/47.
        Me.ClinicalProfileGrid.Controls.Add(Me.LblSchoolHistory, 1, 46)
        Me.ClinicalProfileGrid.Controls.Add(Me.SchoolHistory, 1, 47)
        '
        'LblBehavioralHistory
        '
        Me.ConfigureFieldLabel(Me.LblBehavioralHistory, "LblBehavioralHistory", "Behavioral History")
        '
        'BehavioralHistory
        '
        Me.ConfigureFieldMemo(Me.BehavioralHistory, "BehavioralHistory", 41)
        ' BehavioralHistory, field 41, takes rows 48/49, the last two entries of the 50-value
        ' array.
        Me.ClinicalProfileGrid.Controls.Add(Me.LblBehavioralHistory, 0, 48)
        Me.ClinicalProfileGrid.Controls.Add(Me.BehavioralHistory, 0, 49)
        ' With no partner for field 41, the span fills both columns of the final row pair.
        Me.ClinicalProfileGrid.SetColumnSpan(Me.LblBehavioralHistory, 2)
        Me.ClinicalProfileGrid.SetColumnSpan(Me.BehavioralHistory, 2)
        '
        'GeneralHistoryChecklist
        '
        Me.GeneralHistoryChecklist.Name = "GeneralHistoryChecklist"
        '
        'SoapGrid
        '
        Me.ConfigureFieldGrid(Me.SoapGrid, "SoapGrid", New Single(){22.0!, 66.0!, 22.0!, 66.0!, 22.0!, 66.0!, 22.0!, 66.0!, 22.0!, 66.0!, 22.0!, 66.0!})
        '
        'LblSoapSubjective
        '
        Me.ConfigureFieldLabel(Me.LblSoapSubjective, "LblSoapSubjective", "Subjective")
        '
        'SoapSubjective
        '
        Me.ConfigureFieldMemo(Me.SoapSubjective, "SoapSubjective", 42)
        ' The SOAP grid restarts its rows at 0, while the number continues at 42 after the profile
        ' grid's 41. Rows belong to each grid; the numbering is shared across grids.
        Me.SoapGrid.Controls.Add(Me.LblSoapSubjective, 0, 0)
        Me.SoapGrid.Controls.Add(Me.SoapSubjective, 0, 1)
        '
        'LblSoapObjective
        '
        Me.ConfigureFieldLabel(Me.LblSoapObjective, "LblSoapObjective", "Objective")
        '
        'SoapObjective
        '
        Me.ConfigureFieldMemo(Me.SoapObjective, "SoapObjective", 43)
        ' Objective, field 43, sits in column 1 beside Subjective.
        Me.SoapGrid.Controls.Add(Me.LblSoapObjective, 1, 0)
        Me.SoapGrid.Controls.Add(Me.SoapObjective, 1, 1)
        '
        'LblSoapAssessment
        '
        Me.ConfigureFieldLabel(Me.LblSoapAssessment, "LblSoapAssessment", "SOAP Assessment")
        '
        'SoapAssessment
        '
        Me.ConfigureFieldMemo(Me.SoapAssessment, "SoapAssessment", 44)
        ' This caption reads "SOAP Assessment", while its neighbours carry single-word captions.
        ' Assessment is field 44 on rows 2/3.
        Me.SoapGrid.Controls.Add(Me.LblSoapAssessment, 0, 2)
        Me.SoapGrid.Controls.Add(Me.SoapAssessment, 0, 3)
        '
        'LblSoapPlan
        '
        Me.ConfigureFieldLabel(Me.LblSoapPlan, "LblSoapPlan", "Plan")
        '
        'SoapPlan
        '
        Me.ConfigureFieldMemo(Me.SoapPlan, "SoapPlan", 45)
        ' The caption is plain "Plan"; EyePlan in the eye grid shows the same caption.
        Me.SoapGrid.Controls.Add(Me.LblSoapPlan, 1, 2)
        Me.SoapGrid.Controls.Add(Me.SoapPlan, 1, 3)
        '
        'LblRelevantReviewOfSystems
        '
        Me.ConfigureFieldLabel(Me.LblRelevantReviewOfSystems, "LblRelevantReviewOfSystems", "Relevant Review Of Systems")
        '
        'RelevantReviewOfSystems
        '
        Me.ConfigureFieldMemo(Me.RelevantReviewOfSystems, "RelevantReviewOfSystems", 46)
        ' RelevantReviewOfSystems, field 46, opens rows 4/5.
        Me.SoapGrid.Controls.Add(Me.LblRelevantReviewOfSystems, 0, 4)
        Me.SoapGrid.Controls.Add(Me.RelevantReviewOfSystems, 0, 5)
        '
        'LblVitalSignsSummary
        '
        Me.ConfigureFieldLabel(Me.LblVitalSignsSummary, "LblVitalSignsSummary", "Vital Signs Summary")
        '
        'VitalSignsSummary
        '
        Me.ConfigureFieldMemo(Me.VitalSignsSummary, "VitalSignsSummary", 47)
        ' VitalSignsSummary, field 47, is a memo; the pediatrics grid has its own
        ' PediatricVitalSigns memo.
        Me.SoapGrid.Controls.Add(Me.LblVitalSignsSummary, 1, 4)
        Me.SoapGrid.Controls.Add(Me.VitalSignsSummary, 1, 5)
        '
        'LblInvestigationsReviewed
        '
        Me.ConfigureFieldLabel(Me.LblInvestigationsReviewed, "LblInvestigationsReviewed", "Investigations Reviewed")
        '
        'InvestigationsReviewed
        '
        Me.ConfigureFieldMemo(Me.InvestigationsReviewed, "InvestigationsReviewed", 48)
        ' InvestigationsReviewed, field 48, opens rows 6/7.
        Me.SoapGrid.Controls.Add(Me.LblInvestigationsReviewed, 0, 6)
        Me.SoapGrid.Controls.Add(Me.InvestigationsReviewed, 0, 7)
        '
        'LblDifferentialDiagnosis
        '
        Me.ConfigureFieldLabel(Me.LblDifferentialDiagnosis, "LblDifferentialDiagnosis", "Differential Diagnosis")
        '
        'DifferentialDiagnosis
        '
        Me.ConfigureFieldMemo(Me.DifferentialDiagnosis, "DifferentialDiagnosis", 49)
        ' DifferentialDiagnosis, field 49, completes rows 6/7.
        Me.SoapGrid.Controls.Add(Me.LblDifferentialDiagnosis, 1, 6)
        Me.SoapGrid.Controls.Add(Me.DifferentialDiagnosis, 1, 7)
        '
        'LblProcedureNote
        '
        Me.ConfigureFieldLabel(Me.LblProcedureNote, "LblProcedureNote", "Procedure Note")
        '
        'ProcedureNote
        '
        Me.ConfigureFieldMemo(Me.ProcedureNote, "ProcedureNote", 50)
        ' ProcedureNote, field 50, opens rows 8/9.
        Me.SoapGrid.Controls.Add(Me.LblProcedureNote, 0, 8)
        Me.SoapGrid.Controls.Add(Me.ProcedureNote, 0, 9)
        '
        'LblFollowUpPlan
        '
        Me.ConfigureFieldLabel(Me.LblFollowUpPlan, "LblFollowUpPlan", "Follow Up Plan")
        '
        'FollowUpPlan
        '
        Me.ConfigureFieldMemo(Me.FollowUpPlan, "FollowUpPlan", 51)
        ' FollowUpPlan, field 51, completes rows 8/9.
        Me.SoapGrid.Controls.Add(Me.LblFollowUpPlan, 1, 8)
        Me.SoapGrid.Controls.Add(Me.FollowUpPlan, 1, 9)
        '
        'LblConsentNote
        '
        Me.ConfigureFieldLabel(Me.LblConsentNote, "LblConsentNote", "Consent Note")
        '
        'ConsentNote
        '
        Me.ConfigureFieldMemo(Me.ConsentNote, "ConsentNote", 52)
        ' ConsentNote, field 52, is the eleventh SOAP field; with an odd count it is left alone on
        ' rows 10/11.
        Me.SoapGrid.Controls.Add(Me.LblConsentNote, 0, 10)
        Me.SoapGrid.Controls.Add(Me.ConsentNote, 0, 11)
        ' The span puts the lone final note across both columns, ending the SOAP grid at row 11,
        ' its twelfth array value.
        Me.SoapGrid.SetColumnSpan(Me.LblConsentNote, 2)
        Me.SoapGrid.SetColumnSpan(Me.ConsentNote, 2)
        '
        'EyeGrid
        '
        Me.ConfigureFieldGrid(Me.EyeGrid, "EyeGrid", New Single(){22.0!, 66.0!, 22.0!, 66.0!, 22.0!, 66.0!, 22.0!, 66.0!, 22.0!, 32.0!, 22.0!, 32.0!, 22.0!, 32.0!, 22.0!, 32.0!, 22.0!, 66.0!, 22.0!, 66.0!, 22.0!, 32.0!, 22.0!, 66.0!, 22.0!, 66.0!})
        '
        'LblEyeVisualAcuity
        '
        Me.ConfigureFieldLabel(Me.LblEyeVisualAcuity, "LblEyeVisualAcuity", "Visual Acuity")
        '
        'EyeVisualAcuity
        '
        Me.ConfigureFieldMemo(Me.EyeVisualAcuity, "EyeVisualAcuity", 53)
        ' EyeVisualAcuity, field 53, is a free-text memo. The four acuity combos at rows 8 to 11
        ' are separate controls.
        Me.EyeGrid.Controls.Add(Me.LblEyeVisualAcuity, 0, 0)
        Me.EyeGrid.Controls.Add(Me.EyeVisualAcuity, 0, 1)
        '
        'LblEyeIop
        '
        Me.ConfigureFieldLabel(Me.LblEyeIop, "LblEyeIop", "IOP")
        '
        'EyeIop
        '
        Me.ConfigureFieldMemo(Me.EyeIop, "EyeIop", 54)
        ' EyeIop, field 54, is a memo separate from the IOP_OD and IOP_OS combos at rows 12/13.
        Me.EyeGrid.Controls.Add(Me.LblEyeIop, 1, 0)
        Me.EyeGrid.Controls.Add(Me.EyeIop, 1, 1)
        '
        'LblEyeRefraction
        '
        Me.ConfigureFieldLabel(Me.LblEyeRefraction, "LblEyeRefraction", "Refraction")
        '
        'EyeRefraction
        '
        Me.ConfigureFieldMemo(Me.EyeRefraction, "EyeRefraction", 55)
        ' EyeRefraction, field 55, is a memo; RefractionOD and RefractionOS further down are
        ' combos.
        Me.EyeGrid.Controls.Add(Me.LblEyeRefraction, 0, 2)
        Me.EyeGrid.Controls.Add(Me.EyeRefraction, 0, 3)
        '
        'LblEyeSlitLamp
        '
        Me.ConfigureFieldLabel(Me.LblEyeSlitLamp, "LblEyeSlitLamp", "Slit Lamp")
        '
        'EyeSlitLamp
        '
        Me.ConfigureFieldMemo(Me.EyeSlitLamp, "EyeSlitLamp", 56)
        ' EyeSlitLamp, field 56, completes rows 2/3.
        Me.EyeGrid.Controls.Add(Me.LblEyeSlitLamp, 1, 2)
        Me.EyeGrid.Controls.Add(Me.EyeSlitLamp, 1, 3)
        '
        'LblEyeFundus
        '
        Me.ConfigureFieldLabel(Me.LblEyeFundus, "LblEyeFundus", "Fundus")
        '
        'EyeFundus
        '
        Me.ConfigureFieldMemo(Me.EyeFundus, "EyeFundus", 57)
        ' EyeFundus, field 57, opens rows 4/5.
        Me.EyeGrid.Controls.Add(Me.LblEyeFundus, 0, 4)
        Me.EyeGrid.Controls.Add(Me.EyeFundus, 0, 5)
        '
        'LblEyeDiagnosis
        '
        Me.ConfigureFieldLabel(Me.LblEyeDiagnosis, "LblEyeDiagnosis", "Diagnosis")
        '
        'EyeDiagnosis
        '
        Me.ConfigureFieldMemo(Me.EyeDiagnosis, "EyeDiagnosis", 58)
        ' The caption is plain "Diagnosis", the same caption OrthoDiagnosis shows in its own grid.
        Me.EyeGrid.Controls.Add(Me.LblEyeDiagnosis, 1, 4)
        Me.EyeGrid.Controls.Add(Me.EyeDiagnosis, 1, 5)
        '
        'LblEyePlan
        '
        Me.ConfigureFieldLabel(Me.LblEyePlan, "LblEyePlan", "Plan")
        '
        'EyePlan
        '
        Me.ConfigureFieldMemo(Me.EyePlan, "EyePlan", 59)
        ' EyePlan, field 59, is the seventh memo in the eye grid; with no partner it takes rows
        ' 6/7 alone.
        Me.EyeGrid.Controls.Add(Me.LblEyePlan, 0, 6)
        Me.EyeGrid.Controls.Add(Me.EyePlan, 0, 7)
        ' Spanned, so the OD/OS twins can start cleanly at row 8 with OD in column 0.
        Me.EyeGrid.SetColumnSpan(Me.LblEyePlan, 2)
        Me.EyeGrid.SetColumnSpan(Me.EyePlan, 2)
        '
        'LblVisualAcuityUncorrectedOD
        '
        Me.ConfigureFieldLabel(Me.LblVisualAcuityUncorrectedOD, "LblVisualAcuityUncorrectedOD", "Visual Acuity Uncorrected OD")
        '
        'VisualAcuityUncorrectedOD
        '
        Me.ConfigureFieldCombo(Me.VisualAcuityUncorrectedOD, "VisualAcuityUncorrectedOD", 60)
        ' VisualAcuityUncorrectedOD, field 60, is a combo with no AddRange here; its row 9 is the
        ' first 32 in the eye array.
        Me.EyeGrid.Controls.Add(Me.LblVisualAcuityUncorrectedOD, 0, 8)
        Me.EyeGrid.Controls.Add(Me.VisualAcuityUncorrectedOD, 0, 9)
        '
        'LblVisualAcuityUncorrectedOS
        '
        Me.ConfigureFieldLabel(Me.LblVisualAcuityUncorrectedOS, "LblVisualAcuityUncorrectedOS", "Visual Acuity Uncorrected OS")
        '
        'VisualAcuityUncorrectedOS
        '
        Me.ConfigureFieldCombo(Me.VisualAcuityUncorrectedOS, "VisualAcuityUncorrectedOS", 61)
        ' The OS twin takes column 1 of the same rows, so the OD value always sits on the left and
        ' the OS value on the right.
        Me.EyeGrid.Controls.Add(Me.LblVisualAcuityUncorrectedOS, 1, 8)
        Me.EyeGrid.Controls.Add(Me.VisualAcuityUncorrectedOS, 1, 9)
        '
        'LblVisualAcuityCorrectedOD
        '
        Me.ConfigureFieldLabel(Me.LblVisualAcuityCorrectedOD, "LblVisualAcuityCorrectedOD", "Visual Acuity Corrected OD")
        '
        'VisualAcuityCorrectedOD
        '
        Me.ConfigureFieldCombo(Me.VisualAcuityCorrectedOD, "VisualAcuityCorrectedOD", 62)
        ' The corrected OD acuity, field 62, moves down one row pair to rows 10/11.
        Me.EyeGrid.Controls.Add(Me.LblVisualAcuityCorrectedOD, 0, 10)
        Me.EyeGrid.Controls.Add(Me.VisualAcuityCorrectedOD, 0, 11)
        '
        'LblVisualAcuityCorrectedOS
        '
        Me.ConfigureFieldLabel(Me.LblVisualAcuityCorrectedOS, "LblVisualAcuityCorrectedOS", "Visual Acuity Corrected OS")
        '
        'VisualAcuityCorrectedOS
        '
        Me.ConfigureFieldCombo(Me.VisualAcuityCorrectedOS, "VisualAcuityCorrectedOS", 63)
        ' VisualAcuityCorrectedOS, field 63, completes rows 10/11.
        Me.EyeGrid.Controls.Add(Me.LblVisualAcuityCorrectedOS, 1, 10)
        Me.EyeGrid.Controls.Add(Me.VisualAcuityCorrectedOS, 1, 11)
        '
        'LblIOP_OD
        '
        Me.ConfigureFieldLabel(Me.LblIOP_OD, "LblIOP_OD", "IOP OD")
        '
        'IOP_OD
        '
        Me.ConfigureFieldCombo(Me.IOP_OD, "IOP_OD", 64)
        ' IOP_OD, field 64, is on rows 12/13; the underscore in the name is kept in the Name
        ' string, while the caption uses a space.
        Me.EyeGrid.Controls.Add(Me.LblIOP_OD, 0, 12)
        Me.EyeGrid.Controls.Add(Me.IOP_OD, 0, 13)
        '
        'LblIOP_OS
        '
        Me.ConfigureFieldLabel(Me.LblIOP_OS, "LblIOP_OS", "IOP OS")
        '
        'IOP_OS
        '
        Me.ConfigureFieldCombo(Me.IOP_OS, "IOP_OS", 65)
        ' IOP_OS, field 65, completes rows 12/13.
        Me.EyeGrid.Controls.Add(Me.LblIOP_OS, 1, 12)
        Me.EyeGrid.Controls.Add(Me.IOP_OS, 1, 13)
        '
        'LblRefractionOD
        '
        Me.ConfigureFieldLabel(Me.LblRefractionOD, "LblRefractionOD", "Refraction OD")
        '
        'RefractionOD
        '
        Me.ConfigureFieldCombo(Me.RefractionOD, "RefractionOD", 66)
        ' RefractionOD, field 66, on rows 14/15 closes four consecutive combo rows, 9, 11, 13 and
        ' 15, which match the four 22/32 pairs in the eye array.
        Me.EyeGrid.Controls.Add(Me.LblRefractionOD, 0, 14)
        Me.EyeGrid.Controls.Add(Me.RefractionOD, 0, 15)
        '
        'LblRefractionOS
        '
        Me.ConfigureFieldLabel(Me.LblRefractionOS, "LblRefractionOS", "Refraction OS")
        '
        'RefractionOS
        '
        Me.ConfigureFieldCombo(Me.RefractionOS, "RefractionOS", 67)
        ' None of the eight OD/OS combos in rows 8 to 15 receives an AddRange in this method.
        Me.EyeGrid.Controls.Add(Me.LblRefractionOS, 1, 14)
        Me.EyeGrid.Controls.Add(Me.RefractionOS, 1, 15)
        '
        'LblPupils
        '
        Me.ConfigureFieldLabel(Me.LblPupils, "LblPupils", "Pupils")
        '
        'Pupils
        '
        Me.ConfigureFieldMemo(Me.Pupils, "Pupils", 68)
        ' Pupils, field 68, is a memo, so row 17 returns to 66.
        Me.EyeGrid.Controls.Add(Me.LblPupils, 0, 16)
        Me.EyeGrid.Controls.Add(Me.Pupils, 0, 17)
        '
        'LblExtraOcularMovements
        '
        Me.ConfigureFieldLabel(Me.LblExtraOcularMovements, "LblExtraOcularMovements", "Extra Ocular Movements")
        '
        'ExtraOcularMovements
        '
        Me.ConfigureFieldMemo(Me.ExtraOcularMovements, "ExtraOcularMovements", 69)
        ' ExtraOcularMovements, field 69, completes rows 16/17.
        Me.EyeGrid.Controls.Add(Me.LblExtraOcularMovements, 1, 16)
        Me.EyeGrid.Controls.Add(Me.ExtraOcularMovements, 1, 17)
        '
        'LblConfrontationVisualFields
        '
        Me.ConfigureFieldLabel(Me.LblConfrontationVisualFields, "LblConfrontationVisualFields", "Confrontation Visual Fields")
        '
        'ConfrontationVisualFields
        '
        Me.ConfigureFieldMemo(Me.ConfrontationVisualFields, "ConfrontationVisualFields", 70)
        ' ConfrontationVisualFields, field 70, takes rows 18/19 across both columns.
        Me.EyeGrid.Controls.Add(Me.LblConfrontationVisualFields, 0, 18)
        Me.EyeGrid.Controls.Add(Me.ConfrontationVisualFields, 0, 19)
        ' The span leaves no room in column 1, so the cup-disc twins start at row 20.
        Me.EyeGrid.SetColumnSpan(Me.LblConfrontationVisualFields, 2)
        Me.EyeGrid.SetColumnSpan(Me.ConfrontationVisualFields, 2)
        '
        'LblCupDiscRatioOD
        '
        Me.ConfigureFieldLabel(Me.LblCupDiscRatioOD, "LblCupDiscRatioOD", "Cup Disc Ratio OD")
        '
        'CupDiscRatioOD
        '
        Me.ConfigureFieldCombo(Me.CupDiscRatioOD, "CupDiscRatioOD", 71)
        ' CupDiscRatioOD, field 71, a combo with no items added here, gives the 32 at index 21 of
        ' the eye array.
        Me.EyeGrid.Controls.Add(Me.LblCupDiscRatioOD, 0, 20)
        Me.EyeGrid.Controls.Add(Me.CupDiscRatioOD, 0, 21)
        '
        'LblCupDiscRatioOS
        '
        Me.ConfigureFieldLabel(Me.LblCupDiscRatioOS, "LblCupDiscRatioOS", "Cup Disc Ratio OS")
        '
        'CupDiscRatioOS
        '
        Me.ConfigureFieldCombo(Me.CupDiscRatioOS, "CupDiscRatioOS", 72)
        ' CupDiscRatioOS, field 72, completes the last OD/OS pair.
        Me.EyeGrid.Controls.Add(Me.LblCupDiscRatioOS, 1, 20)
        Me.EyeGrid.Controls.Add(Me.CupDiscRatioOS, 1, 21)
        '
        'LblGonioscopy
        '
        Me.ConfigureFieldLabel(Me.LblGonioscopy, "LblGonioscopy", "Gonioscopy")
        '
        'Gonioscopy
        '
        Me.ConfigureFieldMemo(Me.Gonioscopy, "Gonioscopy", 73)
        ' Gonioscopy, field 73, opens rows 22/23.
        Me.EyeGrid.Controls.Add(Me.LblGonioscopy, 0, 22)
        Me.EyeGrid.Controls.Add(Me.Gonioscopy, 0, 23)
        '
        'LblOCTFindings
        '
        Me.ConfigureFieldLabel(Me.LblOCTFindings, "LblOCTFindings", "OCT Findings")
        '
        'OCTFindings
        '
        Me.ConfigureFieldMemo(Me.OCTFindings, "OCTFindings", 74)
        ' OCTFindings, field 74, completes rows 22/23.
        Me.EyeGrid.Controls.Add(Me.LblOCTFindings, 1, 22)
        Me.EyeGrid.Controls.Add(Me.OCTFindings, 1, 23)
        '
        'LblVisualFieldFindings
        '
        Me.ConfigureFieldLabel(Me.LblVisualFieldFindings, "LblVisualFieldFindings", "Visual Field Findings")
        '
        'VisualFieldFindings
        '
        Me.ConfigureFieldMemo(Me.VisualFieldFindings, "VisualFieldFindings", 75)
        ' VisualFieldFindings, field 75, fills rows 24/25, the last two of the eye grid's 26
        ' values.
        Me.EyeGrid.Controls.Add(Me.LblVisualFieldFindings, 0, 24)
        Me.EyeGrid.Controls.Add(Me.VisualFieldFindings, 0, 25)
        ' The span makes the final eye field full width; it is separate from
        ' ConfrontationVisualFields higher up.
        Me.EyeGrid.SetColumnSpan(Me.LblVisualFieldFindings, 2)
        Me.EyeGrid.SetColumnSpan(Me.VisualFieldFindings, 2)
        '
        'OrthopedicGrid
        '
        Me.ConfigureFieldGrid(Me.OrthopedicGrid, "OrthopedicGrid", New Single(){22.0!, 66.0!, 22.0!, 66.0!, 22.0!, 66.0!, 22.0!, 66.0!, 22.0!, 32.0!, 22.0!, 66.0!, 22.0!, 32.0!, 22.0!, 32.0!, 22.0!, 66.0!, 22.0!, 66.0!, 22.0!, 66.0!, 22.0!, 66.0!})
        '
        'LblOrthoTraumaHistory
        '
        Me.ConfigureFieldLabel(Me.LblOrthoTraumaHistory, "LblOrthoTraumaHistory", "Trauma History")
        '
        'OrthoTraumaHistory
        '
        Me.ConfigureFieldMemo(Me.OrthoTraumaHistory, "OrthoTraumaHistory", 76)
        ' OrthoTraumaHistory, field 76, restarts rows at 0 while the number continues from the eye
        ' grid's 75.
        Me.OrthopedicGrid.Controls.Add(Me.LblOrthoTraumaHistory, 0, 0)
        Me.OrthopedicGrid.Controls.Add(Me.OrthoTraumaHistory, 0, 1)
        '
        'LblOrthoPainSite
        '
        Me.ConfigureFieldLabel(Me.LblOrthoPainSite, "LblOrthoPainSite", "Pain Site")
        '
        'OrthoPainSite
        '
        Me.ConfigureFieldMemo(Me.OrthoPainSite, "OrthoPainSite", 77)
        ' OrthoPainSite, field 77, completes rows 0/1.
        Me.OrthopedicGrid.Controls.Add(Me.LblOrthoPainSite, 1, 0)
        Me.OrthopedicGrid.Controls.Add(Me.OrthoPainSite, 1, 1)
        '
        'LblOrthoRom
        '
        Me.ConfigureFieldLabel(Me.LblOrthoRom, "LblOrthoRom", "Range of Motion")
        '
        'OrthoRom
        '
        Me.ConfigureFieldMemo(Me.OrthoRom, "OrthoRom", 78)
        ' The caption is "Range of Motion"; the ActiveRangeOfMotion and PassiveRangeOfMotion memos
        ' at rows 18 to 21 are separate controls.
        Me.OrthopedicGrid.Controls.Add(Me.LblOrthoRom, 0, 2)
        Me.OrthopedicGrid.Controls.Add(Me.OrthoRom, 0, 3)
        '
        'LblOrthoNeurovascular
        '
        Me.ConfigureFieldLabel(Me.LblOrthoNeurovascular, "LblOrthoNeurovascular", "Neurovascular Status")
        '
        'OrthoNeurovascular
        '
        Me.ConfigureFieldMemo(Me.OrthoNeurovascular, "OrthoNeurovascular", 79)
        ' The caption adds "Status" to the name; OrthoNeurovascular is field 79.
        Me.OrthopedicGrid.Controls.Add(Me.LblOrthoNeurovascular, 1, 2)
        Me.OrthopedicGrid.Controls.Add(Me.OrthoNeurovascular, 1, 3)
        '
        'LblOrthoXrayFindings
        '
        Me.ConfigureFieldLabel(Me.LblOrthoXrayFindings, "LblOrthoXrayFindings", "X-Ray Findings")
        '
        'OrthoXrayFindings
        '
        Me.ConfigureFieldMemo(Me.OrthoXrayFindings, "OrthoXrayFindings", 80)
        ' The caption "X-Ray Findings" differs in spelling from the Name string OrthoXrayFindings.
        Me.OrthopedicGrid.Controls.Add(Me.LblOrthoXrayFindings, 0, 4)
        Me.OrthopedicGrid.Controls.Add(Me.OrthoXrayFindings, 0, 5)
        '
        'LblOrthoDiagnosis
        '
        Me.ConfigureFieldLabel(Me.LblOrthoDiagnosis, "LblOrthoDiagnosis", "Diagnosis")
        '
        'OrthoDiagnosis
        '
        Me.ConfigureFieldMemo(Me.OrthoDiagnosis, "OrthoDiagnosis", 81)
        ' OrthoDiagnosis, field 81, completes rows 4/5.
        Me.OrthopedicGrid.Controls.Add(Me.LblOrthoDiagnosis, 1, 4)
        Me.OrthopedicGrid.Controls.Add(Me.OrthoDiagnosis, 1, 5)
        '
        'LblOrthoTreatment
        '
        Me.ConfigureFieldLabel(Me.LblOrthoTreatment, "LblOrthoTreatment", "Treatment")
        '
        'OrthoTreatment
        '
        Me.ConfigureFieldMemo(Me.OrthoTreatment, "OrthoTreatment", 82)
        ' OrthoTreatment, field 82, is the seventh memo and takes rows 6/7 alone.
        Me.OrthopedicGrid.Controls.Add(Me.LblOrthoTreatment, 0, 6)
        Me.OrthopedicGrid.Controls.Add(Me.OrthoTreatment, 0, 7)
        ' Spanned, so BodyRegion opens a new row pair at 8.
        Me.OrthopedicGrid.SetColumnSpan(Me.LblOrthoTreatment, 2)
        Me.OrthopedicGrid.SetColumnSpan(Me.OrthoTreatment, 2)
        '
        'LblBodyRegion
        '
        Me.ConfigureFieldLabel(Me.LblBodyRegion, "LblBodyRegion", "Body Region")
        '
        'BodyRegion
        '
        Me.ConfigureFieldCombo(Me.BodyRegion, "BodyRegion", 83)
        ' BodyRegion, field 83, is a combo with no AddRange here; row 9 is the first 32 in the
        ' orthopedic array.
        Me.OrthopedicGrid.Controls.Add(Me.LblBodyRegion, 0, 8)
        Me.OrthopedicGrid.Controls.Add(Me.BodyRegion, 0, 9)
        '
        'LblSide
        '
        Me.ConfigureFieldLabel(Me.LblSide, "LblSide", "Side")
        '
        'Side
        '
        Me.ConfigureFieldCombo(Me.Side, "Side", 84)
        ' Five entries, starting with the blank. Midline is offered only here; the ENT Laterality
        ' list stops at Bilateral.
        Me.Side.Properties.Items.AddRange(New Object() {"", "Right", "Left", "Bilateral", "Midline"})
        ' Side, field 84, completes rows 8/9 in column 1.
        Me.OrthopedicGrid.Controls.Add(Me.LblSide, 1, 8)
        Me.OrthopedicGrid.Controls.Add(Me.Side, 1, 9)
        '
        'LblMechanismOfInjury
        '
        Me.ConfigureFieldLabel(Me.LblMechanismOfInjury, "LblMechanismOfInjury", "Mechanism Of Injury")
        '
        'MechanismOfInjury
        '
        Me.ConfigureFieldMemo(Me.MechanismOfInjury, "MechanismOfInjury", 85)
        ' MechanismOfInjury, field 85, is a memo between two combo rows, so row 11 gets 66 amid
        ' 32s.
        Me.OrthopedicGrid.Controls.Add(Me.LblMechanismOfInjury, 0, 10)
        Me.OrthopedicGrid.Controls.Add(Me.MechanismOfInjury, 0, 11)
        ' Spanned, so column 1 of rows 10/11 stays empty and PainSeverity starts at row 12.
        Me.OrthopedicGrid.SetColumnSpan(Me.LblMechanismOfInjury, 2)
        Me.OrthopedicGrid.SetColumnSpan(Me.MechanismOfInjury, 2)
        '
        'LblPainSeverity
        '
        Me.ConfigureFieldLabel(Me.LblPainSeverity, "LblPainSeverity", "Pain Severity")
        '
        'PainSeverity
        '
        Me.ConfigureFieldCombo(Me.PainSeverity, "PainSeverity", 86)
        ' PainSeverity, field 86, gets no AddRange, unlike Swelling beside it.
        Me.OrthopedicGrid.Controls.Add(Me.LblPainSeverity, 0, 12)
        Me.OrthopedicGrid.Controls.Add(Me.PainSeverity, 0, 13)
        '
        'LblSwelling
        '
        Me.ConfigureFieldLabel(Me.LblSwelling, "LblSwelling", "Swelling")
        '
        'Swelling
        '
        Me.ConfigureFieldCombo(Me.Swelling, "Swelling", 87)
        ' The same five-entry list (blank, No, Mild, Moderate, Severe) is used for Dysmenorrhea,
        ' Pruritus and Pain; each control gets its own copy through its own AddRange.
        Me.Swelling.Properties.Items.AddRange(New Object() {"", "No", "Mild", "Moderate", "Severe"})
        ' Swelling, field 87, completes rows 12/13.
        Me.OrthopedicGrid.Controls.Add(Me.LblSwelling, 1, 12)
        Me.OrthopedicGrid.Controls.Add(Me.Swelling, 1, 13)
        '
        'LblDeformity
        '
        Me.ConfigureFieldLabel(Me.LblDeformity, "LblDeformity", "Deformity")
        '
        'Deformity
        '
        Me.ConfigureFieldCombo(Me.Deformity, "Deformity", 88)
        ' Only three entries here: the blank, No and Yes.
        Me.Deformity.Properties.Items.AddRange(New Object() {"", "No", "Yes"})
        ' Deformity, field 88, opens rows 14/15, the third and last 32 row pair of the orthopedic
        ' grid.
        Me.OrthopedicGrid.Controls.Add(Me.LblDeformity, 0, 14)
        Me.OrthopedicGrid.Controls.Add(Me.Deformity, 0, 15)
        '
        'LblWeightBearingStatus
        '
        Me.ConfigureFieldLabel(Me.LblWeightBearingStatus, "LblWeightBearingStatus", "Weight Bearing Status")
        '
        'WeightBearingStatus
        '
        Me.ConfigureFieldCombo(Me.WeightBearingStatus, "WeightBearingStatus", 89)
        ' Four entries: the blank and three weight-bearing levels.
        Me.WeightBearingStatus.Properties.Items.AddRange(New Object() {"", "Full", "Partial", "Non-weight-bearing"})
        ' WeightBearingStatus, field 89, completes rows 14/15.
        Me.OrthopedicGrid.Controls.Add(Me.LblWeightBearingStatus, 1, 14)
        Me.OrthopedicGrid.Controls.Add(Me.WeightBearingStatus, 1, 15)
        '
        'LblGaitAssessment
        '
        Me.ConfigureFieldLabel(Me.LblGaitAssessment, "LblGaitAssessment", "Gait Assessment")
        '
        'GaitAssessment
        '
        Me.ConfigureFieldMemo(Me.GaitAssessment, "GaitAssessment", 90)
        ' GaitAssessment, field 90, opens a run of eight paired memos filling rows 16 to 23.
        Me.OrthopedicGrid.Controls.Add(Me.LblGaitAssessment, 0, 16)
        Me.OrthopedicGrid.Controls.Add(Me.GaitAssessment, 0, 17)
        '
        'LblInspectionFindings
        '
        Me.ConfigureFieldLabel(Me.LblInspectionFindings, "LblInspectionFindings", "Inspection Findings")
        '
        'InspectionFindings
        '
        Me.ConfigureFieldMemo(Me.InspectionFindings, "InspectionFindings", 91)
        ' InspectionFindings, field 91, completes rows 16/17.
        Me.OrthopedicGrid.Controls.Add(Me.LblInspectionFindings, 1, 16)
        Me.OrthopedicGrid.Controls.Add(Me.InspectionFindings, 1, 17)
        '
        'LblPalpationFindings
        '
        Me.ConfigureFieldLabel(Me.LblPalpationFindings, "LblPalpationFindings", "Palpation Findings")
        '
        'PalpationFindings
        '
        Me.ConfigureFieldMemo(Me.PalpationFindings, "PalpationFindings", 92)
        ' PalpationFindings, field 92, opens rows 18/19.
        Me.OrthopedicGrid.Controls.Add(Me.LblPalpationFindings, 0, 18)
        Me.OrthopedicGrid.Controls.Add(Me.PalpationFindings, 0, 19)
        '
        'LblActiveRangeOfMotion
        '
        Me.ConfigureFieldLabel(Me.LblActiveRangeOfMotion, "LblActiveRangeOfMotion", "Active Range Of Motion")
        '
        'ActiveRangeOfMotion
        '
        Me.ConfigureFieldMemo(Me.ActiveRangeOfMotion, "ActiveRangeOfMotion", 93)
        ' ActiveRangeOfMotion, field 93, completes rows 18/19.
        Me.OrthopedicGrid.Controls.Add(Me.LblActiveRangeOfMotion, 1, 18)
        Me.OrthopedicGrid.Controls.Add(Me.ActiveRangeOfMotion, 1, 19)
        '
        'LblPassiveRangeOfMotion
        '
        Me.ConfigureFieldLabel(Me.LblPassiveRangeOfMotion, "LblPassiveRangeOfMotion", "Passive Range Of Motion")
        '
        'PassiveRangeOfMotion
        '
        Me.ConfigureFieldMemo(Me.PassiveRangeOfMotion, "PassiveRangeOfMotion", 94)
        ' PassiveRangeOfMotion, field 94, opens rows 20/21.
        Me.OrthopedicGrid.Controls.Add(Me.LblPassiveRangeOfMotion, 0, 20)
        Me.OrthopedicGrid.Controls.Add(Me.PassiveRangeOfMotion, 0, 21)
        '
        'LblStrengthAssessment
        '
        Me.ConfigureFieldLabel(Me.LblStrengthAssessment, "LblStrengthAssessment", "Strength Assessment")
        '
        'StrengthAssessment
        '
        Me.ConfigureFieldMemo(Me.StrengthAssessment, "StrengthAssessment", 95)
        ' StrengthAssessment, field 95, completes rows 20/21.
        Me.OrthopedicGrid.Controls.Add(Me.LblStrengthAssessment, 1, 20)
        Me.OrthopedicGrid.Controls.Add(Me.StrengthAssessment, 1, 21)
        '
        'LblSpecialTests
        '
        Me.ConfigureFieldLabel(Me.LblSpecialTests, "LblSpecialTests", "Special Tests")
        '
        'SpecialTests
        '
        Me.ConfigureFieldMemo(Me.SpecialTests, "SpecialTests", 96)
        ' SpecialTests, field 96, opens rows 22/23.
        Me.OrthopedicGrid.Controls.Add(Me.LblSpecialTests, 0, 22)
        Me.OrthopedicGrid.Controls.Add(Me.SpecialTests, 0, 23)
        '
        'LblMRIFindings
        '
        Me.ConfigureFieldLabel(Me.LblMRIFindings, "LblMRIFindings", "MRI Findings")
        '
        'MRIFindings
        '
        Me.ConfigureFieldMemo(Me.MRIFindings, "MRIFindings", 97)
        ' MRIFindings, field 97, completes the last row pair and closes the 24-value orthopedic
        ' array.
        Me.OrthopedicGrid.Controls.Add(Me.LblMRIFindings, 1, 22)
        Me.OrthopedicGrid.Controls.Add(Me.MRIFindings, 1, 23)
        '
        'GynecologyObstetricsGrid
        '
        Me.ConfigureFieldGrid(Me.GynecologyObstetricsGrid, "GynecologyObstetricsGrid", New Single(){22.0!, 66.0!, 22.0!, 32.0!, 22.0!, 32.0!, 22.0!, 32.0!, 22.0!, 32.0!, 22.0!, 32.0!, 22.0!, 32.0!, 22.0!, 66.0!, 22.0!, 66.0!, 22.0!, 66.0!})
        '
        'LblGynecologyNote
        '
        Me.ConfigureFieldLabel(Me.LblGynecologyNote, "LblGynecologyNote", "Gynecology / Obstetrics Notes")
        '
        'GynecologyNote
        '
        Me.ConfigureFieldMemo(Me.GynecologyNote, "GynecologyNote", 98)
        ' GynecologyNote, field 98, has a caption with a slash, "Gynecology / Obstetrics Notes";
        ' captions are plain text.
        Me.GynecologyObstetricsGrid.Controls.Add(Me.LblGynecologyNote, 0, 0)
        Me.GynecologyObstetricsGrid.Controls.Add(Me.GynecologyNote, 0, 1)
        ' The opening note spans both columns, so the combos start in column 0 at row 2.
        Me.GynecologyObstetricsGrid.SetColumnSpan(Me.LblGynecologyNote, 2)
        Me.GynecologyObstetricsGrid.SetColumnSpan(Me.GynecologyNote, 2)
        '
        'LblGyneVisitType
        '
        Me.ConfigureFieldLabel(Me.LblGyneVisitType, "LblGyneVisitType", "Visit Type")
        '
        'GyneVisitType
        '
        Me.ConfigureFieldCombo(Me.GyneVisitType, "GyneVisitType", 99)
        ' Five entries: the blank and four visit kinds.
        Me.GyneVisitType.Properties.Items.AddRange(New Object() {"", "Gynecology", "Antenatal", "Postnatal", "Infertility"})
        ' GyneVisitType, field 99, on rows 2/3, gives the first 32 at index 3.
        Me.GynecologyObstetricsGrid.Controls.Add(Me.LblGyneVisitType, 0, 2)
        Me.GynecologyObstetricsGrid.Controls.Add(Me.GyneVisitType, 0, 3)
        '
        'LblCycleLength
        '
        Me.ConfigureFieldLabel(Me.LblCycleLength, "LblCycleLength", "Cycle Length")
        '
        'CycleLength
        '
        Me.ConfigureFieldCombo(Me.CycleLength, "CycleLength", 100)
        ' CycleLength, field 100, receives no item list here.
        Me.GynecologyObstetricsGrid.Controls.Add(Me.LblCycleLength, 1, 2)
        Me.GynecologyObstetricsGrid.Controls.Add(Me.CycleLength, 1, 3)
        '
        'LblCycleRegularity
        '
        Me.ConfigureFieldLabel(Me.LblCycleRegularity, "LblCycleRegularity", "Cycle Regularity")
        '
        'CycleRegularity
        '
        Me.ConfigureFieldCombo(Me.CycleRegularity, "CycleRegularity", 101)
        ' Four entries: the blank, Regular, Irregular and Unknown.
        Me.CycleRegularity.Properties.Items.AddRange(New Object() {"", "Regular", "Irregular", "Unknown"})
        ' CycleRegularity, field 101, opens rows 4/5.
        Me.GynecologyObstetricsGrid.Controls.Add(Me.LblCycleRegularity, 0, 4)
        Me.GynecologyObstetricsGrid.Controls.Add(Me.CycleRegularity, 0, 5)
        '
        'LblMenstrualFlowAmount
        '
        Me.ConfigureFieldLabel(Me.LblMenstrualFlowAmount, "LblMenstrualFlowAmount", "Menstrual Flow Amount")
        '
        'MenstrualFlowAmount
        '
        Me.ConfigureFieldCombo(Me.MenstrualFlowAmount, "MenstrualFlowAmount", 102)
        ' Four entries: the blank and three flow levels.
        Me.MenstrualFlowAmount.Properties.Items.AddRange(New Object() {"", "Light", "Normal", "Heavy"})
        ' MenstrualFlowAmount, field 102, completes rows 4/5.
        Me.GynecologyObstetricsGrid.Controls.Add(Me.LblMenstrualFlowAmount, 1, 4)
        Me.GynecologyObstetricsGrid.Controls.Add(Me.MenstrualFlowAmount, 1, 5)
        '
        'LblDysmenorrhea
        '
        Me.ConfigureFieldLabel(Me.LblDysmenorrhea, "LblDysmenorrhea", "Dysmenorrhea")
        '
        'Dysmenorrhea
        '
        Me.ConfigureFieldCombo(Me.Dysmenorrhea, "Dysmenorrhea", 103)
        ' This is the same five-step list used for Swelling, added separately to this control.
        Me.Dysmenorrhea.Properties.Items.AddRange(New Object() {"", "No", "Mild", "Moderate", "Severe"})
        ' Dysmenorrhea, field 103, opens rows 6/7.
        Me.GynecologyObstetricsGrid.Controls.Add(Me.LblDysmenorrhea, 0, 6)
        Me.GynecologyObstetricsGrid.Controls.Add(Me.Dysmenorrhea, 0, 7)
        '
        'LblContraceptionMethod
        '
        Me.ConfigureFieldLabel(Me.LblContraceptionMethod, "LblContraceptionMethod", "Contraception Method")
        '
        'ContraceptionMethod
        '
        Me.ConfigureFieldCombo(Me.ContraceptionMethod, "ContraceptionMethod", 104)
        ' ContraceptionMethod, field 104, has no AddRange here.
        Me.GynecologyObstetricsGrid.Controls.Add(Me.LblContraceptionMethod, 1, 6)
        Me.GynecologyObstetricsGrid.Controls.Add(Me.ContraceptionMethod, 1, 7)
        '
        'LblPregnancyStatus
        '
        Me.ConfigureFieldLabel(Me.LblPregnancyStatus, "LblPregnancyStatus", "Pregnancy Status")
        '
        'PregnancyStatus
        '
        Me.ConfigureFieldCombo(Me.PregnancyStatus, "PregnancyStatus", 105)
        ' Four entries: the blank, Not pregnant, Pregnant and Unknown.
        Me.PregnancyStatus.Properties.Items.AddRange(New Object() {"", "Not pregnant", "Pregnant", "Unknown"})
        ' PregnancyStatus, field 105, opens rows 8/9.
        Me.GynecologyObstetricsGrid.Controls.Add(Me.LblPregnancyStatus, 0, 8)
        Me.GynecologyObstetricsGrid.Controls.Add(Me.PregnancyStatus, 0, 9)
        '
        'LblEDD
        '
        Me.ConfigureFieldLabel(Me.LblEDD, "LblEDD", "EDD")
        '
        'EDD
        '
        Me.ConfigureFieldCombo(Me.EDD, "EDD", 106)
        ' EDD, field 106, is a combo without items added here.
        Me.GynecologyObstetricsGrid.Controls.Add(Me.LblEDD, 1, 8)
        Me.GynecologyObstetricsGrid.Controls.Add(Me.EDD, 1, 9)
        '
        'LblGestationalAge
        '
        Me.ConfigureFieldLabel(Me.LblGestationalAge, "LblGestationalAge", "Gestational Age")
        '
        'GestationalAge
        '
        Me.ConfigureFieldCombo(Me.GestationalAge, "GestationalAge", 107)
        ' GestationalAge, field 107, opens rows 10/11.
        Me.GynecologyObstetricsGrid.Controls.Add(Me.LblGestationalAge, 0, 10)
        Me.GynecologyObstetricsGrid.Controls.Add(Me.GestationalAge, 0, 11)
        '
        'LblFundalHeight
        '
        Me.ConfigureFieldLabel(Me.LblFundalHeight, "LblFundalHeight", "Fundal Height")
        '
        'FundalHeight
        '
        Me.ConfigureFieldCombo(Me.FundalHeight, "FundalHeight", 108)
        ' FundalHeight, field 108, completes rows 10/11.
        Me.GynecologyObstetricsGrid.Controls.Add(Me.LblFundalHeight, 1, 10)
        Me.GynecologyObstetricsGrid.Controls.Add(Me.FundalHeight, 1, 11)
        '
        'LblFetalHeartRate
        '
        Me.ConfigureFieldLabel(Me.LblFetalHeartRate, "LblFetalHeartRate", "Fetal Heart Rate")
        '
        'FetalHeartRate
        '
        Me.ConfigureFieldCombo(Me.FetalHeartRate, "FetalHeartRate", 109)
        ' FetalHeartRate, field 109, sits on rows 12/13; row 13 is the last 32 entry of the
        ' gynecology array.
        Me.GynecologyObstetricsGrid.Controls.Add(Me.LblFetalHeartRate, 0, 12)
        Me.GynecologyObstetricsGrid.Controls.Add(Me.FetalHeartRate, 0, 13)
        '
        'LblPresentationLie
        '
        Me.ConfigureFieldLabel(Me.LblPresentationLie, "LblPresentationLie", "Presentation / Lie")
        '
        'PresentationLie
        '
        Me.ConfigureFieldCombo(Me.PresentationLie, "PresentationLie", 110)
        ' The caption contains a slash, "Presentation / Lie"; this is field 110.
        Me.GynecologyObstetricsGrid.Controls.Add(Me.LblPresentationLie, 1, 12)
        Me.GynecologyObstetricsGrid.Controls.Add(Me.PresentationLie, 1, 13)
        '
        'LblPelvicExamExternal
        '
        Me.ConfigureFieldLabel(Me.LblPelvicExamExternal, "LblPelvicExamExternal", "Pelvic Exam External")
        '
        'PelvicExamExternal
        '
        Me.ConfigureFieldMemo(Me.PelvicExamExternal, "PelvicExamExternal", 111)
        ' PelvicExamExternal, field 111, is a memo, so row 15 is the first 66 after six 32 rows.
        Me.GynecologyObstetricsGrid.Controls.Add(Me.LblPelvicExamExternal, 0, 14)
        Me.GynecologyObstetricsGrid.Controls.Add(Me.PelvicExamExternal, 0, 15)
        '
        'LblSpeculumExam
        '
        Me.ConfigureFieldLabel(Me.LblSpeculumExam, "LblSpeculumExam", "Speculum Exam")
        '
        'SpeculumExam
        '
        Me.ConfigureFieldMemo(Me.SpeculumExam, "SpeculumExam", 112)
        ' SpeculumExam, field 112, completes rows 14/15.
        Me.GynecologyObstetricsGrid.Controls.Add(Me.LblSpeculumExam, 1, 14)
        Me.GynecologyObstetricsGrid.Controls.Add(Me.SpeculumExam, 1, 15)
        '
        'LblBimanualExam
        '
        Me.ConfigureFieldLabel(Me.LblBimanualExam, "LblBimanualExam", "Bimanual Exam")
        '
        'BimanualExam
        '
        Me.ConfigureFieldMemo(Me.BimanualExam, "BimanualExam", 113)
        ' BimanualExam, field 113, opens rows 16/17.
        Me.GynecologyObstetricsGrid.Controls.Add(Me.LblBimanualExam, 0, 16)
        Me.GynecologyObstetricsGrid.Controls.Add(Me.BimanualExam, 0, 17)
        '
        'LblUltrasoundFindings
        '
        Me.ConfigureFieldLabel(Me.LblUltrasoundFindings, "LblUltrasoundFindings", "Ultrasound Findings")
        '
        'UltrasoundFindings
        '
        Me.ConfigureFieldMemo(Me.UltrasoundFindings, "UltrasoundFindings", 114)
        ' UltrasoundFindings, field 114, completes rows 16/17.
        Me.GynecologyObstetricsGrid.Controls.Add(Me.LblUltrasoundFindings, 1, 16)
        Me.GynecologyObstetricsGrid.Controls.Add(Me.UltrasoundFindings, 1, 17)
        '
        'LblGynecologyDiagnosis
        '
        Me.ConfigureFieldLabel(Me.LblGynecologyDiagnosis, "LblGynecologyDiagnosis", "Gynecology Diagnosis")
        '
        'GynecologyDiagnosis
        '
        Me.ConfigureFieldMemo(Me.GynecologyDiagnosis, "GynecologyDiagnosis", 115)
        ' GynecologyDiagnosis, field 115, opens the final row pair, 18/19.
        Me.GynecologyObstetricsGrid.Controls.Add(Me.LblGynecologyDiagnosis, 0, 18)
        Me.GynecologyObstetricsGrid.Controls.Add(Me.GynecologyDiagnosis, 0, 19)
        '
        'LblGynecologyPlan
        '
        Me.ConfigureFieldLabel(Me.LblGynecologyPlan, "LblGynecologyPlan", "Gynecology Plan")
        '
        'GynecologyPlan
        '
        Me.ConfigureFieldMemo(Me.GynecologyPlan, "GynecologyPlan", 116)
        ' GynecologyPlan, field 116, closes the 20-value gynecology array.
        Me.GynecologyObstetricsGrid.Controls.Add(Me.LblGynecologyPlan, 1, 18)
        Me.GynecologyObstetricsGrid.Controls.Add(Me.GynecologyPlan, 1, 19)
        '
        'EntGrid
        '
        Me.ConfigureFieldGrid(Me.EntGrid, "EntGrid", New Single(){22.0!, 66.0!, 22.0!, 32.0!, 22.0!, 32.0!, 22.0!, 32.0!, 22.0!, 32.0!, 22.0!, 32.0!, 22.0!, 66.0!, 22.0!, 32.0!, 22.0!, 32.0!, 22.0!, 66.0!, 22.0!, 66.0!, 22.0!, 66.0!, 22.0!, 66.0!, 22.0!, 66.0!, 22.0!, 66.0!})
        '
        'LblEntNote
        '
        Me.ConfigureFieldLabel(Me.LblEntNote, "LblEntNote", "ENT Notes")
        '
        'EntNote
        '
        Me.ConfigureFieldMemo(Me.EntNote, "EntNote", 117)
        ' EntNote, field 117, opens the ENT grid on rows 0/1.
        Me.EntGrid.Controls.Add(Me.LblEntNote, 0, 0)
        Me.EntGrid.Controls.Add(Me.EntNote, 0, 1)
        ' Spanned, so the symptom combos begin in column 0 at row 2.
        Me.EntGrid.SetColumnSpan(Me.LblEntNote, 2)
        Me.EntGrid.SetColumnSpan(Me.EntNote, 2)
        '
        'LblLaterality
        '
        Me.ConfigureFieldLabel(Me.LblLaterality, "LblLaterality", "Laterality")
        '
        'Laterality
        '
        Me.ConfigureFieldCombo(Me.Laterality, "Laterality", 118)
        ' Four entries: the blank, Right, Left and Bilateral, with no Midline as in the orthopedic
        ' Side list.
        Me.Laterality.Properties.Items.AddRange(New Object() {"", "Right", "Left", "Bilateral"})
        ' Laterality, field 118, on rows 2/3, gives the first 32 at index 3.
        Me.EntGrid.Controls.Add(Me.LblLaterality, 0, 2)
        Me.EntGrid.Controls.Add(Me.Laterality, 0, 3)
        '
        'LblHearingLoss
        '
        Me.ConfigureFieldLabel(Me.LblHearingLoss, "LblHearingLoss", "Hearing Loss")
        '
        'HearingLoss
        '
        Me.ConfigureFieldCombo(Me.HearingLoss, "HearingLoss", 119)
        ' This is the first of twelve identical three-entry lists (blank, No, Yes) on the ENT
        ' symptom combos.
        Me.HearingLoss.Properties.Items.AddRange(New Object() {"", "No", "Yes"})
        ' HearingLoss, field 119, completes rows 2/3.
        Me.EntGrid.Controls.Add(Me.LblHearingLoss, 1, 2)
        Me.EntGrid.Controls.Add(Me.HearingLoss, 1, 3)
        '
        'LblTinnitus
        '
        Me.ConfigureFieldLabel(Me.LblTinnitus, "LblTinnitus", "Tinnitus")
        '
        'Tinnitus
        '
        Me.ConfigureFieldCombo(Me.Tinnitus, "Tinnitus", 120)
        ' Same three entries; Tinnitus is field 120.
        Me.Tinnitus.Properties.Items.AddRange(New Object() {"", "No", "Yes"})
        ' Tinnitus opens rows 4/5 in column 0.
        Me.EntGrid.Controls.Add(Me.LblTinnitus, 0, 4)
        Me.EntGrid.Controls.Add(Me.Tinnitus, 0, 5)
        '
        'LblVertigo
        '
        Me.ConfigureFieldLabel(Me.LblVertigo, "LblVertigo", "Vertigo")
        '
        'Vertigo
        '
        Me.ConfigureFieldCombo(Me.Vertigo, "Vertigo", 121)
        Me.Vertigo.Properties.Items.AddRange(New Object() {"", "No", "Yes"})
        ' Vertigo, field 121, completes rows 4/5.
        Me.EntGrid.Controls.Add(Me.LblVertigo, 1, 4)
        Me.EntGrid.Controls.Add(Me.Vertigo, 1, 5)
        '
        'LblOtalgia
        '
        Me.ConfigureFieldLabel(Me.LblOtalgia, "LblOtalgia", "Otalgia")
        '
        'Otalgia
        '
        Me.ConfigureFieldCombo(Me.Otalgia, "Otalgia", 122)
        Me.Otalgia.Properties.Items.AddRange(New Object() {"", "No", "Yes"})
        ' Otalgia, field 122, opens rows 6/7.
        Me.EntGrid.Controls.Add(Me.LblOtalgia, 0, 6)
        Me.EntGrid.Controls.Add(Me.Otalgia, 0, 7)
        '
        'LblOtorrhea
        '
        Me.ConfigureFieldLabel(Me.LblOtorrhea, "LblOtorrhea", "Otorrhea")
        '
        'Otorrhea
        '
        Me.ConfigureFieldCombo(Me.Otorrhea, "Otorrhea", 123)
        Me.Otorrhea.Properties.Items.AddRange(New Object() {"", "No", "Yes"})
        ' Otorrhea, field 123, completes rows 6/7.
        Me.EntGrid.Controls.Add(Me.LblOtorrhea, 1, 6)
        Me.EntGrid.Controls.Add(Me.Otorrhea, 1, 7)
        '
        'LblNasalObstruction
        '
        Me.ConfigureFieldLabel(Me.LblNasalObstruction, "LblNasalObstruction", "Nasal Obstruction")
        '
        'NasalObstruction
        '
        Me.ConfigureFieldCombo(Me.NasalObstruction, "NasalObstruction", 124)
        Me.NasalObstruction.Properties.Items.AddRange(New Object() {"", "No", "Yes"})
        ' NasalObstruction, field 124, opens rows 8/9.
        Me.EntGrid.Controls.Add(Me.LblNasalObstruction, 0, 8)
        Me.EntGrid.Controls.Add(Me.NasalObstruction, 0, 9)
        '
        'LblRhinorrhea
        '
        Me.ConfigureFieldLabel(Me.LblRhinorrhea, "LblRhinorrhea", "Rhinorrhea")
        '
        'Rhinorrhea
        '
        Me.ConfigureFieldCombo(Me.Rhinorrhea, "Rhinorrhea", 125)
        Me.Rhinorrhea.Properties.Items.AddRange(New Object() {"", "No", "Yes"})
        ' Rhinorrhea, field 125, completes rows 8/9, the eighth of the combos that started at row
        ' 2.
        Me.EntGrid.Controls.Add(Me.LblRhinorrhea, 1, 8)
        Me.EntGrid.Controls.Add(Me.Rhinorrhea, 1, 9)
        '
        'LblEpistaxis
        '
        Me.ConfigureFieldLabel(Me.LblEpistaxis, "LblEpistaxis", "Epistaxis")
        '
        'Epistaxis
        '
        Me.ConfigureFieldCombo(Me.Epistaxis, "Epistaxis", 126)
        Me.Epistaxis.Properties.Items.AddRange(New Object() {"", "No", "Yes"})
        ' Epistaxis, field 126, is the ninth combo in this run; the odd count leaves it alone on
        ' rows 10/11.
        Me.EntGrid.Controls.Add(Me.LblEpistaxis, 0, 10)
        Me.EntGrid.Controls.Add(Me.Epistaxis, 0, 11)
        ' The span fills column 1 of rows 10/11, so FacialPainOrPressure starts at row 12.
        Me.EntGrid.SetColumnSpan(Me.LblEpistaxis, 2)
        Me.EntGrid.SetColumnSpan(Me.Epistaxis, 2)
        '
        'LblFacialPainOrPressure
        '
        Me.ConfigureFieldLabel(Me.LblFacialPainOrPressure, "LblFacialPainOrPressure", "Facial Pain Or Pressure")
        '
        'FacialPainOrPressure
        '
        Me.ConfigureFieldMemo(Me.FacialPainOrPressure, "FacialPainOrPressure", 127)
        ' FacialPainOrPressure, field 127, is a memo on rows 12/13, giving 66 at index 13 between
        ' combo rows.
        Me.EntGrid.Controls.Add(Me.LblFacialPainOrPressure, 0, 12)
        Me.EntGrid.Controls.Add(Me.FacialPainOrPressure, 0, 13)
        ' Spanned, so the remaining four symptom combos start again in column 0 at row 14.
        Me.EntGrid.SetColumnSpan(Me.LblFacialPainOrPressure, 2)
        Me.EntGrid.SetColumnSpan(Me.FacialPainOrPressure, 2)
        '
        'LblSoreThroat
        '
        Me.ConfigureFieldLabel(Me.LblSoreThroat, "LblSoreThroat", "Sore Throat")
        '
        'SoreThroat
        '
        Me.ConfigureFieldCombo(Me.SoreThroat, "SoreThroat", 128)
        ' SoreThroat, field 128, opens rows 14/15 and uses the same three-entry list as the first
        ' symptom run.
        Me.SoreThroat.Properties.Items.AddRange(New Object() {"", "No", "Yes"})
        Me.EntGrid.Controls.Add(Me.LblSoreThroat, 0, 14)
        Me.EntGrid.Controls.Add(Me.SoreThroat, 0, 15)
        '
        'LblDysphagia
        '
        Me.ConfigureFieldLabel(Me.LblDysphagia, "LblDysphagia", "Dysphagia")
        '
        'Dysphagia
        '
        Me.ConfigureFieldCombo(Me.Dysphagia, "Dysphagia", 129)
        Me.Dysphagia.Properties.Items.AddRange(New Object() {"", "No", "Yes"})
        ' Dysphagia, field 129, completes rows 14/15.
        Me.EntGrid.Controls.Add(Me.LblDysphagia, 1, 14)
        Me.EntGrid.Controls.Add(Me.Dysphagia, 1, 15)
        '
        'LblHoarseness
        '
        Me.ConfigureFieldLabel(Me.LblHoarseness, "LblHoarseness", "Hoarseness")
        '
        'Hoarseness
        '
        Me.ConfigureFieldCombo(Me.Hoarseness, "Hoarseness", 130)
        Me.Hoarseness.Properties.Items.AddRange(New Object() {"", "No", "Yes"})
        ' Hoarseness, field 130, opens rows 16/17.
        Me.EntGrid.Controls.Add(Me.LblHoarseness, 0, 16)
        Me.EntGrid.Controls.Add(Me.Hoarseness, 0, 17)
        '
        'LblNeckMass
        '
        Me.ConfigureFieldLabel(Me.LblNeckMass, "LblNeckMass", "Neck Mass")
        '
        'NeckMass
        '
        Me.ConfigureFieldCombo(Me.NeckMass, "NeckMass", 131)
        Me.NeckMass.Properties.Items.AddRange(New Object() {"", "No", "Yes"})
        ' NeckMass, field 131, completes rows 16/17; row 17 is the last 32 in the ENT array.
        Me.EntGrid.Controls.Add(Me.LblNeckMass, 1, 16)
        Me.EntGrid.Controls.Add(Me.NeckMass, 1, 17)
        '
        'LblOtoscopyFindings
        '
        Me.ConfigureFieldLabel(Me.LblOtoscopyFindings, "LblOtoscopyFindings", "Otoscopy Findings")
        '
        'OtoscopyFindings
        '
        Me.ConfigureFieldMemo(Me.OtoscopyFindings, "OtoscopyFindings", 132)
        ' OtoscopyFindings, field 132, is a memo and opens rows 18/19.
        Me.EntGrid.Controls.Add(Me.LblOtoscopyFindings, 0, 18)
        Me.EntGrid.Controls.Add(Me.OtoscopyFindings, 0, 19)
        '
        'LblNasalExam
        '
        Me.ConfigureFieldLabel(Me.LblNasalExam, "LblNasalExam", "Nasal Exam")
        '
        'NasalExam
        '
        Me.ConfigureFieldMemo(Me.NasalExam, "NasalExam", 133)
        ' NasalExam, field 133, completes rows 18/19; NasalEndoscopy at rows 26/27 is a separate
        ' memo.
        Me.EntGrid.Controls.Add(Me.LblNasalExam, 1, 18)
        Me.EntGrid.Controls.Add(Me.NasalExam, 1, 19)
        '
        'LblOralCavityExam
        '
        Me.ConfigureFieldLabel(Me.LblOralCavityExam, "LblOralCavityExam", "Oral Cavity Exam")
        '
        'OralCavityExam
        '
        Me.ConfigureFieldMemo(Me.OralCavityExam, "OralCavityExam", 134)
        ' OralCavityExam, field 134, opens rows 20/21.
        Me.EntGrid.Controls.Add(Me.LblOralCavityExam, 0, 20)
        Me.EntGrid.Controls.Add(Me.OralCavityExam, 0, 21)
        '
        'LblOropharynxExam
        '
        Me.ConfigureFieldLabel(Me.LblOropharynxExam, "LblOropharynxExam", "Oropharynx Exam")
        '
        'OropharynxExam
        '
        Me.ConfigureFieldMemo(Me.OropharynxExam, "OropharynxExam", 135)
        ' OropharynxExam, field 135, completes rows 20/21.
        Me.EntGrid.Controls.Add(Me.LblOropharynxExam, 1, 20)
        Me.EntGrid.Controls.Add(Me.OropharynxExam, 1, 21)
        '
        'LblNeckLymphNodes
        '
        Me.ConfigureFieldLabel(Me.LblNeckLymphNodes, "LblNeckLymphNodes", "Neck Lymph Nodes")
        '
        'NeckLymphNodes
        '
        Me.ConfigureFieldMemo(Me.NeckLymphNodes, "NeckLymphNodes", 136)
        ' NeckLymphNodes, field 136, is a memo separate from the NeckMass combo.
        Me.EntGrid.Controls.Add(Me.LblNeckLymphNodes, 0, 22)
        Me.EntGrid.Controls.Add(Me.NeckLymphNodes, 0, 23)
        '
        'LblCranialNerveExam
        '
        Me.ConfigureFieldLabel(Me.LblCranialNerveExam, "LblCranialNerveExam", "Cranial Nerve Exam")
        '
        'CranialNerveExam
        '
        Me.ConfigureFieldMemo(Me.CranialNerveExam, "CranialNerveExam", 137)
        ' CranialNerveExam, field 137, completes rows 22/23.
        Me.EntGrid.Controls.Add(Me.LblCranialNerveExam, 1, 22)
        Me.EntGrid.Controls.Add(Me.CranialNerveExam, 1, 23)
        '
        'LblAudiogramResults
        '
        Me.ConfigureFieldLabel(Me.LblAudiogramResults, "LblAudiogramResults", "Audiogram Results")
        '
        'AudiogramResults
        '
        Me.ConfigureFieldMemo(Me.AudiogramResults, "AudiogramResults", 138)
        ' AudiogramResults, field 138, opens rows 24/25.
        Me.EntGrid.Controls.Add(Me.LblAudiogramResults, 0, 24)
        Me.EntGrid.Controls.Add(Me.AudiogramResults, 0, 25)
        '
        'LblTympanometry
        '
        Me.ConfigureFieldLabel(Me.LblTympanometry, "LblTympanometry", "Tympanometry")
        '
        'Tympanometry
        '
        Me.ConfigureFieldMemo(Me.Tympanometry, "Tympanometry", 139)
        ' Tympanometry, field 139, completes rows 24/25.
        Me.EntGrid.Controls.Add(Me.LblTympanometry, 1, 24)
        Me.EntGrid.Controls.Add(Me.Tympanometry, 1, 25)
        '
        'LblNasalEndoscopy
        '
        Me.ConfigureFieldLabel(Me.LblNasalEndoscopy, "LblNasalEndoscopy", "Nasal Endoscopy")
        '
        'NasalEndoscopy
        '
        Me.ConfigureFieldMemo(Me.NasalEndoscopy, "NasalEndoscopy", 140)
        ' NasalEndoscopy, field 140, opens rows 26/27.
        Me.EntGrid.Controls.Add(Me.LblNasalEndoscopy, 0, 26)
        Me.EntGrid.Controls.Add(Me.NasalEndoscopy, 0, 27)
        '
        'LblLaryngoscopy
        '
        Me.ConfigureFieldLabel(Me.LblLaryngoscopy, "LblLaryngoscopy", "Laryngoscopy")
        '
        'Laryngoscopy
        '
        Me.ConfigureFieldMemo(Me.Laryngoscopy, "Laryngoscopy", 141)
        ' Laryngoscopy, field 141, completes rows 26/27.
        Me.EntGrid.Controls.Add(Me.LblLaryngoscopy, 1, 26)
        Me.EntGrid.Controls.Add(Me.Laryngoscopy, 1, 27)
        '
        'LblEntDiagnosis
        '
        Me.ConfigureFieldLabel(Me.LblEntDiagnosis, "LblEntDiagnosis", "ENT Diagnosis")
        '
        'EntDiagnosis
        '
        Me.ConfigureFieldMemo(Me.EntDiagnosis, "EntDiagnosis", 142)
        ' EntDiagnosis, field 142, opens the last row pair, 28/29.
        Me.EntGrid.Controls.Add(Me.LblEntDiagnosis, 0, 28)
        Me.EntGrid.Controls.Add(Me.EntDiagnosis, 0, 29)
        '
        'LblEntPlan
        '
        Me.ConfigureFieldLabel(Me.LblEntPlan, "LblEntPlan", "ENT Plan")
        '
        'EntPlan
        '
        Me.ConfigureFieldMemo(Me.EntPlan, "EntPlan", 143)
        ' EntPlan, field 143, closes the 30-value ENT array in column 1.
        Me.EntGrid.Controls.Add(Me.LblEntPlan, 1, 28)
        Me.EntGrid.Controls.Add(Me.EntPlan, 1, 29)
        '
        'DentalGrid
        '
        Me.ConfigureFieldGrid(Me.DentalGrid, "DentalGrid", New Single(){22.0!, 66.0!, 22.0!, 66.0!, 22.0!, 66.0!, 22.0!, 32.0!, 22.0!, 66.0!, 22.0!, 66.0!, 22.0!, 32.0!, 22.0!, 66.0!, 22.0!, 32.0!, 22.0!, 66.0!, 22.0!, 66.0!, 22.0!, 66.0!})
        '
        'LblDentalNote
        '
        Me.ConfigureFieldLabel(Me.LblDentalNote, "LblDentalNote", "Dental Notes")
        '
        'DentalNote
        '
        Me.ConfigureFieldMemo(Me.DentalNote, "DentalNote", 144)
        ' DentalNote, field 144, is not spanned, unlike the opening notes of the gynecology, ENT
        ' and pediatrics grids; DentalChiefComplaint shares its rows.
        Me.DentalGrid.Controls.Add(Me.LblDentalNote, 0, 0)
        Me.DentalGrid.Controls.Add(Me.DentalNote, 0, 1)
        '
        'LblDentalChiefComplaint
        '
        Me.ConfigureFieldLabel(Me.LblDentalChiefComplaint, "LblDentalChiefComplaint", "Dental Chief Complaint")
        '
        'DentalChiefComplaint
        '
        Me.ConfigureFieldMemo(Me.DentalChiefComplaint, "DentalChiefComplaint", 145)
        ' DentalChiefComplaint, field 145, completes rows 0/1.
        Me.DentalGrid.Controls.Add(Me.LblDentalChiefComplaint, 1, 0)
        Me.DentalGrid.Controls.Add(Me.DentalChiefComplaint, 1, 1)
        '
        'LblMedicalDentalHistoryReview
        '
        Me.ConfigureFieldLabel(Me.LblMedicalDentalHistoryReview, "LblMedicalDentalHistoryReview", "Medical Dental History Review")
        '
        'MedicalDentalHistoryReview
        '
        Me.ConfigureFieldMemo(Me.MedicalDentalHistoryReview, "MedicalDentalHistoryReview", 146)
        ' MedicalDentalHistoryReview, field 146, opens rows 2/3.
        Me.DentalGrid.Controls.Add(Me.LblMedicalDentalHistoryReview, 0, 2)
        Me.DentalGrid.Controls.Add(Me.MedicalDentalHistoryReview, 0, 3)
        '
        'LblDentalHistory
        '
        Me.ConfigureFieldLabel(Me.LblDentalHistory, "LblDentalHistory", "Dental History")
        '
        'DentalHistory
        '
        Me.ConfigureFieldMemo(Me.DentalHistory, "DentalHistory", 147)
        ' DentalHistory, field 147, completes rows 2/3.
        Me.DentalGrid.Controls.Add(Me.LblDentalHistory, 1, 2)
        Me.DentalGrid.Controls.Add(Me.DentalHistory, 1, 3)
        '
        'LblPainHistory
        '
        Me.ConfigureFieldLabel(Me.LblPainHistory, "LblPainHistory", "Pain History")
        '
        'PainHistory
        '
        Me.ConfigureFieldMemo(Me.PainHistory, "PainHistory", 148)
        ' PainHistory, field 148, opens rows 4/5.
        Me.DentalGrid.Controls.Add(Me.LblPainHistory, 0, 4)
        Me.DentalGrid.Controls.Add(Me.PainHistory, 0, 5)
        '
        'LblOralHygieneHabits
        '
        Me.ConfigureFieldLabel(Me.LblOralHygieneHabits, "LblOralHygieneHabits", "Oral Hygiene Habits")
        '
        'OralHygieneHabits
        '
        Me.ConfigureFieldMemo(Me.OralHygieneHabits, "OralHygieneHabits", 149)
        ' OralHygieneHabits, field 149, completes rows 4/5.
        Me.DentalGrid.Controls.Add(Me.LblOralHygieneHabits, 1, 4)
        Me.DentalGrid.Controls.Add(Me.OralHygieneHabits, 1, 5)
        '
        'LblTobaccoUse
        '
        Me.ConfigureFieldLabel(Me.LblTobaccoUse, "LblTobaccoUse", "Tobacco Use")
        '
        'TobaccoUse
        '
        Me.ConfigureFieldCombo(Me.TobaccoUse, "TobaccoUse", 150)
        ' Four entries: the blank, No, Yes and Former; the SmokingStatus list in the profile grid
        ' uses different wording.
        Me.TobaccoUse.Properties.Items.AddRange(New Object() {"", "No", "Yes", "Former"})
        ' TobaccoUse, field 150, on rows 6/7, gives the first 32, at index 7 of the dental array.
        Me.DentalGrid.Controls.Add(Me.LblTobaccoUse, 0, 6)
        Me.DentalGrid.Controls.Add(Me.TobaccoUse, 0, 7)
        ' Spanned, so ExtraOralHeadNeckExam opens a new pair at row 8.
        Me.DentalGrid.SetColumnSpan(Me.LblTobaccoUse, 2)
        Me.DentalGrid.SetColumnSpan(Me.TobaccoUse, 2)
        '
        'LblExtraOralHeadNeckExam
        '
        Me.ConfigureFieldLabel(Me.LblExtraOralHeadNeckExam, "LblExtraOralHeadNeckExam", "Extra Oral Head Neck Exam")
        '
        'ExtraOralHeadNeckExam
        '
        Me.ConfigureFieldMemo(Me.ExtraOralHeadNeckExam, "ExtraOralHeadNeckExam", 151)
        ' ExtraOralHeadNeckExam, field 151, opens rows 8/9.
        Me.DentalGrid.Controls.Add(Me.LblExtraOralHeadNeckExam, 0, 8)
        Me.DentalGrid.Controls.Add(Me.ExtraOralHeadNeckExam, 0, 9)
        '
        'LblTMJAssessment
        '
        Me.ConfigureFieldLabel(Me.LblTMJAssessment, "LblTMJAssessment", "TMJ Assessment")
        '
        'TMJAssessment
        '
        Me.ConfigureFieldMemo(Me.TMJAssessment, "TMJAssessment", 152)
        ' TMJAssessment, field 152, completes rows 8/9.
        Me.DentalGrid.Controls.Add(Me.LblTMJAssessment, 1, 8)
        Me.DentalGrid.Controls.Add(Me.TMJAssessment, 1, 9)
        '
        'LblOralMucosaAssessment
        '
        Me.ConfigureFieldLabel(Me.LblOralMucosaAssessment, "LblOralMucosaAssessment", "Oral Mucosa Assessment")
        '
        'OralMucosaAssessment
        '
        Me.ConfigureFieldMemo(Me.OralMucosaAssessment, "OralMucosaAssessment", 153)
        ' OralMucosaAssessment, field 153, opens rows 10/11.
        Me.DentalGrid.Controls.Add(Me.LblOralMucosaAssessment, 0, 10)
        Me.DentalGrid.Controls.Add(Me.OralMucosaAssessment, 0, 11)
        '
        'LblTeethFindingsSummary
        '
        Me.ConfigureFieldLabel(Me.LblTeethFindingsSummary, "LblTeethFindingsSummary", "Teeth Findings Summary")
        '
        'TeethFindingsSummary
        '
        Me.ConfigureFieldMemo(Me.TeethFindingsSummary, "TeethFindingsSummary", 154)
        ' TeethFindingsSummary, field 154, completes rows 10/11.
        Me.DentalGrid.Controls.Add(Me.LblTeethFindingsSummary, 1, 10)
        Me.DentalGrid.Controls.Add(Me.TeethFindingsSummary, 1, 11)
        '
        'LblMissingTeeth
        '
        Me.ConfigureFieldLabel(Me.LblMissingTeeth, "LblMissingTeeth", "Missing Teeth")
        '
        'MissingTeeth
        '
        Me.ConfigureFieldCombo(Me.MissingTeeth, "MissingTeeth", 155)
        ' MissingTeeth, field 155, is a combo with no AddRange here, on rows 12/13.
        Me.DentalGrid.Controls.Add(Me.LblMissingTeeth, 0, 12)
        Me.DentalGrid.Controls.Add(Me.MissingTeeth, 0, 13)
        '
        'LblCariesRiskAssessment
        '
        Me.ConfigureFieldLabel(Me.LblCariesRiskAssessment, "LblCariesRiskAssessment", "Caries Risk Assessment")
        '
        'CariesRiskAssessment
        '
        Me.ConfigureFieldCombo(Me.CariesRiskAssessment, "CariesRiskAssessment", 156)
        ' Four entries: the blank, Low, Moderate and High.
        Me.CariesRiskAssessment.Properties.Items.AddRange(New Object() {"", "Low", "Moderate", "High"})
        ' CariesRiskAssessment, field 156, completes rows 12/13; row 13 is 32.
        Me.DentalGrid.Controls.Add(Me.LblCariesRiskAssessment, 1, 12)
        Me.DentalGrid.Controls.Add(Me.CariesRiskAssessment, 1, 13)
        '
        'LblPeriodontalAssessment
        '
        Me.ConfigureFieldLabel(Me.LblPeriodontalAssessment, "LblPeriodontalAssessment", "Periodontal Assessment")
        '
        'PeriodontalAssessment
        '
        Me.ConfigureFieldMemo(Me.PeriodontalAssessment, "PeriodontalAssessment", 157)
        ' PeriodontalAssessment, field 157, opens rows 14/15.
        Me.DentalGrid.Controls.Add(Me.LblPeriodontalAssessment, 0, 14)
        Me.DentalGrid.Controls.Add(Me.PeriodontalAssessment, 0, 15)
        '
        'LblOcclusionAssessment
        '
        Me.ConfigureFieldLabel(Me.LblOcclusionAssessment, "LblOcclusionAssessment", "Occlusion Assessment")
        '
        'OcclusionAssessment
        '
        Me.ConfigureFieldMemo(Me.OcclusionAssessment, "OcclusionAssessment", 158)
        ' OcclusionAssessment, field 158, completes rows 14/15.
        Me.DentalGrid.Controls.Add(Me.LblOcclusionAssessment, 1, 14)
        Me.DentalGrid.Controls.Add(Me.OcclusionAssessment, 1, 15)
        '
        'LblRadiographsTaken
        '
        Me.ConfigureFieldLabel(Me.LblRadiographsTaken, "LblRadiographsTaken", "Radiographs Taken")
        '
        'RadiographsTaken
        '
        Me.ConfigureFieldCombo(Me.RadiographsTaken, "RadiographsTaken", 159)
        ' RadiographsTaken, field 159, is a combo with no items added here; it sits alone on rows
        ' 16/17, giving 32 at index 17.
        Me.DentalGrid.Controls.Add(Me.LblRadiographsTaken, 0, 16)
        Me.DentalGrid.Controls.Add(Me.RadiographsTaken, 0, 17)
        ' Spanned, so RadiographInterpretation starts at row 18 in column 0.
        Me.DentalGrid.SetColumnSpan(Me.LblRadiographsTaken, 2)
        Me.DentalGrid.SetColumnSpan(Me.RadiographsTaken, 2)
        '
        'LblRadiographInterpretation
        '
        Me.ConfigureFieldLabel(Me.LblRadiographInterpretation, "LblRadiographInterpretation", "Radiograph Interpretation")
        '
        'RadiographInterpretation
        '
        Me.ConfigureFieldMemo(Me.RadiographInterpretation, "RadiographInterpretation", 160)
        ' RadiographInterpretation, field 160, opens rows 18/19.
        Me.DentalGrid.Controls.Add(Me.LblRadiographInterpretation, 0, 18)
        Me.DentalGrid.Controls.Add(Me.RadiographInterpretation, 0, 19)
        '
        'LblDentalDiagnosis
        '
        Me.ConfigureFieldLabel(Me.LblDentalDiagnosis, "LblDentalDiagnosis", "Dental Diagnosis")
        '
        'DentalDiagnosis
        '
        Me.ConfigureFieldMemo(Me.DentalDiagnosis, "DentalDiagnosis", 161)
        ' DentalDiagnosis, field 161, completes rows 18/19.
        Me.DentalGrid.Controls.Add(Me.LblDentalDiagnosis, 1, 18)
        Me.DentalGrid.Controls.Add(Me.DentalDiagnosis, 1, 19)
        '
        'LblDentalTreatmentPlan
        '
        Me.ConfigureFieldLabel(Me.LblDentalTreatmentPlan, "LblDentalTreatmentPlan", "Dental Treatment Plan")
        '
        'DentalTreatmentPlan
        '
        Me.ConfigureFieldMemo(Me.DentalTreatmentPlan, "DentalTreatmentPlan", 162)
        ' DentalTreatmentPlan, field 162, opens rows 20/21.
        Me.DentalGrid.Controls.Add(Me.LblDentalTreatmentPlan, 0, 20)
        Me.DentalGrid.Controls.Add(Me.DentalTreatmentPlan, 0, 21)
        '
        'LblPostTreatmentInstructions
        '
        Me.ConfigureFieldLabel(Me.LblPostTreatmentInstructions, "LblPostTreatmentInstructions", "Post Treatment Instructions")
        '
        'PostTreatmentInstructions
        '
        Me.ConfigureFieldMemo(Me.PostTreatmentInstructions, "PostTreatmentInstructions", 163)
        ' PostTreatmentInstructions, field 163, completes rows 20/21.
        Me.DentalGrid.Controls.Add(Me.LblPostTreatmentInstructions, 1, 20)
        Me.DentalGrid.Controls.Add(Me.PostTreatmentInstructions, 1, 21)
        '
        'LblDentalPrescription
        '
        Me.ConfigureFieldLabel(Me.LblDentalPrescription, "LblDentalPrescription", "Dental Prescription")
        '
        'DentalPrescription
        '
        Me.ConfigureFieldMemo(Me.DentalPrescription, "DentalPrescription", 164)
        ' DentalPrescription, field 164, sits alone on rows 22/23, the last two of 24.
        Me.DentalGrid.Controls.Add(Me.LblDentalPrescription, 0, 22)
        Me.DentalGrid.Controls.Add(Me.DentalPrescription, 0, 23)
        ' The span fills both columns of the dental grid's final row pair.
        Me.DentalGrid.SetColumnSpan(Me.LblDentalPrescription, 2)
        Me.DentalGrid.SetColumnSpan(Me.DentalPrescription, 2)
        '
        'PediatricsGrid
        '
        Me.ConfigureFieldGrid(Me.PediatricsGrid, "PediatricsGrid", New Single(){22.0!, 66.0!, 22.0!, 32.0!, 22.0!, 32.0!, 22.0!, 32.0!, 22.0!, 32.0!, 22.0!, 32.0!, 22.0!, 66.0!, 22.0!, 66.0!, 22.0!, 66.0!, 22.0!, 66.0!})
        '
        'LblPediatricsNote
        '
        Me.ConfigureFieldLabel(Me.LblPediatricsNote, "LblPediatricsNote", "Pediatrics Notes")
        '
        'PediatricsNote
        '
        Me.ConfigureFieldMemo(Me.PediatricsNote, "PediatricsNote", 165)
        ' PediatricsNote, field 165, opens the grid on rows 0/1.
        Me.PediatricsGrid.Controls.Add(Me.LblPediatricsNote, 0, 0)
        Me.PediatricsGrid.Controls.Add(Me.PediatricsNote, 0, 1)
        ' Spanned, so the measurement combos start in column 0 at row 2.
        Me.PediatricsGrid.SetColumnSpan(Me.LblPediatricsNote, 2)
        Me.PediatricsGrid.SetColumnSpan(Me.PediatricsNote, 2)
        '
        'LblInformant
        '
        Me.ConfigureFieldLabel(Me.LblInformant, "LblInformant", "Informant")
        '
        'Informant
        '
        Me.ConfigureFieldCombo(Me.Informant, "Informant", 166)
        ' Informant, field 166, is the first pediatric combo; row 3 is 32.
        Me.PediatricsGrid.Controls.Add(Me.LblInformant, 0, 2)
        Me.PediatricsGrid.Controls.Add(Me.Informant, 0, 3)
        '
        'LblGrowthWeight
        '
        Me.ConfigureFieldLabel(Me.LblGrowthWeight, "LblGrowthWeight", "Growth Weight")
        '
        'GrowthWeight
        '
        Me.ConfigureFieldCombo(Me.GrowthWeight, "GrowthWeight", 167)
        ' GrowthWeight, field 167, takes column 1 of rows 2/3.
        Me.PediatricsGrid.Controls.Add(Me.LblGrowthWeight, 1, 2)
        Me.PediatricsGrid.Controls.Add(Me.GrowthWeight, 1, 3)
        '
        'LblGrowthWeightPercentile
        '
        Me.ConfigureFieldLabel(Me.LblGrowthWeightPercentile, "LblGrowthWeightPercentile", "Growth Weight Percentile")
        '
        'GrowthWeightPercentile
        '
        Me.ConfigureFieldCombo(Me.GrowthWeightPercentile, "GrowthWeightPercentile", 168)
        ' GrowthWeightPercentile, field 168, falls to column 0 of rows 4/5. Each measurement and
        ' its percentile therefore sit diagonally rather than side by side.
        Me.PediatricsGrid.Controls.Add(Me.LblGrowthWeightPercentile, 0, 4)
        Me.PediatricsGrid.Controls.Add(Me.GrowthWeightPercentile, 0, 5)
        '
        'LblGrowthHeight
        '
        Me.ConfigureFieldLabel(Me.LblGrowthHeight, "LblGrowthHeight", "Growth Height")
        '
        'GrowthHeight
        '
        Me.ConfigureFieldCombo(Me.GrowthHeight, "GrowthHeight", 169)
        ' GrowthHeight, field 169, completes rows 4/5.
        Me.PediatricsGrid.Controls.Add(Me.LblGrowthHeight, 1, 4)
        Me.PediatricsGrid.Controls.Add(Me.GrowthHeight, 1, 5)
        '
        'LblGrowthHeightPercentile
        '
        Me.ConfigureFieldLabel(Me.LblGrowthHeightPercentile, "LblGrowthHeightPercentile", "Growth Height Percentile")
        '
        'GrowthHeightPercentile
        '
        Me.ConfigureFieldCombo(Me.GrowthHeightPercentile, "GrowthHeightPercentile", 170)
        ' GrowthHeightPercentile, field 170, is again one row pair below and to the left of its
        ' measurement.
        Me.PediatricsGrid.Controls.Add(Me.LblGrowthHeightPercentile, 0, 6)
        Me.PediatricsGrid.Controls.Add(Me.GrowthHeightPercentile, 0, 7)
        '
        'LblHeadCircumference
        '
        Me.ConfigureFieldLabel(Me.LblHeadCircumference, "LblHeadCircumference", "Head Circumference")
        '
        'HeadCircumference
        '
        Me.ConfigureFieldCombo(Me.HeadCircumference, "HeadCircumference", 171)
        ' HeadCircumference, field 171, completes rows 6/7.
        Me.PediatricsGrid.Controls.Add(Me.LblHeadCircumference, 1, 6)
        Me.PediatricsGrid.Controls.Add(Me.HeadCircumference, 1, 7)
        '
        'LblHeadCircumferencePercentile
        '
        Me.ConfigureFieldLabel(Me.LblHeadCircumferencePercentile, "LblHeadCircumferencePercentile", "Head Circumference Percentile")
        '
        'HeadCircumferencePercentile
        '
        Me.ConfigureFieldCombo(Me.HeadCircumferencePercentile, "HeadCircumferencePercentile", 172)
        ' HeadCircumferencePercentile, field 172, opens rows 8/9.
        Me.PediatricsGrid.Controls.Add(Me.LblHeadCircumferencePercentile, 0, 8)
        Me.PediatricsGrid.Controls.Add(Me.HeadCircumferencePercentile, 0, 9)
        '
        'LblBMI
        '
        Me.ConfigureFieldLabel(Me.LblBMI, "LblBMI", "BMI")
        '
        'BMI
        '
        Me.ConfigureFieldCombo(Me.BMI, "BMI", 173)
        ' BMI, field 173, completes rows 8/9.
        Me.PediatricsGrid.Controls.Add(Me.LblBMI, 1, 8)
        Me.PediatricsGrid.Controls.Add(Me.BMI, 1, 9)
        '
        'LblBMIPercentile
        '
        Me.ConfigureFieldLabel(Me.LblBMIPercentile, "LblBMIPercentile", "BMI Percentile")
        '
        'BMIPercentile
        '
        Me.ConfigureFieldCombo(Me.BMIPercentile, "BMIPercentile", 174)
        ' BMIPercentile, field 174, is the ninth pediatric combo and sits alone on rows 10/11,
        ' giving the last 32 at index 11.
        Me.PediatricsGrid.Controls.Add(Me.LblBMIPercentile, 0, 10)
        Me.PediatricsGrid.Controls.Add(Me.BMIPercentile, 0, 11)
        ' Spanned, so the pediatric memos restart in column 0 at row 12.
        Me.PediatricsGrid.SetColumnSpan(Me.LblBMIPercentile, 2)
        Me.PediatricsGrid.SetColumnSpan(Me.BMIPercentile, 2)
        '
        'LblPediatricVitalSigns
        '
        Me.ConfigureFieldLabel(Me.LblPediatricVitalSigns, "LblPediatricVitalSigns", "Pediatric Vital Signs")
        '
        'PediatricVitalSigns
        '
        Me.ConfigureFieldMemo(Me.PediatricVitalSigns, "PediatricVitalSigns", 175)
        ' PediatricVitalSigns, field 175, is a memo, so row 13 returns to 66.
        Me.PediatricsGrid.Controls.Add(Me.LblPediatricVitalSigns, 0, 12)
        Me.PediatricsGrid.Controls.Add(Me.PediatricVitalSigns, 0, 13)
        '
        'LblPediatricChiefComplaint
        '
        Me.ConfigureFieldLabel(Me.LblPediatricChiefComplaint, "LblPediatricChiefComplaint", "Pediatric Chief Complaint")
        '
        'PediatricChiefComplaint
        '
        Me.ConfigureFieldMemo(Me.PediatricChiefComplaint, "PediatricChiefComplaint", 176)
        ' PediatricChiefComplaint, field 176, completes rows 12/13.
        Me.PediatricsGrid.Controls.Add(Me.LblPediatricChiefComplaint, 1, 12)
        Me.PediatricsGrid.Controls.Add(Me.PediatricChiefComplaint, 1, 13)
        '
        'LblPediatricExamination
        '
        Me.ConfigureFieldLabel(Me.LblPediatricExamination, "LblPediatricExamination", "Pediatric Examination")
        '
        'PediatricExamination
        '
        Me.ConfigureFieldMemo(Me.PediatricExamination, "PediatricExamination", 177)
        ' PediatricExamination, field 177, opens rows 14/15.
        Me.PediatricsGrid.Controls.Add(Me.LblPediatricExamination, 0, 14)
        Me.PediatricsGrid.Controls.Add(Me.PediatricExamination, 0, 15)
        '
        'LblDevelopmentalScreening
        '
        Me.ConfigureFieldLabel(Me.LblDevelopmentalScreening, "LblDevelopmentalScreening", "Developmental Screening")
        '
        'DevelopmentalScreening
        '
        Me.ConfigureFieldMemo(Me.DevelopmentalScreening, "DevelopmentalScreening", 178)
        ' DevelopmentalScreening, field 178, completes rows 14/15.
        Me.PediatricsGrid.Controls.Add(Me.LblDevelopmentalScreening, 1, 14)
        Me.PediatricsGrid.Controls.Add(Me.DevelopmentalScreening, 1, 15)
        '
        'LblPediatricAssessment
        '
        Me.ConfigureFieldLabel(Me.LblPediatricAssessment, "LblPediatricAssessment", "Pediatric Assessment")
        '
        'PediatricAssessment
        '
        Me.ConfigureFieldMemo(Me.PediatricAssessment, "PediatricAssessment", 179)
        ' PediatricAssessment, field 179, opens rows 16/17.
        Me.PediatricsGrid.Controls.Add(Me.LblPediatricAssessment, 0, 16)
        Me.PediatricsGrid.Controls.Add(Me.PediatricAssessment, 0, 17)
        '
        'LblPediatricPlan
        '
        Me.ConfigureFieldLabel(Me.LblPediatricPlan, "LblPediatricPlan", "Pediatric Plan")
        '
        'PediatricPlan
        '
        Me.ConfigureFieldMemo(Me.PediatricPlan, "PediatricPlan", 180)
        ' PediatricPlan, field 180, completes rows 16/17.
        Me.PediatricsGrid.Controls.Add(Me.LblPediatricPlan, 1, 16)
        Me.PediatricsGrid.Controls.Add(Me.PediatricPlan, 1, 17)
        '
        'LblAnticipatoryGuidance
        '
        Me.ConfigureFieldLabel(Me.LblAnticipatoryGuidance, "LblAnticipatoryGuidance", "Anticipatory Guidance")
        '
        'AnticipatoryGuidance
        '
        Me.ConfigureFieldMemo(Me.AnticipatoryGuidance, "AnticipatoryGuidance", 181)
        ' AnticipatoryGuidance, field 181, sits alone on rows 18/19, closing the 20-value array.
        Me.PediatricsGrid.Controls.Add(Me.LblAnticipatoryGuidance, 0, 18)
        Me.PediatricsGrid.Controls.Add(Me.AnticipatoryGuidance, 0, 19)
        ' The span fills both columns of the final pediatric row pair.
        Me.PediatricsGrid.SetColumnSpan(Me.LblAnticipatoryGuidance, 2)
        Me.PediatricsGrid.SetColumnSpan(Me.AnticipatoryGuidance, 2)
        '
        'DermatologyGrid
        '
        Me.ConfigureFieldGrid(Me.DermatologyGrid, "DermatologyGrid", New Single(){22.0!, 66.0!, 22.0!, 32.0!, 22.0!, 66.0!, 22.0!, 32.0!, 22.0!, 66.0!, 22.0!, 66.0!, 22.0!, 32.0!, 22.0!, 32.0!, 22.0!, 32.0!, 22.0!, 66.0!, 22.0!, 66.0!, 22.0!, 32.0!, 22.0!, 66.0!, 22.0!, 66.0!})
        '
        'LblSkinComplaint
        '
        Me.ConfigureFieldLabel(Me.LblSkinComplaint, "LblSkinComplaint", "Skin Complaint")
        '
        'SkinComplaint
        '
        Me.ConfigureFieldMemo(Me.SkinComplaint, "SkinComplaint", 182)
        ' SkinComplaint, field 182, opens the dermatology grid on rows 0/1.
        Me.DermatologyGrid.Controls.Add(Me.LblSkinComplaint, 0, 0)
        Me.DermatologyGrid.Controls.Add(Me.SkinComplaint, 0, 1)
        ' Spanned, so OnsetDuration starts in column 0 at row 2.
        Me.DermatologyGrid.SetColumnSpan(Me.LblSkinComplaint, 2)
        Me.DermatologyGrid.SetColumnSpan(Me.SkinComplaint, 2)
        '
        'LblOnsetDuration
        '
        Me.ConfigureFieldLabel(Me.LblOnsetDuration, "LblOnsetDuration", "Onset Duration")
        '
        'OnsetDuration
        '
        Me.ConfigureFieldCombo(Me.OnsetDuration, "OnsetDuration", 183)
        ' OnsetDuration, field 183, is a combo with no AddRange here; row 3 is 32.
        Me.DermatologyGrid.Controls.Add(Me.LblOnsetDuration, 0, 2)
        Me.DermatologyGrid.Controls.Add(Me.OnsetDuration, 0, 3)
        '
        'LblInitialSite
        '
        Me.ConfigureFieldLabel(Me.LblInitialSite, "LblInitialSite", "Initial Site")
        '
        'InitialSite
        '
        Me.ConfigureFieldCombo(Me.InitialSite, "InitialSite", 184)
        ' InitialSite, field 184, completes rows 2/3.
        Me.DermatologyGrid.Controls.Add(Me.LblInitialSite, 1, 2)
        Me.DermatologyGrid.Controls.Add(Me.InitialSite, 1, 3)
        '
        'LblSpreadPattern
        '
        Me.ConfigureFieldLabel(Me.LblSpreadPattern, "LblSpreadPattern", "Spread Pattern")
        '
        'SpreadPattern
        '
        Me.ConfigureFieldMemo(Me.SpreadPattern, "SpreadPattern", 185)
        ' SpreadPattern, field 185, is a memo on rows 4/5, giving 66 at index 5.
        Me.DermatologyGrid.Controls.Add(Me.LblSpreadPattern, 0, 4)
        Me.DermatologyGrid.Controls.Add(Me.SpreadPattern, 0, 5)
        ' Spanned, so Pruritus starts in column 0 at row 6.
        Me.DermatologyGrid.SetColumnSpan(Me.LblSpreadPattern, 2)
        Me.DermatologyGrid.SetColumnSpan(Me.SpreadPattern, 2)
        '
        'LblPruritus
        '
        Me.ConfigureFieldLabel(Me.LblPruritus, "LblPruritus", "Pruritus")
        '
        'Pruritus
        '
        Me.ConfigureFieldCombo(Me.Pruritus, "Pruritus", 186)
        ' Five entries on the same blank-to-Severe scale as Swelling and Dysmenorrhea.
        Me.Pruritus.Properties.Items.AddRange(New Object() {"", "No", "Mild", "Moderate", "Severe"})
        ' Pruritus, field 186, opens rows 6/7.
        Me.DermatologyGrid.Controls.Add(Me.LblPruritus, 0, 6)
        Me.DermatologyGrid.Controls.Add(Me.Pruritus, 0, 7)
        '
        'LblPain
        '
        Me.ConfigureFieldLabel(Me.LblPain, "LblPain", "Pain")
        '
        'Pain
        '
        Me.ConfigureFieldCombo(Me.Pain, "Pain", 187)
        ' This list is identical to the Pruritus list and is added to this control separately.
        Me.Pain.Properties.Items.AddRange(New Object() {"", "No", "Mild", "Moderate", "Severe"})
        ' Pain, field 187, completes rows 6/7.
        Me.DermatologyGrid.Controls.Add(Me.LblPain, 1, 6)
        Me.DermatologyGrid.Controls.Add(Me.Pain, 1, 7)
        '
        'LblDrugExposure
        '
        Me.ConfigureFieldLabel(Me.LblDrugExposure, "LblDrugExposure", "Drug Exposure")
        '
        'DrugExposure
        '
        Me.ConfigureFieldMemo(Me.DrugExposure, "DrugExposure", 188)
        ' DrugExposure, field 188, opens rows 8/9.
        Me.DermatologyGrid.Controls.Add(Me.LblDrugExposure, 0, 8)
        Me.DermatologyGrid.Controls.Add(Me.DrugExposure, 0, 9)
        '
        'LblOccupationalExposure
        '
        Me.ConfigureFieldLabel(Me.LblOccupationalExposure, "LblOccupationalExposure", "Occupational Exposure")
        '
        'OccupationalExposure
        '
        Me.ConfigureFieldMemo(Me.OccupationalExposure, "OccupationalExposure", 189)
        ' OccupationalExposure, field 189, completes rows 8/9; the Occupation combo in the profile
        ' grid is a separate control.
        Me.DermatologyGrid.Controls.Add(Me.LblOccupationalExposure, 1, 8)
        Me.DermatologyGrid.Controls.Add(Me.OccupationalExposure, 1, 9)
        '
        'LblSunExposure
        '
        Me.ConfigureFieldLabel(Me.LblSunExposure, "LblSunExposure", "Sun Exposure")
        '
        'SunExposure
        '
        Me.ConfigureFieldMemo(Me.SunExposure, "SunExposure", 190)
        ' SunExposure, field 190, opens rows 10/11.
        Me.DermatologyGrid.Controls.Add(Me.LblSunExposure, 0, 10)
        Me.DermatologyGrid.Controls.Add(Me.SunExposure, 0, 11)
        '
        'LblTravelHistory
        '
        Me.ConfigureFieldLabel(Me.LblTravelHistory, "LblTravelHistory", "Travel History")
        '
        'TravelHistory
        '
        Me.ConfigureFieldMemo(Me.TravelHistory, "TravelHistory", 191)
        ' TravelHistory, field 191, completes rows 10/11.
        Me.DermatologyGrid.Controls.Add(Me.LblTravelHistory, 1, 10)
        Me.DermatologyGrid.Controls.Add(Me.TravelHistory, 1, 11)
        '
        'LblPrimaryMorphology
        '
        Me.ConfigureFieldLabel(Me.LblPrimaryMorphology, "LblPrimaryMorphology", "Primary Morphology")
        '
        'PrimaryMorphology
        '
        Me.ConfigureFieldCombo(Me.PrimaryMorphology, "PrimaryMorphology", 192)
        ' PrimaryMorphology, field 192, opens the three morphology combo rows, 13, 15 and 17.
        Me.DermatologyGrid.Controls.Add(Me.LblPrimaryMorphology, 0, 12)
        Me.DermatologyGrid.Controls.Add(Me.PrimaryMorphology, 0, 13)
        '
        'LblSecondaryChanges
        '
        Me.ConfigureFieldLabel(Me.LblSecondaryChanges, "LblSecondaryChanges", "Secondary Changes")
        '
        'SecondaryChanges
        '
        Me.ConfigureFieldCombo(Me.SecondaryChanges, "SecondaryChanges", 193)
        ' SecondaryChanges, field 193, completes rows 12/13.
        Me.DermatologyGrid.Controls.Add(Me.LblSecondaryChanges, 1, 12)
        Me.DermatologyGrid.Controls.Add(Me.SecondaryChanges, 1, 13)
        '
        'LblColor
        '
        Me.ConfigureFieldLabel(Me.LblColor, "LblColor", "Color")
        '
        'Color
        '
        Me.ConfigureFieldCombo(Me.Color, "Color", 194)
        ' Color, field 194, opens rows 14/15.
        Me.DermatologyGrid.Controls.Add(Me.LblColor, 0, 14)
        Me.DermatologyGrid.Controls.Add(Me.Color, 0, 15)
        '
        'LblShape
        '
        Me.ConfigureFieldLabel(Me.LblShape, "LblShape", "Shape")
        '
        'Shape
        '
        Me.ConfigureFieldCombo(Me.Shape, "Shape", 195)
        ' Shape, field 195, completes rows 14/15.
        Me.DermatologyGrid.Controls.Add(Me.LblShape, 1, 14)
        Me.DermatologyGrid.Controls.Add(Me.Shape, 1, 15)
        '
        'LblArrangement
        '
        Me.ConfigureFieldLabel(Me.LblArrangement, "LblArrangement", "Arrangement")
        '
        'Arrangement
        '
        Me.ConfigureFieldCombo(Me.Arrangement, "Arrangement", 196)
        ' Arrangement, field 196, opens rows 16/17.
        Me.DermatologyGrid.Controls.Add(Me.LblArrangement, 0, 16)
        Me.DermatologyGrid.Controls.Add(Me.Arrangement, 0, 17)
        '
        'LblDistribution
        '
        Me.ConfigureFieldLabel(Me.LblDistribution, "LblDistribution", "Distribution")
        '
        'Distribution
        '
        Me.ConfigureFieldCombo(Me.Distribution, "Distribution", 197)
        ' Distribution, field 197, completes the last morphology pair; none of the six gets an
        ' AddRange here.
        Me.DermatologyGrid.Controls.Add(Me.LblDistribution, 1, 16)
        Me.DermatologyGrid.Controls.Add(Me.Distribution, 1, 17)
        '
        'LblScalpFindings
        '
        Me.ConfigureFieldLabel(Me.LblScalpFindings, "LblScalpFindings", "Scalp Findings")
        '
        'ScalpFindings
        '
        Me.ConfigureFieldMemo(Me.ScalpFindings, "ScalpFindings", 198)
        ' ScalpFindings, field 198, opens rows 18/19.
        Me.DermatologyGrid.Controls.Add(Me.LblScalpFindings, 0, 18)
        Me.DermatologyGrid.Controls.Add(Me.ScalpFindings, 0, 19)
        '
        'LblNailFindings
        '
        Me.ConfigureFieldLabel(Me.LblNailFindings, "LblNailFindings", "Nail Findings")
        '
        'NailFindings
        '
        Me.ConfigureFieldMemo(Me.NailFindings, "NailFindings", 199)
        ' NailFindings, field 199, completes rows 18/19.
        Me.DermatologyGrid.Controls.Add(Me.LblNailFindings, 1, 18)
        Me.DermatologyGrid.Controls.Add(Me.NailFindings, 1, 19)
        '
        'LblMucosalFindings
        '
        Me.ConfigureFieldLabel(Me.LblMucosalFindings, "LblMucosalFindings", "Mucosal Findings")
        '
        'MucosalFindings
        '
        Me.ConfigureFieldMemo(Me.MucosalFindings, "MucosalFindings", 200)
        ' MucosalFindings, field 200, sits alone on rows 20/21.
        Me.DermatologyGrid.Controls.Add(Me.LblMucosalFindings, 0, 20)
        Me.DermatologyGrid.Controls.Add(Me.MucosalFindings, 0, 21)
        ' Spanned, so BodySurfaceArea starts at row 22.
        Me.DermatologyGrid.SetColumnSpan(Me.LblMucosalFindings, 2)
        Me.DermatologyGrid.SetColumnSpan(Me.MucosalFindings, 2)
        '
        'LblBodySurfaceArea
        '
        Me.ConfigureFieldLabel(Me.LblBodySurfaceArea, "LblBodySurfaceArea", "Body Surface Area")
        '
        'BodySurfaceArea
        '
        Me.ConfigureFieldCombo(Me.BodySurfaceArea, "BodySurfaceArea", 201)
        ' BodySurfaceArea, field 201, is a combo alone on rows 22/23, giving 32 at index 23.
        Me.DermatologyGrid.Controls.Add(Me.LblBodySurfaceArea, 0, 22)
        Me.DermatologyGrid.Controls.Add(Me.BodySurfaceArea, 0, 23)
        ' The span keeps column 1 of rows 22/23 empty.
        Me.DermatologyGrid.SetColumnSpan(Me.LblBodySurfaceArea, 2)
        Me.DermatologyGrid.SetColumnSpan(Me.BodySurfaceArea, 2)
        '
        'LblDermoscopyFindings
        '
        Me.ConfigureFieldLabel(Me.LblDermoscopyFindings, "LblDermoscopyFindings", "Dermoscopy Findings")
        '
        'DermoscopyFindings
        '
        Me.ConfigureFieldMemo(Me.DermoscopyFindings, "DermoscopyFindings", 202)
        ' DermoscopyFindings, field 202, opens rows 24/25.
        Me.DermatologyGrid.Controls.Add(Me.LblDermoscopyFindings, 0, 24)
        Me.DermatologyGrid.Controls.Add(Me.DermoscopyFindings, 0, 25)
        '
        'LblDermatologyDiagnosis
        '
        Me.ConfigureFieldLabel(Me.LblDermatologyDiagnosis, "LblDermatologyDiagnosis", "Dermatology Diagnosis")
        '
        'DermatologyDiagnosis
        '
        Me.ConfigureFieldMemo(Me.DermatologyDiagnosis, "DermatologyDiagnosis", 203)
        ' DermatologyDiagnosis, field 203, completes rows 24/25.
        Me.DermatologyGrid.Controls.Add(Me.LblDermatologyDiagnosis, 1, 24)
        Me.DermatologyGrid.Controls.Add(Me.DermatologyDiagnosis, 1, 25)
        '
        'LblDermatologyPlan
        '
        Me.ConfigureFieldLabel(Me.LblDermatologyPlan, "LblDermatologyPlan", "Dermatology Plan")
        '
        'DermatologyPlan
        '
        Me.ConfigureFieldMemo(Me.DermatologyPlan, "DermatologyPlan", 204)
        ' DermatologyPlan, field 204, sits alone on rows 26/27, closing the 28-value array.
        Me.DermatologyGrid.Controls.Add(Me.LblDermatologyPlan, 0, 26)
        Me.DermatologyGrid.Controls.Add(Me.DermatologyPlan, 0, 27)
        ' The span fills both columns of the final dermatology row pair.
        Me.DermatologyGrid.SetColumnSpan(Me.LblDermatologyPlan, 2)
        Me.DermatologyGrid.SetColumnSpan(Me.DermatologyPlan, 2)
        '
        'GeneralMedicineGrid
        '
        Me.ConfigureFieldGrid(Me.GeneralMedicineGrid, "GeneralMedicineGrid", New Single(){22.0!, 66.0!, 22.0!, 66.0!})
        '
        'LblGeneralMedicineSummary
        '
        Me.ConfigureFieldLabel(Me.LblGeneralMedicineSummary, "LblGeneralMedicineSummary", "General Medicine Summary")
        '
        'GeneralMedicineSummary
        '
        Me.ConfigureFieldMemo(Me.GeneralMedicineSummary, "GeneralMedicineSummary", 205)
        ' GeneralMedicineSummary, field 205, opens the smallest grid on rows 0/1.
        Me.GeneralMedicineGrid.Controls.Add(Me.LblGeneralMedicineSummary, 0, 0)
        Me.GeneralMedicineGrid.Controls.Add(Me.GeneralMedicineSummary, 0, 1)
        '
        'LblRiskFactors
        '
        Me.ConfigureFieldLabel(Me.LblRiskFactors, "LblRiskFactors", "Risk Factors")
        '
        'RiskFactors
        '
        Me.ConfigureFieldMemo(Me.RiskFactors, "RiskFactors", 206)
        ' RiskFactors, field 206, completes rows 0/1.
        Me.GeneralMedicineGrid.Controls.Add(Me.LblRiskFactors, 1, 0)
        Me.GeneralMedicineGrid.Controls.Add(Me.RiskFactors, 1, 1)
        '
        'LblClinicalImpression
        '
        Me.ConfigureFieldLabel(Me.LblClinicalImpression, "LblClinicalImpression", "Clinical Impression")
        '
        'ClinicalImpression
        '
        Me.ConfigureFieldMemo(Me.ClinicalImpression, "ClinicalImpression", 207)
        ' ClinicalImpression, field 207, opens rows 2/3.
        Me.GeneralMedicineGrid.Controls.Add(Me.LblClinicalImpression, 0, 2)
        Me.GeneralMedicineGrid.Controls.Add(Me.ClinicalImpression, 0, 3)
        '
        'LblGeneralMedicinePlan
        '
        Me.ConfigureFieldLabel(Me.LblGeneralMedicinePlan, "LblGeneralMedicinePlan", "General Medicine Plan")
        '
        'GeneralMedicinePlan
        '
        Me.ConfigureFieldMemo(Me.GeneralMedicinePlan, "GeneralMedicinePlan", 208)
        ' GeneralMedicinePlan, field 208, is the last numbered field in the method and closes the
        ' grid's four-value array.
        Me.GeneralMedicineGrid.Controls.Add(Me.LblGeneralMedicinePlan, 1, 2)
        Me.GeneralMedicineGrid.Controls.Add(Me.GeneralMedicinePlan, 1, 3)
        '
        'SpecialtyGeneralSurgery
        '
        Me.SpecialtyGeneralSurgery.Name = "SpecialtyGeneralSurgery"
        '
        'SpecialtyUrology
        '
        Me.SpecialtyUrology.Name = "SpecialtyUrology"
        '
        'SpecialtyVascular
        '
        Me.SpecialtyVascular.Name = "SpecialtyVascular"
        '
        'SpecialtyNeurosurgery
        '
        Me.SpecialtyNeurosurgery.Name = "SpecialtyNeurosurgery"
        '
        'SpecialtyCardiorespiratory
        '
        Me.SpecialtyCardiorespiratory.Name = "SpecialtyCardiorespiratory"
        '
        'SpecialtyOperations
        '
        Me.SpecialtyOperations.Name = "SpecialtyOperations"
        '
        'SpecialtyPathology
        '
        Me.SpecialtyPathology.Name = "SpecialtyPathology"
        '
        'SpecialtyRadiology
        '
        Me.SpecialtyRadiology.Name = "SpecialtyRadiology"
        '
        'SpecialtyEmergency
        '
        Me.SpecialtyEmergency.Name = "SpecialtyEmergency"
        '
        'SpecialtyIntensiveCare
        '
        Me.SpecialtyIntensiveCare.Name = "SpecialtyIntensiveCare"
        '
        'SpecialtyInpatient
        '
        Me.SpecialtyInpatient.Name = "SpecialtyInpatient"
        '
        'SpecialtyPhysiotherapy
        '
        Me.SpecialtyPhysiotherapy.Name = "SpecialtyPhysiotherapy"
        '
        'SpecialtyEndoscopy
        '
        Me.SpecialtyEndoscopy.Name = "SpecialtyEndoscopy"
        '
        'SpecialtyHomeCare
        '
        Me.SpecialtyHomeCare.Name = "SpecialtyHomeCare"
    End Sub

End Class
