''' <summary>
''' Keeps a fixed in-memory catalogue of form fields for a general history and physical record. Each
''' entry carries a lookup key, an editor name, a caption, a section number, a profile flag, a kind
''' and its selectable options. CreateDefinitions builds the shared Definitions list once, and no
''' code here changes it afterwards. All gives callers a fresh copy of that list, Find picks one
''' entry by exact key, and SectionTitle turns a SectionNo into a heading. Every SectionNo used lies
''' in 1 to 14, so each field gets a non-empty heading.
''' </summary>
Public Class GeneralHistoryPhysicalFields
    ''' <summary>
    ''' Filled once by the shared field initializer. Find reads this list directly, and All copies
    ''' it, so its order is the order seen by every caller. No member here adds to, removes from or
    ''' reassigns it after initialization.
    ''' </summary>
    Private Shared ReadOnly Definitions As List(Of GeneralHistoryPhysicalField) = CreateDefinitions()

    ''' <summary>
    ''' The private constructor stops callers from creating instances, so the catalogue is reached
    ''' only through the shared members.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns the catalogue in definition order, not grouped by section. Callers that want section
    ''' order must sort or group on SectionNo themselves, because the first three entries belong to
    ''' sections 11, 11 and 3.
    ''' </summary>
    Public Shared ReadOnly Property All As List(Of GeneralHistoryPhysicalField)
        Get
            ' A new list is built on each read. Callers that add, remove or reorder entries in
            ' what they receive cannot disturb Definitions or what later callers get. Code that
            ' reads All in a loop therefore allocates a list every time.
            Return New List(Of GeneralHistoryPhysicalField)(Definitions)
        End Get
    End Property

    ''' <summary>
    ''' Looks up one field by its Key only; EditorName is never searched. For example,
    ''' Find("ChiefComplaint") returns the entry whose EditorName is "MainComplain", but
    ''' Find("MainComplain") returns Nothing. The scan is linear over the whole list.
    ''' </summary>
    Public Shared Function Find(ByVal key As String) As GeneralHistoryPhysicalField
        ' Entries are tested in list order, so if two entries ever shared a Key, the earlier one
        ' would always be returned.
        For Each field As GeneralHistoryPhysicalField In Definitions
            ' The comparison is ordinal, so case and culture both count. Find("chiefcomplaint") or
            ' Find("ChiefComplaint ") with a trailing space matches nothing. A Nothing key matches
            ' no entry, since every Key defined below is a non-empty string.
            If String.Equals(field.Key, key, StringComparison.Ordinal) Then
                Return field
            End If
        Next
        ' An unknown key gives Nothing rather than an exception, so callers must check the result
        ' before reading its members.
        Return Nothing
    End Function

    ''' <summary>
    ''' Maps a section number to its heading. The headings run in the same order that the sections
    ''' are numbered in CreateDefinitions. For example, HpOnset has SectionNo 3, so SectionTitle(3)
    ''' gives "History of present illness".
    ''' </summary>
    Public Shared Function SectionTitle(ByVal number As Integer) As String
        Select Case number
            Case 1
                Return "Identity and visit information"
            Case 2
                Return "Chief complaint"
            Case 3
                Return "History of present illness"
            Case 4
                Return "Past medical history"
            Case 5
                Return "Surgical and admission history"
            Case 6
                Return "Medications and allergies"
            Case 7
                Return "Family history"
            Case 8
                Return "Personal and social history"
            Case 9
                Return "Review of systems"
            Case 10
                Return "General examination and vital signs"
            Case 11
                Return "System examination"
            Case 12
                Return "Pain and function"
            Case 13
                Return "Assessment"
            Case 14
                Return "Plan"
            ' Zero, negative numbers and anything above 14 fall through to String.Empty instead of
            ' raising an error. A new section number added to the catalogue needs its own Case
            ' here, or its heading comes back blank.
            Case Else
                Return String.Empty
        End Select
    End Function

    ''' <summary>
    ''' Builds the whole catalogue by adding entries one after another. The order of the Add calls
    ''' becomes the order that All and Find see. Every entry sets Options explicitly, using an empty
    ''' array when there is nothing to choose from, so no definition leaves Options as Nothing. Kind
    ''' takes one of the strings "Text", "Choice", "Multi", "Number" or "Date".
    ''' </summary>
    Private Shared Function CreateDefinitions() As List(Of GeneralHistoryPhysicalField)
        Dim fields As New List(Of GeneralHistoryPhysicalField)

        ' These three entries come before section 1 and out of section order (11, 11, then 3).
        ' Anything that walks the list expecting ascending SectionNo will meet them first.
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "SpecialTests", .EditorName = "SpecialTests", .Caption = "Special tests", .SectionNo = 11, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "SpeculumExam", .EditorName = "SpeculumExam", .Caption = "Speculum examination", .SectionNo = 11, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "SpreadPattern", .EditorName = "SpreadPattern", .Caption = "Spread pattern", .SectionNo = 3, .IsProfile = False, .Kind = "Text", .Options = New String() {}})

        ' Section 1 holds only single-choice fields. Each one stores its allowed answers in
        ' Options, and none sets IsProfile.
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "HpVisitType", .EditorName = "HpVisitType", .Caption = "Visit type", .SectionNo = 1, .IsProfile = False, .Kind = "Choice", .Options = {"New", "Follow-up", "Emergency", "Inpatient"}})
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "HpInformationSource", .EditorName = "HpInformationSource", .Caption = "Information source", .SectionNo = 1, .IsProfile = False, .Kind = "Choice", .Options = {"Patient", "Relative", "Records", "Other"}})
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "HpInformationReliability", .EditorName = "HpInformationReliability", .Caption = "Information reliability", .SectionNo = 1, .IsProfile = False, .Kind = "Choice", .Options = {"Reliable", "Partial", "Unreliable"}})

        ' Here the Key and the EditorName differ: ChiefComplaint against MainComplain. Lookups
        ' through Find must use the Key, while the EditorName is kept as written.
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "ChiefComplaint", .EditorName = "MainComplain", .Caption = "Chief complaint", .SectionNo = 2, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "HpComplaintDuration", .EditorName = "HpComplaintDuration", .Caption = "Complaint duration", .SectionNo = 2, .IsProfile = False, .Kind = "Text", .Options = New String() {}})

        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "HistoryOfPresentIllness", .EditorName = "HistoryOfPresentIllness", .Caption = "History of present illness", .SectionNo = 3, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "HpOnset", .EditorName = "HpOnset", .Caption = "Onset", .SectionNo = 3, .IsProfile = False, .Kind = "Choice", .Options = {"Sudden", "Gradual"}})
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "HpCourse", .EditorName = "HpCourse", .Caption = "Course", .SectionNo = 3, .IsProfile = False, .Kind = "Choice", .Options = {"Improving", "Worsening", "Stable", "Intermittent"}})
        ' A Number field whose caption carries the scale (/10). Nothing in this class checks or
        ' limits the value to that range.
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "HpHpiSeverity", .EditorName = "HpHpiSeverity", .Caption = "Severity (/10)", .SectionNo = 3, .IsProfile = False, .Kind = "Number", .Options = New String() {}})
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "HpHpiSite", .EditorName = "HpHpiSite", .Caption = "Site", .SectionNo = 3, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        ' The Choice list ends with "Other". The next entry, HpCharacterOther, is a separate Text
        ' field in the same section; nothing in this list ties the two together.
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "HpCharacter", .EditorName = "HpCharacter", .Caption = "Character", .SectionNo = 3, .IsProfile = False, .Kind = "Choice", .Options = {"Sharp", "Dull", "Burning", "Pressure", "Colicky", "Other"}})
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "HpCharacterOther", .EditorName = "HpCharacterOther", .Caption = "Other character", .SectionNo = 3, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "HpRadiation", .EditorName = "HpRadiation", .Caption = "Radiation", .SectionNo = 3, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "HpAggravatingFactors", .EditorName = "HpAggravatingFactors", .Caption = "Aggravating factors", .SectionNo = 3, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "HpRelievingFactors", .EditorName = "HpRelievingFactors", .Caption = "Relieving factors", .SectionNo = 3, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "HpAssociatedSymptoms", .EditorName = "HpAssociatedSymptoms", .Caption = "Associated symptoms", .SectionNo = 3, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        ' This is the last section 3 field in the main block; SpreadPattern, also section 3, sits
        ' earlier at the top of the list.
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "HpPreviousEpisodesTreatmentResponse", .EditorName = "HpPreviousEpisodesTreatmentResponse", .Caption = "Previous episodes, investigations, treatment and response", .SectionNo = 3, .IsProfile = False, .Kind = "Text", .Options = New String() {}})

        ' IsProfile switches to True here. It stays True for every entry in sections 4 through 8
        ' and is False in all other sections. ExclusiveOption names "None known", the first entry
        ' of this field's own Options.
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "HpPastConditions", .EditorName = "HpPastConditions", .Caption = "Past conditions", .SectionNo = 4, .IsProfile = True, .Kind = "Multi", .Options = {"None known", "HTN", "DM", "IHD/Heart disease", "Heart failure", "Asthma/COPD", "CKD", "Liver disease", "Stroke/TIA", "Epilepsy", "TB", "Autoimmune disease", "Psychiatric illness", "Previous cancer", "Other"}, .ExclusiveOption = "None known"})
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "PastMedicalHistory", .EditorName = "PastMedicalHistory", .Caption = "Past medical history / other / year diagnosed", .SectionNo = 4, .IsProfile = True, .Kind = "Text", .Options = New String() {}})

        ' Section 5 mixes a status choice, free-text histories, a Date field and a yes/no
        ' complications choice. Each entry is a separate definition, with no link between them
        ' declared here.
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "HpSurgeryAdmissionStatus", .EditorName = "HpSurgeryAdmissionStatus", .Caption = "Surgery / admission status", .SectionNo = 5, .IsProfile = True, .Kind = "Choice", .Options = {"None", "Previous surgery/admission"}})
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "PastSurgicalHistory", .EditorName = "PastSurgicalHistory", .Caption = "Past surgical history", .SectionNo = 5, .IsProfile = True, .Kind = "Text", .Options = New String() {}})
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "HospitalizationHistory", .EditorName = "HospitalizationHistory", .Caption = "Hospitalization history", .SectionNo = 5, .IsProfile = True, .Kind = "Text", .Options = New String() {}})
        ' This is the only entry in the catalogue with Kind "Date", and like the Text and Number
        ' fields it has an empty Options array.
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "HpSurgeryAdmissionDate", .EditorName = "HpSurgeryAdmissionDate", .Caption = "Surgery / admission date", .SectionNo = 5, .IsProfile = True, .Kind = "Date", .Options = New String() {}})
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "HpSurgicalComplications", .EditorName = "HpSurgicalComplications", .Caption = "Surgical complications", .SectionNo = 5, .IsProfile = True, .Kind = "Choice", .Options = {"No", "Yes"}})
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "HpSurgicalComplicationDetails", .EditorName = "HpSurgicalComplicationDetails", .Caption = "Surgical complication details", .SectionNo = 5, .IsProfile = True, .Kind = "Text", .Options = New String() {}})

        ' Section 6 pairs a None/Yes status choice with free-text details, the same pattern as the
        ' surgery and complication entries above.
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "HpMedicationStatus", .EditorName = "HpMedicationStatus", .Caption = "Current medication status", .SectionNo = 6, .IsProfile = True, .Kind = "Choice", .Options = {"None", "Yes"}})
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "CurrentMedications", .EditorName = "CurrentMedications", .Caption = "Current medications", .SectionNo = 6, .IsProfile = True, .Kind = "Text", .Options = New String() {}})
        ' Another Multi field with ExclusiveOption set to its first option, "NKDA". DrugAllergies
        ' and OtherAllergies follow as separate Text fields rather than being stored inside this
        ' selection.
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "HpAllergyTypes", .EditorName = "HpAllergyTypes", .Caption = "Allergy types", .SectionNo = 6, .IsProfile = True, .Kind = "Multi", .Options = {"NKDA", "Drug", "Other"}, .ExclusiveOption = "NKDA"})
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "DrugAllergies", .EditorName = "DrugAllergies", .Caption = "Drug allergies", .SectionNo = 6, .IsProfile = True, .Kind = "Text", .Options = New String() {}})
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "OtherAllergies", .EditorName = "OtherAllergies", .Caption = "Other allergies", .SectionNo = 6, .IsProfile = True, .Kind = "Text", .Options = New String() {}})
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "HpAllergyReaction", .EditorName = "HpAllergyReaction", .Caption = "Allergy reaction", .SectionNo = 6, .IsProfile = True, .Kind = "Text", .Options = New String() {}})
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "HpAllergySeverity", .EditorName = "HpAllergySeverity", .Caption = "Allergy severity", .SectionNo = 6, .IsProfile = True, .Kind = "Choice", .Options = {"Mild", "Severe"}})

        ' ExclusiveOption is again the first listed option, "Unremarkable". The same shape appears
        ' in the past-conditions and allergy-types fields, so every ExclusiveOption set in
        ' sections 4 to 8 names the first element of its own Options.
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "HpFamilyConditions", .EditorName = "HpFamilyConditions", .Caption = "Family conditions", .SectionNo = 7, .IsProfile = True, .Kind = "Multi", .Options = {"Unremarkable", "HTN", "DM", "Heart disease", "Stroke", "Cancer", "Hereditary disease", "Other"}, .ExclusiveOption = "Unremarkable"})
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "FamilyHistory", .EditorName = "FamilyHistory", .Caption = "Family history / relative and condition", .SectionNo = 7, .IsProfile = True, .Kind = "Text", .Options = New String() {}})

        ' SmokingStatus and AlcoholHistory pair Kind "Text" with a non-empty Options array. Code
        ' that reads Options therefore cannot infer from a non-empty array that Kind is Choice or
        ' Multi.
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "SmokingStatus", .EditorName = "SmokingStatus", .Caption = "Smoking status", .SectionNo = 8, .IsProfile = True, .Kind = "Text", .Options = {"Never smoker", "Former smoker", "Current smoker", "Unknown"}})
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "SmokingHistory", .EditorName = "SmokingHistory", .Caption = "Smoking history", .SectionNo = 8, .IsProfile = True, .Kind = "Text", .Options = New String() {}})
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "AlcoholHistory", .EditorName = "AlcoholHistory", .Caption = "Alcohol history", .SectionNo = 8, .IsProfile = True, .Kind = "Text", .Options = {"None", "Occasional", "Regular", "Unknown"}})
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "Occupation", .EditorName = "Occupation", .Caption = "Occupation", .SectionNo = 8, .IsProfile = True, .Kind = "Text", .Options = New String() {}})
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "SocialHistory", .EditorName = "SocialHistory", .Caption = "Social history", .SectionNo = 8, .IsProfile = True, .Kind = "Text", .Options = New String() {}})
        ' Amount per day, years and pack-years are three independent Number fields. This class
        ' only declares them, and no value is calculated from the others here.
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "HpSmokingAmountPerDay", .EditorName = "HpSmokingAmountPerDay", .Caption = "Smoking amount per day", .SectionNo = 8, .IsProfile = True, .Kind = "Number", .Options = New String() {}})
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "HpSmokingYears", .EditorName = "HpSmokingYears", .Caption = "Smoking years", .SectionNo = 8, .IsProfile = True, .Kind = "Number", .Options = New String() {}})
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "HpSmokingPackYears", .EditorName = "HpSmokingPackYears", .Caption = "Smoking pack-years", .SectionNo = 8, .IsProfile = True, .Kind = "Number", .Options = New String() {}})
        ' Drug use and exposure each follow the No/Yes choice plus free-text details pattern, with
        ' the details as a separate Text field right after.
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "HpDrugUse", .EditorName = "HpDrugUse", .Caption = "Drug use", .SectionNo = 8, .IsProfile = True, .Kind = "Choice", .Options = {"No", "Yes"}})
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "HpDrugUseDetails", .EditorName = "HpDrugUseDetails", .Caption = "Drug use details", .SectionNo = 8, .IsProfile = True, .Kind = "Text", .Options = New String() {}})
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "HpExposure", .EditorName = "HpExposure", .Caption = "Occupational / environmental exposure", .SectionNo = 8, .IsProfile = True, .Kind = "Choice", .Options = {"No", "Yes"}})
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "HpExposureDetails", .EditorName = "HpExposureDetails", .Caption = "Exposure details", .SectionNo = 8, .IsProfile = True, .Kind = "Text", .Options = New String() {}})
        ' The last section 8 entries keep IsProfile True, matching the rest of sections 4 to 8.
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "HpLivingSupport", .EditorName = "HpLivingSupport", .Caption = "Living / support", .SectionNo = 8, .IsProfile = True, .Kind = "Choice", .Options = {"Independent", "With family", "Caregiver needed"}})
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "HpSocialOther", .EditorName = "HpSocialOther", .Caption = "Other social history", .SectionNo = 8, .IsProfile = True, .Kind = "Text", .Options = New String() {}})

        ' Section 9 returns to IsProfile False. None of these review-of-systems Multi fields sets
        ' ExclusiveOption, unlike the history and examination Multi fields, so their
        ' ExclusiveOption keeps whatever default the field type gives it.
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "HpRosGeneral", .EditorName = "HpRosGeneral", .Caption = "General", .SectionNo = 9, .IsProfile = False, .Kind = "Multi", .Options = {"Fever", "Weight loss", "Fatigue", "Night sweats"}})
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "HpRosHeent", .EditorName = "HpRosHeent", .Caption = "HEENT", .SectionNo = 9, .IsProfile = False, .Kind = "Multi", .Options = {"Headache", "Vision", "Hearing", "Sore throat"}})
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "HpRosRespiratory", .EditorName = "HpRosRespiratory", .Caption = "Respiratory", .SectionNo = 9, .IsProfile = False, .Kind = "Multi", .Options = {"Cough", "Dyspnea", "Sputum", "Hemoptysis"}})
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "HpRosCardiovascular", .EditorName = "HpRosCardiovascular", .Caption = "Cardiovascular", .SectionNo = 9, .IsProfile = False, .Kind = "Multi", .Options = {"Chest pain", "Palpitations", "Syncope", "Edema"}})
        ' Gastrointestinal has six options, while most other systems have four. Option lists
        ' differ in length between fields, and "Pain" and "Weakness" appear in more than one
        ' system.
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "HpRosGastrointestinal", .EditorName = "HpRosGastrointestinal", .Caption = "Gastrointestinal", .SectionNo = 9, .IsProfile = False, .Kind = "Multi", .Options = {"Pain", "Nausea", "Vomiting", "Diarrhea", "Constipation", "Bleeding"}})
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "HpRosGenitourinary", .EditorName = "HpRosGenitourinary", .Caption = "Genitourinary", .SectionNo = 9, .IsProfile = False, .Kind = "Multi", .Options = {"Dysuria", "Frequency", "Hematuria", "Discharge"}})
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "HpRosMusculoskeletal", .EditorName = "HpRosMusculoskeletal", .Caption = "Musculoskeletal", .SectionNo = 9, .IsProfile = False, .Kind = "Multi", .Options = {"Pain", "Swelling", "Weakness", "Stiffness"}})
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "HpRosNeurological", .EditorName = "HpRosNeurological", .Caption = "Neurological", .SectionNo = 9, .IsProfile = False, .Kind = "Multi", .Options = {"Weakness", "Numbness", "Seizure", "Dizziness"}})
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "HpRosSkin", .EditorName = "HpRosSkin", .Caption = "Skin", .SectionNo = 9, .IsProfile = False, .Kind = "Multi", .Options = {"Rash", "Itching", "Ulcer", "Lesion"}})
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "HpRosPsychiatric", .EditorName = "HpRosPsychiatric", .Caption = "Psychiatric", .SectionNo = 9, .IsProfile = False, .Kind = "Multi", .Options = {"Anxiety", "Depression", "Sleep problem"}})
        ' A free-text companion to the per-system selections, placed last in section 9.
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "RelevantReviewOfSystems", .EditorName = "RelevantReviewOfSystems", .Caption = "Relevant review of systems", .SectionNo = 9, .IsProfile = False, .Kind = "Text", .Options = New String() {}})

        ' Section 10 opens with single-choice general findings. Most of these are plain No/Yes
        ' pairs, with "No" listed first.
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "HpGeneralAppearance", .EditorName = "HpGeneralAppearance", .Caption = "General appearance", .SectionNo = 10, .IsProfile = False, .Kind = "Choice", .Options = {"Well", "Ill", "Distressed"}})
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "HpConsciousness", .EditorName = "HpConsciousness", .Caption = "Consciousness", .SectionNo = 10, .IsProfile = False, .Kind = "Choice", .Options = {"Conscious", "Drowsy"}})
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "HpNutrition", .EditorName = "HpNutrition", .Caption = "Nutrition", .SectionNo = 10, .IsProfile = False, .Kind = "Choice", .Options = {"Normal", "Underweight", "Overweight", "Cachectic"}})
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "HpPallor", .EditorName = "HpPallor", .Caption = "Pallor", .SectionNo = 10, .IsProfile = False, .Kind = "Choice", .Options = {"No", "Yes"}})
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "HpJaundice", .EditorName = "HpJaundice", .Caption = "Jaundice", .SectionNo = 10, .IsProfile = False, .Kind = "Choice", .Options = {"No", "Yes"}})
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "HpCyanosis", .EditorName = "HpCyanosis", .Caption = "Cyanosis", .SectionNo = 10, .IsProfile = False, .Kind = "Choice", .Options = {"No", "Yes"}})
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "HpClubbing", .EditorName = "HpClubbing", .Caption = "Clubbing", .SectionNo = 10, .IsProfile = False, .Kind = "Choice", .Options = {"No", "Yes"}})
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "HpEdema", .EditorName = "HpEdema", .Caption = "Edema", .SectionNo = 10, .IsProfile = False, .Kind = "Choice", .Options = {"No", "Yes"}})
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "HpLymphNodes", .EditorName = "HpLymphNodes", .Caption = "Lymph nodes", .SectionNo = 10, .IsProfile = False, .Kind = "Choice", .Options = {"Normal", "Enlarged"}})
        ' The vital signs are separate Number fields with the unit only in the Caption, for
        ' example "(mmHg)" or "(/min)". Nothing here converts units or checks ranges.
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "HpSystolicBp", .EditorName = "HpSystolicBp", .Caption = "Systolic BP (mmHg)", .SectionNo = 10, .IsProfile = False, .Kind = "Number", .Options = New String() {}})
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "HpDiastolicBp", .EditorName = "HpDiastolicBp", .Caption = "Diastolic BP (mmHg)", .SectionNo = 10, .IsProfile = False, .Kind = "Number", .Options = New String() {}})
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "HpHeartRate", .EditorName = "HpHeartRate", .Caption = "Heart rate (/min)", .SectionNo = 10, .IsProfile = False, .Kind = "Number", .Options = New String() {}})
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "HpRespiratoryRate", .EditorName = "HpRespiratoryRate", .Caption = "Respiratory rate (/min)", .SectionNo = 10, .IsProfile = False, .Kind = "Number", .Options = New String() {}})
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "HpTemperature", .EditorName = "HpTemperature", .Caption = "Temperature (C)", .SectionNo = 10, .IsProfile = False, .Kind = "Number", .Options = New String() {}})
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "HpSpo2", .EditorName = "HpSpo2", .Caption = "SpO2 (%)", .SectionNo = 10, .IsProfile = False, .Kind = "Number", .Options = New String() {}})
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "HpWeightKg", .EditorName = "HpWeightKg", .Caption = "Weight (kg)", .SectionNo = 10, .IsProfile = False, .Kind = "Number", .Options = New String() {}})
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "HpHeightCm", .EditorName = "HpHeightCm", .Caption = "Height (cm)", .SectionNo = 10, .IsProfile = False, .Kind = "Number", .Options = New String() {}})
        ' BMI is declared as its own Number field. Nothing in this class derives it from
        ' HpWeightKg and HpHeightCm.
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "HpBmi", .EditorName = "HpBmi", .Caption = "BMI (kg/m2)", .SectionNo = 10, .IsProfile = False, .Kind = "Number", .Options = New String() {}})
        ' The free-text notes field comes last in section 10, after every numeric vital sign.
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "VitalSignsSummary", .EditorName = "VitalSignsSummary", .Caption = "Vital signs notes", .SectionNo = 10, .IsProfile = False, .Kind = "Text", .Options = New String() {}})

        ' Examination Multi fields for respiratory, cardiovascular, musculoskeletal and skin set
        ' ExclusiveOption to "Normal", their first option. Abdomen and neurological below set
        ' none, so "Soft" and "Alert/oriented" have no such marking.
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "HpExamRespiratory", .EditorName = "HpExamRespiratory", .Caption = "Respiratory", .SectionNo = 11, .IsProfile = False, .Kind = "Multi", .Options = {"Normal", "Reduced air entry", "Crackles", "Wheeze", "Other"}, .ExclusiveOption = "Normal"})
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "HpExamCardiovascular", .EditorName = "HpExamCardiovascular", .Caption = "Cardiovascular", .SectionNo = 11, .IsProfile = False, .Kind = "Multi", .Options = {"Normal", "Murmur", "Irregular rhythm", "Raised JVP", "Edema"}, .ExclusiveOption = "Normal"})
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "HpExamAbdomen", .EditorName = "HpExamAbdomen", .Caption = "Abdomen", .SectionNo = 11, .IsProfile = False, .Kind = "Multi", .Options = {"Soft", "Tender", "Guarding", "Mass", "Hepatomegaly", "Splenomegaly", "Ascites"}})
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "HpExamNeurological", .EditorName = "HpExamNeurological", .Caption = "Neurological", .SectionNo = 11, .IsProfile = False, .Kind = "Multi", .Options = {"Alert/oriented", "Focal deficit", "Power abnormal", "Sensory abnormal", "Gait abnormal"}})
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "HpExamMusculoskeletal", .EditorName = "HpExamMusculoskeletal", .Caption = "Musculoskeletal", .SectionNo = 11, .IsProfile = False, .Kind = "Multi", .Options = {"Normal", "Tenderness", "Swelling", "Deformity", "Reduced ROM"}, .ExclusiveOption = "Normal"})
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "HpExamSkin", .EditorName = "HpExamSkin", .Caption = "Skin", .SectionNo = 11, .IsProfile = False, .Kind = "Multi", .Options = {"Normal", "Rash", "Lesion", "Ulcer", "Bruising"}, .ExclusiveOption = "Normal"})
        ' Head/neck is a Normal/Abnormal single choice, unlike the other systems, with its notes
        ' kept in the following Text field.
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "HpExamHeadNeck", .EditorName = "HpExamHeadNeck", .Caption = "Head / neck", .SectionNo = 11, .IsProfile = False, .Kind = "Choice", .Options = {"Normal", "Abnormal"}})
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "HpExamHeadNeckNotes", .EditorName = "HpExamHeadNeckNotes", .Caption = "Head / neck notes", .SectionNo = 11, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        ' This Text field holds other respiratory findings, apart from the respiratory Multi field
        ' above, and is listed after head/neck rather than next to it.
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "HpExamRespiratoryOther", .EditorName = "HpExamRespiratoryOther", .Caption = "Other respiratory findings", .SectionNo = 11, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        ' Key FocusedExamination maps to EditorName "Examination", another case where Find's key
        ' and the editor name differ.
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "FocusedExamination", .EditorName = "Examination", .Caption = "Focused examination", .SectionNo = 11, .IsProfile = False, .Kind = "Text", .Options = New String() {}})

        ' Section 12 keeps pain presence, site and score as independent fields. The score's "/10"
        ' scale appears only in its caption.
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "HpPainPresent", .EditorName = "HpPainPresent", .Caption = "Pain present", .SectionNo = 12, .IsProfile = False, .Kind = "Choice", .Options = {"No", "Yes"}})
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "HpPainSite", .EditorName = "HpPainSite", .Caption = "Pain site", .SectionNo = 12, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "HpPainScore", .EditorName = "HpPainScore", .Caption = "Pain score (/10)", .SectionNo = 12, .IsProfile = False, .Kind = "Number", .Options = New String() {}})
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "HpMobility", .EditorName = "HpMobility", .Caption = "Mobility", .SectionNo = 12, .IsProfile = False, .Kind = "Choice", .Options = {"Independent", "Assisted", "Bedbound"}})

        ' Key "Assessment" goes with EditorName "UltraSound". A lookup must use "Assessment",
        ' since Find never compares EditorName.
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "Assessment", .EditorName = "UltraSound", .Caption = "Assessment", .SectionNo = 13, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "DifferentialDiagnosis", .EditorName = "DifferentialDiagnosis", .Caption = "Differential diagnosis", .SectionNo = 13, .IsProfile = False, .Kind = "Text", .Options = New String() {}})

        ' Plan actions is a Multi field with "Other" as an option and no ExclusiveOption. Any
        ' combination of actions can sit alongside the free-text plan fields that follow.
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "HpPlanActions", .EditorName = "HpPlanActions", .Caption = "Plan actions", .SectionNo = 14, .IsProfile = False, .Kind = "Multi", .Options = {"Investigations", "Treatment", "Referral/Consultation", "Admission", "Follow-up", "Other"}})
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "SoapPlan", .EditorName = "SoapPlan", .Caption = "Plan", .SectionNo = 14, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        ' Key PatientAdvice pairs with EditorName "Advice", so this is another entry whose key and
        ' editor name differ.
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "PatientAdvice", .EditorName = "Advice", .Caption = "Patient advice", .SectionNo = 14, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "Prescription", .EditorName = "Prescription", .Caption = "Prescription", .SectionNo = 14, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "FollowUpPlan", .EditorName = "FollowUpPlan", .Caption = "Follow-up plan", .SectionNo = 14, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        fields.Add(New GeneralHistoryPhysicalField() With {.Key = "HpPlanOther", .EditorName = "HpPlanOther", .Caption = "Other plan", .SectionNo = 14, .IsProfile = False, .Kind = "Text", .Options = New String() {}})

        ' The list returned here becomes the single shared Definitions instance. Nothing else
        ' keeps a reference to it, and later changes reach callers only through All's copies and
        ' Find's results.
        Return fields
    End Function
End Class
