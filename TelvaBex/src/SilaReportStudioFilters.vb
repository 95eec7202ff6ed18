' Filters, truncates and date-buckets report rows held in DataTables. Each SilaReportFilter, whose
' operands are JSON tokens, is first compiled by field type into a Compiled condition, and Matches
' then tests that condition against a row's cell value. A row is kept only when every condition
' matches. ApplyRowFilters builds a new list from a table, while ApplyResultFilters and TakeFirst
' edit a row list in place and keep a parallel list of source-row groups aligned with it by index.
' BucketValue and TransformBucket turn date cells into day, week, month, quarter or year text
' keys, comparing dates by calendar day only.
Imports System.Globalization
Imports Newtonsoft.Json.Linq

Friend NotInheritable Class SilaReportStudioFilters

    ''' <summary>
    ''' Week buckets begin on this day; BucketValue measures its day offset from it.
    ''' </summary>
    Friend Shared ReadOnly WeekStart As DayOfWeek = DayOfWeek.Saturday

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Holds one filter's parsed operands. Only the members for its FieldType and Op are filled:
    ''' Text or Texts for text, Number, Number2 or Numbers for number, StartDate, EndDate or Dates
    ''' for date, and Flag for boolean. The others keep their defaults and are never read for that
    ''' type.
    ''' </summary>
    Friend NotInheritable Class Compiled
        Friend Key As String
        Friend Op As String
        Friend FieldType As String
        Friend Number As Decimal
        Friend Number2 As Decimal
        Friend Numbers As HashSet(Of Decimal)
        Friend Text As String
        Friend Texts As HashSet(Of String)
        Friend StartDate As Date
        Friend EndDate As Date
        Friend Dates As HashSet(Of Date)
        Friend Flag As Boolean
    End Class

    ''' <summary>
    ''' Compiles every filter before testing any row, so an invalid filter throws without partial
    ''' output. The field type comes from the metadata and falls back to "text" when there is no
    ''' dictionary, the key is absent, the entry is Nothing or its Type is Nothing. A missing table
    ''' throws instead of being treated as empty.
    ''' </summary>
    Friend Shared Function ApplyRowFilters(table As DataTable, filters As List(Of SilaReportFilter),
                                           fields As Dictionary(Of String, SilaReportFieldMetadata)) As List(Of DataRow)
        If table Is Nothing Then
            Throw New InvalidOperationException("مصدر التقرير غير متاح؛ لا يمكن اعتباره جدولًا فارغًا.")
        End If
        ' With no filters, every row of the table is returned in table order.
        If filters Is Nothing OrElse filters.Count = 0 Then
            Return table.AsEnumerable().ToList()
        End If

        Dim conditions As New List(Of Compiled)()
        For Each filter As SilaReportFilter In filters
            Dim field As SilaReportFieldMetadata = Nothing
            Dim fieldType As String = If(fields IsNot Nothing AndAlso fields.TryGetValue(filter.Key, field) AndAlso field IsNot Nothing,
                                         If(field.Type, "text"), "text")
            ' A fresh error list for each filter, so the exception text carries only the failing
            ' filter's messages.
            Dim errors As New List(Of String)()
            Dim c = Compile(filter, fieldType, errors)
            If c Is Nothing Then
                Throw New InvalidOperationException(String.Join(" | ", errors))
            End If
            conditions.Add(c)
        Next

        Dim kept As New List(Of DataRow)(table.Rows.Count)
        For Each row As DataRow In table.Rows
            Dim keep As Boolean = True
            For Each c In conditions
                ' The first failing condition drops the row. A key that is not a column reads as
                ' DBNull, so for that key only is_empty matches.
                If Not Matches(c, RowValue(row, c.Key)) Then
                    keep = False
                    Exit For
                End If
            Next
            If keep Then
                kept.Add(row)
            End If
        Next
        Return kept
    End Function

    ''' <summary>
    ''' Filters already-built result rows in place, taking each filter's type from columnTypes and
    ''' defaulting to "text". sources(i) is the group of rows behind rows(i). It is removed at the
    ''' same index so the two lists stay aligned. Returns without change when rows is Nothing or
    ''' there are no filters.
    ''' </summary>
    Friend Shared Sub ApplyResultFilters(rows As List(Of DataRow), sources As List(Of List(Of DataRow)),
                                          having As List(Of SilaReportFilter), columnTypes As Dictionary(Of String, String))
        If having Is Nothing OrElse having.Count = 0 OrElse rows Is Nothing Then Return

        Dim conditions As New List(Of Compiled)()
        For Each f In having
            Dim type As String = Nothing
            If columnTypes Is Nothing OrElse Not columnTypes.TryGetValue(f.Key, type) Then type = "text"
            Dim errors As New List(Of String)()
            Dim c = Compile(f, type, errors)
            If c Is Nothing Then
                Throw New InvalidOperationException(String.Join(" | ", errors))
            End If
            conditions.Add(c)
        Next

        ' An index loop is used because rows are removed while scanning. i advances only on a kept
        ' row, since after RemoveAt the next row moves into position i.
        Dim i As Integer = 0
        While i < rows.Count
            Dim keep As Boolean = True
            For Each c In conditions
                If Not Matches(c, RowValue(rows(i), c.Key)) Then
                    keep = False
                    Exit For
                End If
            Next
            If keep Then
                i += 1
            Else
                rows.RemoveAt(i)
                ' The count check lets sources be shorter than rows; rows past its end are removed
                ' with no partner to remove.
                If sources IsNot Nothing AndAlso i < sources.Count Then sources.RemoveAt(i)
            End If
        End While
    End Sub

    ''' <summary>
    ''' Cuts both lists to the first limit entries and returns True only when something was cut.
    ''' Example: 10 rows with limit 3 removes 7 rows starting at index 3 and returns True, while 3
    ''' rows with limit 3 returns False and changes nothing.
    ''' </summary>
    Friend Shared Function TakeFirst(rows As List(Of DataRow), sources As List(Of List(Of DataRow)), limit As Integer) As Boolean
        If rows Is Nothing OrElse rows.Count <= limit Then Return False
        rows.RemoveRange(limit, rows.Count - limit)
        If sources IsNot Nothing AndAlso sources.Count > limit Then sources.RemoveRange(limit, sources.Count - limit)
        Return True
    End Function

    ''' <summary>
    ''' Yields a sortable text key for the value's date, or DBNull when the value is not a date or
    ''' the bucket name is not recognised.
    ''' </summary>
    Friend Shared Function BucketValue(value As Object, bucket As String) As Object
        Dim d As Date? = DateOf(value)
        If Not d.HasValue Then Return DBNull.Value
        Select Case bucket
            Case "day"
                Return d.Value.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
            Case "week"
                ' Days back to the most recent week start. Example: for a Tuesday, (2 - 6 + 7) Mod
                ' 7 = 3, so the key is the Saturday three days earlier. A Saturday gives 0 and
                ' keys to itself.
                Dim offset As Integer = (CInt(d.Value.DayOfWeek) - CInt(WeekStart) + 7) Mod 7
                Return d.Value.AddDays(-offset).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
            Case "month"
                Return d.Value.ToString("yyyy-MM", CultureInfo.InvariantCulture)
            Case "quarter"
                ' Integer division maps months 1–3 to 1, 4–6 to 2 and so on. For example, month 8
                ' gives 7 \ 3 + 1 = 3.
                Dim q As Integer = (d.Value.Month - 1) \ 3 + 1
                Return d.Value.ToString("yyyy", CultureInfo.InvariantCulture) & "-Q" & q.ToString(CultureInfo.InvariantCulture)
            Case "year"
                Return d.Value.ToString("yyyy", CultureInfo.InvariantCulture)
            Case Else
                Return DBNull.Value
        End Select
    End Function

    ''' <summary>
    ''' Overwrites the key column of the given rows with bucket keys. Rows are assumed to share the
    ''' first row's table, and a missing column leaves everything unchanged.
    ''' </summary>
    Friend Shared Sub TransformBucket(rows As List(Of DataRow), key As String, bucket As String)
        If rows Is Nothing OrElse rows.Count = 0 Then Return
        Dim table As DataTable = rows(0).Table
        If table Is Nothing OrElse Not table.Columns.Contains(key) Then Return

        ' Originals are copied first because a non-string column is dropped and re-added below,
        ' which discards its stored values.
        Dim original(rows.Count - 1) As Object
        For i As Integer = 0 To rows.Count - 1
            original(i) = rows(i)(key)
        Next

        ' A bucket key is text, so a column of any other type is replaced by a String column at
        ' the same ordinal. Rows of the table that are not in the list then hold DBNull in that
        ' column.
        If table.Columns(key).DataType IsNot GetType(String) Then
            Dim position As Integer = table.Columns(key).Ordinal
            table.Columns.Remove(key)
            table.Columns.Add(key, GetType(String)).SetOrdinal(position)
        End If
        For i As Integer = 0 To rows.Count - 1
            rows(i)(key) = BucketValue(original(i), bucket)
        Next
    End Sub

    ''' <summary>
    ''' Validation only: reports whether the filter compiles, leaving any messages in errors and
    ''' discarding the compiled condition.
    ''' </summary>
    Friend Shared Function Prepare(filter As SilaReportFilter, fieldType As String, errors As List(Of String)) As Boolean
        Return Compile(filter, fieldType, errors) IsNot Nothing
    End Function

    ''' <summary>
    ''' Returns Nothing and appends to the caller's error list when the filter is unusable. A blank
    ''' field type is treated as "text", and any type other than the four handled ones is rejected.
    ''' </summary>
    Friend Shared Function Compile(filter As SilaReportFilter, fieldType As String, errors As List(Of String)) As Compiled
        If filter Is Nothing OrElse String.IsNullOrWhiteSpace(filter.Key) Then
            errors.Add("مرشح غير صالح.")
            Return Nothing
        End If

        Dim result As New Compiled() With {
            .Key = filter.Key,
            .Op = filter.Op,
            .FieldType = If(String.IsNullOrWhiteSpace(fieldType), "text", fieldType)}

        Select Case result.FieldType
            Case "text" : Return CompileText(filter, result, errors)
            Case "number" : Return CompileNumber(filter, result, errors)
            Case "date" : Return CompileDate(filter, result, errors)
            Case "boolean" : Return CompileBoolean(filter, result, errors)
            Case Else
                errors.Add("نوع حقل غير مدعوم للتصفية: " & filter.Key)
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Single-operand text ops take one value from SilaReportFilter.FilterText, which yields
    ''' Nothing for an unusable value, and cap its length at 200 characters. Ordering ops such as gt
    ''' are rejected for text.
    ''' </summary>
    Private Shared Function CompileText(filter As SilaReportFilter, result As Compiled, errors As List(Of String)) As Compiled
        Select Case filter.Op
            Case "eq", "ne", "contains", "not_contains", "starts_with", "ends_with"
                Dim t = SilaReportFilter.FilterText(filter.Value)
                If t Is Nothing Then
                    errors.Add("تصفية النص """ & filter.Key & """ تحتاج value نصية غير فارغة.")
                    Return Nothing
                End If
                If t.Length > 200 Then
                    errors.Add("قيمة نص التصفية أطول من الحد (" & (200).ToString(CultureInfo.InvariantCulture) & "): " & filter.Key)
                    Return Nothing
                End If
                result.Text = t
            Case "in", "not_in"
                ' The set ignores case, matching the case-insensitive comparisons in Matches;
                ' duplicate values collapse into one. An empty values list means in never matches
                ' and not_in matches every non-empty cell.
                result.Texts = New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
                For Each tok In filter.Values
                    Dim t = SilaReportFilter.FilterText(tok)
                    If t Is Nothing Then
                        errors.Add("قائمة values تحتاج نصًا غير فارغ: " & filter.Key)
                        Return Nothing
                    End If
                    If t.Length > 200 Then
                        errors.Add("قيمة نص التصفية أطول من الحد (" & (200).ToString(CultureInfo.InvariantCulture) & "): " & filter.Key)
                        Return Nothing
                    End If
                    result.Texts.Add(t)
                Next
            ' Emptiness tests need no operand.
            Case "is_empty", "not_empty"
                Return result
            Case Else
                errors.Add("المقارنة الرتبية غير مدعومة للحقول النصية: " & filter.Key)
                Return Nothing
        End Select
        Return result
    End Function

    ''' <summary>
    ''' Operands may be JSON numbers or numeric strings.
    ''' </summary>
    Private Shared Function CompileNumber(filter As SilaReportFilter, result As Compiled, errors As List(Of String)) As Compiled
        Select Case filter.Op
            Case "eq", "ne", "gt", "ge", "lt", "le"
                Dim n = NumberOperand(filter, filter.Value, errors)
                If Not n.HasValue Then Return Nothing
                result.Number = n.Value
            Case "between"
                ' Both bounds are parsed before the check, so a bad start and a bad end are both
                ' reported. Equal bounds are allowed and match a single value.
                Dim a = NumberOperand(filter, filter.Value, errors)
                Dim b = NumberOperand(filter, filter.Value2, errors)
                If Not a.HasValue OrElse Not b.HasValue Then Return Nothing
                If a.Value > b.Value Then
                    errors.Add("بداية between بعد نهايته للحقل: " & filter.Key)
                    Return Nothing
                End If
                result.Number = a.Value
                result.Number2 = b.Value
            Case "in", "not_in"
                result.Numbers = New HashSet(Of Decimal)()
                For Each tok In filter.Values
                    Dim n = NumberOperand(filter, tok, errors)
                    If Not n.HasValue Then Return Nothing
                    result.Numbers.Add(n.Value)
                Next
            Case "is_empty", "not_empty"
                Return result
            Case Else
                errors.Add("تصفية النص مدعومة للحقول النصية فقط: " & filter.Key)
                Return Nothing
        End Select
        Return result
    End Function

    ''' <summary>
    ''' Operands must be yyyy-MM-dd strings and hold dates with no time part, which is what makes
    ''' day-level equality in Matches work.
    ''' </summary>
    Private Shared Function CompileDate(filter As SilaReportFilter, result As Compiled, errors As List(Of String)) As Compiled
        Select Case filter.Op
            Case "eq", "ne", "gt", "ge", "lt", "le"
                Dim d = DateOperand(filter, filter.Value, errors)
                If Not d.HasValue Then Return Nothing
                result.StartDate = d.Value
            Case "between"
                Dim a = DateOperand(filter, filter.Value, errors)
                Dim b = DateOperand(filter, filter.Value2, errors)
                If Not a.HasValue OrElse Not b.HasValue Then Return Nothing
                If a.Value > b.Value Then
                    errors.Add("بداية between بعد نهايته للحقل: " & filter.Key)
                    Return Nothing
                End If
                result.StartDate = a.Value
                result.EndDate = b.Value
            Case "in", "not_in"
                result.Dates = New HashSet(Of Date)()
                For Each tok In filter.Values
                    Dim d = DateOperand(filter, tok, errors)
                    If Not d.HasValue Then Return Nothing
                    result.Dates.Add(d.Value)
                Next
            Case "is_empty", "not_empty"
                Return result
            Case Else
                errors.Add("تصفية النص مدعومة للحقول النصية فقط: " & filter.Key)
                Return Nothing
        End Select
        Return result
    End Function

    ''' <summary>
    ''' Only a JSON true or false literal is accepted; a string such as "true" or a number is
    ''' rejected.
    ''' </summary>
    Private Shared Function CompileBoolean(filter As SilaReportFilter, result As Compiled, errors As List(Of String)) As Compiled
        Select Case filter.Op
            Case "eq", "ne"
                If filter.Value Is Nothing OrElse filter.Value.Type <> JTokenType.Boolean Then
                    errors.Add("قيمة تصفية الحقل المنطقي يجب أن تكون true أو false: " & filter.Key)
                    Return Nothing
                End If
                result.Flag = filter.Value.Value(Of Boolean)()
            Case "is_empty", "not_empty"
                Return result
            Case Else
                errors.Add("الحقل المنطقي يقبل eq أو ne أو is_empty أو not_empty فقط: " & filter.Key)
                Return Nothing
        End Select
        Return result
    End Function

    ''' <summary>
    ''' Emptiness is decided first: Nothing, DBNull or, for text fields, a value that trims to an
    ''' empty string. is_empty and not_empty are answered from that alone. Every other op returns
    ''' False on an empty value, so ne and not_in never match empty cells.
    ''' </summary>
    Friend Shared Function Matches(condition As Compiled, value As Object) As Boolean
        Dim isEmpty As Boolean = (value Is Nothing OrElse IsDBNull(value))
        If Not isEmpty AndAlso String.Equals(condition.FieldType, "text", StringComparison.Ordinal) Then
            isEmpty = (TextOf(value).Length = 0)
        End If

        Select Case condition.Op
            Case "is_empty"
                Return isEmpty
            Case "not_empty"
                Return Not isEmpty
        End Select
        If isEmpty Then Return False

        Select Case condition.FieldType
            Case "text"
                Dim t As String = TextOf(value)
                Select Case condition.Op
                    Case "eq" : Return String.Equals(t, condition.Text, StringComparison.OrdinalIgnoreCase)
                    Case "ne" : Return Not String.Equals(t, condition.Text, StringComparison.OrdinalIgnoreCase)
                    Case "contains" : Return t.IndexOf(condition.Text, StringComparison.OrdinalIgnoreCase) >= 0
                    Case "not_contains" : Return t.IndexOf(condition.Text, StringComparison.OrdinalIgnoreCase) < 0
                    Case "starts_with" : Return t.StartsWith(condition.Text, StringComparison.OrdinalIgnoreCase)
                    Case "ends_with" : Return t.EndsWith(condition.Text, StringComparison.OrdinalIgnoreCase)
                    Case "in" : Return condition.Texts.Contains(t)
                    Case "not_in" : Return Not condition.Texts.Contains(t)
                    Case Else : Return False
                End Select

            Case "number"
                ' A value that cannot be converted to a number fails every op, ne included.
                Dim n As Decimal? = NumberOf(value)
                If Not n.HasValue Then Return False
                Select Case condition.Op
                    Case "eq" : Return n.Value = condition.Number
                    Case "ne" : Return n.Value <> condition.Number
                    Case "gt" : Return n.Value > condition.Number
                    Case "ge" : Return n.Value >= condition.Number
                    Case "lt" : Return n.Value < condition.Number
                    Case "le" : Return n.Value <= condition.Number
                    Case "between" : Return n.Value >= condition.Number AndAlso n.Value <= condition.Number2
                    Case "in" : Return condition.Numbers.Contains(n.Value)
                    Case "not_in" : Return Not condition.Numbers.Contains(n.Value)
                    Case Else : Return False
                End Select

            Case "date"
                ' DateOf drops the time part, so a timestamp cell equals a filter date on the same
                ' day.
                Dim d As Date? = DateOf(value)
                If Not d.HasValue Then Return False
                Select Case condition.Op
                    Case "eq" : Return d.Value = condition.StartDate
                    Case "ne" : Return d.Value <> condition.StartDate
                    Case "gt" : Return d.Value > condition.StartDate
                    Case "ge" : Return d.Value >= condition.StartDate
                    Case "lt" : Return d.Value < condition.StartDate
                    Case "le" : Return d.Value <= condition.StartDate
                    Case "between" : Return d.Value >= condition.StartDate AndAlso d.Value <= condition.EndDate
                    Case "in" : Return condition.Dates.Contains(d.Value)
                    Case "not_in" : Return Not condition.Dates.Contains(d.Value)
                    Case Else : Return False
                End Select

            Case "boolean"
                ' Only real Boolean values match; the text "true" or the number 1 in a cell fails
                ' both eq and ne.
                If TypeOf value Is Boolean Then
                    Dim b As Boolean = CBool(value)
                    Select Case condition.Op
                        Case "eq" : Return b = condition.Flag
                        Case "ne" : Return b <> condition.Flag
                        Case Else : Return False
                    End Select
                End If
                Return False

            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' A Nothing row, a detached row or an absent column all read as DBNull, which Matches treats
    ''' as empty.
    ''' </summary>
    Private Shared Function RowValue(row As DataRow, key As String) As Object
        If row Is Nothing OrElse row.Table Is Nothing OrElse Not row.Table.Columns.Contains(key) Then
            Return DBNull.Value
        End If
        Return row(key)
    End Function

    ''' <summary>
    ''' Converts with the invariant culture and trims, so surrounding spaces never affect a
    ''' comparison. For example, " abc " equals "ABC" under eq.
    ''' </summary>
    Private Shared Function TextOf(value As Object) As String
        Return Convert.ToString(value, CultureInfo.InvariantCulture).Trim()
    End Function

    ''' <summary>
    ''' Conversion failure yields Nothing instead of throwing. Other types go through the invariant
    ''' culture, so the string "12.5" becomes 12.5.
    ''' </summary>
    Private Shared Function NumberOf(value As Object) As Decimal?
        If value Is Nothing OrElse IsDBNull(value) Then Return Nothing
        If TypeOf value Is Decimal Then Return CDec(value)
        Try
            Return Convert.ToDecimal(value, CultureInfo.InvariantCulture)
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Strings must match yyyy-MM-dd exactly after trimming, and any other string gives Nothing
    ''' rather than a culture-based parse. Non-string values go through Convert.ToDateTime, where
    ''' failure gives Nothing. Results always carry no time part.
    ''' </summary>
    Friend Shared Function DateOf(value As Object) As Date?
        If value Is Nothing OrElse IsDBNull(value) Then Return Nothing
        If TypeOf value Is Date Then Return CDate(value).Date
        Dim s = TryCast(value, String)
        If s IsNot Nothing Then
            Dim parsed As Date
            If Date.TryParseExact(s.Trim(), "yyyy-MM-dd", CultureInfo.InvariantCulture, DateTimeStyles.None, parsed) Then
                Return parsed.Date
            End If
            Return Nothing
        End If
        Try
            Return Convert.ToDateTime(value, CultureInfo.InvariantCulture).Date
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Distinguishes overflow from bad format for JSON numbers so the message says which. A JSON
    ''' null arrives as a token of type Null, not Nothing, and falls through to the final
    ''' non-numeric error, as do booleans.
    ''' </summary>
    Private Shared Function NumberOperand(filter As SilaReportFilter, token As JToken, errors As List(Of String)) As Decimal?
        If token Is Nothing Then
            errors.Add("قيمة تصفية رقمية مفقودة للحقل: " & filter.Key)
            Return Nothing
        End If
        If token.Type = JTokenType.Integer OrElse token.Type = JTokenType.Float Then
            Try
                Return token.Value(Of Decimal)()
            Catch ex As OverflowException
                errors.Add("قيمة تصفية تتجاوز حد العشرية للحقل: " & filter.Key)
                Return Nothing
            Catch ex As FormatException
                errors.Add("قيمة تصفية غير رقمية للحقل: " & filter.Key)
                Return Nothing
            End Try
        End If
        If token.Type = JTokenType.String Then
            Dim d As Decimal
            ' NumberStyles.Number with the invariant culture allows a sign, a decimal point and
            ' comma group separators. For example, "1,250.5" parses to 1250.5.
            If Not Decimal.TryParse(Convert.ToString(token, CultureInfo.InvariantCulture), NumberStyles.Number, CultureInfo.InvariantCulture, d) Then
                errors.Add("قيمة تصفية غير رقمية للحقل: " & filter.Key)
                Return Nothing
            End If
            Return d
        End If
        errors.Add("قيمة تصفية غير رقمية للحقل: " & filter.Key)
        Return Nothing
    End Function

    ''' <summary>
    ''' Only string tokens are considered, trimmed and parsed with the exact yyyy-MM-dd pattern. A
    ''' missing, non-string or malformed token records one error naming the field.
    ''' </summary>
    Private Shared Function DateOperand(filter As SilaReportFilter, token As JToken, errors As List(Of String)) As Date?
        Dim s = If(token IsNot Nothing AndAlso token.Type = JTokenType.String, Convert.ToString(token, CultureInfo.InvariantCulture), Nothing)
        Dim d As Date
        If s Is Nothing OrElse Not Date.TryParseExact(s.Trim(), "yyyy-MM-dd", CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then
            errors.Add("قيمة تصفية الحقل """ & filter.Key & """ ليست تاريخًا صالحًا (yyyy-MM-dd).")
            Return Nothing
        End If
        Return d.Date
    End Function

End Class
