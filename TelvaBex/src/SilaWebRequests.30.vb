' Checks a web import request and reports on it: it parses the posted rows against the chosen
' profile's visible columns, runs row, batch and lookup validation, applies extra per-profile
' rules for web users, and returns a compact JSON report. ImportValidate sets the order: prepare
' the setup, parse, validate, apply web rules, then build the result. The rows are shared mutable
' objects, and each stage adds errors or warnings and then calls CompleteValidation so that a
' row's status includes every issue found so far. The result's labels for resolved items, units
' and accounts come from queries run on the caller's connection and transaction.
Option Strict Off

Imports System.Data.SqlClient
Imports System.Globalization
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaWebRequests

    ''' <summary>
    ''' Turns the posted "rows" array into import rows, rejecting the whole request on the first bad
    ''' cell. A missing or empty array, too many rows for the profile, a non-object entry, or an
    ''' unknown column all reject it. Row numbers are 1-based, so the first array element becomes
    ''' row 1. If every parsed row is blank, the request is rejected as having no lines.
    ''' </summary>
    Private Shared Function ImportRowsOf(body As JObject, setup As ImportSetup) As List(Of SilaImportRow)
        Dim array = TryCast(body("rows"), JArray)
        If array Is Nothing OrElse array.Count = 0 Then Throw New SilaWebRejection("WEB_LINES_REQUIRED", "rows")
        If array.Count > ImportRowCap(setup.Key) Then Throw New SilaWebRejection("WEB_SMART_IMPORT_TOO_MANY_ROWS", "rows")
        ' Column names are matched case-insensitively, so "itemname" is accepted for ItemName. A
        ' property for a hidden column fails with a path such as rows[3].Price.
        Dim allowed = New HashSet(Of String)(setup.Profile.VisibleColumns().Select(Function(column) column.FieldName), StringComparer.OrdinalIgnoreCase)
        Dim firstLine = New HashSet(Of String)(setup.Profile.Columns.Where(Function(column) column.FirstLineOnly).Select(Function(column) column.FieldName), StringComparer.OrdinalIgnoreCase)
        Dim rows = New List(Of SilaImportRow)()
        For index = 0 To array.Count - 1
            Dim prefix = "rows[" & index.ToString(CultureInfo.InvariantCulture) & "]."
            Dim item = TryCast(array(index), JObject)
            If item Is Nothing Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "rows")
            Dim row = New SilaImportRow() With {.RowNo = index + 1, .SourceRowNumber = index + 1}
            For Each prop In item.Properties()
                If Not allowed.Contains(prop.Name) Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", prefix & prop.Name)
                Dim value As String
                ' JSON null becomes empty text, and strings pass through unchanged. Numbers become
                ' text, while booleans, arrays and objects are rejected.
                If prop.Value.Type = JTokenType.Null Then
                    value = ""
                ElseIf prop.Value.Type = JTokenType.[String] Then
                    value = CStr(prop.Value)
                ElseIf prop.Value.Type = JTokenType.Integer OrElse prop.Value.Type = JTokenType.Float Then
                    ' Invariant culture keeps the decimal point a dot whatever the server culture,
                    ' so 1.5 becomes "1.5".
                    value = Convert.ToString(CType(prop.Value, JValue).Value, CultureInfo.InvariantCulture)
                Else
                    Throw New SilaWebRejection("WEB_TEXT_INVALID", prefix & prop.Name)
                End If
                ' Length is checked before first-line trimming, so long multi-line text is
                ' rejected even when its first line alone would fit.
                If value.Length > ImportMaxCellChars Then Throw New SilaWebRejection("WEB_TEXT_INVALID", prefix & prop.Name)
                If firstLine.Contains(prop.Name) Then value = SilaImportTextNormalizer.FirstLine(value)
                row.SetText(prop.Name, value)
            Next
            rows.Add(row)
        Next
        If rows.All(Function(r) r.IsBlank()) Then Throw New SilaWebRejection("WEB_LINES_REQUIRED", "rows")
        Return rows
    End Function

    ''' <summary>
    ''' Blank rows are left out of all validation. Each active row is cleared before its own checks,
    ''' and the batch checks run across all active rows together. CompleteValidation runs again
    ''' after ResolveLookups because lookup resolution can add issues after the first completion. A
    ''' null preview is replaced with an empty one so ImportResultJson can iterate NewValues safely.
    ''' </summary>
    Private Shared Function ImportValidateRows(setup As ImportSetup, rows As List(Of SilaImportRow)) As SilaImportLookupPreview
        Dim active = rows.Where(Function(r) Not r.IsBlank()).ToList()
        For Each row In active
            row.ClearValidation()
            setup.Profile.ValidateRow(row, setup.Context)
        Next
        setup.Profile.ValidateBatch(active, setup.Context)
        For Each row In active
            row.CompleteValidation()
        Next
        Dim preview = setup.Profile.ResolveLookups(active, setup.Context)
        For Each row In active
            row.CompleteValidation()
        Next
        Return If(preview, New SilaImportLookupPreview())
    End Function

    ''' <summary>
    ''' Top-level keys are whitelisted and the licence is checked before any rows are parsed.
    ''' ImportWebRules must run after ImportValidateRows because it reads ids resolved during the
    ''' lookup step, such as TreeCostID. The outcome is flagged as having no side effects.
    ''' </summary>
    Private Shared Function ImportValidate(c As SqlConnection, tx As SqlTransaction, user As WebUser, body As JObject) As Outcome
        Allow(body, "", "version", "client_time", "profile", "context", "rows")
        RequireImportLicense()
        Dim profileKey = ImportProfileKey(body)
        Dim setup = ImportPrepare(c, tx, user, profileKey, ImportContextOf(body))
        Dim rows = ImportRowsOf(body, setup)
        Dim preview = ImportValidateRows(setup, rows)
        ImportWebRules(setup, rows, user)
        Dim result = ImportResultJson(c, tx, setup, rows, preview)
        Dim outcome As New Outcome()
        outcome.State = "done"
        outcome.NoSideEffects = True
        outcome.ResultCode = "import.validate"
        ' An empty converter array gives the default serialization without indentation.
        outcome.ResultJson = result.ToString(Newtonsoft.Json.Formatting.None, New Newtonsoft.Json.JsonConverter(-1) {})
        Return outcome
    End Function

    ''' <summary>
    ''' Adds permission and policy checks that only apply to web requests, then recompletes each
    ''' touched row. These loops cover blank rows as well, but ImportResultJson leaves blank rows
    ''' out of the report.
    ''' </summary>
    Private Shared Sub ImportWebRules(setup As ImportSetup, rows As List(Of SilaImportRow), user As WebUser)
        Select Case setup.Key
            Case "items"
                If Not user.Can("sales.showprice.access") Then
                    For Each row In rows
                        For Each column In {"ItemSar", "ItemSarJ", "ItemSarJJ", "Unit2Sar", "Unit3Sar"}
                            ' A price of 0 or a blank cell passes; only a positive value is an
                            ' error for a user without the show-price permission.
                            If row.GetDecimal(column, 0D) > 0D Then row.AddError(column, "لا تملك صلاحية إظهار الأسعار؛ احذف عمود السعر.")
                        Next
                        row.CompleteValidation()
                    Next
                End If
            Case "accounts"
                If Not user.Can("accounting.changecostcenter.access") Then
                    For Each row In rows
                        Dim costId = row.GetResolvedId("TreeCostID")
                        ' Only a resolved cost centre that differs from the user's own is refused;
                        ' an unresolved id (0) passes.
                        If costId > 0L AndAlso costId <> user.TreeCostID Then row.AddError("TreeCost", "لا تملك صلاحية تغيير مركز التكلفة.")
                        row.CompleteValidation()
                    Next
                End If
            Case "receipts"
                For Each row In rows
                    Dim documentDate = row.GetDate("DocumentDate")
                    ' Compared against the server's local date, so a row dated yesterday is an
                    ' error. A supplied receipt number only produces a warning.
                    If documentDate.HasValue AndAlso documentDate.Value.Date <> Date.Today Then row.AddError("DocumentDate", "الإيصال من سيلا ويب يُحفظ بتاريخ اليوم؛ احذف عمود التاريخ أو أدخل الإيصالات القديمة من البرنامج.")
                    If row.HasValue("DocumentNo") Then row.AddWarning("DocumentNo", "رقم الإيصال يُولد تلقائيًا من الدفتر.")
                    row.CompleteValidation()
                Next
            Case "journal_lines"
                ' Counts distinct normalized EntryRef keys among non-blank rows. For example, refs
                ' J1, J1 and J2 give two keys, so every row, blank ones included, gets the error.
                If rows.Where(Function(row) Not row.IsBlank()).[Select](Function(row) SilaImportTextNormalizer.KeyOf(row.GetText("EntryRef"))).Distinct().Count() > 1 Then
                    For Each row In rows
                        row.AddError("EntryRef", "القيد المفتوح يقبل قيدًا واحدًا؛ احذف عمود «رقم القيد» أو الصق كل قيد وحده.")
                        row.CompleteValidation()
                    Next
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Error and Failed both map to "error", and any other status maps to "pending".
    ''' </summary>
    Private Shared Function ImportStatusName(status As SilaImportRowStatus) As String
        If status = SilaImportRowStatus.Valid Then Return "valid"
        If status = SilaImportRowStatus.Warning Then Return "warning"
        If status = SilaImportRowStatus.Skipped Then Return "skipped"
        If status = SilaImportRowStatus.Saved Then Return "saved"
        If status = SilaImportRowStatus.Error OrElse status = SilaImportRowStatus.Failed Then Return "error"
        Return "pending"
    End Function

    ''' <summary>
    ''' Rounds to three places and drops trailing zeros, so 12.5000 becomes "12.5" and 7 becomes
    ''' "7". Decimal.Round uses banker's rounding, so 0.0025 becomes "0.002".
    ''' </summary>
    Private Shared Function ImportDecimalText(value As Decimal) As String
        Return Decimal.Round(value, 3).ToString("0.###", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Builds the report. Each entry's index is the row's zero-based position in the request, so it
    ''' still matches the posted array after blank rows are skipped. New lookup values are listed
    ''' with the row numbers that use them.
    ''' </summary>
    Private Shared Function ImportResultJson(c As SqlConnection, tx As SqlTransaction, setup As ImportSetup, rows As List(Of SilaImportRow), preview As SilaImportLookupPreview) As JObject
        Dim labels = ImportLabels(c, tx, setup, rows)
        Dim rowsOut = New JArray()
        Dim counts = New Dictionary(Of String, Integer)(StringComparer.Ordinal) From {{"valid", 0}, {"warning", 0}, {"error", 0}, {"skipped", 0}}
        For index = 0 To rows.Count - 1
            Dim row = rows(index)
            If row.IsBlank() Then Continue For
            Dim status = ImportStatusName(row.Status)
            ' Statuses without a counter, such as "pending" or "saved", are reported on the row
            ' but not counted.
            If counts.ContainsKey(status) Then counts(status) += 1
            Dim cells = New JObject()
            For Each warning In row.CellWarnings
                cells(warning.Key) = warning.Value
            Next
            ' Errors are written after warnings, so when a cell has both, the error message
            ' replaces the warning under the same key.
            For Each issue In row.CellErrors
                cells(issue.Key) = issue.Value
            Next
            Dim ids = New JObject()
            For Each idValue In row.ResolvedIds
                ids(idValue.Key) = idValue.Value
            Next
            Dim suggestions = New JObject()
            For Each item In row.Suggestions
                suggestions(item.Key) = item.Value
            Next
            Dim out = New JObject(
                New JProperty("index", index),
                New JProperty("status", status),
                New JProperty("message", row.ErrorText),
                New JProperty("cells", cells),
                New JProperty("ids", ids),
                New JProperty("suggestions", suggestions))
            ' Only rows that would be imported get a "line" preview, and ImportLineJson may still
            ' return Nothing.
            If row.Status = SilaImportRowStatus.Valid OrElse row.Status = SilaImportRowStatus.Warning Then
                Dim line = ImportLineJson(setup, row, labels)
                If line IsNot Nothing Then out.Add("line", line)
            End If
            rowsOut.Add(out)
        Next
        Dim newValues = New JArray()
        For Each item In preview.NewValues
            newValues.Add(New JObject(
                New JProperty("kind", item.KindText),
                New JProperty("text", item.DisplayText),
                New JProperty("hint", item.SimilarHint),
                New JProperty("rows", New JArray(item.RowNumbers.Cast(Of Object)().ToArray()))))
        Next
        Return New JObject(
            New JProperty("profile", setup.Key),
            New JProperty("rows", rowsOut),
            New JProperty("counts", JObject.FromObject(counts)),
            New JProperty("new_values", newValues))
    End Function

    ''' <summary>
    ''' Collects distinct positive resolved ids and loads display names with one query per kind. A
    ''' query is skipped when its list is empty, so an empty IN() is never sent. TreeID, PartyID and
    ''' CashID all share one account map.
    ''' </summary>
    Private Shared Function ImportLabels(c As SqlConnection, tx As SqlTransaction, setup As ImportSetup, rows As List(Of SilaImportRow)) As ImportLabelSet
        Dim result = New ImportLabelSet()
        Dim itemIds = rows.[Select](Function(r) r.GetResolvedId("ItemID")).Where(Function(v) v > 0L).Distinct().ToList()
        Dim unitIds = rows.[Select](Function(r) r.GetResolvedId("UnitID")).Where(Function(v) v > 0L).Distinct().ToList()
        Dim accountIds = rows.SelectMany(Function(r) New Long() {r.GetResolvedId("TreeID"), r.GetResolvedId("PartyID"), r.GetResolvedId("CashID")}).Where(Function(v) v > 0L).Distinct().ToList()
        If itemIds.Count > 0 Then
            For Each item As DataRow In VelratoStoreRepository.Table(c, tx, "SELECT ItemID,ISNULL(ItemName,N'') ItemName FROM dbo.TblItem WHERE ItemID IN(" & ImportIdList(itemIds) & ")", New Object(-1) {}).Rows
                result.Items(Convert.ToInt64(item("ItemID"), CultureInfo.InvariantCulture)) = Convert.ToString(item("ItemName"), CultureInfo.InvariantCulture).Trim()
            Next
        End If
        If unitIds.Count > 0 Then
            For Each item As DataRow In VelratoStoreRepository.Table(c, tx, "SELECT UnitID,ISNULL(UnitName,N'') UnitName FROM dbo.TblUnity WHERE UnitID IN(" & ImportIdList(unitIds) & ")", New Object(-1) {}).Rows
                result.Units(Convert.ToInt64(item("UnitID"), CultureInfo.InvariantCulture)) = Convert.ToString(item("UnitName"), CultureInfo.InvariantCulture).Trim()
            Next
        End If
        If accountIds.Count > 0 Then
            For Each account As DataRow In VelratoStoreRepository.Table(c, tx, "SELECT TreeID,ISNULL(TreeNum,N'') TreeNum,ISNULL(TreeName,N'') TreeName FROM dbo.TblTree WHERE TreeID IN(" & ImportIdList(accountIds) & ")", New Object(-1) {}).Rows
                ' Builds labels such as "101 - Cash". If the number is empty, " - Cash" is trimmed
                ' to "Cash", and if both parts are empty the label is "".
                Dim label = (Convert.ToString(account("TreeNum"), CultureInfo.InvariantCulture).Trim() & " - " & Convert.ToString(account("TreeName"), CultureInfo.InvariantCulture).Trim()).Trim(" "c, "-"c)
                result.Accounts(Convert.ToInt64(account("TreeID"), CultureInfo.InvariantCulture)) = label
            Next
        End If
        Return result
    End Function

    Private Shared Function ImportIdList(ids As IEnumerable(Of Long)) As String
        Return String.Join(",", ids.Select(Function(value) value.ToString(CultureInfo.InvariantCulture)))
    End Function

    ''' <summary>
    ''' Returns "" for a non-positive id or one not found in the map.
    ''' </summary>
    Private Shared Function ImportLabelOf(map As Dictionary(Of Long, String), id As Long) As String
        Dim label As String = Nothing
        Return If(id > 0L AndAlso map.TryGetValue(id, label), label, "")
    End Function

    ''' <summary>
    ''' Ids of zero or below are written as JSON null instead of a number.
    ''' </summary>
    Private Shared Function ImportOptionalId(id As Long) As JToken
        Return If(id <= 0L, JValue.CreateNull(), New JValue(id))
    End Function

End Class
