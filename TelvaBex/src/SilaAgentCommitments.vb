' Keeps a per-turn ledger of what an assistant's tool calls and button presses really produced,
' then checks the assistant's final answer against that ledger. Each tool result goes through
' Record, and each button press through RecordAction. Each is classified into one of the state
' constants and stored as a Fact with its period, headline, document numbers and a compact
' summary, and the model-facing text is rewritten with an OUTCOME header. Validate compares the
' answer with those facts, and ReminderText or FailClosedReply turn the verdict into a retry
' prompt or a fallback reply. The instance for the running async flow lives in an AsyncLocal set
' through SetCurrent. The shared Offer* helpers use it to queue PDF requests, and the Add*Card
' methods collect JSON cards, capped at MaxCards.
Imports System.Text
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json.Linq
Imports Telegram.Bot.Types.ReplyMarkups

Public NotInheritable Class SilaAgentCommitments

    ''' <summary>
    ''' These strings go into Fact.State and into the "OUTCOME: " header the model reads, and
    ''' ReminderText quotes "saved" and "draft_pending" literally, so the values are part of the
    ''' text contract with the model.
    ''' </summary>
    Public Const StateAnswer As String = "answer"
    Public Const StateSaved As String = "saved"
    Public Const StateDraftPending As String = "draft_pending"
    Public Const StateChoice As String = "choice_required"
    Public Const StateDocument As String = "document"
    Public Const StateFailed As String = "failed"

    Public Const ChoicePrefix As String = "agent_choice|"
    Public Const MaxSuggestions As Integer = 3
    ''' <summary>
    ''' Every Add*Card method checks this cap before adding, so the fourth and later cards of a turn
    ''' are silently dropped.
    ''' </summary>
    Public Const MaxCards As Integer = 3
    ''' <summary>
    ''' Fact.Compact is truncated to this many characters after all its parts, entity token
    ''' included, are joined.
    ''' </summary>
    Public Const CompactChars As Integer = 600
    ''' <summary>
    ''' Caps both the number of report tables kept by RegisterReportData and the number of queued
    ''' PDF requests.
    ''' </summary>
    Public Const MaxAutoPdfs As Integer = 20
    ''' <summary>
    ''' Appended to a tool's model text when a PDF offer was queued during that tool call; Record
    ''' checks Contains first so the note is never added twice.
    ''' </summary>
    Public Const PdfNoteForModel As String = "[سيُرفق تحت ردك ملف PDF بتصميم سيلا تلقائيًا (لا تطلب output=pdf ولا تعتذر عن الملف). اكتب الملخص والتحليل فقط.]"

    Private ReadOnly _facts As New List(Of Fact)()
    Private ReadOnly _reportData As New List(Of DataTable)()
    Private ReadOnly _entities As New List(Of Entity)()
    Private ReadOnly _cards As New JArray()
    Private ReadOnly _suggestions As New List(Of String)()
    Private ReadOnly _pdfRequests As New List(Of PdfRequest)()
    ''' <summary>
    ''' Count of PdfRequests already attributed to a recorded fact; requests past this index are
    ''' "new" for the next Record or RecordAction.
    ''' </summary>
    Private _pdfMark As Integer
    ''' <summary>
    ''' Last text forwarded to ProgressSink, used to suppress consecutive duplicates.
    ''' </summary>
    Private _lastProgress As String = ""

    ''' <summary>
    ''' AsyncLocal makes the ledger follow the logical async flow that set it, so concurrent turns
    ''' on other flows each see their own instance.
    ''' </summary>
    Private Shared ReadOnly _current As New Threading.AsyncLocal(Of SilaAgentCommitments)()
    ''' <summary>
    ''' Multiline, so the first line of the form "FOUND id=&lt;n&gt; name=&lt;text&gt;" anywhere in
    ''' the text matches; the lazy name stops before optional " code=" and " confidence=" suffixes.
    ''' Example: "FOUND id=42 name=Cash box code=1101 confidence=0.9" gives id 42, name "Cash box",
    ''' code "1101".
    ''' </summary>
    Private Shared ReadOnly FoundLine As New Regex("(?m)^\s*FOUND id=(\d+) name=(.+?)(?: code=(\S+))?(?: confidence=\S+)?\s*$", RegexOptions.Compiled)
    Private Shared ReadOnly ChoiceLabel As New Regex("^(?:اخترت:\s*«)?(.+?)\s*[\(（]\s*([0-9٠-٩]+)\s*(?:[،,؛-][^\(\)（）]*)?[\)）]\s*»?\s*$", RegexOptions.Compiled)
    ''' <summary>
    ''' Matches "Prefix - 123 Description" labels; the prefix may hold no digits or guillemets and
    ''' the description must start with a non-digit. Example: "Branch - 7 North" gives number "7"
    ''' and description "North".
    ''' </summary>
    Private Shared ReadOnly PickerLabel As New Regex("^(?:اخترت:\s*«)?([^0-9٠-٩«»]+?)\s+-\s+([0-9٠-٩]+)\s+([^0-9٠-٩].*?)\s*»?\s*$", RegexOptions.Compiled)
    ''' <summary>
    ''' Reads back tokens written by EntityToken; the lookahead ends a token at " |" or at the end
    ''' of a line, which is why EntityToken strips pipes and line breaks from names.
    ''' </summary>
    Private Shared ReadOnly EntityTokenPattern As New Regex("entity=([a-z_]+)#(\d+)\s+(.+?)(?:\s+code=(\S+))?(?=\s*(?:\||$))", RegexOptions.Multiline Or RegexOptions.Compiled)
    ''' <summary>
    ''' Successful facts from any of these tools make Validate demand that every numeric answer line
    ''' be copied from the report text.
    ''' </summary>
    Private Shared ReadOnly FinancialReportTools As New HashSet(Of String)(New String() {"business_pulse", "top_ranking", "sila_metric", "sila_report", "analyze", "audit", "catalog_report", "saved_reports", "account_card", "chart_of_accounts", "accounting_analysis", "financial_statements", "final_accounts", "trial_balance", "subledger_summary", "debt_aging", "party_card", "project_statement", "branch_reports", "daily_briefing", "collection_campaign", "reorder_suggestion", "fixed_assets", "fixed_asset_card"}, StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Three Arabic forms of a completion claim: "done (successfully)
    ''' saving/registering/creating/posting/issuing", a first-person past verb followed by a
    ''' document noun unless the noun is followed by the word for draft, or a document noun followed
    ''' by "saved/posted". The letter lookbehind stops matches inside longer words.
    ''' </summary>
    Private Shared ReadOnly SavedClaim As New Regex("(?<![\p{L}])و?تمّ?\s+(?:بنجاح\s+)?(?:ال)?(?:حفظ|تسجيل|إنشاء|انشاء|ترحيل|اعتماد|إصدار|اصدار)|(?<![\p{L}])(?:حفظت|سجّلت|سجلت|رحّلت|رحلت|اعتمدت|أنشأت|انشأت)\s+(?:لك\s+)?(?:ال)?(?:إيصال|ايصال|فاتورة|فاتوره|قيد|سند|مستند)(?!\s+(?:مسودة|مسوده))|(?:الإيصال|الايصال|الفاتورة|الفاتوره|القيد|السند)\s+(?:محفوظ|حُفظ|حفظ بنجاح|مرحّل|مرحل)", RegexOptions.Compiled)
    Private Shared ReadOnly ExampleLine As New Regex("مثال|مثلًا|مثلا|على سبيل|افترض|لنفترض|فرضًا|فرضا", RegexOptions.Compiled)
    ''' <summary>
    ''' Singleline lets the list span lines, and the closing brackets are optional, so an unclosed
    ''' marker consumes the rest of the text.
    ''' </summary>
    Private Shared ReadOnly SuggestionMarker As New Regex("\[\[\s*(?:اقتراحات|الاقتراحات|suggestions)\s*[:：]\s*(.*?)(?:\]\]|$)", RegexOptions.IgnoreCase Or RegexOptions.Compiled Or RegexOptions.Singleline)
    ''' <summary>
    ''' Unkeyed "[[a|b]]" form; at least one pipe is required so ordinary bracketed text is not
    ''' taken as suggestions.
    ''' </summary>
    Private Shared ReadOnly BareSuggestionMarker As New Regex("\[\[([^\[\]]{2,400}\|[^\[\]]{1,400})\]\]", RegexOptions.Compiled)

    ''' <summary>
    ''' Copies the table so later edits by the caller cannot change what charts are compared
    ''' against; tables over 10000 rows, and any table after MaxAutoPdfs are held, are ignored.
    ''' </summary>
    Friend Sub RegisterReportData(table As DataTable)
        If table IsNot Nothing AndAlso table.Rows.Count <= 10000 AndAlso _reportData.Count < MaxAutoPdfs Then
            _reportData.Add(table.Copy())
        End If
    End Sub

    ''' <summary>
    ''' Decides whether a chart table is a faithful extract of a registered report table. The
    ''' chart's first column holds row keys and every other column holds values. A registered table
    ''' matches when all chart value columns exist in it by name and some string column of it has
    ''' exactly one row per chart key whose values equal the chart's as decimals. Example: chart row
    ''' ("North", 150) under column "Total" matches a table with one "North" row in a string column
    ''' and Total 150.00. Empty charts, or charts with fewer than two columns, never match.
    ''' </summary>
    Friend Function MatchesReportData(chart As DataTable) As Boolean
        If chart Is Nothing OrElse chart.Columns.Count < 2 OrElse chart.Rows.Count = 0 Then Return False
        For Each table In _reportData
            ' A chart value column missing from this table rules the table out at once.
            If chart.Columns.Cast(Of DataColumn)().Skip(1).Any(Function(c) Not table.Columns.Contains(c.ColumnName)) Then Continue For
            ' Each string column is tried in turn as the key column, since the chart does not say
            ' which one its labels came from.
            For Each keyColumn In table.Columns.Cast(Of DataColumn)().Where(Function(c) c.DataType Is GetType(String))
                Dim matched = True
                For Each chartRow As DataRow In chart.Rows
                    Dim hits = table.AsEnumerable().Where(Function(r) Not IsDBNull(r(keyColumn)) AndAlso String.Equals(Convert.ToString(r(keyColumn), Globalization.CultureInfo.InvariantCulture), Convert.ToString(chartRow(0), Globalization.CultureInfo.InvariantCulture), StringComparison.Ordinal)).ToList()
                    ' A key found in no row, or in several, makes the match ambiguous, so this key
                    ' column is abandoned.
                    If hits.Count <> 1 Then
                        matched = False
                        Exit For
                    End If
                    For Each column In chart.Columns.Cast(Of DataColumn)().Skip(1)
                        Dim expected = hits(0)(column.ColumnName)
                        Dim actual = chartRow(column)
                        ' Null on either side, or a non-numeric source value, counts as a
                        ' mismatch; numbers are compared as decimals, so 150 and 150.00 agree.
                        If IsDBNull(expected) OrElse IsDBNull(actual) OrElse Not IsNumeric(expected) OrElse Convert.ToDecimal(expected, Globalization.CultureInfo.InvariantCulture) <> Convert.ToDecimal(actual, Globalization.CultureInfo.InvariantCulture) Then
                            matched = False
                            Exit For
                        End If
                    Next
                    If Not matched Then Exit For
                Next
                ' The first table and key column that fit every chart row are enough.
                If matched Then Return True
            Next
        Next
        Return False
    End Function

    ''' <summary>
    ''' One-shot PDF descriptor for the next report card; AddReportCard reads and clears it.
    ''' </summary>
    Public Property NextReportPdf As JObject

    Public ReadOnly Property PdfRequests As IList(Of PdfRequest)
        Get
            Return _pdfRequests
        End Get
    End Property

    ''' <summary>
    ''' Queues a PDF only when it has a kind, the MaxAutoPdfs cap is not reached and no queued
    ''' request has the same Key; returns whether it was newly queued.
    ''' </summary>
    Public Function OfferPdf(request As PdfRequest) As Boolean
        If request Is Nothing OrElse String.IsNullOrWhiteSpace(request.Kind) Then Return False
        If _pdfRequests.Count >= MaxAutoPdfs OrElse _pdfRequests.Any(Function(p) p.Key = request.Key) Then Return False
        _pdfRequests.Add(request)
        Return True
    End Function

    ''' <summary>
    ''' Attaches a produced file's full path to an already-queued document request with the same
    ''' kind, sheet and document; with no such request, or outside a web turn or without a current
    ''' ledger, nothing happens. The path set ignores case, so the same file differing only in case
    ''' is stored once.
    ''' </summary>
    Public Shared Sub RecordLegacyDocumentPdf(path As String, family As String, sheetId As Long, documentId As Long)
        If Not SilaAssistantGateway.IsWebTurn OrElse Current Is Nothing OrElse String.IsNullOrWhiteSpace(path) Then Return
        Dim request = Current.PdfRequests.FirstOrDefault(Function(p) p.Kind = family AndAlso p.SheetId = sheetId AndAlso p.DocumentId = documentId)
        If request IsNot Nothing Then request.LegacyPaths.Add(IO.Path.GetFullPath(path))
    End Sub

    ''' <summary>
    ''' Reversed dates are swapped, and a span over 366 days is cut to the 366 days ending at
    ''' toDate; times are dropped only after clamping. Example: a 500-day span keeps its last 366
    ''' days.
    ''' </summary>
    Public Shared Sub OfferStatementPdf(accountId As Long, fromDate As DateTime, toDate As DateTime)
        Dim ledger = If(SilaAssistantGateway.IsWebTurn, Current, Nothing)
        If ledger Is Nothing OrElse accountId <= 0 Then Return
        If toDate < fromDate Then
            Dim swap = fromDate
            fromDate = toDate
            toDate = swap
        End If
        If (toDate - fromDate).TotalDays > 366 Then fromDate = toDate.AddDays(-366)
        ledger.OfferPdf(New PdfRequest With {.Kind = "statement", .AccountId = accountId, .FromDate = fromDate.Date, .ToDate = toDate.Date, .Label = "كشف الحساب"})
    End Sub

    Public Shared Sub OfferDocumentPdf(family As String, sheetId As Long, documentId As Long, Optional label As String = "")
        Dim ledger = If(SilaAssistantGateway.IsWebTurn, Current, Nothing)
        If ledger Is Nothing OrElse sheetId <= 0 OrElse documentId <= 0 Then Return
        ' A null family becomes empty and then fails the allow-list check below.
        Dim documentKind = If(family, "").ToLowerInvariant()
        ' Only these five lowercased families can be offered as document PDFs.
        If Not {"invoice", "receipt", "journal", "financialtxn", "count"}.Contains(documentKind) Then Return
        ledger.OfferPdf(New PdfRequest With {.Kind = documentKind, .SheetId = sheetId, .DocumentId = documentId, .Label = If(label, "")})
    End Sub

    Public ReadOnly Property HasUnrecordedPdf As Boolean
        Get
            Return _pdfRequests.Count > _pdfMark
        End Get
    End Property

    ''' <summary>
    ''' Advances the mark to the current count, so each offer is attributed to exactly one fact, the
    ''' next one recorded after it; callers invoke it even for failed facts, so offers made during a
    ''' failed call are consumed without a note.
    ''' </summary>
    Private Function TakeNewPdfOffers() As Boolean
        Dim hasNew = _pdfRequests.Count > _pdfMark
        _pdfMark = _pdfRequests.Count
        Return hasNew
    End Function

    Public Shared ReadOnly Property Current As SilaAgentCommitments
        Get
            Return _current.Value
        End Get

    End Property

    ''' <summary>
    ''' Returns the previous value so the caller can restore it when its turn ends.
    ''' </summary>
    Public Shared Function SetCurrent(ledger As SilaAgentCommitments) As SilaAgentCommitments
        Dim previous = _current.Value
        _current.Value = ledger
        Return previous
    End Function

    ''' <summary>
    ''' The list itself is exposed, so callers can add or remove facts directly.
    ''' </summary>
    Public ReadOnly Property Facts As IList(Of Fact)
        Get
            Return _facts
        End Get

    End Property

    Public ReadOnly Property Cards As JArray
        Get
            Return _cards
        End Get

    End Property

    Public ReadOnly Property Entities As IList(Of Entity)
        Get
            Return _entities
        End Get

    End Property

    Public ReadOnly Property Suggestions As IList(Of String)
        Get
            Return _suggestions
        End Get

    End Property

    Public Function HasState(state As String) As Boolean
        Return _facts.Any(Function(f) String.Equals(f.State, state, StringComparison.Ordinal))
    End Function

    Private _ProgressSink As Action(Of String)
    Public Property ProgressSink As Action(Of String)
        Get
            Return _ProgressSink
        End Get
        Set(value As Action(Of String))
            _ProgressSink = value
        End Set
    End Property

    Private _PartialSink As Action(Of String)
    Public Property PartialSink As Action(Of String)
        Get
            Return _PartialSink
        End Get
        Set(value As Action(Of String))
            _PartialSink = value
        End Set
    End Property

    ''' <summary>
    ''' Trims, drops empty text and exact repeats of the last message, and only remembers the text
    ''' when a sink exists, so a message dropped for lack of a sink can still be sent once one is
    ''' attached. Exceptions from the sink are swallowed so progress reporting cannot break the tool
    ''' loop.
    ''' </summary>
    Public Sub Progress(text As String)
        Dim cleaned = If(text, "").Trim()
        If cleaned = "" OrElse cleaned = _lastProgress Then Return
        If ProgressSink Is Nothing Then Return
        _lastProgress = cleaned
        Try
            ProgressSink.Invoke(cleaned)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Maps a tool name to a short Arabic status line for the user. For sila_report the report
    ''' code's prefix picks the label, tested in order; for example "sales_daily" gives the sales
    ''' label, and an unknown prefix gives the generic report label.
    ''' </summary>
    Public Shared Function ProgressLabelFor(toolName As String, argumentsJson As String) As String
        Dim args = VelratoAgentRuntime.ParseArguments(argumentsJson)
        Select Case (If(toolName, "")).ToLowerInvariant()
            Case "sila_report"
                Dim reportCode = SilaAgentText.Str(args, "report").ToLowerInvariant()
                If reportCode.StartsWith("accstmt", StringComparison.Ordinal) Then Return "يقرأ كشف الحساب…"
                If reportCode.StartsWith("s", StringComparison.Ordinal) Then Return "يقرأ تقرير المبيعات…"
                If reportCode.StartsWith("p", StringComparison.Ordinal) Then Return "يقرأ تقرير المشتريات…"
                If reportCode.StartsWith("r", StringComparison.Ordinal) Then Return "يقرأ تقرير الإيصالات…"
                If reportCode.StartsWith("j", StringComparison.Ordinal) Then Return "يقرأ القيود اليومية…"
                If reportCode.StartsWith("inv", StringComparison.Ordinal) OrElse reportCode.StartsWith("item", StringComparison.Ordinal) Then Return "يقرأ تقرير المخزون…"
                Return "يقرأ التقرير من سيلا…"
            Case "sila_metric" : Return "يحسب الأرقام من سيلا…"
            Case "trial_balance" : Return "يقرأ ميزان المراجعة…"
            Case "account_card" : Return "يقرأ بطاقة الحساب…"
            Case "find_account" : Return "يبحث عن الحساب…"
            Case "find_item" : Return "يبحث عن الصنف…"
            Case "find_store" : Return "يبحث عن المخزن…"
            Case "find_cost_center" : Return "يبحث عن مركز التكلفة…"
            Case "create_draft" : Return "يجهّز المسودة…"
            Case "resume_pending" : Return "يكمل العملية المعلّقة…"
            Case "ask_choice" : Return "يجهّز الخيارات…"
            Case "find_screen", "explain_term" : Return "يبحث في دليل سيلا…"
            Case "list_reports" : Return "يراجع قائمة التقارير…"
            Case "run_readonly_sql" : Return "يستعلم من سيلا…"
            Case "sila_command" : Return "ينفّذ الطلب في سيلا…"
            Case "business_pulse" : Return "يقرأ مبيعات الفترة وتحصيلها…"
            Case "top_ranking" : Return "يرتّب الأعلى من بيانات سيلا…"
            Case "sql_query" : Return "يستعلم من بيانات سيلا…"
            Case "draft_document" : Return "يجهّز المسودة…"
            Case "describe_schema" : Return "يراجع بنية البيانات…"
            Case "document_detail" : Return "يقرأ المستند…"
            Case "debt_aging" : Return "يحسب أعمار الديون…"
            Case Else : Return "يستعمل أداة من سيلا…"
        End Select
    End Function

    ''' <summary>
    ''' Builds a readable period. Explicit from/to wins, with a missing "to" filled by today's date,
    ''' so {"to":"X"} yields " إلى X" with an empty left side. Otherwise period "all" means no
    ''' period. Any other period is resolved with "this_month" as the default, falling back to the
    ''' raw period_text or period when resolving throws. No period fields at all gives "".
    ''' </summary>
    Private Shared Function PeriodFromArguments(argumentsJson As String) As String
        Dim args = VelratoAgentRuntime.ParseArguments(argumentsJson)
        If args Is Nothing Then Return ""
        Dim fromDate = SilaAgentText.Str(args, "from")
        Dim toDate = SilaAgentText.Str(args, "to")
        If fromDate <> "" OrElse toDate <> "" Then
            Return fromDate & " إلى " & If(toDate = "", DateTime.Today.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture), toDate)
        End If
        Dim period = SilaAgentText.Str(args, "period")
        Dim periodText = SilaAgentText.Str(args, "period_text")
        If period = "" AndAlso periodText = "" Then Return ""
        If period = "all" Then Return "بدون فترة"
        Try
            Return SilaAgentReportTools.DescribeRange(SilaAgentText.ResolvePeriod(args, "this_month"))
        Catch
            Return If(periodText <> "", periodText, period)
        End Try
    End Function

    ''' <summary>
    ''' Takes the rest of the first line labelled "الفترة:" in the tool text; used when the
    ''' arguments carried no period.
    ''' </summary>
    Private Shared Function PeriodInText(text As String) As String
        Dim match = Regex.Match(If(text, ""), "الفترة:\s*([^\r\n]+)")
        If Not match.Success Then Return ""
        Return match.Groups(1).Value.Trim()
    End Function

    ''' <summary>
    ''' Picks up to four summary lines. The first pass keeps lines starting with known summary
    ''' prefixes or "FOUND". OUTCOME headers and bracketed notes are skipped, so text already
    ''' rewritten by Record is not echoed. If nothing qualifies, the first two non-empty lines that
    ''' are not " | " table rows are used.
    ''' </summary>
    Friend Shared Function Headline(text As String) As String
        Dim lines As New List(Of String)
        For Each raw In (If(text, "").Replace(vbCr, "").Split(ControlChars.Lf))
            Dim line = raw.Trim()
            If line = "" OrElse line.StartsWith("OUTCOME:", StringComparison.Ordinal) OrElse line.StartsWith("[", StringComparison.Ordinal) Then Continue For
            If line.StartsWith("ملخص الكشف", StringComparison.Ordinal) OrElse line.StartsWith("مجاميع", StringComparison.Ordinal) OrElse line.StartsWith("التقرير:", StringComparison.Ordinal) OrElse line.StartsWith("FOUND", StringComparison.Ordinal) OrElse line.StartsWith("رصيد", StringComparison.Ordinal) Then lines.Add(line)
        Next
        If lines.Count = 0 Then
            For Each raw In (If(text, "").Replace(vbCr, "").Split(ControlChars.Lf))
                Dim line = raw.Trim()
                If line = "" OrElse line.StartsWith("OUTCOME:", StringComparison.Ordinal) OrElse line.StartsWith("[", StringComparison.Ordinal) OrElse line.Contains(" | ") Then Continue For
                lines.Add(line)
                If lines.Count >= 2 Then Exit For
            Next
        End If
        Return String.Join(vbLf, lines.Take(4).ToArray())
    End Function

    ''' <summary>
    ''' Captures values after Arabic "number of the receipt/invoice/entry/document" or "automatic
    ''' number" labels, with an optional colon; up to 20 ASCII letters, digits, dashes or slashes.
    ''' Duplicates keep their first position.
    ''' </summary>
    Friend Shared Function DocumentNumbersIn(text As String) As List(Of String)
        Dim result As New List(Of String)
        For Each match As Match In Regex.Matches(If(text, ""), "(?:رقم\s+(?:الإيصال|الايصال|الفاتورة|القيد|المستند)|الرقم الآلي)\s*[:：]?\s*([0-9A-Za-z\-/]{1,20})")
            If Not result.Contains(match.Groups(1).Value) Then result.Add(match.Groups(1).Value)
        Next
        Return result
    End Function

    ''' <summary>
    ''' A multi-document payload titles the card by document count; otherwise the kind, with
    ''' receipt_type or invoice_type where relevant, picks an Arabic draft title.
    ''' </summary>
    Private Shared Function DraftTitle(argumentsJson As String) As String
        Dim args = VelratoAgentRuntime.ParseArguments(argumentsJson)
        Dim documents = TryCast(args("documents"), JArray)
        If documents IsNot Nothing Then Return If(documents.Count = 1, "مراجعة مستند قبل الحفظ", "مراجعة " & documents.Count.ToString(Globalization.CultureInfo.InvariantCulture) & " مستندات قبل الحفظ")
        Select Case SilaAgentText.Str(args, "kind").ToLowerInvariant()
            Case "receipt" : Return If(SilaAgentText.Str(args, "receipt_type").ToLowerInvariant() = "payment", "مسودة إيصال صرف", "مسودة إيصال")
            Case "payment" : Return "مسودة إيصال دفع"
            Case "sales_invoice" : Return "مسودة فاتورة مبيعات"
            Case "purchase_invoice" : Return "مسودة فاتورة مشتريات"
            Case "invoice" : Return If(SilaAgentText.Str(args, "invoice_type").ToLowerInvariant() = "purchase", "مسودة فاتورة مشتريات", "مسودة فاتورة مبيعات")
            Case "journal" : Return "مسودة قيد"
            Case "inventory_count" : Return "مسودة جرد"
            Case Else : Return "مسودة"
        End Select
    End Function

    ''' <summary>
    ''' Turns one tool call into a Fact and rewrites result.TextForModel in place. The rewritten
    ''' text starts with "OUTCOME: &lt;state&gt;", adds a period line when the text lacks one and
    ''' ends with the PDF note when an offer was queued during this call. The call also adds a
    ''' lookup entity and, for pending drafts, a draft card.
    ''' </summary>
    Public Function Record(toolName As String, argumentsJson As String, result As SilaAgentToolResult) As Fact
        Dim entry As New Fact With {.Tool = If(toolName, "")}
        ' A missing result is recorded as failed with no evidence, and no text is rewritten.
        If result Is Nothing Then
            entry.State = StateFailed
            _facts.Add(entry)
            Return entry
        End If
        Dim text = If(result.TextForModel, "")
        entry.State = StateOfTool(entry.Tool, result)
        ' Only non-failed successes contribute evidence, so numbers from failed calls cannot
        ' ground an answer in Validate.
        If result.Succeeded AndAlso entry.State <> StateFailed Then entry.NumericEvidence = text
        entry.Period = PeriodFromArguments(argumentsJson)
        If entry.Period = "" Then entry.Period = PeriodInText(text)
        entry.Headline = Headline(text)
        ' The user-facing message is also scanned, since document numbers often appear only there.
        Dim userText = If(result.UserFacing Is Nothing, "", VelratoAgentRuntime.PlainTextKeepingLines(If(result.UserFacing.MessageText, "")))
        entry.DocumentNumbers.AddRange(DocumentNumbersIn(userText & vbLf & text))
        Dim pdfAttached = TakeNewPdfOffers() AndAlso entry.State <> StateFailed
        ' Entities are taken only from lookup tools that EntityKindOfTool knows, and only from
        ' non-failed results.
        Dim found = If(entry.State = StateFailed, Nothing, EntityFromFound(EntityKindOfTool(entry.Tool), text))
        If found IsNot Nothing Then _entities.Add(found)
        ' Example compact line: "find_account → answer | entity=account#42 Cash box code=1101 |
        ' FOUND id=42 ...". The entity token sits between pipes so ParseEntityTokens can recover
        ' it later, and the headline, or the whole text when there is no headline, is collapsed to
        ' one line.
        entry.Compact = SilaAgentText.Truncate(entry.Tool & " → " & entry.State & If(entry.Period = "", "", " | الفترة: " & entry.Period) & If(pdfAttached, " | يُرفق PDF سيلا", "") & If(found Is Nothing, "", " | " & EntityToken(found)) & " | " & Regex.Replace(If(entry.Headline = "", text, entry.Headline), "\s+", " ").Trim(), CompactChars)
        _facts.Add(entry)
        ' A pending draft with a user-facing message becomes a draft card, replacing any earlier
        ' draft card.
        If entry.State = StateDraftPending AndAlso result.UserFacing IsNot Nothing Then
            AddLinesCard("draft", DraftTitle(argumentsJson), userText, "pending")
        End If
        Dim outcome As New StringBuilder()
        outcome.Append("OUTCOME: ").Append(entry.State)
        ' The period line is added only when the tool text lacks one, so the model never sees it
        ' twice.
        If entry.Period <> "" AndAlso Not text.Contains("الفترة:") Then
            outcome.Append(vbLf).Append("الفترة: ").Append(entry.Period)
        End If
        result.TextForModel = outcome.ToString() & vbLf & text & If(pdfAttached AndAlso Not text.Contains(PdfNoteForModel), vbLf & PdfNoteForModel, "")
        Return entry
    End Function

    ''' <summary>
    ''' Records a button press from its callback data, label and the legacy result. States are
    ''' checked in this order: failed unless the result succeeded or asks for a pick, then saved,
    ''' then draft_pending or choice by confirm button, then document; anything else keeps the Fact
    ''' default of answer. A result that only asks for a pick gets a state but no numeric evidence.
    ''' </summary>
    Public Function RecordAction(data As String, label As String, legacy As SilaProcessResult) As Fact
        Dim entry As New Fact With {.Tool = "button"}
        Dim text = If(legacy Is Nothing, "", VelratoAgentRuntime.PlainTextKeepingLines(If(legacy.MessageText, "")))
        If legacy IsNot Nothing AndAlso legacy.Succeeded Then entry.NumericEvidence = text
        If legacy Is Nothing OrElse (Not legacy.Succeeded AndAlso Not legacy.NeedsUserPick) Then
            entry.State = StateFailed
        ElseIf IsSavedResult(legacy) Then
            entry.State = StateSaved
        ElseIf legacy.ReplyMarkup IsNot Nothing OrElse legacy.NeedsUserPick Then
            entry.State = If(HasConfirmButton(legacy.ReplyMarkup), StateDraftPending, StateChoice)
        ElseIf Not String.IsNullOrWhiteSpace(legacy.DocumentPath) OrElse (legacy.Documents IsNot Nothing AndAlso legacy.Documents.Count > 0) Then
            entry.State = StateDocument
        End If
        entry.Headline = Headline(text)
        entry.DocumentNumbers.AddRange(DocumentNumbersIn(text))
        Dim pdfAttached = TakeNewPdfOffers() AndAlso entry.State <> StateFailed
        Dim chosen = If(entry.State = StateFailed, Nothing, EntityFromChoiceLabel(If(label, data)))
        ' Matches callback data "pick|<any>|<field containing account>|<id>"; for example
        ' "pick|x|debit_account|57" names account 57.
        Dim pick = Regex.Match(If(data, ""), "^pick\|[^|]*\|([a-z_]*account[a-z_]*)\|(\d+)$")
        Dim accountId As Integer
        If entry.State <> StateFailed AndAlso pick.Success AndAlso Integer.TryParse(pick.Groups(2).Value, Globalization.NumberStyles.Integer, Globalization.CultureInfo.InvariantCulture, accountId) AndAlso accountId > 0 Then
            Dim accountName = If(chosen Is Nothing, SilaTreeResolver.OneLine(label), chosen.Name)
            If accountName <> "" Then
                ' The picked account replaces the label entity; its Code carries the number parsed
                ' from the label when a label entity existed.
                chosen = New Entity With {.Kind = "account", .Id = accountId, .Name = SilaAgentText.Truncate(accountName, 120), .Code = If(chosen Is Nothing, "", chosen.Id.ToString(Globalization.CultureInfo.InvariantCulture))}
            End If
        End If
        If chosen IsNot Nothing Then _entities.Add(chosen)
        ' Unlike Record, the whole message text, not the headline, follows the button summary.
        entry.Compact = SilaAgentText.Truncate("زر «" & If(label, data) & "» → " & entry.State & If(pdfAttached, " | يُرفق PDF سيلا", "") & If(chosen Is Nothing, "", " | " & EntityToken(chosen)) & " | " & Regex.Replace(text, "\s+", " ").Trim(), CompactChars)
        _facts.Add(entry)
        If entry.State = StateSaved Then
            AddLinesCard(StateSaved, "تم الحفظ", text, StateSaved)
        ElseIf entry.State = StateDraftPending Then
            ' The generic draft title lets AddLinesCard use the message's first plain line as the
            ' card title.
            AddLinesCard("draft", "مسودة", text, "pending")
        End If
        Return entry
    End Function

    Public Shared Function EntityKindOfTool(toolName As String) As String
        Select Case If(toolName, "").ToLowerInvariant()
            Case "find_account", "account_card", "party_card" : Return "account"
            Case "find_item" : Return "item"
            Case "find_store" : Return "store"
            Case "find_cost_center" : Return "cost_center"
            Case Else : Return ""
        End Select
    End Function

    ''' <summary>
    ''' Reads only the first FOUND line; a missing, unparsable or non-positive id, or an empty name,
    ''' gives Nothing. The name has its whitespace collapsed and is cut to 120 characters.
    ''' </summary>
    Public Shared Function EntityFromFound(kind As String, textForModel As String) As Entity
        If String.IsNullOrEmpty(kind) Then Return Nothing
        Dim found = FoundLine.Match(If(textForModel, ""))
        If Not found.Success Then Return Nothing
        Dim entityId As Integer
        If Not Integer.TryParse(found.Groups(1).Value, Globalization.NumberStyles.Integer, Globalization.CultureInfo.InvariantCulture, entityId) OrElse entityId <= 0 Then Return Nothing
        Dim entityName = Regex.Replace(found.Groups(2).Value, "\s+", " ").Trim()
        If entityName = "" Then Return Nothing
        Return New Entity With {.Kind = kind, .Id = entityId, .Name = SilaAgentText.Truncate(entityName, 120), .Code = found.Groups(3).Value.Trim()}
    End Function

    ''' <summary>
    ''' Tries the "Name (id)" form first, then "Prefix - id Description". Digits are made Western
    ''' before parsing. Names over 120 characters are rejected rather than truncated. In the picker
    ''' form the text after the number becomes the name.
    ''' </summary>
    Public Shared Function EntityFromChoiceLabel(label As String) As Entity
        Dim choice = ChoiceLabel.Match(SilaTreeResolver.OneLine(label))
        If Not choice.Success Then
            Dim picker = PickerLabel.Match(SilaTreeResolver.OneLine(label))
            If picker.Success Then
                Dim pickerId As Integer
                Dim pickerName = picker.Groups(3).Value.Trim()
                If Integer.TryParse(VelratoCanonicalTerms.NormalizeDigitsToWestern(picker.Groups(2).Value), Globalization.NumberStyles.Integer, Globalization.CultureInfo.InvariantCulture, pickerId) AndAlso pickerId > 0 AndAlso pickerName <> "" AndAlso pickerName.Length <= 120 Then
                    Return New Entity With {.Kind = "choice", .Id = pickerId, .Name = pickerName}
                End If
            End If
            Return Nothing
        End If
        Dim choiceId As Integer
        If Not Integer.TryParse(VelratoCanonicalTerms.NormalizeDigitsToWestern(choice.Groups(2).Value), Globalization.NumberStyles.Integer, Globalization.CultureInfo.InvariantCulture, choiceId) OrElse choiceId <= 0 Then Return Nothing
        Dim choiceName = Regex.Replace(choice.Groups(1).Value, "\s+", " ").Trim().Trim("«"c, "»"c, """"c).Trim()
        If choiceName = "" OrElse choiceName.Length > 120 Then Return Nothing
        Return New Entity With {.Kind = "choice", .Id = choiceId, .Name = choiceName}
    End Function

    ''' <summary>
    ''' Example: Kind "item", Id 9, Name "Steel|rod" gives "entity=item#9 Steel rod". Pipes and line
    ''' breaks in the name become spaces so EntityTokenPattern can read the token back.
    ''' </summary>
    Public Shared Function EntityToken(entity As Entity) As String
        If entity Is Nothing Then Return ""
        Return "entity=" & entity.Kind & "#" & entity.Id.ToString(Globalization.CultureInfo.InvariantCulture) & " " & entity.Name.Replace("|", " ").Replace(vbCr, " ").Replace(vbLf, " ") & If(String.IsNullOrWhiteSpace(entity.Code), "", " code=" & entity.Code)
    End Function

    ''' <summary>
    ''' Inverse of EntityToken; kinds must be lowercase letters or underscores, and tokens with a
    ''' non-positive id or an empty name are skipped.
    ''' </summary>
    Public Shared Function ParseEntityTokens(compact As String) As List(Of Entity)
        Dim result As New List(Of Entity)
        For Each token As Match In EntityTokenPattern.Matches(If(compact, ""))
            Dim entityId As Integer
            If Integer.TryParse(token.Groups(2).Value, Globalization.NumberStyles.Integer, Globalization.CultureInfo.InvariantCulture, entityId) AndAlso entityId > 0 Then
                Dim entityName = token.Groups(3).Value.Trim()
                If entityName <> "" Then
                    result.Add(New Entity With {.Kind = token.Groups(1).Value, .Id = entityId, .Name = entityName, .Code = token.Groups(4).Value.Trim()})
                End If
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Keeps the newest entity per kind and id, and per normalized name, up to 12, then restores
    ''' chronological order. Example: [A#1 Cash, B#2 Bank, A#1 Cash] is walked from the end, keeping
    ''' the last A#1 and B#2, and returns [B#2, A#1].
    ''' </summary>
    Public Shared Function MergeEntities(entities As IEnumerable(Of Entity)) As List(Of Entity)
        Dim merged As New List(Of Entity)
        If entities Is Nothing Then Return merged
        For Each candidate In entities.Reverse()
            If candidate IsNot Nothing AndAlso candidate.Id > 0 AndAlso Not String.IsNullOrWhiteSpace(candidate.Name) AndAlso Not merged.Any(Function(e) (e.Kind = candidate.Kind AndAlso e.Id = candidate.Id) OrElse String.Equals(VelratoAgentEntityScoring.Normalize(e.Name), VelratoAgentEntityScoring.Normalize(candidate.Name), StringComparison.Ordinal)) Then
                merged.Add(candidate)
                If merged.Count >= 12 Then Exit For
            End If
        Next
        merged.Reverse()
        Return merged
    End Function

    ''' <summary>
    ''' Classification order: failure, saved, then interactive results (stop flag, markup or pick
    ''' request), then attached documents, then a "FAILED:" text prefix, else answer. An interactive
    ''' result is draft_pending exactly when a confirm or save button exists and choice otherwise.
    ''' </summary>
    Friend Shared Function StateOfTool(toolName As String, result As SilaAgentToolResult) As String
        If result Is Nothing OrElse Not result.Succeeded Then Return StateFailed
        Dim userFacing = result.UserFacing
        If userFacing IsNot Nothing Then
            If IsSavedResult(userFacing) Then Return StateSaved
            If result.StopLoop OrElse userFacing.ReplyMarkup IsNot Nothing OrElse userFacing.NeedsUserPick Then
                If String.Equals(toolName, "create_draft", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(toolName, "resume_pending", StringComparison.OrdinalIgnoreCase) OrElse HasConfirmButton(userFacing.ReplyMarkup) Then
                    Return If(HasConfirmButton(userFacing.ReplyMarkup), StateDraftPending, StateChoice)
                End If
                Return StateChoice
            End If
            If Not String.IsNullOrWhiteSpace(userFacing.DocumentPath) OrElse (userFacing.Documents IsNot Nothing AndAlso userFacing.Documents.Count > 0) Then Return StateDocument
        End If
        ' A tool can report Succeeded and still start its text with "FAILED:"; that text wins.
        If If(result.TextForModel, "").TrimStart().StartsWith("FAILED:", StringComparison.Ordinal) Then Return StateFailed
        Return StateAnswer
    End Function

    ''' <summary>
    ''' A successful result without a pending pick counts as saved when its classification contains
    ''' "_saved" in any case, or its message says "done (successfully) saving/registering" in
    ''' Arabic.
    ''' </summary>
    Friend Shared Function IsSavedResult(result As SilaProcessResult) As Boolean
        If result Is Nothing OrElse Not result.Succeeded OrElse result.NeedsUserPick Then Return False
        If If(result.ResultClassification, "").IndexOf("_saved", StringComparison.OrdinalIgnoreCase) >= 0 Then Return True
        Return Regex.IsMatch(If(result.MessageText, ""), "(?<![\p{L}])تمّ?\s+(?:بنجاح\s+)?(?:ال)?(?:حفظ|تسجيل)")
    End Function

    ''' <summary>
    ''' Only inline keyboards count; any button caption containing the Arabic words for confirm or
    ''' save marks a draft awaiting confirmation.
    ''' </summary>
    Friend Shared Function HasConfirmButton(markup As Object) As Boolean
        Dim keyboard = TryCast(markup, InlineKeyboardMarkup)
        If keyboard Is Nothing OrElse keyboard.InlineKeyboard Is Nothing Then Return False
        For Each buttonRow In keyboard.InlineKeyboard
            If buttonRow Is Nothing Then Continue For
            For Each button In buttonRow
                If button Is Nothing Then Continue For
                Dim caption = If(button.Text, "")
                If caption.Contains("تأكيد") OrElse caption.Contains("حفظ") Then Return True
            Next
        Next
        Return False
    End Function

    ''' <summary>
    ''' Collects reasons the answer is unsupported: a saved claim without a saved fact, a draft
    ''' claim without a pending draft, numbers absent from successful evidence, and numeric lines
    ''' not copied from financial report output. No reasons means Ok.
    ''' </summary>
    Public Function Validate(finalText As String, grounding As String) As Validation
        Dim check As New Validation()
        Dim answer = If(finalText, "")
        Dim rememberedPreference = _facts.Any(Function(f) String.Equals(f.Tool, "remember_preference", StringComparison.OrdinalIgnoreCase) AndAlso f.State <> StateFailed)
        If ClaimsSaved(answer) AndAlso Not HasState(StateSaved) Then
            ' After a successful remember_preference call, "saved" wording is allowed unless the
            ' answer also names a document.
            If Not rememberedPreference OrElse MentionsDocument(answer) Then check.Reasons.Add("claims_saved")
        End If
        If ClaimsDraft(answer) AndAlso Not HasState(StateDraftPending) Then check.Reasons.Add("claims_draft")
        Dim evidence = String.Join(vbLf, _facts.Where(Function(f) f.State <> StateFailed).Select(Function(f) f.NumericEvidence))
        check.Ungrounded.AddRange(UngroundedAmounts(answer, evidence))
        If check.Ungrounded.Count > 0 Then check.Reasons.Add("ungrounded_numbers")
        Dim reports = _facts.Where(Function(f) f.State <> StateFailed AndAlso FinancialReportTools.Contains(f.Tool)).ToList()
        ' The binding check runs only when a financial report fact exists and the answer contains
        ' at least one number.
        If reports.Count > 0 AndAlso FinancialNumbers(answer).Count > 0 AndAlso Not ReportNarrationBound(answer, reports) Then
            check.Reasons.Add("unbound_financial_labels")
        End If
        Return check
    End Function

    ''' <summary>
    ''' Builds a bracketed system note for the model listing each failed check. Up to five
    ''' ungrounded values are formatted with "#,##0.###", so 1234.5 shows as "1,234.5". It ends by
    ''' telling the model not to apologize or mention the note.
    ''' </summary>
    Public Shared Function ReminderText(check As Validation) As String
        Dim reminder As New StringBuilder("[تنبيه من النظام وليس من المستخدم] جوابك لا يطابق نتائج أدوات سيلا في هذه الدورة: ")
        If check.Reasons.Contains("claims_saved") Then
            reminder.Append("تقول إن مستندًا حُفظ، ولم تُرجع أي أداة OUTCOME: saved. ")
        End If
        If check.Reasons.Contains("claims_draft") Then
            reminder.Append("تقول إن مسودة جاهزة، ولم تُرجع أي أداة OUTCOME: draft_pending ولا أزرار. استدعِ create_draft بالطلب كاملًا أو اكتب ما ينقص. ")
        End If
        If check.Reasons.Contains("ungrounded_numbers") Then
            reminder.Append("فيه أرقام لم تأتِ من نتيجة أداة ناجحة في هذه الدورة: ")
            reminder.Append(String.Join("، ", check.Ungrounded.Take(5).Select(Function(v) v.ToString("#,##0.###", Globalization.CultureInfo.InvariantCulture)).ToArray()))
            reminder.Append(". استدعِ الأداة المناسبة الآن، أو أعد الجواب بلا هذه الأرقام. ")
        End If
        If check.Reasons.Contains("unbound_financial_labels") Then
            reminder.Append("انقل سطور الأرقام من نتيجة التقرير الحالية كما هي، بعناوينها وفترتها. لا تعِد تسمية المبيعات أرباحًا، ولا تنقل قيمة إلى حقل آخر، ولا تعِد ترتيب عناوين الجدول وحدها. ")
        End If
        reminder.Append("لا تعتذر ولا تذكر هذا التنبيه.")
        Return reminder.ToString()
    End Function

    ''' <summary>
    ''' Builds a replacement reply when the answer cannot be used. It denies unsupported save or
    ''' draft claims, and for number problems, or when nothing else was written, lists up to four
    ''' non-failed headlines with their line breaks turned into dashes. Without headlines it asks
    ''' for the account or item and the period.
    ''' </summary>
    Public Function FailClosedReply(check As Validation) As String
        Dim reply As New StringBuilder()
        If check.Reasons.Contains("claims_saved") Then
            reply.AppendLine("لم يُحفظ أي مستند في هذه الرسالة.")
        End If
        If check.Reasons.Contains("claims_draft") Then
            reply.AppendLine("لم تُجهَّز مسودة بعد. اكتب الطلب كاملًا (النوع، الحساب، المبلغ أو الأصناف) لأجهّزها لك بأزرار تأكيد.")
        End If
        Dim headlines = _facts.Where(Function(f) f.Headline <> "" AndAlso f.State <> StateFailed).Take(4).ToList()
        If check.Reasons.Contains("ungrounded_numbers") OrElse check.Reasons.Contains("unbound_financial_labels") OrElse reply.Length = 0 Then
            If headlines.Count > 0 Then
                reply.AppendLine("هذه النتائج كما أعادتها سيلا:")
                For Each item In headlines
                    reply.AppendLine("- " & item.Headline.Replace(vbLf, " — "))
                Next
            Else
                reply.AppendLine("لم أجد في سيلا ما يثبت الأرقام المطلوبة. اذكر الحساب أو الصنف والفترة لأقرأها من سيلا مباشرة.")
            End If
        End If
        Return reply.ToString().Trim()
    End Function

    ''' <summary>
    ''' Passes when the whole answer normalizes to a report's full evidence. Otherwise every answer
    ''' line holding a number must equal, after normalization, a report line that has a letter and
    ''' is not a table row. Any answer line with a pipe or tab fails at once, and lines without
    ''' numbers are ignored.
    ''' </summary>
    Private Shared Function ReportNarrationBound(text As String, reports As IEnumerable(Of Fact)) As Boolean
        Dim claim = NormalizeReportClaim(text)
        If reports.Any(Function(f) NormalizeReportClaim(f.NumericEvidence) = claim) Then Return True
        Dim reportLines = reports.SelectMany(Function(f) f.NumericEvidence.Replace(vbCr, "").Split(ControlChars.Lf)) _
            .Where(Function(line) Not line.Contains("|") AndAlso Not line.Contains(vbTab) AndAlso Regex.IsMatch(line, "\p{L}")) _
            .Select(Function(line) NormalizeReportClaim(line)).ToList()
        For Each answerLine In text.Replace(vbCr, "").Split(ControlChars.Lf)
            If FinancialNumbers(answerLine).Count = 0 Then Continue For
            If answerLine.Contains("|") OrElse answerLine.Contains(vbTab) OrElse Not reportLines.Contains(NormalizeReportClaim(answerLine)) Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' Example: "- **Total: 1,234.50**." normalizes to "Total: 1234.50". Thousands commas, markdown
    ''' marks, leading bullets, extra spaces and trailing full stops are removed, and Arabic
    ''' separators and minus signs become ASCII.
    ''' </summary>
    Private Shared Function NormalizeReportClaim(value As String) As String
        Return Regex.Replace(Regex.Replace(Regex.Replace(Regex.Replace(VelratoCanonicalTerms.NormalizeDigitsToWestern(If(value, "")).Replace("٬", ",").Replace("٫", ".").Replace("−", "-").Replace("٪", "%"), "(?<=\d),(?=\d{3}(?:\D|$))", ""), "[*`_]", ""), "(?m)^\s*[-•]\s+", ""), "\s+", " ").Trim().TrimEnd("."c, "۔"c)
    End Function

    Friend Shared Function ClaimsDraft(text As String) As Boolean
        Dim value = If(text, "")
        If Not value.Contains("مسودة") AndAlso Not value.Contains("مسوده") Then Return False
        Return Regex.IsMatch(value, "(جهّزت|جهزت|أعددت|اعددت|أنشأت|انشأت)\s+(لك\s+)?(مسودة|مسوده)") OrElse Regex.IsMatch(value, "اضغط\s+[«""]?\s*(تأكيد|حفظ|حفظ فقط)")
    End Function

    Friend Shared Function ClaimsSaved(text As String) As Boolean
        Return SavedClaim.IsMatch(If(text, ""))
    End Function

    Friend Shared Function MentionsDocument(text As String) As Boolean
        Return Regex.IsMatch(If(text, ""), "إيصال|ايصال|فاتور|قيد|سند|مستند")
    End Function

    ''' <summary>
    ''' Numbers are compared by canonical key, so "1,234" in the answer is grounded by "1234" in
    ''' evidence, while "15%" is not grounded by a plain 15. Each unmatched occurrence is returned,
    ''' repeats included.
    ''' </summary>
    Friend Shared Function UngroundedAmounts(answer As String, grounding As String) As List(Of Decimal)
        Dim result As New List(Of Decimal)
        Dim known As New HashSet(Of String)(FinancialNumbers(grounding).Select(Function(pair) pair.Key), StringComparer.Ordinal)
        For Each amount In FinancialNumbers(answer)
            If Not known.Contains(amount.Key) Then result.Add(amount.Value)
        Next
        Return result
    End Function

    ''' <summary>
    ''' ISO dates are blanked first so their parts are not read as amounts, and the lookbehind skips
    ''' digits glued to letters, such as "A12". Every remaining number counts, small integers
    ''' included. Example: "+1,200.5 %" gives key "percent:1200.5" and value 1200.5.
    ''' </summary>
    Private Shared Function FinancialNumbers(text As String) As List(Of KeyValuePair(Of String, Decimal))
        Dim result As New List(Of KeyValuePair(Of String, Decimal))
        Dim normalized = VelratoCanonicalTerms.NormalizeDigitsToWestern(If(text, "")).Replace("٬", ",").Replace("٫", ".").Replace("−", "-")
        normalized = Regex.Replace(normalized, "\b\d{4}-\d{2}-\d{2}\b", " ")
        For Each number As Match In Regex.Matches(normalized, "(?<![\p{L}\d])[-+]?(?:\d{1,3}(?:,\d{3})+|\d+)(?:\.\d+)?\s*[٪%]?")
            Dim raw = number.Value.Trim()
            Dim percent = raw.EndsWith("%", StringComparison.Ordinal) OrElse raw.EndsWith("٪", StringComparison.Ordinal)
            Dim amount As Decimal
            If Decimal.TryParse(raw.TrimEnd("%"c, "٪"c).Replace(",", "").Trim(), Globalization.NumberStyles.AllowLeadingSign Or Globalization.NumberStyles.AllowDecimalPoint, Globalization.CultureInfo.InvariantCulture, amount) Then
                result.Add(New KeyValuePair(Of String, Decimal)(If(percent, "percent:", "number:") & amount.ToString("G29", Globalization.CultureInfo.InvariantCulture), amount))
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Drops every line containing an example or hypothetical marker; lines are split on line feeds
    ''' only.
    ''' </summary>
    Friend Shared Function WithoutExampleLines(text As String) As String
        Return String.Join(vbLf, If(text, "").Split(ControlChars.Lf).Where(Function(line) Not ExampleLine.IsMatch(line)))
    End Function

    ''' <summary>
    ''' One statement card per account title. The status field follows the closing balance's sign:
    ''' positive is debit, negative is credit, zero is balanced. Money values are rounded to three
    ''' decimals by Field.
    ''' </summary>
    Public Sub AddStatementCard(account As String, fromDate As String, toDate As String,
            opening As Decimal, debit As Decimal, credit As Decimal, closing As Decimal,
            rows As Integer)
        account = SilaTreeResolver.OneLine(account)
        If _cards.Count >= MaxCards OrElse _cards.Any(Function(c) c.Value(Of String)("type") = "statement" AndAlso c.Value(Of String)("title") = account) Then Return
        Dim fields As New JArray From {
            Field("رصيد أول المدة", opening, "money"),
            Field("مجموع المدين", debit, "money"),
            Field("مجموع الدائن", credit, "money"),
            Field("الرصيد الختامي", closing, "money"),
            New JObject From {{"label", "الحالة"}, {"value", If(closing > 0D, "مدين (عليه)", If(closing < 0D, "دائن (له)", "متوازن"))}, {"kind", "text"}},
            New JObject From {{"label", "عدد الحركات"}, {"value", rows}, {"kind", "number"}}
        }
        _cards.Add(New JObject From {
            {"type", "statement"},
            {"title", If(account, "")},
            {"subtitle", If(fromDate = "" AndAlso toDate = "", "", fromDate & " — " & toDate)},
            {"state", "info"},
            {"fields", fields}
        })
    End Sub

    ''' <summary>
    ''' Only the first marker found, keyed or else bare, supplies items, but every marker of both
    ''' kinds is removed from the returned text. Items are split on pipes, Arabic semicolons and
    ''' line feeds, then trimmed of bullets and quotes. Items under 2 or over 80 characters, holding
    ''' amounts or naming Telegram are skipped, and the sink takes at most three distinct items.
    ''' </summary>
    Public Shared Function StripSuggestions(text As String, sink As IList(Of String)) As String
        Dim source = If(text, "")
        Dim match = SuggestionMarker.Match(source)
        If Not match.Success Then match = BareSuggestionMarker.Match(source)
        If Not match.Success Then Return source
        Dim items = match.Groups(1).Value.Split(New Char() {"|"c, "؛"c, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
        For Each raw In items
            Dim item = Regex.Replace(raw, "\s+", " ").Trim().Trim("-"c, "•"c, "*"c, ChrW(171), ChrW(187), """"c).Trim()
            If item.Length < 2 OrElse item.Length > 80 Then Continue For
            If VelratoAgentRuntime.ExtractAmounts(item).Count > 0 Then Continue For
            If Regex.IsMatch(item, "Telegram|تيليجرام|تليجرام", RegexOptions.IgnoreCase) Then Continue For
            If sink IsNot Nothing AndAlso sink.Count < 3 AndAlso Not sink.Contains(item) Then sink.Add(item)
        Next
        Return BareSuggestionMarker.Replace(SuggestionMarker.Replace(source, ""), "").TrimEnd()
    End Function

    Public Function TakeSuggestions(text As String) As String
        Return StripSuggestions(text, _suggestions)
    End Function

    ''' <summary>
    ''' The pending PDF is cleared before the cap checks, so it never attaches to a later card even
    ''' when this one is dropped. One report card is allowed per turn, and none once a statement
    ''' card exists. It holds a row count and up to three totals.
    ''' </summary>
    Public Sub AddReportCard(title As String, period As String, rows As Integer,
            totals As IList(Of KeyValuePair(Of String, Decimal)))
        Dim cardPdf = NextReportPdf
        NextReportPdf = Nothing
        If _cards.Count >= MaxCards OrElse _cards.Any(Function(c) c.Value(Of String)("type") = "report" OrElse c.Value(Of String)("type") = "statement") Then Return
        Dim fields As New JArray From {New JObject From {{"label", "عدد الصفوف"}, {"value", rows}, {"kind", "number"}}}
        If totals IsNot Nothing Then
            For Each total In totals.Take(3)
                fields.Add(Field(total.Key, total.Value, "money"))
            Next
        End If
        Dim card As New JObject From {
            {"type", "report"},
            {"title", If(title, "")},
            {"subtitle", If(period Is Nothing, "", period)},
            {"state", "info"},
            {"fields", fields}
        }
        If cardPdf IsNot Nothing Then card("pdf") = cardPdf
        _cards.Add(card)
    End Sub
    ''' <summary>
    ''' One chart per turn, requiring two or more labels and at least one series. Labels and values
    ''' are cut to the same first 24 points and series to three; a series shorter than the labels
    ''' stays shorter. Unknown kinds become "column", and any value kind but "number" becomes
    ''' "money".
    ''' </summary>
    Public Sub AddChartCard(title As String, subtitle As String, kind As String, valueKind As String,
            labels As IList(Of String), series As IList(Of KeyValuePair(Of String, IList(Of Decimal))))
        If _cards.Count >= MaxCards OrElse _cards.Any(Function(c) c.Value(Of String)("type") = "chart") Then Return
        If labels Is Nothing OrElse labels.Count < 2 OrElse series Is Nothing OrElse series.Count = 0 Then Return
        Dim count As Integer = Math.Min(24, labels.Count)
        Dim cardSeries As New JArray()
        For Each serie In series.Take(3)
            cardSeries.Add(New JObject From {
                {"name", If(serie.Key, "")},
                {"values", New JArray(serie.Value.Take(count).Select(Function(v As Decimal) CObj(Math.Round(v, 3))).ToArray())}
            })
        Next
        _cards.Add(New JObject From {
            {"type", "chart"},
            {"title", If(title, "")},
            {"subtitle", If(subtitle, "")},
            {"kind", If(kind = "bar" OrElse kind = "line" OrElse kind = "pie", kind, "column")},
            {"value_kind", If(valueKind = "number", "number", "money")},
            {"labels", New JArray(labels.Take(count).Select(Function(l As String) CObj(If(l, ""))).ToArray())},
            {"series", cardSeries}
        })
    End Sub
    ''' <summary>
    ''' Turns "label: value" lines into up to eight text fields, with labels of 2 to 40 characters.
    ''' The first short line that is not a pair becomes the title candidate. Without fields no card
    ''' is added.
    ''' </summary>
    Private Sub AddLinesCard(type As String, title As String, text As String, state As String)
        ' The cap is checked before old drafts are removed, so at the cap a new draft is dropped
        ' rather than replacing the old one.
        If _cards.Count >= MaxCards Then Return
        Dim fields As New JArray()
        Dim firstLine = ""
        For Each raw In (If(text, "").Split(ControlChars.Lf))
            Dim line = raw.Trim().TrimStart("•"c, "-"c, "*"c).Trim()
            If line = "" Then Continue For
            Dim pair = Regex.Match(line, "^([^:：]{2,40})[:：]\s*(.+)$")
            If Not pair.Success Then
                If firstLine = "" AndAlso line.Length <= 80 Then firstLine = line.TrimEnd(":"c, "："c).Trim()
                Continue For
            End If
            If fields.Count >= 8 Then Continue For
            fields.Add(New JObject From {{"label", pair.Groups(1).Value.Trim()}, {"value", SilaAgentText.Truncate(pair.Groups(2).Value.Trim(), 120)}, {"kind", "text"}})
        Next
        If fields.Count = 0 Then Return
        ' Only the newest draft is kept; earlier draft cards are removed, scanning backwards so
        ' indexes stay valid.
        If type = "draft" Then
            For i As Integer = _cards.Count - 1 To 0 Step -1
                If _cards(i).Value(Of String)("type") = "draft" Then _cards.RemoveAt(i)
            Next
        End If
        ' A specific draft title wins; the generic "مسودة" and other card types prefer the
        ' message's first plain line.
        Dim cardTitle = If(type = "draft" AndAlso title <> "مسودة", title, If(firstLine <> "", firstLine, title))
        _cards.Add(New JObject From {{"type", type}, {"title", cardTitle}, {"subtitle", ""}, {"state", state}, {"fields", fields}})
    End Sub

    Private Shared Function Field(label As String, value As Decimal, kind As String) As JObject
        Return New JObject From {{"label", label}, {"value", Decimal.Round(value, 3)}, {"kind", kind}}
    End Function

    ''' <summary>
    ''' One recorded tool call or button press. Compact is the one-line summary for the model, and
    ''' NumericEvidence is the text that can ground numbers.
    ''' </summary>
    Public NotInheritable Class Fact
        Public Property Tool As String = ""
        Public Property State As String = StateAnswer
        Public Property Period As String = ""
        Public Property Headline As String = ""
        Public Property Compact As String = ""
        Friend Property NumericEvidence As String = ""
        Public ReadOnly Property DocumentNumbers As New List(Of String)()
    End Class

    Public NotInheritable Class Entity
        Public Property Kind As String = ""
        Public Property Id As Integer
        Public Property Name As String = ""
        Public Property Code As String = ""
    End Class

    ''' <summary>
    ''' Ok is true only when no reason was added; Ungrounded holds the amounts behind
    ''' "ungrounded_numbers".
    ''' </summary>
    Public NotInheritable Class Validation
        Public ReadOnly Property Reasons As New List(Of String)()
        Public ReadOnly Property Ungrounded As New List(Of Decimal)()

        Public ReadOnly Property Ok As Boolean
            Get
                Return Reasons.Count = 0
            End Get
        End Property
    End Class

    Public NotInheritable Class PdfRequest
        Public Property Kind As String = ""
        Public Property SheetId As Long
        Public Property DocumentId As Long
        Public Property AccountId As Long
        Public Property FromDate As DateTime
        Public Property ToDate As DateTime
        Public Property Label As String = ""
        Public Property FileName As String = ""
        Public Property PrintJobId As String = ""
        Public ReadOnly LegacyPaths As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Public Property Delivered As Boolean
        Public Property SkipReason As String = ""

        ''' <summary>
        ''' Identity used by OfferPdf to reject duplicates; label and file fields are not part of
        ''' it. Example: a statement for account 42 gives "statement|0|0|42|&lt;from
        ''' yyyyMMdd&gt;|&lt;to yyyyMMdd&gt;".
        ''' </summary>
        Public ReadOnly Property Key As String
            Get
                Return Kind & "|" & SheetId.ToString(Globalization.CultureInfo.InvariantCulture) & "|" & DocumentId.ToString(Globalization.CultureInfo.InvariantCulture) & "|" & AccountId.ToString(Globalization.CultureInfo.InvariantCulture) & "|" & FromDate.ToString("yyyyMMdd", Globalization.CultureInfo.InvariantCulture) & "|" & ToDate.ToString("yyyyMMdd", Globalization.CultureInfo.InvariantCulture)
            End Get
        End Property
    End Class

End Class
