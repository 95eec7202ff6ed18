''' <summary>
''' Shared-only catalogue of specialty record fields, with the module keys, captions and department
''' mapping that go with them. The field list and its index are built once and are not changed
''' afterward. Every public member that returns a collection returns a new one.
''' </summary>
Public NotInheritable Class ClinicalSpecialtyFields
    ''' <summary>
    ''' Built once, when the class is first used, and never changed afterward. Its order is the
    ''' order All returns: grouped by section number, and within a section in the order
    ''' CreateDefinitions adds the fields.
    ''' </summary>
    Private Shared ReadOnly Definitions As List(Of GeneralHistoryPhysicalField) = CreateDefinitions()
    ''' <summary>
    ''' Shared fields are initialized in the order they are written, so this line must stay below
    ''' Definitions. CreateIndex reads Definitions, and if it ran first it would find Nothing and
    ''' the type initializer would fail. After a failed type initializer, every later use of this
    ''' class throws TypeInitializationException, not only the first.
    ''' </summary>
    Private Shared ReadOnly DefinitionsByKey As Dictionary(Of String, GeneralHistoryPhysicalField) = CreateIndex()

    ''' <summary>
    ''' Private, so no instance can be created. All members are Shared.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Every specialty field definition, in definition order.
    ''' </summary>
    Public Shared ReadOnly Property All As List(Of GeneralHistoryPhysicalField)
        Get
            ' A new list is built on every read, so callers can add, remove or reorder entries
            ' without changing the shared Definitions list or the key index. Each read allocates a
            ' list of every field, so callers that read often should hold on to the result.
            Return New List(Of GeneralHistoryPhysicalField)(Definitions)
        End Get
    End Property

    ''' <summary>
    ''' Lists every module key this class knows, including the eight clinic modules that have no
    ''' fields defined here. Only the last fourteen keys own field definitions, under sections 101
    ''' to 114.
    ''' </summary>
    Public Shared ReadOnly Property ModuleKeys As List(Of String)
        Get
            ' A new list is built on each call, so callers may change it freely. These strings
            ' must match ModuleCaption, ModuleKeyForField and GetModuleKeysForDepartment exactly.
            ' A key renamed in one place but not the others gets an empty caption or no longer
            ' comes out of the department mapping.
            Return New List(Of String) From {
                "Eye", "Orthopedic", "GynecologyObstetrics", "Ent", "Dental",
                "Pediatrics", "Dermatology", "GeneralMedicine", "GeneralSurgery",
                "Urology", "Vascular", "Neurosurgery", "Cardiorespiratory",
                "Operations", "Pathology", "Radiology", "Emergency",
                "IntensiveCare", "Inpatient", "Physiotherapy", "Endoscopy", "HomeCare"
            }
        End Get
    End Property

    ''' <summary>
    ''' Exact, case-sensitive lookup of a field definition by Key. Returns Nothing when the key is
    ''' Nothing or unknown.
    ''' </summary>
    Public Shared Function Find(key As String) As GeneralHistoryPhysicalField
        ' TryGetValue fills result through a ByRef argument. Setting it to Nothing first keeps the
        ' variable assigned before the call. On a miss, TryGetValue resets it to Nothing anyway,
        ' so both paths return the same thing.
        Dim result As GeneralHistoryPhysicalField = Nothing
        ' Dictionary.TryGetValue throws ArgumentNullException for a Nothing key. This guard turns
        ' a Nothing key into a Nothing result instead.
        If key Is Nothing Then Return Nothing
        ' An unknown key leaves result as Nothing, so Find returns Nothing rather than throwing.
        ' Callers must check for Nothing before using the field.
        DefinitionsByKey.TryGetValue(key, result)
        ' The dictionary holds the same objects that Definitions holds, so Find returns the shared
        ' definition itself. A caller that sets Caption, Options or another property on it changes
        ' what Find, All and ModuleKeyForField show to every later caller. The class never
        ' rebuilds its fields, so such a change lasts for the life of the process.
        Return result
    End Function

    ''' <summary>
    ''' Returns the module key that owns a field, found through the field's section number. Returns
    ''' an empty string when the field is unknown or its section has no module.
    ''' </summary>
    Public Shared Function ModuleKeyForField(key As String) As String
        ' Find already turns a Nothing key into Nothing. This method therefore accepts Nothing
        ' without a guard of its own and reports it the same way as an unknown key.
        Dim item = Find(key)

        If item Is Nothing Then
            ' A Nothing key and a key with no definition both end here. An empty result therefore
            ' means "no module" and is never a valid module key.
            Return String.Empty
        End If

        ' Section numbers 101 to 114 map one to one onto the last fourteen entries of ModuleKeys,
        ' in the same order. A field added under a new section number needs its own case here, or
        ' its module key comes back empty. Renumbering an existing section moves all of its fields
        ' to another module at once.
        Select Case item.SectionNo
            ' Example: ModuleKeyForField("SpGeneralSurgeryReviewDate") finds the section 101 entry
            ' and returns "GeneralSurgery", and ModuleCaption("GeneralSurgery") then gives
            ' "General surgery". The key text is never parsed, so the "Sp" prefix and the
            ' specialty name inside the key play no part in the result. Only SectionNo decides.
            Case 101
                Return "GeneralSurgery"
            ' Urology fields come back here whether the record reached them through the urology
            ' clinic or through urology operations. The field alone does not tell which department
            ' the record belongs to.
            Case 102
                Return "Urology"
            ' Section 103 belongs to Vascular. Both the vascular clinic and the vascular operation
            ' department lead to these fields.
            Case 103
                Return "Vascular"
            Case 104
                Return "Neurosurgery"
            Case 105
                Return "Cardiorespiratory"
            ' Operation fields report "Operations", not the surgical specialty of the department.
            ' Example: orthopedic operations give {"Operations", "Orthopedic"} from
            ' GetModuleKeysForDepartment, yet every field found here maps to "Operations", because
            ' no section maps to "Orthopedic".
            Case 106
                Return "Operations"
            Case 107
                Return "Pathology"
            ' Section 108 maps to Radiology for every imaging department. The imaging department a
            ' record came from therefore cannot be recovered from the module key of its fields.
            Case 108
                Return "Radiology"
            ' Fields of section 109 report "Emergency", which ModuleCaption shows as "Emergency
            ' and observation".
            Case 109
                Return "Emergency"
            ' Section 110 maps to IntensiveCare. GetModuleKeysForDepartment gives this key only
            ' for one department, and only with its own unit type.
            Case 110
                Return "IntensiveCare"
            Case 111
                Return "Inpatient"
            ' Section 112 maps to Physiotherapy. That module needs a unit type equal to its
            ' department name.
            Case 112
                Return "Physiotherapy"
            Case 113
                Return "Endoscopy"
            ' HomeCare is the last of the fourteen keys with fields. Its caption, "Home and
            ' transport care", differs from the key text.
            Case 114
                Return "HomeCare"
            ' Every entry CreateDefinitions adds has a section from 101 to 114. A found field
            ' reaches this branch only if a new section number is used without a matching case
            ' above.
            Case Else
                Return String.Empty
        End Select
    End Function

    ''' <summary>
    ''' Returns the display caption for a module key. The cases must cover every entry of
    ''' ModuleKeys. A key missing here, an unknown key or Nothing reaches Case Else and yields an
    ''' empty string rather than an exception.
    ''' </summary>
    Public Shared Function ModuleCaption(moduleKey As String) As String
        ' String Select Case follows the file's Option Compare setting rather than an explicit
        ' comparer, unlike CreateIndex, which compares ordinally. Under the binary setting, "eye"
        ' or "EYE" reaches Case Else and gives an empty caption.
        Select Case moduleKey
            ' "Eye" is one of the keys that reach callers only through GetModuleKeysForDepartment.
            ' ModuleKeyForField never returns it, because no section maps to it.
            Case "Eye"
                Return "Eye"
            ' The caption is not always the key text: "Orthopedic" shows as "Orthopedics". There
            ' is no reverse lookup here, so code that needs the key back from a caption would have
            ' to search these cases.
            Case "Orthopedic"
                Return "Orthopedics"
            Case "GynecologyObstetrics"
                Return "Gynecology and obstetrics"
            ' "Ear, nose and throat" contains commas. A caller that joins several captions with
            ' commas cannot reliably split them apart again.
            Case "Ent"
                Return "Ear, nose and throat"
            Case "Dental"
                Return "Dental"
            Case "Pediatrics"
                Return "Pediatrics"
            Case "Dermatology"
                Return "Dermatology"
            ' GeneralMedicine is the fallback of GetModuleKeysForDepartment, so this is the
            ' caption most records end up with whenever the department and unit type do not match
            ' a specialty rule.
            Case "GeneralMedicine"
                Return "General medicine"
            ' From here on, the keys follow the order of sections 101 to 114 in ModuleKeyForField.
            ' The two Select Case blocks can be checked side by side when a module is added.
            Case "GeneralSurgery"
                Return "General surgery"
            Case "Urology"
                Return "Urology"
            Case "Vascular"
                Return "Vascular"
            Case "Neurosurgery"
                Return "Neurosurgery"
            Case "Cardiorespiratory"
                Return "Cardiorespiratory"
            ' "Operations" shows as "Operation record", a caption that names the record rather
            ' than a specialty. It appears first in every two-key result of
            ' GetModuleKeysForDepartment.
            Case "Operations"
                Return "Operation record"
            Case "Pathology"
                Return "Pathology"
            Case "Radiology"
                Return "Radiology"
            ' The caption covers both emergency and observation, and the emergency department
            ' needs the unit type "الملاحظة" to reach this module.
            Case "Emergency"
                Return "Emergency and observation"
            Case "IntensiveCare"
                Return "Intensive care"
            Case "Inpatient"
                Return "Inpatient"
            Case "Physiotherapy"
                Return "Physiotherapy"
            Case "Endoscopy"
                Return "Endoscopy"
            ' The caption joins home and transport care under one module. The care setting itself
            ' is chosen in SpHomeCareVisitSetting.
            Case "HomeCare"
                Return "Home and transport care"
            ' A key added to ModuleKeys without a case here is shown with a blank caption rather
            ' than failing. Every new key needs a case in this block.
            Case Else
                Return String.Empty
        End Select
    End Function

    ''' <summary>
    ''' Chooses the module keys a patient record shows. Select Case matches the department name, and
    ''' the unit type is compared ordinally, so both must match the stored Arabic text exactly,
    ''' including spacing and letter forms. A mismatch in either, or a Nothing typeName, gives the
    ''' GeneralMedicine fallback. Each call returns a new array, so callers may change it, and the
    ''' array always holds at least one key.
    ''' </summary>
    Public Shared Function GetModuleKeysForDepartment(deptName As String, typeName As String) As String()
        ' The department name is matched under the file's Option Compare setting, while every unit
        ' type check below passes StringComparison.Ordinal. The two inputs are therefore compared
        ' by different rules.
        Select Case deptName
            Case "الطب العام"
                ' The clinic specialty module is shown only when the unit type is exactly
                ' "العيادات". The same department under any other unit type shows GeneralMedicine.
                ' The clinic departments below all follow this pattern.
                If String.Equals(typeName, "العيادات", StringComparison.Ordinal) Then
                    ' Both branches of this case return a one-element GeneralMedicine array, so
                    ' for this department the unit type does not change the result. A new array is
                    ' still built on each call.
                    Return New String() {"GeneralMedicine"}
                End If
                Return New String() {"GeneralMedicine"}
            Case "العيون"
                If String.Equals(typeName, "العيادات", StringComparison.Ordinal) Then
                    ' Example: ("العيون", "العيادات") gives {"Eye"}, while ("العيون", "العمليات")
                    ' gives {"GeneralMedicine"}. The pair {"Operations", "Eye"} comes only from
                    ' the separate department further down.
                    Return New String() {"Eye"}
                End If
                Return New String() {"GeneralMedicine"}
            Case "العظام"
                If String.Equals(typeName, "العيادات", StringComparison.Ordinal) Then
                    ' Orthopedic is returned alone here and paired with Operations for its
                    ' operation department. In both cases ModuleKeyForField never returns
                    ' "Orthopedic", because no section maps to it.
                    Return New String() {"Orthopedic"}
                End If
                Return New String() {"GeneralMedicine"}
            Case "النساء والولادة"
                If String.Equals(typeName, "العيادات", StringComparison.Ordinal) Then
                    ' GynecologyObstetrics is returned alone here for the clinic unit type and
                    ' paired with Operations for its operation department. No section in this
                    ' class maps to it.
                    Return New String() {"GynecologyObstetrics"}
                End If
                Return New String() {"GeneralMedicine"}
            Case "الأنف والأذن والحنجرة"
                If String.Equals(typeName, "العيادات", StringComparison.Ordinal) Then
                    ' Ent follows the clinic pattern. Its caption, from ModuleCaption, is "Ear,
                    ' nose and throat".
                    Return New String() {"Ent"}
                End If
                Return New String() {"GeneralMedicine"}
            Case "الأسنان"
                If String.Equals(typeName, "العيادات", StringComparison.Ordinal) Then
                    ' Dental is returned for the clinic unit type and paired with Operations for
                    ' the dental operation department.
                    Return New String() {"Dental"}
                End If
                Return New String() {"GeneralMedicine"}
            Case "الأطفال"
                If String.Equals(typeName, "العيادات", StringComparison.Ordinal) Then
                    ' Pediatrics appears only here. No operation department lists it, so it never
                    ' comes paired with Operations.
                    Return New String() {"Pediatrics"}
                End If
                Return New String() {"GeneralMedicine"}
            Case "الجلدية"
                If String.Equals(typeName, "العيادات", StringComparison.Ordinal) Then
                    ' Dermatology, like Pediatrics, is reached only through this clinic case.
                    Return New String() {"Dermatology"}
                End If
                Return New String() {"GeneralMedicine"}
            Case "الجراحة العامة"
                If String.Equals(typeName, "العيادات", StringComparison.Ordinal) Then
                    ' The general surgery clinic brings in the section 101 fields. The same fields
                    ' appear again, together with section 106, for the general surgery operation
                    ' department.
                    Return New String() {"GeneralSurgery"}
                End If
                Return New String() {"GeneralMedicine"}
            Case "القلب والصدرية"
                If String.Equals(typeName, "العيادات", StringComparison.Ordinal) Then
                    ' This is the only case that returns Cardiorespiratory. The clinic unit type
                    ' is required, and no operation department pairs it with Operations.
                    Return New String() {"Cardiorespiratory"}
                End If
                Return New String() {"GeneralMedicine"}
            Case "المسالك البولية"
                If String.Equals(typeName, "العيادات", StringComparison.Ordinal) Then
                    ' The urology clinic brings in section 102. With any other unit type it falls
                    ' back to GeneralMedicine, even "العمليات", which only the separate operation
                    ' department accepts.
                    Return New String() {"Urology"}
                End If
                Return New String() {"GeneralMedicine"}
            Case "الأوعية الدموية والشرايين"
                If String.Equals(typeName, "العيادات", StringComparison.Ordinal) Then
                    ' The vascular clinic brings in section 103 fields.
                    Return New String() {"Vascular"}
                End If
                Return New String() {"GeneralMedicine"}
            Case "جراحة المخ والأعصاب"
                If String.Equals(typeName, "العيادات", StringComparison.Ordinal) Then
                    ' The neurosurgery clinic brings in section 104 fields. The neurosurgery
                    ' operation department adds section 106.
                    Return New String() {"Neurosurgery"}
                End If
                Return New String() {"GeneralMedicine"}
            Case "عمليات الجراحة العامة"
                ' Operation departments return two keys: "Operations" first, then the surgical
                ' specialty that owns the department. Callers get the keys in this order. Both
                ' keys are returned only when the unit type is exactly "العمليات". Under any other
                ' unit type the record shows GeneralMedicine alone, without the specialty module
                ' either.
                If String.Equals(typeName, "العمليات", StringComparison.Ordinal) Then
                    ' Example: ("عمليات الجراحة العامة", "العمليات") gives {"Operations",
                    ' "GeneralSurgery"}, so the record draws on sections 106 and 101. The same
                    ' department with "العيادات" gives {"GeneralMedicine"}, not the general
                    ' surgery clinic key.
                    Return New String() {"Operations", "GeneralSurgery"}
                End If
                Return New String() {"GeneralMedicine"}
            Case "عمليات الأوعية الدموية والشرايين"
                If String.Equals(typeName, "العمليات", StringComparison.Ordinal) Then
                    ' The vascular operation pair covers sections 106 and 103. Both keys own
                    ' fields here.
                    Return New String() {"Operations", "Vascular"}
                End If
                Return New String() {"GeneralMedicine"}
            Case "عمليات العظام"
                If String.Equals(typeName, "العمليات", StringComparison.Ordinal) Then
                    ' Of the two keys, only Operations owns a section here (106).
                    ' ModuleKeyForField never reports "Orthopedic" for any field, so only
                    ' operation fields come from this class for such a record.
                    Return New String() {"Operations", "Orthopedic"}
                End If
                Return New String() {"GeneralMedicine"}
            Case "عمليات النساء والولادة"
                If String.Equals(typeName, "العمليات", StringComparison.Ordinal) Then
                    ' As with orthopedics, the second key owns no section here. Only the section
                    ' 106 operation fields map back to this pair.
                    Return New String() {"Operations", "GynecologyObstetrics"}
                End If
                Return New String() {"GeneralMedicine"}
            Case "عمليات جراحة المخ والأعصاب"
                If String.Equals(typeName, "العمليات", StringComparison.Ordinal) Then
                    ' The neurosurgery operation pair covers sections 106 and 104. Both keys own
                    ' fields here.
                    Return New String() {"Operations", "Neurosurgery"}
                End If
                Return New String() {"GeneralMedicine"}
            Case "عمليات المسالك البولية"
                If String.Equals(typeName, "العمليات", StringComparison.Ordinal) Then
                    ' The urology operation pair covers sections 106 and 102. Both keys own fields
                    ' here.
                    Return New String() {"Operations", "Urology"}
                End If
                Return New String() {"GeneralMedicine"}
            Case "عمليات الأنف والأذن والحنجرة"
                If String.Equals(typeName, "العمليات", StringComparison.Ordinal) Then
                    ' "Ent" owns no section here, so only the Operations key of this pair maps
                    ' back from fields.
                    Return New String() {"Operations", "Ent"}
                End If
                Return New String() {"GeneralMedicine"}
            Case "عمليات العيون"
                If String.Equals(typeName, "العمليات", StringComparison.Ordinal) Then
                    ' This is the only route to {"Operations", "Eye"}. The eye clinic department
                    ' gives Eye alone.
                    Return New String() {"Operations", "Eye"}
                End If
                Return New String() {"GeneralMedicine"}
            Case "عمليات الأسنان"
                If String.Equals(typeName, "العمليات", StringComparison.Ordinal) Then
                    ' The dental operation pair also has only Operations mapping to a section
                    ' here.
                    Return New String() {"Operations", "Dental"}
                End If
                Return New String() {"GeneralMedicine"}
            Case "المختبر"
                If String.Equals(typeName, "المختبر", StringComparison.Ordinal) Then
                    ' Both branches return GeneralMedicine, so for this department the unit type
                    ' check does not change the result. The same unit type gives Pathology for the
                    ' department handled further down.
                    Return New String() {"GeneralMedicine"}
                End If
                Return New String() {"GeneralMedicine"}
            ' Each imaging department gives Radiology only with the unit type "الأشعة". Several
            ' departments share this one module and its section 108 fields. The department itself
            ' is not recorded in any of those fields.
            Case "الأشعة السينية"
                If String.Equals(typeName, "الأشعة", StringComparison.Ordinal) Then
                    ' Example: ("الأشعة السينية", "الأشعة") gives {"Radiology"}, while ("الأشعة
                    ' السينية", "الأشعة السينية") gives {"GeneralMedicine"}, because the unit type
                    ' here is not the department name.
                    Return New String() {"Radiology"}
                End If
                Return New String() {"GeneralMedicine"}
            Case "الأشعة المقطعية"
                If String.Equals(typeName, "الأشعة", StringComparison.Ordinal) Then
                    ' This imaging department follows the same rule: "الأشعة" gives Radiology, and
                    ' anything else gives GeneralMedicine.
                    Return New String() {"Radiology"}
                End If
                Return New String() {"GeneralMedicine"}
            Case "الموجات فوق الصوتية"
                If String.Equals(typeName, "الأشعة", StringComparison.Ordinal) Then
                    ' This imaging department also needs "الأشعة". The modality is then picked in
                    ' SpRadiologyModality, not set from this department.
                    Return New String() {"Radiology"}
                End If
                Return New String() {"GeneralMedicine"}
            ' The two departments below use a unit type that differs from the department name:
            ' "الملاحظة" for emergency and "العناية" for intensive care. Passing the department
            ' name as the unit type gives GeneralMedicine.
            Case "الملاحظة والطوارئ"
                If String.Equals(typeName, "الملاحظة", StringComparison.Ordinal) Then
                    ' Example: ("الملاحظة والطوارئ", "الملاحظة") gives {"Emergency"} and the
                    ' section 109 fields. ("الملاحظة والطوارئ", "الملاحظة والطوارئ") gives
                    ' {"GeneralMedicine"}.
                    Return New String() {"Emergency"}
                End If
                Return New String() {"GeneralMedicine"}
            Case "العناية الفائقة"
                If String.Equals(typeName, "العناية", StringComparison.Ordinal) Then
                    ' Only the short unit type "العناية" reaches IntensiveCare and section 110.
                    ' Any other text, including the full department name, gives GeneralMedicine.
                    Return New String() {"IntensiveCare"}
                End If
                Return New String() {"GeneralMedicine"}
            ' From here to Pathology, the unit type must equal the department name itself for the
            ' specialty module to be shown.
            Case "العلاج الطبيعي"
                If String.Equals(typeName, "العلاج الطبيعي", StringComparison.Ordinal) Then
                    ' Example: ("العلاج الطبيعي", "العلاج الطبيعي") gives {"Physiotherapy"}. Any
                    ' other unit type, such as "العيادات", gives {"GeneralMedicine"}.
                    Return New String() {"Physiotherapy"}
                End If
                Return New String() {"GeneralMedicine"}
            Case "الإيواء"
                If String.Equals(typeName, "الإيواء", StringComparison.Ordinal) Then
                    ' Inpatient needs the unit type "الإيواء" and brings in section 111.
                    Return New String() {"Inpatient"}
                End If
                Return New String() {"GeneralMedicine"}
            Case "الإسعاف والخدمات المنزلية"
                If String.Equals(typeName, "الإسعاف والخدمات المنزلية", StringComparison.Ordinal) Then
                    ' HomeCare needs the whole department name as the unit type, including the
                    ' conjunction and spacing, because the comparison is ordinal.
                    Return New String() {"HomeCare"}
                End If
                Return New String() {"GeneralMedicine"}
            Case "المناظير"
                If String.Equals(typeName, "المناظير", StringComparison.Ordinal) Then
                    ' Endoscopy needs "المناظير" as the unit type and brings in section 113.
                    Return New String() {"Endoscopy"}
                End If
                Return New String() {"GeneralMedicine"}
            ' This department needs the unit type "المختبر", the same text the laboratory
            ' department above uses. Here it gives Pathology while the laboratory department gives
            ' GeneralMedicine, so with this unit type the department name alone decides which
            ' module is shown.
            Case "علم الأمراض والأنسجة"
                If String.Equals(typeName, "المختبر", StringComparison.Ordinal) Then
                    ' Example: ("علم الأمراض والأنسجة", "المختبر") gives {"Pathology"}, which
                    ' ModuleKeyForField maps to section 107. With any other unit type it gives
                    ' {"GeneralMedicine"}.
                    Return New String() {"Pathology"}
                End If
                Return New String() {"GeneralMedicine"}
            ' Three more imaging departments come after Pathology and follow the same "الأشعة"
            ' rule. Select Case takes the first matching case, so a department name repeated in
            ' two cases would leave the later case unreachable.
            Case "التصوير بالرنين المغناطيسي"
                If String.Equals(typeName, "الأشعة", StringComparison.Ordinal) Then
                    ' Like the other imaging departments, it returns Radiology only for "الأشعة".
                    ' Sections are shared, so its fields are the same section 108 entries.
                    Return New String() {"Radiology"}
                End If
                Return New String() {"GeneralMedicine"}
            Case "تصوير الثدي"
                If String.Equals(typeName, "الأشعة", StringComparison.Ordinal) Then
                    ' Same rule as the other imaging departments. The record picks "Mammography"
                    ' or another modality in SpRadiologyModality.
                    Return New String() {"Radiology"}
                End If
                Return New String() {"GeneralMedicine"}
            Case "الأشعة التداخلية"
                If String.Equals(typeName, "الأشعة", StringComparison.Ordinal) Then
                    ' Same rule again. "Image-guided procedure" is one of the SpRadiologyModality
                    ' options a record from here may choose.
                    Return New String() {"Radiology"}
                End If
                Return New String() {"GeneralMedicine"}
            ' Unknown department names, an empty name and Nothing all end here. This is why the
            ' method never returns an empty array and callers need no empty check.
            Case Else
                ' The fallback is always a new one-element array, so a caller can change the
                ' returned array without affecting any later call.
                Return New String() {"GeneralMedicine"}
        End Select
    End Function

    ''' <summary>
    ''' Runs once, from the shared field initializer, after CreateDefinitions has returned. Within
    ''' this class nothing else calls it, so the index holds exactly the fields Definitions held at
    ''' that moment.
    ''' </summary>
    Private Shared Function CreateIndex() As Dictionary(Of String, GeneralHistoryPhysicalField)
        ' The ordinal comparer makes lookups exact and case-sensitive, with no culture rules.
        ' "SpUrologyReviewDate" is found and "spurologyreviewdate" is not. Callers must pass keys
        ' exactly as they are written in CreateDefinitions.
        Dim result As New Dictionary(Of String, GeneralHistoryPhysicalField)(System.StringComparer.Ordinal)
        ' The loop follows definition order, so a duplicate Key throws on the second of the two
        ' entries, in the order of the Add calls in CreateDefinitions.
        For Each item In Definitions
            ' Dictionary.Add throws ArgumentException on a repeated key. This runs inside the type
            ' initializer, so one duplicate Key anywhere in CreateDefinitions makes the whole
            ' class unusable. Every Key added there must therefore be unique. A Key of Nothing
            ' would also throw here.
            result.Add(item.Key, item)
        Next
        ' The dictionary stays private and only Find reads it, so callers cannot add or remove
        ' keys. Because both it and Definitions are built once, they stay in step.
        Return result
    End Function

    ''' <summary>
    ''' Builds every specialty field once, grouped by section from 101 to 114. Each entry sets Key
    ''' and EditorName to the same text, and Key must be unique across all entries because
    ''' CreateIndex adds them to a dictionary. Kind is always one of "Choice", "Text", "Number" or
    ''' "Date". Only Choice entries carry options. Every other entry gets an empty array rather than
    ''' Nothing, so Options can always be enumerated without a null check. IsProfile is False for
    ''' every entry here. Number fields have no range or unit check in this class. The unit appears
    ''' only in the caption and in the key suffix, such as Ml, M, Mm, LMin, Hours, Minutes, Degrees,
    ''' Percent or CmH2O.
    ''' </summary>
    Private Shared Function CreateDefinitions() As List(Of GeneralHistoryPhysicalField)
        ' The list is filled in the exact order of the Add calls below, and that order becomes
        ' Definitions and so the order All returns. Moving an Add line changes what callers of All
        ' see first, while Find and ModuleKeyForField are unaffected.
        Dim result As New List(Of GeneralHistoryPhysicalField)

        ' Section 101 fields. ModuleKeyForField returns "GeneralSurgery" for each key in this
        ' group, and operation departments pair this module with Operations.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpGeneralSurgeryPresentationFocus", .EditorName = "SpGeneralSurgeryPresentationFocus", .Caption = "Surgical presentation focus", .SectionNo = 101, .IsProfile = False, .Kind = "Choice", .Options = New String() {"Abdominal", "Hernia", "Breast", "Soft tissue", "Postoperative", "Other"}})
        ' Each entry gets its own "New String() {}", so no two definitions share an Options array,
        ' even among the empty ones.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpGeneralSurgerySite", .EditorName = "SpGeneralSurgerySite", .Caption = "Surgical site / side", .SectionNo = 101, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        ' The choice list ends with "Other", and this class ties that choice to no Text field. Any
        ' detail must go into a free-text field of the same section.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpGeneralSurgeryBowelFunction", .EditorName = "SpGeneralSurgeryBowelFunction", .Caption = "Bowel function", .SectionNo = 101, .IsProfile = False, .Kind = "Choice", .Options = New String() {"Usual pattern", "Constipation", "Diarrhea", "No stool or flatus", "Other"}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpGeneralSurgeryVomitingDetails", .EditorName = "SpGeneralSurgeryVomitingDetails", .Caption = "Vomiting / obstruction symptoms", .SectionNo = 101, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpGeneralSurgeryLumpWoundHistory", .EditorName = "SpGeneralSurgeryLumpWoundHistory", .Caption = "Lump or wound history", .SectionNo = 101, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        ' Abdominal and local examination are separate Text fields, so a surgical record can fill
        ' either one without the other.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpGeneralSurgeryAbdominalFindings", .EditorName = "SpGeneralSurgeryAbdominalFindings", .Caption = "Abdominal examination details", .SectionNo = 101, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpGeneralSurgeryLocalFindings", .EditorName = "SpGeneralSurgeryLocalFindings", .Caption = "Local surgical examination", .SectionNo = 101, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpGeneralSurgeryWoundDrainReview", .EditorName = "SpGeneralSurgeryWoundDrainReview", .Caption = "Wound / drain assessment", .SectionNo = 101, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        ' The drain output is a bare number. The interval it covers is the free-text field that
        ' follows, and nothing here ties the two together or checks that both are filled.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpGeneralSurgeryDrainOutputMl", .EditorName = "SpGeneralSurgeryDrainOutputMl", .Caption = "Drain output during recorded interval (mL)", .SectionNo = 101, .IsProfile = False, .Kind = "Number", .Options = New String() {}})
        ' Example: 120 mL collected overnight is stored as the Number 120 in
        ' SpGeneralSurgeryDrainOutputMl and the text "overnight" here. Nothing converts the
        ' interval into hours.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpGeneralSurgeryDrainInterval", .EditorName = "SpGeneralSurgeryDrainInterval", .Caption = "Drain measurement interval", .SectionNo = 101, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpGeneralSurgeryImagingReview", .EditorName = "SpGeneralSurgeryImagingReview", .Caption = "Relevant imaging / laboratory review", .SectionNo = 101, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpGeneralSurgeryProcedureDiscussion", .EditorName = "SpGeneralSurgeryProcedureDiscussion", .Caption = "Proposed procedure and alternatives", .SectionNo = 101, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        ' This consent field is in section 101. The operation record has its own
        ' SpOperationsConsentRecord in section 106, so a general surgery operation record shows
        ' both.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpGeneralSurgeryConsentDiscussion", .EditorName = "SpGeneralSurgeryConsentDiscussion", .Caption = "Consent discussion / record reference", .SectionNo = 101, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpGeneralSurgeryPerioperativeConcerns", .EditorName = "SpGeneralSurgeryPerioperativeConcerns", .Caption = "Perioperative concerns and actions", .SectionNo = 101, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        ' Each of sections 101 to 104 ends with a ReviewDate entry of Kind "Date". Each has its
        ' own key, so review dates from different modules never collide.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpGeneralSurgeryReviewDate", .EditorName = "SpGeneralSurgeryReviewDate", .Caption = "Surgical review date", .SectionNo = 101, .IsProfile = False, .Kind = "Date", .Options = New String() {}})

        ' Section 102 fields, mapped to "Urology". They are shown for the urology clinic and,
        ' together with Operations, for urology operations.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpUrologySymptomPattern", .EditorName = "SpUrologySymptomPattern", .Caption = "Urinary symptom pattern", .SectionNo = 102, .IsProfile = False, .Kind = "Choice", .Options = New String() {"Storage", "Voiding", "Mixed", "Pain or hematuria", "Other"}})
        ' The Choice above gives the pattern category, and this Text field holds the course. The
        ' two are stored under separate keys with no link checked here.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpUrologySymptomDetails", .EditorName = "SpUrologySymptomDetails", .Caption = "Urinary symptoms / course", .SectionNo = 102, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        ' A yes-or-no question is modelled as a Choice with a third "Uncertain" option, since Kind
        ' has no boolean value.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpUrologyVisibleHematuria", .EditorName = "SpUrologyVisibleHematuria", .Caption = "Visible hematuria reported", .SectionNo = 102, .IsProfile = False, .Kind = "Choice", .Options = New String() {"No", "Yes", "Uncertain"}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpUrologyVoidingDiary", .EditorName = "SpUrologyVoidingDiary", .Caption = "Voiding diary / frequency details", .SectionNo = 102, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        ' "None" comes first in the device list. SpUrologyCatheterDetails below is an independent
        ' Text field that can be filled whatever is chosen here.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpUrologyCatheterType", .EditorName = "SpUrologyCatheterType", .Caption = "Urinary device", .SectionNo = 102, .IsProfile = False, .Kind = "Choice", .Options = New String() {"None", "Urethral catheter", "Suprapubic catheter", "Other"}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpUrologyCatheterDetails", .EditorName = "SpUrologyCatheterDetails", .Caption = "Catheter details / care", .SectionNo = 102, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        ' Example: Find("SpUrologyResidualVolumeMl") returns Kind "Number" in section 102, and
        ' ModuleKeyForField gives "Urology". The mL unit lives only in the caption and the Ml
        ' suffix.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpUrologyResidualVolumeMl", .EditorName = "SpUrologyResidualVolumeMl", .Caption = "Measured post-void residual (mL)", .SectionNo = 102, .IsProfile = False, .Kind = "Number", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpUrologyRenalLaboratoryReview", .EditorName = "SpUrologyRenalLaboratoryReview", .Caption = "Renal / urine laboratory review", .SectionNo = 102, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpUrologyImagingReview", .EditorName = "SpUrologyImagingReview", .Caption = "Urinary tract imaging review", .SectionNo = 102, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpUrologyGenitalExamination", .EditorName = "SpUrologyGenitalExamination", .Caption = "Genital examination details", .SectionNo = 102, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        ' Genital and prostate examinations are separate Text fields in the same section, so each
        ' can be left empty on its own.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpUrologyProstateExamination", .EditorName = "SpUrologyProstateExamination", .Caption = "Prostate examination details", .SectionNo = 102, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpUrologySpecimenPlan", .EditorName = "SpUrologySpecimenPlan", .Caption = "Urine / other specimen plan", .SectionNo = 102, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpUrologyProcedureDiscussion", .EditorName = "SpUrologyProcedureDiscussion", .Caption = "Urological procedure discussion", .SectionNo = 102, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        ' This is the last field of section 102. Adding a urology field after it keeps All grouped
        ' as long as the new entry uses SectionNo 102.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpUrologyReviewDate", .EditorName = "SpUrologyReviewDate", .Caption = "Urology review date", .SectionNo = 102, .IsProfile = False, .Kind = "Date", .Options = New String() {}})

        ' Section 103 fields, mapped to "Vascular". They are shown for the vascular clinic and for
        ' vascular operations.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpVascularRegion", .EditorName = "SpVascularRegion", .Caption = "Vascular region / affected limb", .SectionNo = 103, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        ' The laterality options include "Central". The physiotherapy laterality list uses
        ' "Midline" instead, so the two choices are not interchangeable text.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpVascularLaterality", .EditorName = "SpVascularLaterality", .Caption = "Laterality", .SectionNo = 103, .IsProfile = False, .Kind = "Choice", .Options = New String() {"Right", "Left", "Bilateral", "Central", "Not applicable"}})
        ' The M suffix means metres. Three distance fields use it, in sections 103, 105 and 112,
        ' each under its own key, so values are never shared between modules.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpVascularWalkingDistanceM", .EditorName = "SpVascularWalkingDistanceM", .Caption = "Reported symptom-limited walking distance (m)", .SectionNo = 103, .IsProfile = False, .Kind = "Number", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpVascularRestSymptoms", .EditorName = "SpVascularRestSymptoms", .Caption = "Rest symptoms / progression", .SectionNo = 103, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpVascularSkinUlcerFindings", .EditorName = "SpVascularSkinUlcerFindings", .Caption = "Skin / ulcer examination", .SectionNo = 103, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        ' Pulse, Doppler and venous findings are separate Text fields, so a record can hold a
        ' Doppler result without any pulse entry.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpVascularPulseFindings", .EditorName = "SpVascularPulseFindings", .Caption = "Site-specific pulse findings", .SectionNo = 103, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpVascularDopplerFindings", .EditorName = "SpVascularDopplerFindings", .Caption = "Doppler examination findings", .SectionNo = 103, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        ' Right and left indexes are separate Number fields. The side is carried by the key and
        ' caption, not by SpVascularLaterality.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpVascularRightAnkleBrachialIndex", .EditorName = "SpVascularRightAnkleBrachialIndex", .Caption = "Recorded right ankle-brachial index", .SectionNo = 103, .IsProfile = False, .Kind = "Number", .Options = New String() {}})
        ' Like the two count fields in sections 107 and 113, the ankle-brachial index captions
        ' carry no unit in parentheses. The values are stored as entered.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpVascularLeftAnkleBrachialIndex", .EditorName = "SpVascularLeftAnkleBrachialIndex", .Caption = "Recorded left ankle-brachial index", .SectionNo = 103, .IsProfile = False, .Kind = "Number", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpVascularVenousFindings", .EditorName = "SpVascularVenousFindings", .Caption = "Venous examination findings", .SectionNo = 103, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpVascularImagingReview", .EditorName = "SpVascularImagingReview", .Caption = "Vascular imaging review", .SectionNo = 103, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        ' A care plan for limb or wound is free text. Section 103 has no Choice for the plan
        ' itself.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpVascularLimbCarePlan", .EditorName = "SpVascularLimbCarePlan", .Caption = "Limb / wound care plan", .SectionNo = 103, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpVascularInterventionDiscussion", .EditorName = "SpVascularInterventionDiscussion", .Caption = "Vascular intervention discussion", .SectionNo = 103, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        ' The vascular review date is the last entry of section 103.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpVascularReviewDate", .EditorName = "SpVascularReviewDate", .Caption = "Vascular review date", .SectionNo = 103, .IsProfile = False, .Kind = "Date", .Options = New String() {}})

        ' Section 104 fields, mapped to "Neurosurgery". They are shown for the neurosurgery clinic
        ' and for neurosurgery operations.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpNeurosurgeryProblemRegion", .EditorName = "SpNeurosurgeryProblemRegion", .Caption = "Problem region", .SectionNo = 104, .IsProfile = False, .Kind = "Choice", .Options = New String() {"Cranial", "Spinal", "Peripheral nerve", "Postoperative", "Other"}})
        ' Problem region is the Choice entered first in section 104, and focal symptoms follow as
        ' free text describing progression.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpNeurosurgeryFocalSymptoms", .EditorName = "SpNeurosurgeryFocalSymptoms", .Caption = "Focal symptoms / progression", .SectionNo = 104, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        ' The onset date is a Date field with no check against the review date at the end of this
        ' section.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpNeurosurgeryDeficitOnsetDate", .EditorName = "SpNeurosurgeryDeficitOnsetDate", .Caption = "Reported deficit onset date", .SectionNo = 104, .IsProfile = False, .Kind = "Date", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpNeurosurgeryFocusedExamination", .EditorName = "SpNeurosurgeryFocusedExamination", .Caption = "Focused neurosurgical examination", .SectionNo = 104, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpNeurosurgeryPupilFindings", .EditorName = "SpNeurosurgeryPupilFindings", .Caption = "Pupil examination details", .SectionNo = 104, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        ' The spinal or nerve level is free text rather than a Choice, so levels are not limited
        ' to a fixed list here.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpNeurosurgerySpinalLevel", .EditorName = "SpNeurosurgerySpinalLevel", .Caption = "Relevant spinal / nerve level", .SectionNo = 104, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpNeurosurgeryBladderBowelChanges", .EditorName = "SpNeurosurgeryBladderBowelChanges", .Caption = "Bladder / bowel changes", .SectionNo = 104, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpNeurosurgeryMotorFindings", .EditorName = "SpNeurosurgeryMotorFindings", .Caption = "Site-specific motor findings", .SectionNo = 104, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpNeurosurgerySensoryFindings", .EditorName = "SpNeurosurgerySensoryFindings", .Caption = "Site-specific sensory findings", .SectionNo = 104, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        ' Gait and function are recorded apart from motor and sensory findings, each as its own
        ' Text field.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpNeurosurgeryGaitFunction", .EditorName = "SpNeurosurgeryGaitFunction", .Caption = "Gait / functional examination", .SectionNo = 104, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpNeurosurgeryImagingReview", .EditorName = "SpNeurosurgeryImagingReview", .Caption = "Neurosurgical imaging review", .SectionNo = 104, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpNeurosurgeryProcedureDiscussion", .EditorName = "SpNeurosurgeryProcedureDiscussion", .Caption = "Procedure / alternatives discussion", .SectionNo = 104, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpNeurosurgeryPerioperativeConcerns", .EditorName = "SpNeurosurgeryPerioperativeConcerns", .Caption = "Neurosurgical perioperative concerns", .SectionNo = 104, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        ' Each neurosurgery record can carry both this review date and the operation's
        ' SpOperationsProcedureDate when it comes from the operation department.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpNeurosurgeryReviewDate", .EditorName = "SpNeurosurgeryReviewDate", .Caption = "Neurosurgery review date", .SectionNo = 104, .IsProfile = False, .Kind = "Date", .Options = New String() {}})

        ' Section 105 fields, mapped to "Cardiorespiratory". Only the cardiorespiratory clinic
        ' department leads to this module.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpCardiorespiratoryBreathlessnessContext", .EditorName = "SpCardiorespiratoryBreathlessnessContext", .Caption = "Breathlessness context", .SectionNo = 105, .IsProfile = False, .Kind = "Choice", .Options = New String() {"At rest", "On exertion", "Both", "Other"}})
        ' The Choice before this entry records rest or exertion, and this Text field describes the
        ' pattern. They are stored independently.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpCardiorespiratoryBreathlessnessDetails", .EditorName = "SpCardiorespiratoryBreathlessnessDetails", .Caption = "Breathlessness pattern / progression", .SectionNo = 105, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpCardiorespiratoryChestSymptoms", .EditorName = "SpCardiorespiratoryChestSymptoms", .Caption = "Chest symptom details", .SectionNo = 105, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        ' Exercise distance uses metres, the same unit as the vascular and physiotherapy walking
        ' distances, but under a different key.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpCardiorespiratoryExerciseDistanceM", .EditorName = "SpCardiorespiratoryExerciseDistanceM", .Caption = "Reported exercise distance (m)", .SectionNo = 105, .IsProfile = False, .Kind = "Number", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpCardiorespiratoryPositionSleepSymptoms", .EditorName = "SpCardiorespiratoryPositionSleepSymptoms", .Caption = "Position-related / sleep symptoms", .SectionNo = 105, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpCardiorespiratoryCoughSputum", .EditorName = "SpCardiorespiratoryCoughSputum", .Caption = "Cough / sputum details", .SectionNo = 105, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        ' "Room air" is one of the options. The flow field that follows is not cleared or checked
        ' when it is chosen.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpCardiorespiratoryOxygenDevice", .EditorName = "SpCardiorespiratoryOxygenDevice", .Caption = "Oxygen delivery", .SectionNo = 105, .IsProfile = False, .Kind = "Choice", .Options = New String() {"Room air", "Nasal cannula", "Face mask", "Other"}})
        ' The LMin suffix matches the L/min caption. Example: 2 L/min is stored as 2, and a value
        ' given in mL/min would not be converted.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpCardiorespiratoryOxygenFlowLMin", .EditorName = "SpCardiorespiratoryOxygenFlowLMin", .Caption = "Recorded oxygen flow (L/min)", .SectionNo = 105, .IsProfile = False, .Kind = "Number", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpCardiorespiratoryEcgReview", .EditorName = "SpCardiorespiratoryEcgReview", .Caption = "ECG review", .SectionNo = 105, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpCardiorespiratoryEchoReview", .EditorName = "SpCardiorespiratoryEchoReview", .Caption = "Echocardiography review", .SectionNo = 105, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        ' ECG, echocardiography, lung function and thoracic imaging reviews are four separate Text
        ' fields, so each can be filled alone.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpCardiorespiratoryLungFunctionReview", .EditorName = "SpCardiorespiratoryLungFunctionReview", .Caption = "Lung function review", .SectionNo = 105, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpCardiorespiratoryThoracicImaging", .EditorName = "SpCardiorespiratoryThoracicImaging", .Caption = "Thoracic imaging review", .SectionNo = 105, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpCardiorespiratoryTherapyResponse", .EditorName = "SpCardiorespiratoryTherapyResponse", .Caption = "Response to recorded therapy", .SectionNo = 105, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        ' The monitoring plan is the last entry of section 105.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpCardiorespiratoryMonitoringPlan", .EditorName = "SpCardiorespiratoryMonitoringPlan", .Caption = "Cardiorespiratory monitoring plan", .SectionNo = 105, .IsProfile = False, .Kind = "Text", .Options = New String() {}})

        ' Section 106 fields, mapped to "Operations". GetModuleKeysForDepartment returns this
        ' module only for operation departments, and always alongside a specialty module.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpOperationsProcedureDate", .EditorName = "SpOperationsProcedureDate", .Caption = "Procedure date", .SectionNo = 106, .IsProfile = False, .Kind = "Date", .Options = New String() {}})
        ' The procedure name is free text. Its date is the Date field just above, and its reason
        ' is the next entry.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpOperationsProcedureName", .EditorName = "SpOperationsProcedureName", .Caption = "Procedure performed", .SectionNo = 106, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpOperationsIndication", .EditorName = "SpOperationsIndication", .Caption = "Reason for procedure", .SectionNo = 106, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpOperationsSiteLaterality", .EditorName = "SpOperationsSiteLaterality", .Caption = "Operative site / side", .SectionNo = 106, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpOperationsOperatingTeam", .EditorName = "SpOperationsOperatingTeam", .Caption = "Operating team / roles", .SectionNo = 106, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        ' The anesthesia options here ("General") differ from the endoscopy sedation options
        ' ("General anesthesia"). Code that reports across both modules cannot compare the choices
        ' as equal strings.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpOperationsAnesthesiaTechnique", .EditorName = "SpOperationsAnesthesiaTechnique", .Caption = "Anesthesia technique", .SectionNo = 106, .IsProfile = False, .Kind = "Choice", .Options = New String() {"General", "Regional", "Local", "Sedation", "Combined", "Other"}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpOperationsReadinessDiscussion", .EditorName = "SpOperationsReadinessDiscussion", .Caption = "Team readiness discussion / concerns", .SectionNo = 106, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        ' This caption is also used by SpEndoscopyConsentRecord. Captions may repeat across
        ' sections, and only Key must be unique.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpOperationsConsentRecord", .EditorName = "SpOperationsConsentRecord", .Caption = "Consent record reference / discussion", .SectionNo = 106, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpOperationsOperativeFindings", .EditorName = "SpOperationsOperativeFindings", .Caption = "Operative findings", .SectionNo = 106, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpOperationsTechnique", .EditorName = "SpOperationsTechnique", .Caption = "Operative technique / course", .SectionNo = 106, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        ' Estimated blood loss in mL. Example: 350 mL is stored as 350, and nothing here totals it
        ' with other fluid fields.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpOperationsBloodLossMl", .EditorName = "SpOperationsBloodLossMl", .Caption = "Estimated blood loss (mL)", .SectionNo = 106, .IsProfile = False, .Kind = "Number", .Options = New String() {}})
        ' Specimens and implant identifiers share one Text field in the operation record.
        ' Pathology has its own specimen fields in section 107.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpOperationsSpecimensImplants", .EditorName = "SpOperationsSpecimensImplants", .Caption = "Specimens / implant identifiers", .SectionNo = 106, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpOperationsDrainsDressings", .EditorName = "SpOperationsDrainsDressings", .Caption = "Drains / dressings", .SectionNo = 106, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpOperationsEventsResponse", .EditorName = "SpOperationsEventsResponse", .Caption = "Intraoperative events and response", .SectionNo = 106, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        ' Handover is the last entry of section 106, the fields every operation department shares.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpOperationsPostoperativeHandover", .EditorName = "SpOperationsPostoperativeHandover", .Caption = "Postoperative orders / handover", .SectionNo = 106, .IsProfile = False, .Kind = "Text", .Options = New String() {}})

        ' Section 107 fields, mapped to "Pathology". They are reached only from the pathology
        ' department with the laboratory unit type.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpPathologyRequestFocus", .EditorName = "SpPathologyRequestFocus", .Caption = "Pathology request focus", .SectionNo = 107, .IsProfile = False, .Kind = "Choice", .Options = New String() {"Tissue histology", "Cytology", "Specimen consultation", "Other"}})
        ' The accession reference is free text, so no format is enforced here.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpPathologyAccessionReference", .EditorName = "SpPathologyAccessionReference", .Caption = "Accession / request reference", .SectionNo = 107, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpPathologySpecimenSite", .EditorName = "SpPathologySpecimenSite", .Caption = "Specimen site / side", .SectionNo = 107, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpPathologySpecimenType", .EditorName = "SpPathologySpecimenType", .Caption = "Specimen type / collection method", .SectionNo = 107, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        ' The collection date has no check against any date in the operation or endoscopy
        ' sections.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpPathologyCollectionDate", .EditorName = "SpPathologyCollectionDate", .Caption = "Specimen collection date", .SectionNo = 107, .IsProfile = False, .Kind = "Date", .Options = New String() {}})
        ' A count of containers stored as a Number. Example: three pots are stored as 3, and
        ' nothing checks that the value is whole or positive.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpPathologyContainerCount", .EditorName = "SpPathologyContainerCount", .Caption = "Number of specimen containers", .SectionNo = 107, .IsProfile = False, .Kind = "Number", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpPathologyHandlingDetails", .EditorName = "SpPathologyHandlingDetails", .Caption = "Fixation / transport / handling details", .SectionNo = 107, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpPathologyClinicalQuestion", .EditorName = "SpPathologyClinicalQuestion", .Caption = "Clinical question for pathology", .SectionNo = 107, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpPathologyPreviousPathology", .EditorName = "SpPathologyPreviousPathology", .Caption = "Previous pathology / comparison", .SectionNo = 107, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        ' "Not assessed" is one of the adequacy options, so a record can state that adequacy was
        ' not judged rather than leave the field empty.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpPathologySpecimenAdequacy", .EditorName = "SpPathologySpecimenAdequacy", .Caption = "Specimen adequacy recorded by reviewer", .SectionNo = 107, .IsProfile = False, .Kind = "Choice", .Options = New String() {"Adequate", "Limited", "Unsatisfactory", "Not assessed"}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpPathologyGrossDescription", .EditorName = "SpPathologyGrossDescription", .Caption = "Gross specimen description", .SectionNo = 107, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpPathologyMicroscopy", .EditorName = "SpPathologyMicroscopy", .Caption = "Microscopic findings", .SectionNo = 107, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        ' Interpretation and microscopy are separate Text fields, so findings and the
        ' pathologist's conclusion are stored apart.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpPathologyInterpretation", .EditorName = "SpPathologyInterpretation", .Caption = "Pathologist interpretation", .SectionNo = 107, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpPathologyAdditionalTestsCommunication", .EditorName = "SpPathologyAdditionalTestsCommunication", .Caption = "Additional tests / communication / limitations", .SectionNo = 107, .IsProfile = False, .Kind = "Text", .Options = New String() {}})

        ' Section 108 fields, mapped to "Radiology". All imaging departments share them, so
        ' SpRadiologyModality is chosen per record rather than set from the department.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpRadiologyModality", .EditorName = "SpRadiologyModality", .Caption = "Imaging modality", .SectionNo = 108, .IsProfile = False, .Kind = "Choice", .Options = New String() {"X-ray", "CT", "MRI", "Ultrasound", "Mammography", "Fluoroscopy", "Image-guided procedure", "Other"}})
        ' Study date is the Date entry after modality. It is independent of the comparison date
        ' further down.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpRadiologyStudyDate", .EditorName = "SpRadiologyStudyDate", .Caption = "Study date", .SectionNo = 108, .IsProfile = False, .Kind = "Date", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpRadiologyRegionLaterality", .EditorName = "SpRadiologyRegionLaterality", .Caption = "Region / laterality", .SectionNo = 108, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpRadiologyClinicalQuestion", .EditorName = "SpRadiologyClinicalQuestion", .Caption = "Clinical question", .SectionNo = 108, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        ' The comparison date and the study date are separate Date fields. This class does not
        ' check that the comparison comes before the study.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpRadiologyComparisonDate", .EditorName = "SpRadiologyComparisonDate", .Caption = "Comparison study date", .SectionNo = 108, .IsProfile = False, .Kind = "Date", .Options = New String() {}})
        ' The comparison details are free text. The comparison date just above is a separate Date
        ' field.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpRadiologyComparisonDetails", .EditorName = "SpRadiologyComparisonDetails", .Caption = "Comparison studies / availability", .SectionNo = 108, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpRadiologyTechniqueLimitations", .EditorName = "SpRadiologyTechniqueLimitations", .Caption = "Technique / study limitations", .SectionNo = 108, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        ' The contrast Choice includes "Not applicable". The details field after it can be filled
        ' regardless of the choice.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpRadiologyContrastUse", .EditorName = "SpRadiologyContrastUse", .Caption = "Contrast use", .SectionNo = 108, .IsProfile = False, .Kind = "Choice", .Options = New String() {"Without contrast", "With contrast", "Not applicable", "Other"}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpRadiologyContrastDetails", .EditorName = "SpRadiologyContrastDetails", .Caption = "Contrast agent / route / amount / events", .SectionNo = 108, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpRadiologyFindings", .EditorName = "SpRadiologyFindings", .Caption = "Imaging findings", .SectionNo = 108, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        ' Example: a 12 mm finding is stored as 12. A value given in centimetres, such as 1.2,
        ' would not be converted, because the unit is fixed only by the Mm suffix.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpRadiologyMeasuredFindingMm", .EditorName = "SpRadiologyMeasuredFindingMm", .Caption = "Selected finding measurement (mm)", .SectionNo = 108, .IsProfile = False, .Kind = "Number", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpRadiologyInterpretation", .EditorName = "SpRadiologyInterpretation", .Caption = "Radiologist interpretation", .SectionNo = 108, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpRadiologyFollowUpRecommendation", .EditorName = "SpRadiologyFollowUpRecommendation", .Caption = "Radiologist follow-up recommendation", .SectionNo = 108, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        ' Communication recipient, time and content share one Text field. Only the date has its
        ' own Date entry, which follows.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpRadiologyCommunicationDetails", .EditorName = "SpRadiologyCommunicationDetails", .Caption = "Communication recipient / time / content", .SectionNo = 108, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        ' The communication date is the last field of section 108.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpRadiologyCommunicationDate", .EditorName = "SpRadiologyCommunicationDate", .Caption = "Communication date", .SectionNo = 108, .IsProfile = False, .Kind = "Date", .Options = New String() {}})

        ' Section 109 fields, mapped to "Emergency". They are shown for the emergency department
        ' with the unit type "الملاحظة".
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpEmergencyArrivalDate", .EditorName = "SpEmergencyArrivalDate", .Caption = "Arrival date", .SectionNo = 109, .IsProfile = False, .Kind = "Date", .Options = New String() {}})
        ' The arrival mode options include "Referral". Pre-arrival care is recorded in the next
        ' Text field, not tied to the chosen mode.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpEmergencyArrivalMode", .EditorName = "SpEmergencyArrivalMode", .Caption = "Arrival mode", .SectionNo = 109, .IsProfile = False, .Kind = "Choice", .Options = New String() {"Walk-in", "Ambulance", "Referral", "Other"}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpEmergencyEventOnset", .EditorName = "SpEmergencyEventOnset", .Caption = "Event onset / timeline", .SectionNo = 109, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpEmergencyPreArrivalCare", .EditorName = "SpEmergencyPreArrivalCare", .Caption = "Care provided before arrival", .SectionNo = 109, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        ' Review priority is a Choice set by the clinician. This class computes no priority from
        ' other fields.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpEmergencyReviewPriority", .EditorName = "SpEmergencyReviewPriority", .Caption = "Review priority assigned by clinician", .SectionNo = 109, .IsProfile = False, .Kind = "Choice", .Options = New String() {"Immediate review", "Urgent review", "Routine review", "Other"}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpEmergencyImmediateConcerns", .EditorName = "SpEmergencyImmediateConcerns", .Caption = "Immediate concerns documented by clinician", .SectionNo = 109, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpEmergencyInitialInterventions", .EditorName = "SpEmergencyInitialInterventions", .Caption = "Initial interventions performed", .SectionNo = 109, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpEmergencySerialReassessment", .EditorName = "SpEmergencySerialReassessment", .Caption = "Timed reassessment findings", .SectionNo = 109, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        ' The emergency record keeps one total for fluids given. Section 110 splits input and
        ' output into separate fields.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpEmergencyFluidsGivenMl", .EditorName = "SpEmergencyFluidsGivenMl", .Caption = "Total recorded fluids given (mL)", .SectionNo = 109, .IsProfile = False, .Kind = "Number", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpEmergencyInvestigations", .EditorName = "SpEmergencyInvestigations", .Caption = "Investigations and available results", .SectionNo = 109, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpEmergencyConsultations", .EditorName = "SpEmergencyConsultations", .Caption = "Consultations / response", .SectionNo = 109, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        ' Choosing "Transfer" does not require SpEmergencyTransferDestination. The two fields are
        ' stored independently.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpEmergencyDisposition", .EditorName = "SpEmergencyDisposition", .Caption = "Disposition decided by clinician", .SectionNo = 109, .IsProfile = False, .Kind = "Choice", .Options = New String() {"Discharge", "Observation", "Admission", "Transfer", "Other"}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpEmergencyTransferDestination", .EditorName = "SpEmergencyTransferDestination", .Caption = "Transfer destination / accepting team", .SectionNo = 109, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpEmergencySafetyAdvice", .EditorName = "SpEmergencySafetyAdvice", .Caption = "Discharge / return advice given", .SectionNo = 109, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        ' The handover clinician is the last entry of section 109.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpEmergencyHandoverClinician", .EditorName = "SpEmergencyHandoverClinician", .Caption = "Responsible clinician / handover", .SectionNo = 109, .IsProfile = False, .Kind = "Text", .Options = New String() {}})

        ' Section 110 fields, mapped to "IntensiveCare". They are shown for the intensive care
        ' department with the unit type "العناية".
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpIntensiveCareAdmissionReason", .EditorName = "SpIntensiveCareAdmissionReason", .Caption = "Reason for critical care", .SectionNo = 110, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        ' Support goals are free text and come before the airway and respiratory support Choices.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpIntensiveCareSupportGoals", .EditorName = "SpIntensiveCareSupportGoals", .Caption = "Documented support goals / care discussion", .SectionNo = 110, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        ' "None" is the first airway option. The airway device and respiratory support are
        ' separate Choices, not checked against each other.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpIntensiveCareAirwayDevice", .EditorName = "SpIntensiveCareAirwayDevice", .Caption = "Airway device", .SectionNo = 110, .IsProfile = False, .Kind = "Choice", .Options = New String() {"None", "Endotracheal tube", "Tracheostomy", "Other"}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpIntensiveCareRespiratorySupport", .EditorName = "SpIntensiveCareRespiratorySupport", .Caption = "Respiratory support", .SectionNo = 110, .IsProfile = False, .Kind = "Choice", .Options = New String() {"Spontaneous breathing", "Oxygen therapy", "Noninvasive ventilation", "Invasive ventilation", "Other"}})
        ' The ventilator mode is free text, even when the respiratory support choice is not
        ' "Invasive ventilation".
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpIntensiveCareVentilatorMode", .EditorName = "SpIntensiveCareVentilatorMode", .Caption = "Recorded ventilator mode", .SectionNo = 110, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        ' The caption asks for a percentage. Nothing here converts the value or keeps it within 0
        ' to 100.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpIntensiveCareInspiredOxygenPercent", .EditorName = "SpIntensiveCareInspiredOxygenPercent", .Caption = "Recorded inspired oxygen (%)", .SectionNo = 110, .IsProfile = False, .Kind = "Number", .Options = New String() {}})
        ' PEEP is stored as a plain Number. The cmH2O unit appears only in the caption and the
        ' CmH2O suffix.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpIntensiveCarePeepCmH2O", .EditorName = "SpIntensiveCarePeepCmH2O", .Caption = "Recorded PEEP (cmH2O)", .SectionNo = 110, .IsProfile = False, .Kind = "Number", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpIntensiveCareCirculatorySupport", .EditorName = "SpIntensiveCareCirculatorySupport", .Caption = "Circulatory support / medicines", .SectionNo = 110, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        ' Input, output and interval are three independent Number fields, and this class computes
        ' no balance from them. For example, 2500 mL in and 1800 mL out over 24 hours are stored
        ' as those three numbers. Any net figure, such as 700 mL, is left to whoever reads them.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpIntensiveCareFluidInputMl", .EditorName = "SpIntensiveCareFluidInputMl", .Caption = "Fluid input during interval (mL)", .SectionNo = 110, .IsProfile = False, .Kind = "Number", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpIntensiveCareFluidOutputMl", .EditorName = "SpIntensiveCareFluidOutputMl", .Caption = "Fluid output during interval (mL)", .SectionNo = 110, .IsProfile = False, .Kind = "Number", .Options = New String() {}})
        ' Example: a 12-hour chart is stored as 12. A period given in minutes would have to be
        ' converted first, because the key fixes the unit as hours.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpIntensiveCareFluidIntervalHours", .EditorName = "SpIntensiveCareFluidIntervalHours", .Caption = "Fluid recording interval (hours)", .SectionNo = 110, .IsProfile = False, .Kind = "Number", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpIntensiveCareNeurologicalSedationReview", .EditorName = "SpIntensiveCareNeurologicalSedationReview", .Caption = "Neurological / sedation review", .SectionNo = 110, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpIntensiveCareOrganSupportNutrition", .EditorName = "SpIntensiveCareOrganSupportNutrition", .Caption = "Other organ support / nutrition", .SectionNo = 110, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpIntensiveCareDevicesInfectionReview", .EditorName = "SpIntensiveCareDevicesInfectionReview", .Caption = "Lines / devices / infection review", .SectionNo = 110, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        ' The daily plan and handover is the last entry of section 110.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpIntensiveCareDailyPlanHandover", .EditorName = "SpIntensiveCareDailyPlanHandover", .Caption = "Daily plan / multidisciplinary handover", .SectionNo = 110, .IsProfile = False, .Kind = "Text", .Options = New String() {}})

        ' Section 111 fields, mapped to "Inpatient". The admission date and the expected discharge
        ' date are separate Date fields, and their order is not checked here.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpInpatientAdmissionDate", .EditorName = "SpInpatientAdmissionDate", .Caption = "Admission date", .SectionNo = 111, .IsProfile = False, .Kind = "Date", .Options = New String() {}})
        ' The admission reason is free text. The admission source Choice comes a few entries
        ' later.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpInpatientAdmissionReason", .EditorName = "SpInpatientAdmissionReason", .Caption = "Reason for admission", .SectionNo = 111, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpInpatientWardBed", .EditorName = "SpInpatientWardBed", .Caption = "Ward / bed", .SectionNo = 111, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpInpatientResponsibleTeam", .EditorName = "SpInpatientResponsibleTeam", .Caption = "Responsible inpatient team", .SectionNo = 111, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        ' "Emergency unit" is only an option value. Choosing it does not link the record to
        ' section 109 fields.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpInpatientAdmissionSource", .EditorName = "SpInpatientAdmissionSource", .Caption = "Admission source", .SectionNo = 111, .IsProfile = False, .Kind = "Choice", .Options = New String() {"Emergency unit", "Clinic", "Transfer", "Direct admission", "Other"}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpInpatientIntervalProgress", .EditorName = "SpInpatientIntervalProgress", .Caption = "Interval progress / events", .SectionNo = 111, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpInpatientActiveProblems", .EditorName = "SpInpatientActiveProblems", .Caption = "Active problems documented by clinician", .SectionNo = 111, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpInpatientInvestigationReview", .EditorName = "SpInpatientInvestigationReview", .Caption = "Inpatient investigation review", .SectionNo = 111, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpInpatientTreatmentChanges", .EditorName = "SpInpatientTreatmentChanges", .Caption = "Inpatient treatment changes", .SectionNo = 111, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpInpatientDevicesCareNeeds", .EditorName = "SpInpatientDevicesCareNeeds", .Caption = "Devices / care needs", .SectionNo = 111, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        ' "Ready per clinician" is the last readiness option. The expected discharge date that
        ' follows is not required by any choice.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpInpatientDischargeReadiness", .EditorName = "SpInpatientDischargeReadiness", .Caption = "Discharge readiness documented by team", .SectionNo = 111, .IsProfile = False, .Kind = "Choice", .Options = New String() {"Under review", "Awaiting tests", "Awaiting treatment", "Awaiting support", "Ready per clinician"}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpInpatientExpectedDischargeDate", .EditorName = "SpInpatientExpectedDischargeDate", .Caption = "Expected discharge date", .SectionNo = 111, .IsProfile = False, .Kind = "Date", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpInpatientDischargeCoordination", .EditorName = "SpInpatientDischargeCoordination", .Caption = "Discharge coordination / support", .SectionNo = 111, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        ' Outstanding actions and handover close section 111.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpInpatientHandoverActions", .EditorName = "SpInpatientHandoverActions", .Caption = "Outstanding actions / handover", .SectionNo = 111, .IsProfile = False, .Kind = "Text", .Options = New String() {}})

        ' Section 112 fields, mapped to "Physiotherapy". The movement in degrees applies to the
        ' joint named in the text field before it and the side chosen after it.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpPhysiotherapyReferralReason", .EditorName = "SpPhysiotherapyReferralReason", .Caption = "Reason for physiotherapy referral", .SectionNo = 112, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        ' Activity and baseline ability share one Text field, and the patient's own goals follow
        ' in the next.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpPhysiotherapyTargetActivity", .EditorName = "SpPhysiotherapyTargetActivity", .Caption = "Activity limited / baseline ability", .SectionNo = 112, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpPhysiotherapyPatientGoals", .EditorName = "SpPhysiotherapyPatientGoals", .Caption = "Patient rehabilitation goals", .SectionNo = 112, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpPhysiotherapyPrecautions", .EditorName = "SpPhysiotherapyPrecautions", .Caption = "Documented precautions / restrictions", .SectionNo = 112, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpPhysiotherapyMobilityAid", .EditorName = "SpPhysiotherapyMobilityAid", .Caption = "Mobility aid used", .SectionNo = 112, .IsProfile = False, .Kind = "Choice", .Options = New String() {"None", "Cane", "Crutches", "Walker", "Wheelchair", "Other"}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpPhysiotherapyMovementAssessed", .EditorName = "SpPhysiotherapyMovementAssessed", .Caption = "Joint / movement being assessed", .SectionNo = 112, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        ' Example: 90 degrees of knee flexion is stored as 90 here, with "knee flexion" in
        ' SpPhysiotherapyMovementAssessed and the side in SpPhysiotherapyLaterality. One record
        ' holds one such measurement.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpPhysiotherapyRangeOfMotionDegrees", .EditorName = "SpPhysiotherapyRangeOfMotionDegrees", .Caption = "Measured movement (degrees)", .SectionNo = 112, .IsProfile = False, .Kind = "Number", .Options = New String() {}})
        ' The side options use "Midline" where section 103 uses "Central". Laterality keys are
        ' separate per section.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpPhysiotherapyLaterality", .EditorName = "SpPhysiotherapyLaterality", .Caption = "Assessed side", .SectionNo = 112, .IsProfile = False, .Kind = "Choice", .Options = New String() {"Right", "Left", "Bilateral", "Midline", "Not applicable"}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpPhysiotherapyMusclePerformance", .EditorName = "SpPhysiotherapyMusclePerformance", .Caption = "Muscle performance findings", .SectionNo = 112, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpPhysiotherapyBalanceTransfers", .EditorName = "SpPhysiotherapyBalanceTransfers", .Caption = "Balance / transfer performance", .SectionNo = 112, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        ' The observed walking distance is in metres, separate from the walking distance reported
        ' in section 103.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpPhysiotherapyWalkingDistanceM", .EditorName = "SpPhysiotherapyWalkingDistanceM", .Caption = "Observed walking distance (m)", .SectionNo = 112, .IsProfile = False, .Kind = "Number", .Options = New String() {}})
        ' Example: a session of one hour and fifteen minutes is stored as 75, since there is no
        ' hours field for sessions.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpPhysiotherapySessionMinutes", .EditorName = "SpPhysiotherapySessionMinutes", .Caption = "Session duration (minutes)", .SectionNo = 112, .IsProfile = False, .Kind = "Number", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpPhysiotherapyInterventionsDelivered", .EditorName = "SpPhysiotherapyInterventionsDelivered", .Caption = "Interventions actually delivered", .SectionNo = 112, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpPhysiotherapyResponseHomeProgramme", .EditorName = "SpPhysiotherapyResponseHomeProgramme", .Caption = "Session response / home programme", .SectionNo = 112, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        ' "Next" review date is a Date with no check that it follows any other date in the
        ' section.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpPhysiotherapyReviewDate", .EditorName = "SpPhysiotherapyReviewDate", .Caption = "Next physiotherapy review date", .SectionNo = 112, .IsProfile = False, .Kind = "Date", .Options = New String() {}})

        ' Section 113 fields, mapped to "Endoscopy". The specimen count is a Number with no check
        ' against the sites listed in the text field after it.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpEndoscopyProcedureType", .EditorName = "SpEndoscopyProcedureType", .Caption = "Endoscopy procedure type", .SectionNo = 113, .IsProfile = False, .Kind = "Choice", .Options = New String() {"Upper GI", "Lower GI", "Bronchoscopy", "Cystoscopy", "Other"}})
        ' The reason for endoscopy is free text. The procedure type Choice before it does not
        ' restrict it.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpEndoscopyIndication", .EditorName = "SpEndoscopyIndication", .Caption = "Reason for endoscopy", .SectionNo = 113, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        ' The endoscopy date is separate from SpOperationsProcedureDate. Endoscopy never comes
        ' paired with Operations in GetModuleKeysForDepartment.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpEndoscopyProcedureDate", .EditorName = "SpEndoscopyProcedureDate", .Caption = "Endoscopy date", .SectionNo = 113, .IsProfile = False, .Kind = "Date", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpEndoscopyConsentRecord", .EditorName = "SpEndoscopyConsentRecord", .Caption = "Consent record reference / discussion", .SectionNo = 113, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpEndoscopyPreparationAssessment", .EditorName = "SpEndoscopyPreparationAssessment", .Caption = "Preparation / pre-procedure assessment", .SectionNo = 113, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        ' The sedation options include "None" and "General anesthesia". The medicines actually
        ' given are recorded as free text in the next field.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpEndoscopySedationTechnique", .EditorName = "SpEndoscopySedationTechnique", .Caption = "Sedation / anesthesia technique", .SectionNo = 113, .IsProfile = False, .Kind = "Choice", .Options = New String() {"None", "Local", "Sedation", "General anesthesia", "Other"}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpEndoscopyMedicinesGiven", .EditorName = "SpEndoscopyMedicinesGiven", .Caption = "Medicines actually administered", .SectionNo = 113, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpEndoscopyExtentExamined", .EditorName = "SpEndoscopyExtentExamined", .Caption = "Extent / anatomical landmarks examined", .SectionNo = 113, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpEndoscopyFindings", .EditorName = "SpEndoscopyFindings", .Caption = "Endoscopic findings", .SectionNo = 113, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpEndoscopyInterventions", .EditorName = "SpEndoscopyInterventions", .Caption = "Endoscopic interventions performed", .SectionNo = 113, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        ' Example: four biopsies are stored as 4 here, and their labels go into
        ' SpEndoscopySpecimenSites as text.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpEndoscopySpecimenCount", .EditorName = "SpEndoscopySpecimenCount", .Caption = "Number of collected specimens", .SectionNo = 113, .IsProfile = False, .Kind = "Number", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpEndoscopySpecimenSites", .EditorName = "SpEndoscopySpecimenSites", .Caption = "Specimen sites / labels", .SectionNo = 113, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpEndoscopyImmediateEvents", .EditorName = "SpEndoscopyImmediateEvents", .Caption = "Immediate events / response", .SectionNo = 113, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpEndoscopyRecoveryAssessment", .EditorName = "SpEndoscopyRecoveryAssessment", .Caption = "Recovery assessment / discharge readiness", .SectionNo = 113, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        ' Follow-up advice is the last entry of section 113.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpEndoscopyFollowUpAdvice", .EditorName = "SpEndoscopyFollowUpAdvice", .Caption = "Post-procedure advice / follow-up", .SectionNo = 113, .IsProfile = False, .Kind = "Text", .Options = New String() {}})

        ' Section 114 fields, mapped to "HomeCare". The visit date and the next visit date are
        ' separate Date fields with no order check.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpHomeCareVisitDate", .EditorName = "SpHomeCareVisitDate", .Caption = "Home / transport care date", .SectionNo = 114, .IsProfile = False, .Kind = "Date", .Options = New String() {}})
        ' "During transport" is one of the setting options. It matches the caption "Home and
        ' transport care" that ModuleCaption gives HomeCare.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpHomeCareVisitSetting", .EditorName = "SpHomeCareVisitSetting", .Caption = "Care setting", .SectionNo = 114, .IsProfile = False, .Kind = "Choice", .Options = New String() {"Home", "Residential facility", "During transport", "Other"}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpHomeCareVisitPurpose", .EditorName = "SpHomeCareVisitPurpose", .Caption = "Purpose of visit / transport", .SectionNo = 114, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpHomeCareCaregiverContact", .EditorName = "SpHomeCareCaregiverContact", .Caption = "Caregiver contact / involvement", .SectionNo = 114, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        ' Safety concerns are free text recorded as observed during the visit.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpHomeCareEnvironmentSafety", .EditorName = "SpHomeCareEnvironmentSafety", .Caption = "Observed environmental safety concerns", .SectionNo = 114, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpHomeCareDailyLivingNeeds", .EditorName = "SpHomeCareDailyLivingNeeds", .Caption = "Daily living assistance required", .SectionNo = 114, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpHomeCareCurrentConcerns", .EditorName = "SpHomeCareCurrentConcerns", .Caption = "Current concerns / changes since last visit", .SectionNo = 114, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpHomeCareMedicationReviewActions", .EditorName = "SpHomeCareMedicationReviewActions", .Caption = "Medication review actions", .SectionNo = 114, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpHomeCareWoundDeviceCare", .EditorName = "SpHomeCareWoundDeviceCare", .Caption = "Wound / device care needs", .SectionNo = 114, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpHomeCareSupportEquipment", .EditorName = "SpHomeCareSupportEquipment", .Caption = "Support equipment / availability", .SectionNo = 114, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        ' Care delivered and the patient or caregiver response are separate Text fields, so either
        ' can be filled alone.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpHomeCareCareDelivered", .EditorName = "SpHomeCareCareDelivered", .Caption = "Care actually delivered", .SectionNo = 114, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpHomeCarePatientCaregiverResponse", .EditorName = "SpHomeCarePatientCaregiverResponse", .Caption = "Patient / caregiver response", .SectionNo = 114, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpHomeCareEscalationDestination", .EditorName = "SpHomeCareEscalationDestination", .Caption = "Escalation / transfer destination", .SectionNo = 114, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpHomeCareHandoverInstructions", .EditorName = "SpHomeCareHandoverInstructions", .Caption = "Handover / caregiver instructions", .SectionNo = 114, .IsProfile = False, .Kind = "Text", .Options = New String() {}})
        ' The next planned visit date is the last Add call. Any field appended after it lands at
        ' the end of All.
        result.Add(New GeneralHistoryPhysicalField With {.Key = "SpHomeCareNextVisitDate", .EditorName = "SpHomeCareNextVisitDate", .Caption = "Next planned visit date", .SectionNo = 114, .IsProfile = False, .Kind = "Date", .Options = New String() {}})

        ' The list is handed straight to the Definitions initializer. Nothing copies or sorts it,
        ' so the Add order above is the final order.
        Return result
    End Function
End Class
