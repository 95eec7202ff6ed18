' Helpers shared by the agent's internal tools. They build JSON-schema fragments for tool
' parameters as Newtonsoft objects, read typed values back out of the model's JSON arguments, and
' turn period arguments into a date range and then into concrete dates. They also render DataTable
' results as compact pipe-separated text, monthly breakdowns and column totals for the model, or
' as a PDF report. Argument reading goes through Str, which Int, Bool and ResolvePeriod build on.
' TableForModel and TableToPdf both format each cell through FormatCell, so text and PDF output
' show values the same way. The class keeps no state of its own.
Imports System.Globalization
Imports System.Text
Imports Newtonsoft.Json.Linq

''' <summary>
''' مساعدات نص/تواريخ للأدوات الداخلية لنظام الوكيل — شكل عربي للاستخدام في schema وردّ النتائج.
''' </summary>
Public NotInheritable Class SilaAgentText

    ''' <summary>
    ''' The private constructor stops instances from being created, so the class is used only
    ''' through its shared members.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Null becomes an empty string. maxChars must not be negative, or Substring throws. When the
    ''' text is longer, its first maxChars characters are kept and a newline plus an Arabic clipped
    ''' marker is appended, so the result can exceed maxChars. For example, 10 characters with
    ''' maxChars 4 gives 4 characters plus the marker.
    ''' </summary>
    Public Shared Function Truncate(value As String, maxChars As Integer) As String
        Dim s As String = If(value, "")
        If s.Length <= maxChars Then Return s
        Return s.Substring(0, maxChars) & vbLf & "...(مقصوص)"
    End Function

    ''' <summary>
    ''' Produces {"type":"object","properties":{...}}. A duplicate property name makes JObject.Add
    ''' throw. The "required" array is written only when at least one name is passed, so a schema
    ''' with nothing required has no empty array.
    ''' </summary>
    Public Shared Function ObjectSchema(properties As IEnumerable(Of JProperty), ParamArray required As String()) As JObject
        Dim props As New JObject()
        If properties IsNot Nothing Then
            For Each p As JProperty In properties
                props.Add(p)
            Next
        End If
        Dim obj As New JObject(New JProperty("type", "object"), New JProperty("properties", props))
        If required IsNot Nothing AndAlso required.Length > 0 Then
            obj("required") = New JArray(required)
        End If
        Return obj
    End Function

    ''' <summary>
    ''' Yields an object schema with empty properties and no required list, for tools that take no
    ''' arguments.
    ''' </summary>
    Public Shared Function ObjectSchema() As JObject
        Return ObjectSchema(Nothing)
    End Function

    ''' <summary>
    ''' Builds one schema entry, name → {type, description, enum}. A null description becomes "",
    ''' and the enum array is added only for a non-empty list.
    ''' </summary>
    Public Shared Function Prop(name As String, type As String, description As String,
                                Optional enumValues As String() = Nothing) As JProperty
        Dim inner As New JObject(New JProperty("type", type),
                                 New JProperty("description", If(description, "")))
        If enumValues IsNot Nothing AndAlso enumValues.Length > 0 Then
            inner("enum") = New JArray(enumValues)
        End If
        Return New JProperty(name, inner)
    End Function

    ''' <summary>
    ''' The names period, from, to and period_text are exactly the keys ResolvePeriod reads back, so
    ''' renaming one here needs the same change there. Each call builds new property objects.
    ''' </summary>
    Public Shared Function PeriodProps() As List(Of JProperty)
        Dim list As New List(Of JProperty)()
        list.Add(Prop("period", "string", "فترة جاهزة. all = بدون فترة.", New String() _
                      {"all", "today", "yesterday", "this_week", "last_week", "this_month", "last_month", "this_year", "last_year"}))
        list.Add(Prop("from", "string", "تاريخ البداية yyyy-MM-dd (يتجاوز period)."))
        list.Add(Prop("to", "string", "تاريخ النهاية yyyy-MM-dd."))
        list.Add(Prop("period_text", "string", "وصف الفترة كما كتبه المستخدم إن لم يناسب ما سبق، مثل: شهر 4، من 1/3 إلى 15/3."))
        Return list
    End Function

    ''' <summary>
    ''' A missing argument object, a missing key and a JSON null all give "". Any other token is
    ''' rendered with ToString and trimmed, so numbers and booleans arrive as text. The other
    ''' readers treat "" as "not supplied".
    ''' </summary>
    Public Shared Function Str(args As JObject, name As String) As String
        If args Is Nothing Then Return ""
        Dim t As JToken = args(name)
        If t Is Nothing OrElse t.Type = JTokenType.Null Then Return ""
        Return t.ToString().Trim()
    End Function

    ''' <summary>
    ''' The text is parsed as Decimal with the invariant culture and NumberStyles.Any, so "1,200"
    ''' and "12.9" are accepted. The result is then truncated toward zero: "12.9" gives 12 and
    ''' "-3.7" gives -3. Text that does not parse returns defaultValue.
    ''' </summary>
    Public Shared Function Int(args As JObject, name As String, Optional defaultValue As Long = 0) As Long
        Dim s As String = Str(args, name)
        If s = "" Then Return defaultValue
        Dim d As Decimal
        If Decimal.TryParse(s, NumberStyles.Any, CultureInfo.InvariantCulture, d) Then
            Return CLng(Math.Truncate(d))
        End If
        Return defaultValue
    End Function

    ''' <summary>
    ''' Only "true", "1" and "yes", in any case, count as true. Any other non-empty text, such as
    ''' "y" or "on", returns False rather than the default. The default applies only when the
    ''' argument is absent or empty.
    ''' </summary>
    Public Shared Function Bool(args As JObject, name As String, Optional defaultValue As Boolean = False) As Boolean
        Dim s As String = Str(args, name).ToLowerInvariant()
        If s = "" Then Return defaultValue
        Return s = "true" OrElse s = "1" OrElse s = "yes"
    End Function

    Public Shared Function ResolvePeriod(args As JObject, Optional defaultKind As String = "this_month") As VelratoPlanDateRange
        Dim fromS As String = Str(args, "from")
        Dim toS As String = Str(args, "to")
        Dim d1 As Date
        ' A valid yyyy-MM-dd "from" takes precedence over period and period_text and always
        ' produces a custom range.
        If Date.TryParseExact(fromS, "yyyy-MM-dd", CultureInfo.InvariantCulture, DateTimeStyles.None, d1) Then
            Dim d2 As Date
            ' A missing or invalid "to" becomes today. If "from" lies in the future, the swap
            ' below then makes today the start and "from" the end.
            If Not Date.TryParseExact(toS, "yyyy-MM-dd", CultureInfo.InvariantCulture, DateTimeStyles.None, d2) Then d2 = Date.Today
            If d2 < d1 Then
                Dim tmp As Date = d1 : d1 = d2 : d2 = tmp
            End If
            Return New VelratoPlanDateRange() With {.Kind = "custom", .From = d1.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture), .To = d2.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)}
        End If
        Dim periodText As String = Str(args, "period_text")
        Dim kind As String = Str(args, "period").ToLowerInvariant()
        ' "all" returns an empty range before any default can replace it.
        If kind = "all" Then Return New VelratoPlanDateRange()
        ' The default kind applies only when neither period nor period_text was given. When only
        ' period_text is present, kind stays "" and the text alone goes to the resolver.
        If kind = "" AndAlso periodText = "" Then kind = defaultKind
        ' This second check covers a caller passing "all" as defaultKind.
        If kind = "all" Then Return New VelratoPlanDateRange()
        ' If the resolver throws, the result carries only the kind and no From/To, so PeriodDates
        ' will fall back to its default span for it.
        Try
            Return SilaDateRangeResolver.Resolve(periodText, New VelratoPlanDateRange() With {.Kind = kind}, Nothing)
        Catch
            Return New VelratoPlanDateRange() With {.Kind = kind}
        End Try
    End Function

    ''' <summary>
    ''' The defaults are today as the end and 1 January of the current year as the start. When
    ''' defaultFromYearStart is set, the program year start replaces that start, but only when it
    ''' exists and is not after today; a failed lookup keeps the default. A null range keeps both
    ''' defaults. Each bound that parses as yyyy-MM-dd replaces its default independently, and
    ''' reversed bounds are swapped.
    ''' </summary>
    Public Shared Sub PeriodDates(range As VelratoPlanDateRange, ByRef fromDate As Date, ByRef toDate As Date,
                                  Optional defaultFromYearStart As Boolean = True)
        toDate = Date.Today
        fromDate = New Date(Date.Today.Year, 1, 1)
        If defaultFromYearStart Then
            Try
                Dim y As Date? = SilaSchemaCatalog.GetProgramYearStartDate()
                If y.HasValue AndAlso y.Value <= Date.Today Then fromDate = y.Value
            Catch
            End Try
        End If
        If range Is Nothing Then Return
        Dim d As Date
        If Date.TryParseExact(If(range.From, ""), "yyyy-MM-dd", CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then fromDate = d
        If Date.TryParseExact(If(range.To, ""), "yyyy-MM-dd", CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then toDate = d
        If toDate < fromDate Then
            Dim tmp As Date = fromDate : fromDate = toDate : toDate = tmp
        End If
    End Sub

    ''' <summary>يحوّل DataTable إلى نص نصي مختصر للنموذج (جدول كتابي مفصول بـ |).</summary>
    Public Shared Function TableForModel(table As DataTable, Optional maxRows As Integer = 40, Optional maxChars As Integer = 4000) As String
        ' Null and empty tables get different markers, so the model can tell "no data" apart from
        ' "zero rows".
        If table Is Nothing Then Return "(لا توجد بيانات)"
        If table.Rows.Count = 0 Then Return "(0 صفوف)"
        Dim sb As New StringBuilder()
        Dim cols As New List(Of DataColumn)()
        For Each c As DataColumn In table.Columns
            cols.Add(c)
        Next
        ' The header lists column names with the same " | " separator as the rows. FormatCell
        ' turns "|" inside values into "/" so columns stay aligned.
        sb.AppendLine(String.Join(" | ", cols.ConvertAll(Function(c) c.ColumnName).ToArray()))
        Dim rowCount As Integer = 0
        For Each row As DataRow In table.Rows
            ' Rendering stops after maxRows rows or once the text passes maxChars. The length
            ' check comes after appending, so the row that crosses the limit is kept.
            If rowCount >= maxRows Then Exit For
            Dim cells As New List(Of String)()
            For Each c As DataColumn In cols
                cells.Add(FormatCell(row(c)))
            Next
            sb.AppendLine(String.Join(" | ", cells.ToArray()))
            rowCount += 1
            If sb.Length > maxChars Then Exit For
        Next
        ' The footer always gives the total row count, and adds the shown count when fewer rows
        ' were rendered. For example, 100 rows with maxRows 40 gives a total of 100 and 40 shown.
        sb.AppendLine("(إجمالي الصفوف: " & table.Rows.Count.ToString(CultureInfo.InvariantCulture) & If(rowCount < table.Rows.Count, "، المعروض " & rowCount.ToString(CultureInfo.InvariantCulture), "") & ")")
        ' The final cap allows 200 characters beyond maxChars (4200 for the default 4000), so the
        ' footer normally survives the truncation.
        Return Truncate(sb.ToString(), maxChars + 200)
    End Function

    ''' <summary>توزيع شهري مختصر لصفوف الجدول حسب أول عمود تاريخ، مع مجموع عمود القيمة أو مدين/دائن إن وُجد.</summary>
    Public Shared Function MonthlyBreakdown(table As DataTable) As String
        ' Fewer than two rows gives "". The date column is the first column whose DataType is
        ' exactly Date.
        If table Is Nothing OrElse table.Rows.Count < 2 Then Return ""
        Dim dateCol As DataColumn = Nothing
        For Each c As DataColumn In table.Columns
            If c.DataType Is GetType(Date) Then dateCol = c : Exit For
        Next
        If dateCol Is Nothing Then Return ""
        Dim valueCol As DataColumn = Nothing
        ' The value column is the first of these Arabic names present in the table, checked in
        ' this priority order.
        For Each name As String In New String() {"الصافي", "الإجمالي", "المبلغ", "القيمة", "الرصيد"}
            If table.Columns.Contains(name) Then
                valueCol = table.Columns(name)
                Exit For
            End If
        Next
        ' في محادثة الويب: لا نجمع إلا الأعمدة القابلة للجمع، وفي الكشوف نجمع المدين والدائن بدلاً منها.
        Dim debitCol As DataColumn = Nothing
        Dim creditCol As DataColumn = Nothing
        ' Outside web turns, the value column is used as found and debit/credit sums are never
        ' made.
        If SilaAssistantGateway.IsWebTurn Then
            If valueCol IsNot Nothing AndAlso Not VelratoAgentColumnPolicy.IsSummable(table, valueCol) Then valueCol = Nothing
            If valueCol Is Nothing AndAlso VelratoAgentColumnPolicy.IsStatement(table) Then
                debitCol = VelratoAgentColumnPolicy.DebitColumn(table)
                creditCol = VelratoAgentColumnPolicy.CreditColumn(table)
            End If
        End If
        Dim planDebitByMonth As New Dictionary(Of String, Decimal)(StringComparer.Ordinal)
        Dim planCreditByMonth As New Dictionary(Of String, Decimal)(StringComparer.Ordinal)
        ' Ordinal sorting of zero-padded yyyy-MM keys puts months in time order. The other
        ' dictionaries are only looked up by these keys.
        Dim byMonth As New SortedDictionary(Of String, Integer)(StringComparer.Ordinal)
        Dim totalsByMonth As New Dictionary(Of String, Decimal)(StringComparer.Ordinal)
        Dim earliest As Date = Date.MaxValue
        Dim latest As Date = Date.MinValue
        For Each r As DataRow In table.Rows
            ' Rows with a null date are left out of the counts and out of the earliest/latest
            ' span.
            If r(dateCol) Is DBNull.Value Then Continue For
            Dim d As Date = CDate(r(dateCol))
            If d < earliest Then earliest = d
            If d > latest Then latest = d
            Dim key As String = d.ToString("yyyy-MM", CultureInfo.InvariantCulture)
            If Not byMonth.ContainsKey(key) Then
                byMonth(key) = 0
                totalsByMonth(key) = 0D
            End If
            byMonth(key) += 1
            If valueCol IsNot Nothing AndAlso r(valueCol) IsNot DBNull.Value Then
                ' A value that cannot be converted is skipped, but its row is still counted for
                ' the month.
                Try
                    totalsByMonth(key) += Convert.ToDecimal(r(valueCol), CultureInfo.InvariantCulture)
                Catch
                End Try
            End If
            ' تراكم المدين/الدائن لكل شهر في الكشوف.
            If debitCol IsNot Nothing AndAlso creditCol IsNot Nothing Then
                If Not planDebitByMonth.ContainsKey(key) Then
                    planDebitByMonth(key) = 0D
                    planCreditByMonth(key) = 0D
                End If
                Try
                    If r(debitCol) IsNot DBNull.Value Then planDebitByMonth(key) += Convert.ToDecimal(r(debitCol), CultureInfo.InvariantCulture)
                    If r(creditCol) IsNot DBNull.Value Then planCreditByMonth(key) += Convert.ToDecimal(r(creditCol), CultureInfo.InvariantCulture)
                Catch
                End Try
            End If
        Next
        ' This is empty when every date was null.
        If byMonth.Count = 0 Then Return ""
        Dim sb As New StringBuilder()
        sb.Append("المدى الزمني: " & earliest.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture) & " إلى " & latest.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture))
        sb.AppendLine(". التوزيع الشهري (" & dateCol.ColumnName & "): ")
        Dim parts As New List(Of String)()
        For Each kv As KeyValuePair(Of String, Integer) In byMonth
            parts.Add(kv.Key & ": " & kv.Value.ToString(CultureInfo.InvariantCulture) & " صف" & If(valueCol IsNot Nothing, "، " & valueCol.ColumnName & " " & totalsByMonth(kv.Key).ToString("#,##0.##", CultureInfo.InvariantCulture), "") _
                & If(planDebitByMonth.ContainsKey(kv.Key), "، مدين " & planDebitByMonth(kv.Key).ToString("#,##0.###", CultureInfo.InvariantCulture) & "، دائن " & planCreditByMonth(kv.Key).ToString("#,##0.###", CultureInfo.InvariantCulture), ""))
            ' At most 24 months are listed, which are the earliest ones given the sort order. The
            ' span line above still covers all rows.
            If parts.Count >= 24 Then Exit For
        Next
        sb.Append(String.Join(" | ", parts.ToArray()))
        Return sb.ToString()
    End Function

    ''' <summary>مجاميع الأعمدة الرقمية (حتى 8 أعمدة، دون أعمدة المعرّفات والأرقام) كنص مختصر للنموذج.</summary>
    Public Shared Function NumericTotals(table As DataTable) As String
        ' Fewer than two rows gives "". Only Decimal, Double, Single, Int32 and Int64 columns are
        ' considered.
        If table Is Nothing OrElse table.Rows.Count < 2 Then Return ""
        Dim parts As New List(Of String)()
        For Each c As DataColumn In table.Columns
            Dim t As Type = c.DataType
            If t Is GetType(Decimal) OrElse t Is GetType(Double) OrElse t Is GetType(Single) OrElse t Is GetType(Int32) OrElse t Is GetType(Int64) Then
                Dim nm As String = c.ColumnName.ToLowerInvariant()
                ' After lowercasing, names ending in "id" or "no", or containing "num" or the
                ' Arabic word for number, are treated as identifiers and not summed. For example,
                ' "CustomerID" is skipped.
                If nm.EndsWith("id") OrElse nm.EndsWith("no") OrElse nm.Contains("num") OrElse nm.Contains("رقم") Then Continue For
                ' On web turns the column policy must also accept the column as summable.
                If SilaAssistantGateway.IsWebTurn AndAlso Not VelratoAgentColumnPolicy.IsSummable(table, c) Then Continue For
                Dim total As Decimal = 0D
                For Each r As DataRow In table.Rows
                    If r(c) IsNot DBNull.Value Then total += Convert.ToDecimal(r(c), CultureInfo.InvariantCulture)
                Next
                parts.Add(c.ColumnName & "=" & total.ToString("#,##0.###", CultureInfo.InvariantCulture))
                ' The cap of 8 counts only summed columns, taken in table column order.
                If parts.Count >= 8 Then Exit For
            End If
        Next
        Return String.Join("، ", parts.ToArray())
    End Function

    ''' <summary>إجماليات الأعمدة القابلة للجمع (حتى 3 أعمدة) كأزواج (اسم، مجموع).</summary>
    Public Shared Function NumericTotalPairs(table As DataTable) As List(Of KeyValuePair(Of String, Decimal))
        Dim result As New List(Of KeyValuePair(Of String, Decimal))()
        If table Is Nothing OrElse table.Rows.Count < 2 Then Return result
        For Each c As DataColumn In table.Columns
            ' Unlike NumericTotals, there is no type or name filter here; the policy alone
            ' decides. Cells that fail to convert are skipped, and at most 3 columns are returned.
            If VelratoAgentColumnPolicy.IsSummable(table, c) Then
                Dim total As Decimal = 0D
                For Each r As DataRow In table.Rows
                    If r(c) IsNot DBNull.Value Then
                        Try
                            total += Convert.ToDecimal(r(c), CultureInfo.InvariantCulture)
                        Catch
                        End Try
                    End If
                Next
                result.Add(New KeyValuePair(Of String, Decimal)(c.ColumnName, total))
                If result.Count >= 3 Then Exit For
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Dates at midnight are shown as date only, and other dates to the minute. Decimal, Double and
    ''' Single go through Decimal with thousands grouping and no trailing zeros, so 1234.50 becomes
    ''' "1,234.5". Integers fall through to plain text without grouping, so 1234 stays "1234".
    ''' Booleans become 1/0.
    ''' </summary>
    Public Shared Function FormatCell(value As Object) As String
        If value Is Nothing OrElse value Is DBNull.Value Then Return ""
        If TypeOf value Is Date Then
            Dim d As Date = CType(value, Date)
            If d.TimeOfDay = TimeSpan.Zero Then Return d.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
            Return d.ToString("yyyy-MM-dd HH:mm", CultureInfo.InvariantCulture)
        End If
        If TypeOf value Is Decimal OrElse TypeOf value Is Double OrElse TypeOf value Is Single Then
            Return Convert.ToDecimal(value, CultureInfo.InvariantCulture).ToString("#,##0.############################", CultureInfo.InvariantCulture)
        End If
        If TypeOf value Is Boolean Then Return If(CBool(value), "1", "0")
        ' Pipes become "/" and CR/LF become spaces, so each row stays on one line with its columns
        ' in place.
        Return Convert.ToString(value, CultureInfo.InvariantCulture).Replace("|", "/").Replace(vbCr, " ").Replace(vbLf, " ").Trim()
    End Function

    ''' <summary>يصدّر جدولاً عامّاً DataTable إلى PDF عبر SilaGenericTableReport و SilaPdfResultExporter.
    ''' يُستخدَم لتصدير نتائج أيّ أداة قراءة (سندات، كشوف، أرصدة…) كتقرير PDF.
    ''' </summary>
    ''' <param name="title">عنوان التقرير بلغة المستخدم.</param>
    ''' <param name="subtitle">فترة/وصف ثانوي (من/إلى…).</param>
    ''' <param name="table">الجدول المراد تصديره.</param>
    ''' <param name="captions">قاموس «اسم العمود ← العنوان المعروض»؛ إن كان Nothing أو فارغاً تُصدَّر كل الأعمدة بأسمائها.
    ''' عند غياب اسم العمود من القاموس يُستخدم الاسم كما هو.</param>
    ''' <param name="maxRows">أقصى عدد صفوف (افتراضياً 3000).</param>
    Public Shared Function TableToPdf(title As String, subtitle As String, table As DataTable,
                                      captions As IDictionary(Of String, String),
                                      Optional maxRows As Integer = 3000,
                                      Optional logContext As SilaAiLogContext = Nothing) As SilaPdfExportResult
        ' Returns Nothing for a null or empty table. PdfResult accepts that and still reports
        ' success, just without a document.
        If table Is Nothing OrElse table.Rows.Count = 0 Then Return Nothing
        Dim model As New SilaGenericTableReport() With {
            .Title = If(title, ""),
            .Subtitle = If(subtitle, ""),
            .ExecutedAt = Date.Now,
            .Caption = If(title, ""),
            .FileName = MakeFileName(title),
            .SourceRowCount = table.Rows.Count
        }
        ' الأعمدة المصدَّرة: إذا كان قاموس captions فارغاً نأخذ كل الأعمدة، وإلا الأعمدة الموجودة فيه فقط.
        Dim cols As New List(Of DataColumn)()
        For Each c As DataColumn In table.Columns
            ' A non-empty captions dictionary also acts as a column filter. Column order follows
            ' the table, not the dictionary.
            If captions Is Nothing OrElse captions.Count <= 0 OrElse captions.ContainsKey(c.ColumnName) Then cols.Add(c)
        Next
        For Each c As DataColumn In cols
            Dim caption As String = c.ColumnName
            If captions IsNot Nothing AndAlso captions.ContainsKey(c.ColumnName) Then caption = captions(c.ColumnName)
            Dim numericLike As Boolean = (c.DataType Is GetType(Decimal) OrElse c.DataType Is GetType(Double) _
                                          OrElse c.DataType Is GetType(Int32) OrElse c.DataType Is GetType(Int64))
            model.Columns.Add(New SilaGenericTableColumn() With {
                .FieldName = c.ColumnName,
                .Caption = caption,
                .Alignment = If(numericLike, "right", "left")
            })
        Next
        Dim rowsCount As Integer = 0
        For Each row As DataRow In table.Rows
            ' Checking before adding keeps exactly maxRows rows, and the truncation flag is set
            ' only when a further row exists. With the default cap, 3000 rows are exported without
            ' the flag.
            If rowsCount >= maxRows Then
                model.WasTruncated = True
                model.AppliedRowCap = maxRows
                Exit For
            End If
            Dim cells As New List(Of String)()
            For Each c As DataColumn In cols
                cells.Add(FormatCell(row(c)))
            Next
            model.Rows.Add(New SilaGenericTableRow() With {.Cells = cells})
            rowsCount += 1
        Next
        Return SilaPdfResultExporter.Export(model, logContext)
    End Function

    ''' <summary>يحوّل نتيجة PDF صادرة (SilaPdfExportResult) إلى SilaProcessResult
    ''' مع البطاقة «مستند قابل للتنزيل» في الشات.</summary>
    Public Shared Function PdfResult(pdf As SilaPdfExportResult, messageText As String, rows As Integer) As SilaProcessResult
        ' A missing export or a blank path still gives a success result with the message, only
        ' with empty document fields.
        If pdf Is Nothing OrElse String.IsNullOrWhiteSpace(pdf.DocumentPath) Then
            Return SilaProcessResult.CreateSuccess(messageText, "", rows, "agent_report", "", "", "", "application/pdf")
        End If
        Return SilaProcessResult.CreateSuccess(messageText, "", rows, "agent_report", _
                                               pdf.DocumentPath, pdf.DocumentCaption, pdf.DocumentFileName, "application/pdf")
    End Function

    ''' <summary>
    ''' Every character that is not a letter or digit becomes "_". Char.IsLetterOrDigit accepts
    ''' Arabic letters, so Arabic titles stay readable. Outer underscores are trimmed, an empty or
    ''' null title becomes "report", and the name is cut to 60 characters before the
    ''' minute-precision timestamp is added. For example, "Sales / Q1" becomes "Sales___Q1_"
    ''' followed by the timestamp and ".pdf".
    ''' </summary>
    Private Shared Function MakeFileName(title As String) As String
        Dim sb As New System.Text.StringBuilder()
        For Each ch As Char In If(title, "report")
            If Char.IsLetterOrDigit(ch) Then
                sb.Append(ch)
            Else
                sb.Append("_"c)
            End If
        Next
        Dim n As String = sb.ToString().Trim("_"c)
        If n = "" Then n = "report"
        If n.Length > 60 Then n = n.Substring(0, 60)
        Return n & "_" & Date.Now.ToString("yyyyMMdd_HHmm", CultureInfo.InvariantCulture) & ".pdf"
    End Function

End Class
