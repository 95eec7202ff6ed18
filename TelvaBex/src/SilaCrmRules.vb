' Checks dictionary-shaped records and throws ArgumentException with an Arabic message at the
' first rule that fails, so a caller sees one problem per call. The read helpers turn missing
' keys, Nothing and DBNull into empty text, zero or False, so each validator treats an absent
' value like a blank one. The status list is checked before any status-specific requirement.
' Custom field values are checked against their declared kind, and message text can be tested for
' unfilled brace placeholders.
Imports System.Globalization
Imports System.Text.RegularExpressions

Public NotInheritable Class SilaCrmRules

    ''' <summary>
    ''' A missing key gives an empty string; other values are formatted with the invariant culture,
    ''' so a decimal 1.5 reads "1.5" whatever the server locale.
    ''' </summary>
    Public Shared Function Text(v As IDictionary(Of String, Object), key As String) As String
        If Not v.ContainsKey(key) Then Return ""
        Return Convert.ToString(v(key), CultureInfo.InvariantCulture)
    End Function

    Public Shared Function Number(v As IDictionary(Of String, Object), key As String) As Long
        ' Absent, Nothing or DBNull give 0, so the "<= 0" checks below treat them as missing;
        ' non-numeric text makes Convert.ToInt64 throw rather than return 0.
        If Not v.ContainsKey(key) OrElse v(key) Is Nothing OrElse IsDBNull(v(key)) Then Return 0
        Return Convert.ToInt64(v(key), CultureInfo.InvariantCulture)
    End Function

    Public Shared Function Flag(v As IDictionary(Of String, Object), key As String) As Boolean
        ' False unless the key is present, non-null and converts to True; a string other than True
        ' or False makes Convert.ToBoolean throw.
        Return v.ContainsKey(key) AndAlso v(key) IsNot Nothing AndAlso Not IsDBNull(v(key)) AndAlso Convert.ToBoolean(v(key), CultureInfo.InvariantCulture)
    End Function

    Private Shared Sub Required(v As IDictionary(Of String, Object), key As String, caption As String)
        ' Whitespace-only text counts as missing, and the caption starts the thrown message.
        If Text(v, key).Trim() = "" Then Throw New ArgumentException(caption & " مطلوب")
    End Sub

    Public Shared Sub ValidateContact(v As IDictionary(Of String, Object))
        ' The comparison is exact and case-sensitive, and a missing key reads as "" and fails
        ' here.
        If Not {"Unknown", "Requested", "Consented", "Stopped"}.Contains(Text(v, "Consent")) Then Throw New ArgumentException("حالة التواصل غير صحيحة")
        If {"Requested", "Consented"}.Contains(Text(v, "Consent")) Then Required(v, "Evidence", "توثيق طلب التواصل أو الموافقة")
    End Sub

    Public Shared Sub ValidateDeal(v As IDictionary(Of String, Object))
        If Number(v, "StageId") <= 0 Then Throw New ArgumentException("المرحلة مطلوبة")
        If Not {"Open", "Deferred", "Won", "Lost"}.Contains(Text(v, "Status")) Then Throw New ArgumentException("حالة الفرصة غير صحيحة")
        If Text(v, "Status") = "Deferred" Then Required(v, "ResumeDate", "موعد الرجوع")
        If Text(v, "Status") = "Lost" Then Required(v, "Reason", "سبب الخسارة")
        ' The Agreement check runs before the qualification check, so its message is the one
        ' raised when both are missing.
        If Text(v, "Status") = "Won" Then
            Required(v, "Agreement", "توثيق الاتفاق")
            If Not Flag(v, "IsQualified") Then Throw New ArgumentException("يجب تأهيل الفرصة قبل ربحها")
        End If
        ' ExpectedValue is optional, but when present it must be non-negative with a positive
        ' CurrencyId: 0 with CurrencyId 3 passes, while -5 with any currency, or 100 with no
        ' currency, fails.
        If Text(v, "ExpectedValue") <> "" AndAlso (Convert.ToDecimal(v("ExpectedValue"), CultureInfo.InvariantCulture) < 0D OrElse Number(v, "CurrencyId") <= 0) Then
            Throw New ArgumentException("القيمة غير سالبة وتحتاج عملة")
        End If
    End Sub

    Public Shared Sub ValidateActivity(v As IDictionary(Of String, Object))
        Required(v, "DueDate", "الموعد")
        If Number(v, "ActivityTypeId") <= 0 Then Throw New ArgumentException("نوع المتابعة مطلوب")
        ' A link to a deal, a case or neither is allowed, but not both: DealId 7 with CaseId 0
        ' passes, while 7 with 4 fails.
        If Number(v, "DealId") > 0 AndAlso Number(v, "CaseId") > 0 Then Throw New ArgumentException("اربط المتابعة بفرصة أو طلب خدمة")
        If Not {"Open", "Done", "Cancelled"}.Contains(Text(v, "Status")) Then Throw New ArgumentException("حالة المتابعة غير صحيحة")
        If Text(v, "Status") <> "Open" Then Required(v, "Result", "نتيجة المتابعة أو سبب إلغائها")
        ' Priority may be omitted, but when given it must match one of the four values exactly.
        If Text(v, "Priority") <> "" AndAlso Not {"Normal", "High", "Low", "Urgent"}.Contains(Text(v, "Priority")) Then Throw New ArgumentException("الأولوية غير صحيحة")
    End Sub

    Public Shared Sub ValidateCase(v As IDictionary(Of String, Object))
        Required(v, "DueDate", "الموعد المستهدف")
        If Not {"New", "Working", "Waiting", "Solved", "Closed"}.Contains(Text(v, "Status")) Then Throw New ArgumentException("حالة الخدمة غير صحيحة")
        If {"Solved", "Closed"}.Contains(Text(v, "Status")) Then Required(v, "Solution", "الحل المنفذ")
        ' A Closed case needs a Solution and also a non-blank CustomerAcknowledgment or
        ' ClosureReason, so Closed with only a Solution still fails.
        If Text(v, "Status") = "Closed" AndAlso Text(v, "CustomerAcknowledgment").Trim() = "" AndAlso Text(v, "ClosureReason").Trim() = "" Then
            Throw New ArgumentException("وثّق تأكيد العميل أو سبب الإغلاق")
        End If
    End Sub

    Public Shared Sub ValidateField(v As IDictionary(Of String, Object))
        If Not {"Party", "Deal", "Case"}.Contains(Text(v, "EntityKind")) OrElse Not {"Text", "Number", "Date", "Choice", "Boolean"}.Contains(Text(v, "FieldType")) Then Throw New ArgumentException("تعريف الحقل غير صحيح")
        If Text(v, "FieldType") = "Choice" Then Required(v, "Choices", "الاختيارات، كل اختيار في سطر")
    End Sub

    Public Shared Sub ValidateValue(kind As String, choices As String, value As String)
        ' A blank value passes for any kind, so filling in a field is never enforced here.
        If String.IsNullOrWhiteSpace(value) Then Return
        If value.Length > 2000 Then Throw New ArgumentException("قيمة الحقل طويلة")
        ' Text and any unrecognised kind get no check beyond length.
        Select Case kind
            Case "Number"
                Dim n As Decimal
                ' Number style with the invariant culture accepts "1,234.5" but rejects "1.234,5".
                If Not Decimal.TryParse(value, NumberStyles.Number, CultureInfo.InvariantCulture, n) Then Throw New ArgumentException("أدخل رقمًا صحيح التنسيق")
            Case "Date"
                Dim d As DateTime
                If Not DateTime.TryParseExact(value, "yyyy-MM-dd", CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then Throw New ArgumentException("صيغة التاريخ yyyy-MM-dd")
            Case "Boolean"
                Dim b As Boolean
                If Not Boolean.TryParse(value, b) Then Throw New ArgumentException("القيمة True أو False")
            Case "Choice"
                ' Carriage returns are dropped before splitting on line feeds, so both line-ending
                ' styles work; matching is exact, including case and spaces.
                Dim allowed = choices.Replace(vbCr, "").Split(ChrW(10))
                If Not allowed.Contains(value) Then Throw New ArgumentException("اختر من القائمة المعرفة")
        End Select
    End Sub

    Public Shared Function HasUnresolvedTokens(message As String) As Boolean
        ' A brace pair with at least one non-brace character inside matches, as in "{Name}"; "{}"
        ' alone does not, and Nothing is treated as empty.
        Return Regex.IsMatch(If(message, ""), "\{[^{}]+\}")
    End Function
End Class
