' Works out which lab result template and field list apply to a service item or to a saved report,
' and builds the reference-range text shown beside a field. ResolveTemplateForItem loads the one
' active template mapped to the item, or falls back to a one-field narrative template.
' ResolveTemplateForReport prefers the item's current template, merged with the report's saved
' field snapshot, and otherwise rebuilds the template from that snapshot alone. ExpectedText
' scores matching reference-range rows by how specific they are, using AdultReference when patient
' sex or age is unknown. CleanReferenceText and StripDemographicLabel remove demographic prefixes
' from reference text. Every query runs on the caller's connection and optional transaction
' through MedicalServiceExecutionService.
Imports System.Globalization
Imports System.Text.RegularExpressions

Public NotInheritable Class LabResultTemplates
    ''' <summary>
    ''' Matches a leading label made of group words (general, male, female, m, f, adult,
    ''' non-pregnant adult) and an optional age clause, ending in a colon that is followed by more
    ''' text. For example, "Male, Age 18-65 y: 13-17" matches "Male, Age 18-65 y: ". The lookahead
    ''' stops a bare "Male:" with nothing after it from matching.
    ''' </summary>
    Private Shared ReadOnly DemographicLabel As New Regex("^\s*(?:(?:general|males?|females?|m|f|adults?|non-?pregnant(?:\s+adults?)?)\b[\s,]*)*(?:age\s*(?:>=|<=|>|<|=)?\s*\d+(?:\s*-\s*\d+)?\s*(?:y|yr|yrs|years?)?[\s,]*)?:\s*(?=\S)", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)

    ''' <summary>
    ''' Pairs a saved field definition with its stored value, so ResolveTemplateForReport can decide
    ''' whether a saved field that the current template lacks is worth keeping.
    ''' </summary>
    Private Structure SnapshotField
        Public Field As LabFieldDefinition
        Public ValueText As String
    End Structure

    Private Sub New()
    End Sub

    ''' <summary>
    ''' True when any character falls in the Arabic block U+0600 to U+06FF, and false for null or
    ''' empty input.
    ''' </summary>
    Public Shared Function ContainsArabic(value As String) As Boolean
        Return Not String.IsNullOrEmpty(value) AndAlso value.Any(Function(character As Char) character >= ChrW(&H600) AndAlso character <= ChrW(&H6FF))
    End Function

    ''' <summary>
    ''' Splits on pipe, semicolon, Arabic semicolon, CR and LF, and also on comma and Arabic comma
    ''' when allowCommas is set. Each option is trimmed, and empty and exact repeated entries are
    ''' dropped, keeping first-seen order. For example, "a|b;a| " gives ["a","b"]. Null input gives
    ''' an empty list, and "A" and "a" are both kept because the comparison is ordinal.
    ''' </summary>
    Public Shared Function ChoiceOptions(configOptions As String, Optional allowCommas As Boolean = False) As List(Of String)
        Dim separators As Char() = If(allowCommas, {"|"c, ";"c, ChrW(&H61B), ","c, ChrW(&H60C), ControlChars.Cr, ControlChars.Lf}, {"|"c, ";"c, ChrW(&H61B), ControlChars.Cr, ControlChars.Lf})
        Dim result As New List(Of String)
        Dim seen As New HashSet(Of String)(StringComparer.Ordinal)
        For Each rawOption In (If(configOptions, "").Split(separators, StringSplitOptions.RemoveEmptyEntries))
            Dim optionValue = rawOption.Trim()
            If optionValue.Length > 0 AndAlso seen.Add(optionValue) Then result.Add(optionValue)
        Next
        Return result
    End Function

    Public Shared Function ResolveTemplateForItem(connectionString As String, itemId As Int64) As LabTemplateDefinition
        If itemId <= 0 Then Throw New ArgumentOutOfRangeException(NameOf(itemId))
        Using connection As New Data.SqlClient.SqlConnection(connectionString)
            connection.Open()
            ' The laboratory schema must report ready before any template query runs; otherwise
            ' MedicalSchemaNotReadyException is thrown.
            Dim readiness = MedicalSchemaReadinessService.InspectLaboratoryCached(connection)
            If Not readiness.IsReady Then Throw New MedicalSchemaNotReadyException(readiness)
            Return ResolveTemplateForItem(connection, Nothing, itemId)
        End Using
    End Function

    Friend Shared Function ResolveTemplateForItem(connection As Data.SqlClient.SqlConnection, transaction As Data.SqlClient.SqlTransaction, itemId As Int64) As LabTemplateDefinition
        Dim template As LabTemplateDefinition = Nothing
        ' Only mappings and templates that are not deleted, with an active template, count. More
        ' than one such row is treated as a configuration error rather than silently choosing one.
        Using command = MedicalServiceExecutionService.CreateCommand(connection, transaction, "SELECT t.IDNumber,t.TemplateName,t.TemplateTitle,t.TemplateKind FROM dbo.TblLabServiceTemplateMap m JOIN dbo.TblLabResultTemplate t ON t.IDNumber=m.TemplateID WHERE m.ItemID=@item AND m.Del=0 AND ISNULL(t.Del,0)=0 AND t.IsActive=1")
            MedicalServiceExecutionService.Add(command, "@item", SqlDbType.BigInt, itemId, 0)
            Using reader = command.ExecuteReader()
                If reader.Read() Then
                    template = New LabTemplateDefinition With {.IDNumber = reader.GetInt64(0), .TemplateName = reader.GetString(1), .TemplateTitle = reader.GetString(2), .TemplateKind = reader.GetString(3)}
                    If reader.Read() Then Throw New InvalidOperationException("يوجد أكثر من قالب نشط للخدمة؛ راجع إعدادات المختبر.")
                End If
            End Using
        End Using

        ' No mapped active template: a synthetic template with IDNumber 0 and IsFallback set,
        ' holding one required Narrative field keyed "Result".
        If template Is Nothing Then
            template = New LabTemplateDefinition With {.IDNumber = 0, .TemplateName = "نتيجة سردية عامة", .TemplateTitle = "نتيجة سردية عامة (لا يوجد قالب مرتبط بهذا التحليل)", .TemplateKind = "Narrative", .IsFallback = True}
            template.Fields.Add(New LabFieldDefinition With {.FieldKey = "Result", .FieldLabel = "النتيجة", .FieldKind = "Narrative", .DisplayOrder = 1, .IsRequired = True})
            Return template
        End If

        ' A mapped template without live fields throws instead of falling back, so an incomplete
        ' setup is not hidden.
        ReadTemplateFields(connection, transaction, template)
        If template.Fields.Count = 0 Then Throw New InvalidOperationException("قالب المختبر بلا حقول؛ أكمل إعداده أو ألغِ ربطه بالخدمة.")
        Return template
    End Function

    Private Shared Sub ReadTemplateFields(connection As Data.SqlClient.SqlConnection, transaction As Data.SqlClient.SqlTransaction, template As LabTemplateDefinition)
        ' Nullable text columns are coalesced to empty strings so GetString never meets DBNull.
        ' Fields come back ordered by DisplayOrder and then IDNumber.
        Using command = MedicalServiceExecutionService.CreateCommand(connection, transaction, "SELECT IDNumber,FieldKey,FieldLabel,FieldKind,ISNULL(UnitLabel,N''),ISNULL(GroupName,N''),DisplayOrder,IsRequired,ISNULL(ConfigOptions,N'') FROM dbo.TblLabResultTemplateField WHERE TemplateID=@template AND ISNULL(Del,0)=0 ORDER BY DisplayOrder,IDNumber")
            MedicalServiceExecutionService.Add(command, "@template", SqlDbType.BigInt, template.IDNumber, 0)
            Using reader = command.ExecuteReader()
                While reader.Read()
                    ' UnitLabel and DefaultUnitLabel both start as the template unit.
                    ' ResolveTemplateForReport may later overwrite UnitLabel with the unit saved
                    ' in a report, while DefaultUnitLabel keeps the template's unit.
                    template.Fields.Add(New LabFieldDefinition With {.IDNumber = reader.GetInt64(0), .FieldKey = reader.GetString(1), .FieldLabel = reader.GetString(2), .FieldKind = reader.GetString(3), .UnitLabel = reader.GetString(4), .DefaultUnitLabel = reader.GetString(4), .GroupName = reader.GetString(5), .DisplayOrder = reader.GetInt32(6), .IsRequired = reader.GetBoolean(7), .ConfigOptions = reader.GetString(8)})
                End While
            End Using
        End Using
    End Sub

    Friend Shared Function ResolveTemplateForReport(connection As Data.SqlClient.SqlConnection, transaction As Data.SqlClient.SqlTransaction, reportId As Int64) As LabTemplateDefinition
        Dim template As LabTemplateDefinition = Nothing
        Dim currentTemplate As LabTemplateDefinition = Nothing
        ' Columns 0 to 3 describe the template the report was saved with, as zeros or empty
        ' strings when absent. Columns 4 to 7 describe the active template now mapped to the
        ' executed service's item. Only the first row returned is read.
        Using command = MedicalServiceExecutionService.CreateCommand(connection, transaction, "SELECT ISNULL(r.TemplateID,0),ISNULL(t.TemplateName,N''),ISNULL(t.TemplateTitle,N''),ISNULL(t.TemplateKind,N''),ISNULL(c.IDNumber,0),ISNULL(c.TemplateName,N''),ISNULL(c.TemplateTitle,N''),ISNULL(c.TemplateKind,N'') FROM dbo.TblLabResultReport r LEFT JOIN dbo.TblLabResultTemplate t ON t.IDNumber=r.TemplateID LEFT JOIN dbo.TblMedicalServiceExecution e ON e.MedicalServiceID=r.MedicalServiceID LEFT JOIN dbo.TblLabServiceTemplateMap m ON m.ItemID=e.ItemID AND m.Del=0 LEFT JOIN dbo.TblLabResultTemplate c ON c.IDNumber=m.TemplateID AND ISNULL(c.Del,0)=0 AND c.IsActive=1 WHERE r.IDNumber=@report")
            MedicalServiceExecutionService.Add(command, "@report", SqlDbType.BigInt, reportId, 0)
            Using reader = command.ExecuteReader()
                If Not reader.Read() Then Throw New InvalidOperationException("نسخة نتيجة المختبر غير موجودة.")
                ' A report saved with a null or 0 TemplateID is marked IsFallback.
                template = New LabTemplateDefinition With {.IDNumber = reader.GetInt64(0), .TemplateName = reader.GetString(1), .TemplateTitle = reader.GetString(2), .TemplateKind = reader.GetString(3), .IsFallback = reader.GetInt64(0) = 0}
                If reader.GetInt64(4) > 0 Then currentTemplate = New LabTemplateDefinition With {.IDNumber = reader.GetInt64(4), .TemplateName = reader.GetString(5), .TemplateTitle = reader.GetString(6), .TemplateKind = reader.GetString(7)}
            End Using
        End Using

        ' The current template is used only when it still has fields; otherwise the code falls
        ' through to the saved snapshot.
        If currentTemplate IsNot Nothing Then
            ReadTemplateFields(connection, transaction, currentTemplate)
            If currentTemplate.Fields.Count > 0 Then
                ' ToDictionary throws if the current template has two fields with the same
                ' FieldKey under ordinal comparison.
                Dim currentFields = currentTemplate.Fields.ToDictionary(Function(f) f.FieldKey, StringComparer.Ordinal)
                ' Saved fields are appended after the highest current DisplayOrder, in their saved
                ' order. For example, current orders 1 to 5 plus two saved fields with values that
                ' the template lacks give those fields 6 and 7.
                Dim nextOrder = currentTemplate.Fields.Max(Function(f) f.DisplayOrder)
                For Each savedField In ReadSnapshotFields(connection, transaction, reportId)
                    Dim current As LabFieldDefinition = Nothing
                    If currentFields.TryGetValue(savedField.Field.FieldKey, current) Then
                        ' A matching key keeps the current definition but shows the unit that was
                        ' saved with the report.
                        current.UnitLabel = savedField.Field.UnitLabel
                    ElseIf Not String.IsNullOrWhiteSpace(savedField.ValueText) Then
                        ' A saved field missing from the current template is kept only if it holds
                        ' a non-blank value; blank ones are dropped.
                        nextOrder += 1
                        savedField.Field.DisplayOrder = nextOrder
                        currentTemplate.Fields.Add(savedField.Field)
                    End If
                Next
                Return currentTemplate
            End If
        End If
        ' A report saved without a template gets the narrative titles, and a blank saved title is
        ' replaced with a generic saved-template title.
        If template.IsFallback Then
            template.TemplateName = "نتيجة سردية عامة"
            template.TemplateTitle = "نتيجة سردية عامة (لا يوجد قالب مرتبط بهذا التحليل)"
            template.TemplateKind = "Narrative"
        ElseIf String.IsNullOrWhiteSpace(template.TemplateTitle) Then
            template.TemplateTitle = "قالب نتيجة محفوظة"
        End If

        ' DefaultUnitLabel on these fields comes from the live template field when that row still
        ' exists, or else from the saved unit, as set in ReadSnapshotFields.
        For Each savedField In ReadSnapshotFields(connection, transaction, reportId)
            template.Fields.Add(savedField.Field)
        Next
        If template.Fields.Count = 0 Then Throw New InvalidOperationException("نسخة النتيجة المحفوظة بلا حقول.")
        Return template
    End Function

    Private Shared Function ReadSnapshotFields(connection As Data.SqlClient.SqlConnection, transaction As Data.SqlClient.SqlTransaction, reportId As Int64) As List(Of SnapshotField)
        Dim result As New List(Of SnapshotField)
        ' Column 9 is the live template field's unit when the join finds the field row, or else
        ' the unit stored with the value.
        Using command = MedicalServiceExecutionService.CreateCommand(connection, transaction, "SELECT ISNULL(v.TemplateFieldID,0),v.FieldKey,v.FieldLabel,v.FieldKind,ISNULL(v.UnitLabel,N''),ISNULL(v.GroupName,N''),v.DisplayOrder,v.IsRequired,ISNULL(v.ConfigOptions,N''),CASE WHEN f.IDNumber IS NULL THEN ISNULL(v.UnitLabel,N'') ELSE ISNULL(f.UnitLabel,N'') END,ISNULL(v.ValueText,N'') FROM dbo.TblLabResultValue v LEFT JOIN dbo.TblLabResultTemplateField f ON f.IDNumber=v.TemplateFieldID WHERE v.ReportID=@report ORDER BY v.DisplayOrder,v.IDNumber")
            MedicalServiceExecutionService.Add(command, "@report", SqlDbType.BigInt, reportId, 0)
            Using reader = command.ExecuteReader()
                While reader.Read()
                    result.Add(New SnapshotField With {.ValueText = reader.GetString(10), .Field = New LabFieldDefinition With {.IDNumber = reader.GetInt64(0), .FieldKey = reader.GetString(1), .FieldLabel = reader.GetString(2), .FieldKind = reader.GetString(3), .UnitLabel = reader.GetString(4), .DefaultUnitLabel = reader.GetString(9), .GroupName = reader.GetString(5), .DisplayOrder = reader.GetInt32(6), .IsRequired = reader.GetBoolean(7), .ConfigOptions = reader.GetString(8)}})
                End While
            End Using
        End Using
        Return result
    End Function

    Friend Shared Function ExpectedText(connection As Data.SqlClient.SqlConnection, transaction As Data.SqlClient.SqlTransaction, field As LabFieldDefinition, sex As String, ageYears As Int32?, method As String, Optional changedUnit As String = Nothing) As String
        ' A field with no template field id cannot have reference ranges, so no text is returned.
        If field.IDNumber = 0 Then Return Nothing
        Dim matches As New DataTable
        ' With no changed unit, rows with a null unit also match the field's unit. With a changed
        ' unit, only rows whose unit equals it match. For example, a field in mg/dL accepts NULL
        ' or mg/dL rows, while a changedUnit of mmol/L accepts only mmol/L rows.
        Dim unitClause = If(changedUnit Is Nothing, "AND (UnitLabel IS NULL OR UnitLabel=@unit)", "AND ISNULL(UnitLabel,N'')=@unit")
        ' A null Sex, AgeFrom or AgeTo on a row acts as a wildcard. A null @sex or @age also lets
        ' restricted rows through, so they can be listed as choices below. Rows with a Method
        ' match only when a method is passed.
        Using command = MedicalServiceExecutionService.CreateCommand(connection, transaction, "SELECT IDNumber,ExpectedText,Sex,AgeFrom,AgeTo,Method,UnitLabel FROM dbo.TblLabReferenceRange WHERE TemplateFieldID=@field AND ISNULL(Del,0)=0 AND (Sex IS NULL OR @sex IS NULL OR Sex=@sex) AND (AgeFrom IS NULL OR @age IS NULL OR AgeFrom<=@age) AND (AgeTo IS NULL OR @age IS NULL OR AgeTo>=@age) AND (Method IS NULL OR Method=@method) " & unitClause & " ORDER BY AgeFrom,AgeTo,Sex,IDNumber")
            MedicalServiceExecutionService.Add(command, "@field", SqlDbType.BigInt, field.IDNumber, 0)
            MedicalServiceExecutionService.Add(command, "@sex", SqlDbType.NVarChar, If(String.IsNullOrEmpty(sex), DBNull.Value, DirectCast(sex, Object)), 10)
            MedicalServiceExecutionService.Add(command, "@age", SqlDbType.Int, If(ageYears.HasValue, DirectCast(ageYears.Value, Object), DBNull.Value), 0)
            MedicalServiceExecutionService.Add(command, "@method", SqlDbType.NVarChar, If(String.IsNullOrEmpty(method), DBNull.Value, DirectCast(method, Object)), 100)
            ' changedUnit wins over the field unit, and Nothing is sent as an empty string.
            Dim effectiveUnit = If(changedUnit, field.UnitLabel)
            MedicalServiceExecutionService.Add(command, "@unit", SqlDbType.NVarChar, If(effectiveUnit, String.Empty), 50)
            Using adapter As New Data.SqlClient.SqlDataAdapter(command)
                adapter.Fill(matches)
            End Using
        End Using

        Dim best As DataRow = Nothing, bestScore = -1, bestConflict = False
        Dim unmatchedChoices As New List(Of String)
        Dim unmatched As New List(Of DataRow)
        For Each row As DataRow In matches.Rows
            ' AndAlso binds tighter than OrElse here: a row is undecidable when sex is unknown and
            ' the row names a sex, or age is unknown and the row has an age bound. Such rows
            ' become labelled candidates instead of being scored.
            If String.IsNullOrEmpty(sex) AndAlso Not row.IsNull("Sex") OrElse Not ageYears.HasValue AndAlso (Not row.IsNull("AgeFrom") OrElse Not row.IsNull("AgeTo")) Then
                unmatched.Add(row)
                Dim interval As New List(Of String)
                ' For example, Sex F with ages 18 to 65 and text "12-16" gives "Female, Age 18-65
                ' y: 12-16", the shape that DemographicLabel recognises. A single bound gives "Age
                ' <= n y" or "Age >= n y".
                If Not row.IsNull("Sex") Then interval.Add(If(CStr(row("Sex")) = "M", "Male", If(CStr(row("Sex")) = "F", "Female", CStr(row("Sex")))))
                If Not row.IsNull("AgeFrom") OrElse Not row.IsNull("AgeTo") Then interval.Add((If(row.IsNull("AgeFrom"), "Age <= " & Convert.ToString(row("AgeTo"), CultureInfo.InvariantCulture), If(row.IsNull("AgeTo"), "Age >= " & Convert.ToString(row("AgeFrom"), CultureInfo.InvariantCulture), "Age " & Convert.ToString(row("AgeFrom"), CultureInfo.InvariantCulture) & "-" & Convert.ToString(row("AgeTo"), CultureInfo.InvariantCulture))) & " y"))
                Dim choice = String.Join(", ", interval) & ": " & Convert.ToString(row("ExpectedText"), CultureInfo.InvariantCulture)
                If Not unmatchedChoices.Contains(choice) Then unmatchedChoices.Add(choice)
                Continue For
            End If
            ' The weights of 8, 4, 2 and 1 mean one more specific attribute outranks all weaker
            ' ones together. For example, a row with only Sex set scores 8 and beats Method plus
            ' Unit plus Age at 7.
            Dim score = (If(row.IsNull("Sex"), 0, 8) + If(row.IsNull("Method"), 0, 4) + If(row.IsNull("UnitLabel"), 0, 2) + If(row.IsNull("AgeFrom") AndAlso row.IsNull("AgeTo"), 0, 1))
            ' A tie in score with different text flags a conflict, and a later higher score clears
            ' it. Ties with equal text keep the earlier row in ORDER BY order.
            If score > bestScore Then
                best = row : bestScore = score : bestConflict = False
            ElseIf score = bestScore AndAlso best IsNot Nothing AndAlso Not String.Equals(CStr(best("ExpectedText")), CStr(row("ExpectedText")), StringComparison.Ordinal) Then
                bestConflict = True
            End If
        Next
        ' The conflict check runs before candidate handling, so it throws even when sex or age is
        ' unknown.
        If bestConflict Then Throw New InvalidOperationException("توجد قيم مرجعية متعارضة بنفس درجة المطابقة؛ راجع إعدادات التحليل.")

        ' When undecidable rows exist, a single adult reference is tried first. Otherwise the
        ' candidates are joined one per line, and a list over 500 characters throws, asking for
        ' the patient's age and sex.
        If unmatchedChoices.Count > 0 Then
            Dim adult = AdultReference(best, unmatched)
            If adult IsNot Nothing Then Return adult
            If best IsNot Nothing Then unmatchedChoices.Insert(0, "General: " & Convert.ToString(best("ExpectedText"), CultureInfo.InvariantCulture))
            Dim text = String.Join(Environment.NewLine, unmatchedChoices)
            If text.Length > 500 Then Throw New InvalidOperationException("أكمل عمر المريض وجنسه لتحديد المرجع المناسب؛ قائمة الفئات أطول من مساحة المرجع.")
            Return text
        End If
        ' No matching rows gives Nothing, and a single best row is returned cleaned.
        Return If(best Is Nothing, Nothing, CleanReferenceText(Convert.ToString(best("ExpectedText"), CultureInfo.InvariantCulture)))
    End Function

    ''' <summary>
    ''' A fully matching row always wins. Otherwise only candidate rows whose age range covers 18
    ''' are considered, with open bounds counting as covering.
    ''' </summary>
    Private Shared Function AdultReference(best As DataRow, unmatched As List(Of DataRow)) As String
        If best IsNot Nothing Then Return CleanReferenceText(Convert.ToString(best("ExpectedText"), CultureInfo.InvariantCulture))
        Dim adultRows = unmatched.Where(Function(row) (row.IsNull("AgeFrom") OrElse Convert.ToInt32(row("AgeFrom"), CultureInfo.InvariantCulture) <= 18) AndAlso (row.IsNull("AgeTo") OrElse Convert.ToInt32(row("AgeTo"), CultureInfo.InvariantCulture) >= 18)).ToList()
        If adultRows.Count = 0 Then Return Nothing
        Dim generic = adultRows.Where(Function(row) row.IsNull("Sex")).Select(Function(row) CleanReferenceText(Convert.ToString(row("ExpectedText"), CultureInfo.InvariantCulture))).Distinct(StringComparer.Ordinal).ToList()
        Dim sexSpecific = adultRows.Where(Function(row) Not row.IsNull("Sex")).ToList()
        ' With only sex-neutral adult rows, an answer exists only when they all clean to one text.
        If sexSpecific.Count = 0 Then Return If(generic.Count = 1, generic(0), Nothing)
        ' Mixing sex-neutral and sex-specific adult rows is ambiguous.
        If generic.Count > 0 Then Return Nothing
        Dim maleRows = sexSpecific.Where(Function(row) Convert.ToString(row("Sex"), CultureInfo.InvariantCulture) = "M").Select(Function(row) CleanReferenceText(Convert.ToString(row("ExpectedText"), CultureInfo.InvariantCulture))).Distinct(StringComparer.Ordinal).ToList()
        Dim femaleRows = sexSpecific.Where(Function(row) Convert.ToString(row("Sex"), CultureInfo.InvariantCulture) = "F").Select(Function(row) CleanReferenceText(Convert.ToString(row("ExpectedText"), CultureInfo.InvariantCulture))).Distinct(StringComparer.Ordinal).ToList()
        ' This passes only when every sex-specific row is M or F and no two rows of one sex clean
        ' to the same text.
        If sexSpecific.Count <> maleRows.Count + femaleRows.Count Then Return Nothing
        ' For example, male "13-17" and female "12-16" give "13-17 (M) · 12-16 (F)".
        If maleRows.Count = 1 AndAlso femaleRows.Count = 1 Then Return maleRows(0) & " (M) · " & femaleRows(0) & " (F)"
        If maleRows.Count = 1 AndAlso femaleRows.Count = 0 Then Return maleRows(0)
        If femaleRows.Count = 1 AndAlso maleRows.Count = 0 Then Return femaleRows(0)
        Return Nothing
    End Function

    ''' <summary>
    ''' Blank text is returned unchanged. Multi-line text is reduced only when every line carries a
    ''' demographic label and one line starts with "General:". Any other text is returned as stored.
    ''' </summary>
    Public Shared Function CleanReferenceText(text As String) As String
        If String.IsNullOrWhiteSpace(text) Then Return text
        ' CRLF and lone CR are normalised to LF before splitting, so mixed line endings split the
        ' same way.
        Dim lines = text.Replace(vbCrLf, vbLf).Replace(vbCr, vbLf).Split({ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
        Dim nonEmpty = lines.Select(Function(line) line.Trim()).Where(Function(line) line.Length > 0).ToList()
        If nonEmpty.Count = 0 Then Return text
        If nonEmpty.Count > 1 Then
            If Not nonEmpty.All(Function(line) DemographicLabel.IsMatch(line)) Then Return text
            ' For example, "General: 70-110" and "Male: 80-120" on two lines give "70-110".
            ' Without a General line the text stays as stored.
            Dim general = nonEmpty.FirstOrDefault(Function(line) line.StartsWith("General:", StringComparison.OrdinalIgnoreCase))
            Return If(general Is Nothing, text, StripDemographicLabel(general))
        End If

        ' For example, "Female, Age 18-65 y: 12-16" becomes "12-16".
        Dim cleaned = StripDemographicLabel(nonEmpty(0))
        ' If more than one label survives, the stored value is a human-authored
        ' reference set and must not be flattened by this display-only helper.
        If Regex.IsMatch(cleaned, "[A-Za-z][A-Za-z ()]*:\s*\S") Then Return text
        Return cleaned
    End Function

    ''' <summary>
    ''' Each pass removes one leading label, for up to three passes. For example, "General: Adult:
    ''' 5-10" becomes "Adult: 5-10" and then "5-10".
    ''' </summary>
    Private Shared Function StripDemographicLabel(line As String) As String
        Dim result = line
        For i = 1 To 3
            Dim cleaned = DemographicLabel.Replace(result, "", 1)
            ' Stops when nothing changed or when removing the label would leave only whitespace,
            ' so a label is never stripped down to an empty result.
            If String.Equals(cleaned, result, StringComparison.Ordinal) OrElse cleaned.Trim().Length = 0 Then Exit For
            result = cleaned
        Next
        Return result.Trim()
    End Function

End Class
