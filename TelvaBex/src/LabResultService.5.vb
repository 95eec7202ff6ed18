' Resolves each lab field's measurement profile, reagent lot and reference range from the
' database, and turns entered values into Low, High, CriticalLow or CriticalHigh flags.
' ReviewWarnings works inside one transaction: hard faults such as a unit mismatch or an
' unavailable profile or lot throw, while an expired lot, missing or failed QC, no matching
' reference or a critical value only add warnings. PreviewFlags goes through several requests on
' one connection without a transaction and treats profile faults as "no reference". Both routes
' reach PreviewFlag, which hands plain numbers to ResultFlag (database row) or FlagFromExpected
' (free text) and handles values with an operator, such as ">500", itself. LotRow needs the
' profile chosen first, because lots are looked up per profile.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text.RegularExpressions

Partial Public NotInheritable Class LabResultService
    ''' <summary>
    ''' Returns Nothing when no profile is chosen (0). It refuses template fields whose IDNumber is
    ''' not positive, and otherwise needs exactly one active profile that belongs to this template
    ''' field; any other row count throws ArgumentException.
    ''' </summary>
    Private Shared Function ProfileRow(connection As SqlConnection, tx As SqlTransaction, field As LabFieldDefinition,
                                       profileId As Long, clinicId As Long) As DataRow
        If profileId = 0 Then Return Nothing
        If field.IDNumber <= 0 Then
            Throw New ArgumentException("لا يمكن ربط طريقة قياس بحقل قالب مؤقت.")
        End If
        ' The LEFT JOIN keeps profiles that have no instrument. The instrument's active, deleted
        ' and clinic conditions apply only when InstrumentID is set, so a manual profile is
        ' available in every clinic.
        Using command = Cmd(connection, tx,
            "SELECT p.IDNumber,p.ProfileName,p.MethodName,ISNULL(p.UnitLabel,N'') UnitLabel,ISNULL(i.InstrumentName,N'يدوي') InstrumentName FROM dbo.TblLabAssayProfile p LEFT JOIN dbo.TblLabInstrument i ON i.IDNumber=p.InstrumentID WHERE p.IDNumber=@profile AND p.TemplateFieldID=@field AND p.IsActive=1 AND p.Del=0 AND (p.InstrumentID IS NULL OR (i.IsActive=1 AND i.Del=0 AND i.EiadaNo=@clinic))")
            Add(command, "@profile", SqlDbType.BigInt, profileId, 0)
            Add(command, "@field", SqlDbType.BigInt, field.IDNumber, 0)
            Add(command, "@clinic", SqlDbType.BigInt, clinicId, 0)
            Dim table = ReadTable(command)
            ' PreviewFlags catches this ArgumentException so that reading stays possible, while
            ' ReviewWarnings lets it end the review.
            If table.Rows.Count <> 1 Then Throw New ArgumentException("طريقة القياس غير متاحة لهذا التحليل أو القسم.")
            Return table.Rows(0)
        End Using
    End Function

    ''' <summary>
    ''' A lot is optional (0 returns Nothing), but a lot without a profile is an error. The lot must
    ''' belong to that exact profile. Expiry is not checked here; ReviewWarnings compares ExpiryDate
    ''' with the test date.
    ''' </summary>
    Private Shared Function LotRow(connection As SqlConnection, tx As SqlTransaction, profileId As Long,
                                   lotId As Long, testDate As Date) As DataRow
        If lotId = 0 Then Return Nothing
        If profileId = 0 Then
            Throw New ArgumentException("اختر طريقة القياس قبل دفعة الكاشف.")
        End If
        Using command = Cmd(connection, tx,
            "SELECT ReagentName,LotNumber,ExpiryDate FROM dbo.TblLabReagentLot WHERE IDNumber=@lot AND ProfileID=@profile AND IsActive=1 AND Del=0")
            Add(command, "@lot", SqlDbType.BigInt, lotId, 0)
            Add(command, "@profile", SqlDbType.BigInt, profileId, 0)
            Dim table = ReadTable(command)
            If table.Rows.Count <> 1 Then Throw New ArgumentException("دفعة الكاشف لا تتبع طريقة القياس المختارة.")
            Return table.Rows(0)
        End Using
    End Function

    ''' <summary>
    ''' Returns the best reference row for the profile on the test date, or Nothing. A NULL Sex,
    ''' AgeFromDays or AgeToDays column acts as a wildcard. A Nothing sex or age becomes a NULL
    ''' parameter, so comparisons with it are never true and only rows with no sex or no age limits
    ''' can match.
    ''' </summary>
    Private Shared Function ProfileReference(connection As SqlConnection, tx As SqlTransaction, profileId As Long,
                                             sex As String, ageDays As Integer?, testDate As Date) As DataRow
        Using command = Cmd(connection, tx,
            "SELECT ExpectedText,NumericLow,NumericHigh,CriticalLow,CriticalHigh,Sex,AgeFromDays,AgeToDays,EffectiveFrom FROM dbo.TblLabProfileReference WHERE ProfileID=@profile AND Del=0 AND EffectiveFrom<=@date AND (EffectiveTo IS NULL OR EffectiveTo>=@date) AND (Sex IS NULL OR Sex=@sex) AND (AgeFromDays IS NULL OR AgeFromDays<=@age) AND (AgeToDays IS NULL OR AgeToDays>=@age)")
            Add(command, "@profile", SqlDbType.BigInt, profileId, 0)
            Add(command, "@date", SqlDbType.Date, testDate.Date, 0)
            Add(command, "@sex", SqlDbType.NVarChar, If(sex, CObj(DBNull.Value)), 10)
            Add(command, "@age", SqlDbType.Int, If(ageDays.HasValue, CType(ageDays.Value, Object), DBNull.Value), 0)
            Dim table = ReadTable(command)
            If table.Rows.Count = 0 Then Return Nothing
            ' Ranks by sex-specific before generic, then more age limits set, then the narrower
            ' age span, then the latest EffectiveFrom. Example: two rows for the same sex with
            ' both limits, spanning 0–36500 and 6570–23725 days; the second wins because its span
            ' of 17155 is smaller.
            Dim ranked = table.AsEnumerable().OrderByDescending(Function(row) If(row.IsNull("Sex"), 0, 1)).ThenByDescending(Function(row) If(row.IsNull("AgeFromDays"), 0, 1) + If(row.IsNull("AgeToDays"), 0, 1)).ThenBy(Function(row) If(row.IsNull("AgeFromDays") OrElse row.IsNull("AgeToDays"), Integer.MaxValue, CInt(row("AgeToDays")) - CInt(row("AgeFromDays")))).ThenByDescending(Function(row) CDate(row("EffectiveFrom"))).ToArray()
            ' If the top two rows are equal on all four ranking keys, the choice would be
            ' arbitrary, so it throws. PreviewFlags catches this; ReviewWarnings lets it
            ' propagate.
            If ranked.Length > 1 AndAlso ranked(0).IsNull("Sex") = ranked(1).IsNull("Sex") AndAlso (If(ranked(0).IsNull("AgeFromDays"), 0, 1) + If(ranked(0).IsNull("AgeToDays"), 0, 1)) = (If(ranked(1).IsNull("AgeFromDays"), 0, 1) + If(ranked(1).IsNull("AgeToDays"), 0, 1)) AndAlso (If(ranked(0).IsNull("AgeFromDays") OrElse ranked(0).IsNull("AgeToDays"), Integer.MaxValue, CInt(ranked(0)("AgeToDays")) - CInt(ranked(0)("AgeFromDays")))) = (If(ranked(1).IsNull("AgeFromDays") OrElse ranked(1).IsNull("AgeToDays"), Integer.MaxValue, CInt(ranked(1)("AgeToDays")) - CInt(ranked(1)("AgeFromDays")))) AndAlso CDate(ranked(0)("EffectiveFrom")) = CDate(ranked(1)("EffectiveFrom")) Then
                Throw New InvalidOperationException("توجد مجالات مرجعية متساوية الأولوية لطريقة القياس؛ راجع إعداد المختبر.")
            End If
            Return ranked(0)
        End Using
    End Function

    ''' <summary>
    ''' Counts whole calendar days and ignores the time of day; a birth 10 days before the test
    ''' gives 10. It returns Nothing for an unknown birth date or one after the test date, which
    ''' makes ProfileReference match only rows without age limits.
    ''' </summary>
    Private Shared Function AgeDaysAt(birth As Date?, testDate As Date) As Integer?
        If Not birth.HasValue OrElse birth.Value.Date > testDate.Date Then Return Nothing
        Return CInt((testDate.Date - birth.Value.Date).TotalDays)
    End Function

    ''' <summary>
    ''' Reads either an interval ("3.5 - 5,2 mg/dL" gives low 3.5 and high 5.2) or a one-sided limit
    ''' ("&lt; 200" gives high 200). It returns False with both bounds Nothing for anything else.
    ''' </summary>
    Public Shared Function ParseReferenceBounds(expectedText As String, ByRef low As Decimal?,
                                                ByRef high As Decimal?) As Boolean
        low = Nothing : high = Nothing
        If String.IsNullOrWhiteSpace(expectedText) Then Return False
        Dim text = expectedText.Trim()
        ' Text with a line break, semicolon or colon gets no bounds at all, so multi-part or
        ' labelled references never yield just their first range.
        If text.IndexOfAny({ControlChars.Cr, ControlChars.Lf, ";"c, ":"c}) >= 0 Then Return False
        Dim numberPattern = "(-?\d+(?:[.,]\d+)?)"
        ' The separator may be a hyphen, en dash, em dash, "to" or the Arabic word, matched
        ' case-insensitively. Trailing text such as a unit is allowed only if it holds no further
        ' digit.
        Dim intervalMatch = Regex.Match(text, "^" & numberPattern & "\s*(?:-|–|—|to|إلى)\s*" & numberPattern & "\s*[^\d]*$", RegexOptions.IgnoreCase)
        If intervalMatch.Success Then
            Dim first As Decimal, second As Decimal
            If ParseBound(intervalMatch.Groups(1).Value, first) AndAlso
               ParseBound(intervalMatch.Groups(2).Value, second) AndAlso first <= second Then
                low = first : high = second : Return True
            End If
            ' A reversed interval such as "5 - 3" fails here and is not retried as a one-sided
            ' limit.
            Return False
        End If
        ' The two-character operators come before "<" and ">" in the alternation so that "<=" is
        ' not read as "<" followed by "=".
        Dim boundMatch = Regex.Match(text, "^(<=|>=|<|>|≤|≥)\s*" & numberPattern & "\s*[^\d]*$")
        If boundMatch.Success Then
            Dim bound As Decimal
            If Not ParseBound(boundMatch.Groups(2).Value, bound) Then Return False
            ' "<", "<=" and "≤" set only the upper bound; ">", ">=" and "≥" set only the lower
            ' one. For example, "≥ 40" gives low 40 and high Nothing.
            If boundMatch.Groups(1).Value.StartsWith("<", StringComparison.Ordinal) OrElse
               boundMatch.Groups(1).Value = "≤" Then high = bound Else low = bound
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' The comma is turned into a dot so that a decimal comma ("5,2") parses as 5.2 under the
    ''' invariant culture.
    ''' </summary>
    Private Shared Function ParseBound(text As String, ByRef number As Decimal) As Boolean
        Return Decimal.TryParse(text.Replace(","c, "."c), NumberStyles.Number, CultureInfo.InvariantCulture, number)
    End Function

    ''' <summary>
    ''' Flags from a free-text reference can only be Low or High, never critical. Example: value
    ''' "6.1" with "3.5-5.2" gives "High". A value with an operator gives "" here; PreviewFlag
    ''' handles those.
    ''' </summary>
    Public Shared Function FlagFromExpected(value As String, expectedText As String) As String
        If String.IsNullOrWhiteSpace(value) Then Return ""
        Dim low As Decimal?, high As Decimal?, number As Decimal
        Dim numericOperator As String = Nothing
        If Not ParseReferenceBounds(expectedText, low, high) OrElse Not TryParseMeasuredValue(value, number, numericOperator) OrElse
           numericOperator.Length > 0 Then Return ""
        If low.HasValue AndAlso number < low.Value Then Return "Low"
        If high.HasValue AndAlso number > high.Value Then Return "High"
        Return ""
    End Function

    ''' <summary>
    ''' Critical limits are checked before normal ones. With CriticalLow 2.5 and NumericLow 3.5, a
    ''' value of 2.0 gives CriticalLow and 3.0 gives Low. Values with an operator return "" here.
    ''' </summary>
    Private Shared Function ResultFlag(value As String, reference As DataRow) As String
        If reference Is Nothing OrElse String.IsNullOrWhiteSpace(value) Then Return ""
        Dim number As Decimal
        Dim numericOperator As String = Nothing
        If Not TryParseMeasuredValue(value, number, numericOperator) OrElse numericOperator.Length > 0 Then Return ""
        If Not reference.IsNull("CriticalLow") AndAlso number < CDec(reference("CriticalLow")) Then Return "CriticalLow"
        If Not reference.IsNull("CriticalHigh") AndAlso number > CDec(reference("CriticalHigh")) Then Return "CriticalHigh"
        If Not reference.IsNull("NumericLow") AndAlso number < CDec(reference("NumericLow")) Then Return "Low"
        If Not reference.IsNull("NumericHigh") AndAlso number > CDec(reference("NumericHigh")) Then Return "High"
        Return ""
    End Function
    ''' <summary>
    ''' Throws on hard faults and returns soft warnings for the reviewer. The template comes from
    ''' the saved draft report if one exists, otherwise from the ordered item. Commit is reached
    ''' only if no check threw.
    ''' </summary>
    Public Shared Function ReviewWarnings(context As MedicalServiceContext, draft As LabResultDraft,
                                          user As Long) As List(Of String)
        If context Is Nothing Then Throw New ArgumentNullException(NameOf(context))
        Dim warnings As New List(Of String)()
        Using connection = OpenReady(context.ConnectionString)
            Using tx = connection.BeginTransaction()
                Dim current = MedicalServiceExecutionService.ValidateLabContext(connection, tx, context, user, True)
                Dim saved = FindDraft(connection, tx, current.MedicalServiceID)
                Dim template = If(saved Is Nothing,
                    LabResultTemplates.ResolveTemplateForItem(connection, tx, current.ItemID),
                    LabResultTemplates.ResolveTemplateForReport(connection, tx, N(saved, "IDNumber")))
                ValidateEntry(template, draft, True)
                Dim patient = PatientDetails(connection, tx, current.SickNo)
                Dim birthDate = If(patient.IsNull("BirthDate"), CType(Nothing, Date?), CType(patient("BirthDate"), Date))
                Dim sex = SexCode(S(patient, "Sex"))
                Dim ageDays = AgeDaysAt(birthDate, draft.TestDate)
                For Each field In template.Fields
                    Dim profileId = SelectedId(draft.Profiles, field.FieldKey)
                    ' A field with no selected profile skips every check below: unit, lot, QC,
                    ' reference and critical value.
                    If profileId = 0 Then Continue For
                    Dim profile = ProfileRow(connection, tx, field, profileId, current.EiadaNo)
                    Dim lotId = SelectedId(draft.ReagentLots, field.FieldKey)
                    Dim lot = LotRow(connection, tx, profileId, lotId, draft.TestDate)
                    ' The unit must equal the profile's UnitLabel exactly, with case counted. A
                    ' NULL UnitLabel comes back as an empty string from the query's ISNULL.
                    If Not String.Equals(EffectiveUnit(field, draft), S(profile, "UnitLabel"), StringComparison.Ordinal) Then _
                        Throw New ArgumentException("وحدة " & field.FieldLabel & " لا تطابق طريقة القياس المختارة.")
                    ' Only the dates are compared, so a lot that expires on the test day itself
                    ' raises no warning.
                    If lot IsNot Nothing AndAlso Not lot.IsNull("ExpiryDate") AndAlso
                       CDate(lot("ExpiryDate")).Date < draft.TestDate.Date Then _
                        warnings.Add(field.FieldLabel & ": دفعة الكاشف منتهية قبل تاريخ التحليل.")
                    ' Takes the latest QC run before the day after the test date, so any run on
                    ' the test day counts. With lot 0, QC for any lot of the profile counts. Ties
                    ' on RunAt go to the highest IDNumber.
                    Using command = Cmd(connection, tx,
                        "SELECT TOP(1) Passed FROM dbo.TblLabQcRecord WHERE ProfileID=@profile AND (@lot=0 OR ReagentLotID=@lot) AND RunAt<DATEADD(day,1,@date) ORDER BY RunAt DESC,IDNumber DESC")
                        Add(command, "@profile", SqlDbType.BigInt, profileId, 0)
                        Add(command, "@lot", SqlDbType.BigInt, lotId, 0)
                        Add(command, "@date", SqlDbType.Date, draft.TestDate.Date, 0)
                        ' ExecuteScalar gives Nothing when no QC row exists, which is reported as
                        ' a missing QC record, apart from a failed one.
                        Dim qc = command.ExecuteScalar()
                        If qc Is Nothing Then
                            warnings.Add(field.FieldLabel & ": لا يوجد ضبط جودة مسجل لهذه الطريقة/الدفعة.")
                        ElseIf Not CBool(qc) Then
                            warnings.Add(field.FieldLabel & ": آخر ضبط جودة مسجل غير ناجح.")
                        End If
                    End Using
                    Dim reference = ProfileReference(connection, tx, profileId, sex, ageDays, draft.TestDate)
                    If reference Is Nothing Then _
                        warnings.Add(field.FieldLabel & ": لا يوجد مجال مرجعي مطابق للعمر/الجنس/التاريخ.")
                    Dim value As String = Nothing : draft.Values.TryGetValue(field.FieldKey, value)
                    ' The automatic flag is skipped when the field has a manual reference, because
                    ' that text is not the database row. With expected Nothing, PreviewFlag relies
                    ' only on the reference row.
                    Dim autoFlag = If(draft.References.ContainsKey(field.FieldKey) OrElse reference Is Nothing OrElse String.IsNullOrWhiteSpace(value), "",
                        PreviewFlag(value, Nothing, reference))
                    If autoFlag = "CriticalLow" OrElse autoFlag = "CriticalHigh" Then _
                        warnings.Add(field.FieldLabel & ": نتيجة خارج الحد الحرج؛ راجع القيمة قبل الطباعة.")
                Next
                tx.Commit()
            End Using
        End Using
        Return warnings
    End Function

    ''' <summary>
    ''' Returns flags only for numeric fields that have a value. Entries that are null, incomplete,
    ''' not lab services, or whose patient or clinic differs from the stored service are skipped
    ''' silently. Authorize runs before that comparison.
    ''' </summary>
    Public Shared Function PreviewFlags(entries As IList(Of LabResultRequestEntry),
                                        user As Long) As List(Of LabFlagPreview)
        Dim result As New List(Of LabFlagPreview)
        If entries Is Nothing OrElse entries.Count = 0 Then Return result
        Dim first = entries.FirstOrDefault(Function(entry) entry IsNot Nothing AndAlso entry.Context IsNot Nothing AndAlso entry.Draft IsNot Nothing)
        If first Is Nothing Then Return result
        ' Every entry is read through this one connection, opened with the first valid entry's
        ' connection string, whatever the later entries carry.
        Using connection = OpenReady(first.Context.ConnectionString)
            For Each entry In entries
                If entry Is Nothing OrElse entry.Context Is Nothing OrElse entry.Draft Is Nothing Then Continue For
                Dim context = MedicalServiceExecutionService.ReadContext(connection, Nothing,
                    entry.Context.MedicalServiceID)
                MedicalServiceExecutionService.Authorize(connection, Nothing, user, context.EiadaNo,
                    "Read", context.SourceEncounterID, context.SickNo, False)
                If Not context.IsLab OrElse context.SickNo <> entry.Context.SickNo OrElse
                   context.EiadaNo <> entry.Context.EiadaNo Then Continue For
                Dim draft = entry.Draft
                Dim savedDraft = FindDraft(connection, Nothing, context.MedicalServiceID)
                Dim savedRequest = FindCurrent(connection, Nothing, context.MedicalServiceID)
                Dim template As LabTemplateDefinition
                ' Template order: saved draft report, then the current saved report, then the
                ' ordered item's template.
                If savedDraft IsNot Nothing Then
                    template = LabResultTemplates.ResolveTemplateForReport(connection, Nothing, N(savedDraft, "IDNumber"))
                ElseIf savedRequest IsNot Nothing Then
                    template = LabResultTemplates.ResolveTemplateForReport(connection, Nothing, N(savedRequest, "IDNumber"))
                Else
                    template = LabResultTemplates.ResolveTemplateForItem(connection, Nothing, context.ItemID)
                End If
                Dim patient = PatientDetails(connection, Nothing, context.SickNo)
                ' An unset TestDate (Nothing, the minimum date) falls back to today for the age
                ' and reference lookups.
                Dim testDate = If(draft.TestDate = Nothing, Date.Today, draft.TestDate)
                Dim birth = If(patient.IsNull("BirthDate"), CType(Nothing, Date?), CType(patient("BirthDate"), Date))
                ' Age in years feeds ReferenceForUnit; age in days feeds profile references.
                Dim years = AgeAt(birth, testDate), days = AgeDaysAt(birth, testDate)
                Dim sex = SexCode(S(patient, "Sex"))
                For Each field In template.Fields
                    If field.FieldKind <> "Numeric" Then Continue For
                    Dim value As String = Nothing
                    If Not draft.Values.TryGetValue(field.FieldKey, value) OrElse String.IsNullOrWhiteSpace(value) Then Continue For
                    Dim unit = EffectiveUnit(field, draft)
                    Dim expected As String = Nothing, reference As DataRow = Nothing
                    Dim manualReference As LabReferenceOverride = Nothing
                    ' Reference source order: the manual override text, then the selected
                    ' profile's reference row, then ReferenceForUnit by sex, years, method and
                    ' unit.
                    If draft.References.TryGetValue(field.FieldKey, manualReference) AndAlso manualReference IsNot Nothing Then
                        expected = manualReference.ExpectedText
                    Else
                        Dim profileId = SelectedId(draft.Profiles, field.FieldKey)
                        If profileId > 0 Then
                            ' Reading an existing result must remain readable after a profile is
                            ' deactivated or its reference row expires; flags are advisory here.
                            Try
                                ' ProfileRow is called only so it can throw; its row is discarded.
                                ProfileRow(connection, Nothing, field, profileId, context.EiadaNo)
                                reference = ProfileReference(connection, Nothing, profileId, sex, days, testDate)
                            Catch ex As ArgumentException
                                reference = Nothing
                            Catch ex As InvalidOperationException
                                reference = Nothing
                            End Try
                            ' If a profile has no matching reference, expected and reference are
                            ' both Nothing, so PreviewFlag returns "" and the field is not listed.
                            expected = If(reference Is Nothing, Nothing, S(reference, "ExpectedText"))
                        Else
                            expected = ReferenceForUnit(connection, Nothing, field, sex, years, draft.Method, unit)
                        End If
                    End If
                    Dim flag = PreviewFlag(value, expected, reference)
                    If flag.Length = 0 Then Continue For
                    result.Add(New LabFlagPreview With {.MedicalServiceID = context.MedicalServiceID,
                        .TestName = context.ItemName, .FieldKey = field.FieldKey,
                        .FieldLabel = field.FieldLabel, .ValueText = value.Trim(),
                        .UnitLabel = unit, .ExpectedText = If(expected, ""), .Flag = flag})
                Next
            Next
        End Using
        ' Items with IsCritical set come first. OrderBy is stable, so the entry and field order is
        ' kept within each group.
        Return result.OrderBy(Function(item) If(item.IsCritical, 0, 1)).ToList()
    End Function

    ''' <summary>
    ''' Handles values with an operator, where the true result lies past the number. For example,
    ''' "&gt;500" with high 500 is High because the value exceeds 500, but "&gt;=500" is not, since
    ''' it may equal 500. Free-text references give no critical limits.
    ''' </summary>
    Private Shared Function PreviewFlag(value As String, expected As String,
                                        reference As DataRow) As String
        Dim number As Decimal
        Dim numericOperator As String = Nothing
        If Not TryParseMeasuredValue(value, number, numericOperator) Then Return ""
        If numericOperator.Length = 0 Then
            Return If(reference Is Nothing, FlagFromExpected(value, expected), ResultFlag(value, reference))
        End If

        Dim low As Decimal? = Nothing, high As Decimal? = Nothing
        Dim criticalLow As Decimal? = Nothing, criticalHigh As Decimal? = Nothing
        If reference IsNot Nothing Then
            If Not reference.IsNull("NumericLow") Then low = CDec(reference("NumericLow"))
            If Not reference.IsNull("NumericHigh") Then high = CDec(reference("NumericHigh"))
            ' The column checks let a row without critical columns be passed in.
            If reference.Table.Columns.Contains("CriticalLow") AndAlso Not reference.IsNull("CriticalLow") Then criticalLow = CDec(reference("CriticalLow"))
            If reference.Table.Columns.Contains("CriticalHigh") AndAlso Not reference.IsNull("CriticalHigh") Then criticalHigh = CDec(reference("CriticalHigh"))
        Else
            If Not ParseReferenceBounds(expected, low, high) Then Return ""
        End If

        ' Each operator checks only its own side: "<3.5" with low 3.5 gives Low, but "<" can never
        ' give High. Any other operator gives "".
        Select Case numericOperator
            Case ">"
                If criticalHigh.HasValue AndAlso number >= criticalHigh.Value Then Return "CriticalHigh"
                If high.HasValue AndAlso number >= high.Value Then Return "High"
            Case ">=", "≥"
                If criticalHigh.HasValue AndAlso number > criticalHigh.Value Then Return "CriticalHigh"
                If high.HasValue AndAlso number > high.Value Then Return "High"
            Case "<"
                If criticalLow.HasValue AndAlso number <= criticalLow.Value Then Return "CriticalLow"
                If low.HasValue AndAlso number <= low.Value Then Return "Low"
            Case "<=", "≤"
                If criticalLow.HasValue AndAlso number < criticalLow.Value Then Return "CriticalLow"
                If low.HasValue AndAlso number < low.Value Then Return "Low"
        End Select
        Return ""
    End Function

    ''' <summary>
    ''' Does nothing when the field has no override entry. A null override or a unit that differs
    ''' from the effective unit throws. It keeps the text it replaces in ReferenceOriginalText,
    ''' notes the editor and UTC time, and clears ResultFlag.
    ''' </summary>
    Private Shared Sub SaveReferenceOverride(connection As SqlConnection, tx As SqlTransaction, reportId As Long,
                                             field As LabFieldDefinition, draft As LabResultDraft,
                                             originalText As String, user As Long)
        Dim reference As LabReferenceOverride = Nothing
        If Not draft.References.TryGetValue(field.FieldKey, reference) Then Return
        If reference Is Nothing OrElse Not String.Equals(If(reference.UnitLabel, ""),
            EffectiveUnit(field, draft), StringComparison.Ordinal) Then _
            Throw New ArgumentException("وحدة المرجع المعدل لا تطابق وحدة " & field.FieldLabel)
        ' The 500-character limit matches the NVarChar(500) parameter, so long text throws instead
        ' of being cut.
        If If(reference.ExpectedText, "").Length > 500 Then _
            Throw New ArgumentException("المجال المرجعي أطول من 500 حرف: " & field.FieldLabel)
        Using command = Cmd(connection, tx,
            "UPDATE dbo.TblLabResultValue SET ExpectedText=@text,ReferenceIsOverride=1,ReferenceOriginalText=@original,ReferenceEditedBy=@user,ReferenceEditedAt=SYSUTCDATETIME(),ResultFlag=NULL WHERE ReportID=@report AND FieldKey=@key")
            Add(command, "@text", SqlDbType.NVarChar, If(reference.ExpectedText, ""), 500)
            Add(command, "@original", SqlDbType.NVarChar, If(originalText, CObj(DBNull.Value)), 500)
            Add(command, "@user", SqlDbType.BigInt, user, 0)
            Add(command, "@report", SqlDbType.BigInt, reportId, 0)
            Add(command, "@key", SqlDbType.NVarChar, field.FieldKey, 50)
            ' The value row for this report and field must already exist; anything other than one
            ' updated row throws DBConcurrencyException.
            If command.ExecuteNonQuery() <> 1 Then _
                Throw New DBConcurrencyException("تعذر حفظ المجال المرجعي المعدل.")
        End Using
    End Sub

    ''' <summary>
    ''' Reverses SaveReferenceOverride: rows marked as overrides put their text and unit back into
    ''' draft.References, replacing any entry for that FieldKey. The column check accepts rows from
    ''' queries that lack it.
    ''' </summary>
    Private Shared Sub ReadReferenceOverride(row As DataRow, draft As LabResultDraft)
        If row.Table.Columns.Contains("ReferenceIsOverride") AndAlso
           Not row.IsNull("ReferenceIsOverride") AndAlso CBool(row("ReferenceIsOverride")) Then _
            draft.References(S(row, "FieldKey")) = New LabReferenceOverride With {
                .ExpectedText = S(row, "ExpectedText"), .UnitLabel = S(row, "UnitLabel")}
    End Sub
End Class
