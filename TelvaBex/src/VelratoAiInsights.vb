' Finds documents that look alike, meaning the same party and nearly the same amount within a few
' days of a reference date, across receipts and payments, invoices and journal lines, and reports
' them as text for the assistant. Tool exposes this as an agent tool whose handler calls Run. Run
' either resolves an existing document by its visible number through FindOrigin or takes an
' account and amount directly, then calls Find and formats the hits with Describe. DraftWarning
' reuses Find with a fixed three-day window around today. Find checks sheet permissions per row
' after the query, and Similar carries each hit between these steps.
Option Strict On
Option Explicit On

Imports System.ComponentModel
Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text
Imports System.Threading.Tasks
Imports Newtonsoft.Json.Linq

''' <summary>
''' ذكاء نشط — كشف التكرار: أداة وحيدة للبحث عن مستندات «مشابهة»
''' (نفس الطرف + نفس المبلغ في أيام قريبة) — التكرار المحتمل، وإيصال
''' الدفع الذي يقابل قبضًا مسجلاً، والأقساط المتساوية. تُستعمل من
''' المساعد مباشرة، وتُستدعى أيضًا من داخل تحذير «مستندات مشابهة»
''' عند تجهيز مسودة تسجيل.
''' </summary>
Public NotInheritable Class VelratoAiInsights

    ''' <summary>
    ''' Default half-width of the search window in Run, so the total span is twice this: 7 searches
    ''' from 7 days before to 7 days after the reference date.
    ''' </summary>
    Private Const DefaultWindowDays As Integer = 7

    ''' <summary>
    ''' The private constructor leaves only the shared members usable.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Only "document" is required by the schema; Run itself decides whether document_no, or
    ''' account_id plus amount, is enough to search.
    ''' </summary>
    Public Shared Function Tool() As SilaAgentTool
        Dim agentTool As New SilaAgentTool() With {
            .Name = "similar_documents",
            .Description = "يبحث عن مستندات مشابهة لمستند أو مبلغ: الطرف نفسه والمبلغ نفسه في أيام " &
                "قريبة (تكرار محتمل، أو إيصال دفع يقابل قبضًا). استعملها حين يسأل المستخدم عن " &
                "إيصال أو فاتورة أو قيد («هل يوجد مثله؟»، «هل سجلته مرتين؟»)، أو حين ترى مستندًا " &
                "قد يكون مكررًا. أعطِ رقم المستند ونوعه، أو الحساب والمبلغ مباشرة. قراءة فقط، " &
                "بدفاتر المستخدم.",
            .Schema = SilaAgentText.ObjectSchema(New JProperty() {
                SilaAgentText.Prop("document", "string", "نوع المستند الأصلي.",
                    New String() {"receipt", "payment", "invoice", "journal", "any"}),
                SilaAgentText.Prop("document_no", "string",
                    "رقم المستند الظاهر (اختياري إن أعطيت account_id وamount).", Nothing),
                SilaAgentText.Prop("account_id", "integer", "حساب الطرف (من find_account).", Nothing),
                SilaAgentText.Prop("amount", "number", "المبلغ.", Nothing),
                SilaAgentText.Prop("date", "string", "تاريخ المرجع yyyy-MM-dd (فارغ = اليوم).", Nothing),
                SilaAgentText.Prop("days", "integer", "نصف نافذة البحث بالأيام (افتراضي 7، حتى 60).", Nothing)},
                New String() {"document"})
        }
        ' Run is synchronous, so its result is wrapped in an already completed task.
        agentTool.Handler = Function(ctx, args) Task.FromResult(Run(ctx, args))
        Return agentTool
    End Function

    Private Shared Function Run(ctx As SilaAgentToolContext, args As JObject) As SilaAgentToolResult
        ' Lowercased so schema values match the string comparisons below and in FindOrigin
        ' regardless of case.
        Dim kind As String = SilaAgentText.Str(args, "document").ToLowerInvariant()
        Dim account As Long = SilaAgentText.Int(args, "account_id", 0)
        Dim amount As Decimal = SilaAiTools.DecimalArg(args, "amount")
        Dim onDate As Date = Date.Today
        Dim parsedDate As Date
        ' Only an exact yyyy-MM-dd string replaces today; anything else, including empty text,
        ' silently keeps today.
        If Date.TryParseExact(SilaAgentText.Str(args, "date"), "yyyy-MM-dd",
                              CultureInfo.InvariantCulture, DateTimeStyles.None, parsedDate) Then
            onDate = parsedDate
        End If
        ' Clamped to 1..60, so 0 or a negative value becomes 1 and 90 becomes 60.
        Dim days As Integer = CInt(Math.Max(1, Math.Min(60, SilaAgentText.Int(args, "days", DefaultWindowDays))))
        ' Together DocId and SheetId identify the origin document so it is not reported as similar
        ' to itself.
        Dim excludeDoc As Long = 0
        Dim excludeSheet As Long = 0

        Dim no As String = SilaAgentText.Str(args, "document_no")
        ' A document number overrides the date and amount with the stored document's values, but
        ' an account_id given by the caller wins over the origin's party.
        If no <> "" Then
            Dim origin As Similar = FindOrigin(ctx, kind, no)
            ' FindOrigin returns Nothing when no number matches, when every match is on a sheet
            ' the user may not use, or when the kind is journal, which it never searches.
            If origin Is Nothing Then Return SilaAgentToolResult.Fail(
                "لم أجد المستند رقم " & no & " في دفاترك. حدد النوع أو أعطِ الحساب والمبلغ.")
            onDate = origin.DocumentDate
            amount = origin.Amount
            excludeDoc = origin.DocId
            excludeSheet = origin.SheetId
            ' OriginParty yields 0 when the party could not be read, which then fails the check
            ' below.
            If account <= 0 Then account = OriginParty(origin)
            If kind = "any" OrElse kind = "" Then kind = origin.Kind
        End If
        ' Zero or negative amounts are rejected here, so Find never receives them from Run.
        If account <= 0 OrElse amount <= 0 Then Return SilaAgentToolResult.Fail("أعطِ رقم المستند، أو الحساب والمبلغ.")

        ' The filter drops only a row matching both ids; with no origin both stay 0, so only a row
        ' whose ids are both 0 would be dropped.
        Dim found As List(Of Similar) = Find(ctx, account, amount, onDate, days).
            Where(Function(s) s.DocId <> excludeDoc OrElse s.SheetId <> excludeSheet).ToList()
        ' The empty reply states the inclusive span searched; days 7 covers 15 calendar days.
        If found.Count = 0 Then
            Return SilaAgentToolResult.Text("لا يوجد مستند مشابه (الطرف نفسه والمبلغ " & Money(amount) &
                ") بين " & onDate.AddDays(-days).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture) &
                " و" & onDate.AddDays(days).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture) & " في دفاترك.", 0)
        End If
        ' The count passed as the second argument equals the number of listed documents.
        Return SilaAgentToolResult.Text(Describe(found,
            "مستندات مشابهة (الطرف نفسه والمبلغ نفسه تقريبًا) خلال " & days.ToString(CultureInfo.InvariantCulture) &
            " أيام حول " & onDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture) & ":") &
            vbLf & "[اذكرها للمستخدم بأرقامها وتواريخها، وقل إن الأمر يحتاج مراجعته: قد تكون " &
                    "تكرارًا، أو حركة مقابلة (قبض يقابله دفع)، أو أقساطًا متساوية.]", found.Count)
    End Function

    ''' <summary>
    ''' تحذير «مستندات مشابهة» للمساعد عند تجهيز مسودة تسجيل: يعيد سطرًا
    ''' بالمشابه، أو نصًا فارغًا. لا يؤثر أبدًا في التجهيز.
    ''' </summary>
    Friend Shared Function DraftWarning(ctx As SilaAgentToolContext, account As Long, amount As Decimal) As String
        ' Any exception, from SQL or the permission check, is swallowed and yields empty text, so
        ' preparing the draft is never blocked.
        Try
            If account <= 0 OrElse amount <= 0 Then Return ""
            ' A fixed 3-day half window around today, independent of DefaultWindowDays, and no
            ' document is excluded.
            Dim found As List(Of Similar) = Find(ctx, account, amount, Date.Today, days:=3)
            If found.Count = 0 Then Return ""
            ' The leading line feed lets the caller append the warning directly to its own text;
            ' with no match, empty text adds nothing.
            Return vbLf & Describe(found, "[تنبيه للمساعد: يوجد مستند مشابه لهذه المسودة " &
                "(الطرف نفسه والمبلغ نفسه خلال 3 أيام). اذكره للمستخدم في جملة واحدة واسأله إن كانت " &
                "المسودة تكرارًا قبل أن يؤكد:") & "]"
        Catch
            Return ""
        End Try
    End Function

#Region "بحث التشابه"

    ''' <summary>يجد المستندات التي تخص الطرف نفسه والمبلغ نفسه (تساهل 0.5%، وأدناه
    ''' 0.001) خلال أيام قريبة من تاريخ المرجع — مع مراعاة الدفاتر المسموحة.</summary>
    Friend Shared Function Find(ctx As SilaAgentToolContext, account As Long,
                                amount As Decimal, onDate As Date, days As Integer) As List(Of Similar)
        ' Tolerance is 0.5% of the amount rounded to 3 decimals, with a floor of 0.001: 1000 gives
        ' 5.000, 150 gives 0.750, and any amount below 0.2 falls to 0.001.
        Dim tolerance As Decimal = Math.Max(0.001D, Decimal.Round(amount * 0.005D, 3))
        ' Three sources are unioned into one shape. TblEsal matches the party on either side,
        ' TblFatora matches on its single TreeID for sheet types 1 to 4, and journal lines on
        ' sheet type 11 match when either side's amount fits. TOP (12) applies to the whole union
        ' ordered newest first, and BETWEEN includes both window ends.
        Dim sql As String =
            "SELECT TOP (12) * FROM (" &
            " SELECT CASE s.DocumentType WHEN 8 THEN N'receipt' WHEN 9 THEN N'payment' ELSE N'transfer' END AS Kind," &
            " e.EsalID AS DocId, e.DocumentType AS SheetId, s.SheetName, CONVERT(nvarchar(50),e.DocumentNo) AS DocumentNo," &
            " e.DocumentDate, " &
            " CONVERT(decimal(18,3),ISNULL(e.EsalAlQema,0)) AS Amount, ISNULL(e.DocumentWait,0) AS Wait," &
            " CASE WHEN e.TreeID_da=@a THEN e.TreeID_da ELSE e.TreeID_ma END AS PartyId" &
            " FROM dbo.TblEsal e JOIN dbo.TblSheet s ON s.SheetID=e.DocumentType" &
            " WHERE ISNULL(e.Del,0)<>1 AND (e.TreeID_da=@a OR e.TreeID_ma=@a)" &
            "   AND ABS(ISNULL(e.EsalAlQema,0)-@m)<=@tol AND e.DocumentDate BETWEEN @f AND @t" &
            " UNION ALL" &
            " SELECT CASE s.DocumentType WHEN 1 THEN N'sales_invoice' WHEN 2 THEN N'purchase_invoice'" &
            " WHEN 3 THEN N'sales_return' WHEN 4 THEN N'purchase_return' ELSE N'invoice' END," &
            " f.FatoraID, f.DocumentType, s.SheetName, CONVERT(nvarchar(50),f.DocumentNo), f.DocumentDate," &
            " CONVERT(decimal(18,3),ISNULL(f.FatoraAlsafy,0)), ISNULL(f.DocumentWait,0), f.TreeID" &
            " FROM dbo.TblFatora f JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType" &
            " WHERE ISNULL(f.Del,0)<>1 AND s.DocumentType IN (1,2,3,4) AND f.TreeID=@a" &
            "   AND ABS(ISNULL(f.FatoraAlsafy,0)-@m)<=@tol AND f.DocumentDate BETWEEN @f AND @t" &
            " UNION ALL" &
            " SELECT N'journal', n.QaidID, q.DocumentType, ISNULL(s.SheetName,N''), CONVERT(nvarchar(50),n.DocumentNo)," &
            " n.DocumentDate, " &
            " CONVERT(decimal(18,3),CASE WHEN ISNULL(q.ma,0)<>0 THEN q.ma ELSE q.da END), ISNULL(n.DocumentWait,0), q.TreeID" &
            " FROM dbo.TblQaid q JOIN dbo.TblQaidNo n ON n.QaidID=q.QaidID JOIN dbo.TblSheet s ON s.SheetID=q.DocumentType" &
            " WHERE s.DocumentType=11 AND ISNULL(q.Del,0)<>1 AND ISNULL(n.Del,0)<>1" &
            "   AND q.TreeID=@a AND (ABS(ISNULL(q.ma,0)-@m)<=@tol OR ABS(ISNULL(q.da,0)-@m)<=@tol)" &
            "   AND n.DocumentDate BETWEEN @f AND @t" &
            ") x ORDER BY x.DocumentDate DESC"
        ' The Date-typed bounds drop any time part of onDate; when ctx is Nothing, no log context
        ' is passed.
        Dim table As DataTable = SilaSqlExecutor.ExecuteLookup(sql, New SqlParameter() {
            New SqlParameter("@a", SqlDbType.BigInt) With {.Value = account},
            New SqlParameter("@m", SqlDbType.Decimal) With {.Value = amount, .Precision = 18, .Scale = 3},
            New SqlParameter("@tol", SqlDbType.Decimal) With {.Value = tolerance, .Precision = 18, .Scale = 3},
            New SqlParameter("@f", SqlDbType.Date) With {.Value = onDate.AddDays(-days)},
            New SqlParameter("@t", SqlDbType.Date) With {.Value = onDate.AddDays(days)}},
            If(ctx Is Nothing, Nothing, ctx.LogContext))

        ' Every row gets the searched account's name rather than its own party, so the same name
        ' appears on all lines; AccountName returns empty text on any failure.
        Dim party As String = AccountName(account)
        Dim result As New List(Of Similar)()
        ' Permission filtering runs after TOP (12), so fewer than 12 rows can come back even when
        ' more permitted matches exist.
        For Each row As DataRow In table.Rows
            Dim sheetId As Integer = Convert.ToInt32(row("SheetId"), CultureInfo.InvariantCulture)
            If Not SilaPermissionService.CanUseSheetForCurrentContext(
                    sheetId, If(ctx Is Nothing, Nothing, ctx.LogContext)) Then Continue For
            ' Only a Wait value of exactly 1 marks a document pending; null became 0 in SQL and
            ' counts as approved.
            result.Add(New Similar() With {
                .Kind = Convert.ToString(row("Kind"), CultureInfo.InvariantCulture),
                .DocId = Convert.ToInt64(row("DocId"), CultureInfo.InvariantCulture),
                .SheetId = Convert.ToInt64(row("SheetId"), CultureInfo.InvariantCulture),
                .SheetName = Convert.ToString(row("SheetName"), CultureInfo.InvariantCulture).Trim(),
                .DocumentNo = Convert.ToString(row("DocumentNo"), CultureInfo.InvariantCulture),
                .DocumentDate = Convert.ToDateTime(row("DocumentDate"), CultureInfo.InvariantCulture),
                .Amount = Convert.ToDecimal(row("Amount"), CultureInfo.InvariantCulture),
                .Pending = Convert.ToInt32(row("Wait"), CultureInfo.InvariantCulture) = 1,
                .PartyName = party})
        Next
        Return result
    End Function

    ''' <summary>يجد المستند الأصلي برقمه الظاهر (القبض والدفع والفواتير فقط، بالدفاتر
    ''' المسموحة) — ليصلح على مستند موجود بدل إدخال الحساب والمبلغ.</summary>
    Private Shared Function FindOrigin(ctx As SilaAgentToolContext, kind As String, number As String) As Similar
        ' An empty kind or "any" searches both tables, while "journal" searches neither, so a
        ' journal number is never found.
        Dim wantReceipt As Boolean = (kind = "receipt" OrElse kind = "payment" OrElse kind = "any" OrElse kind = "")
        Dim wantInvoice As Boolean = (kind = "invoice" OrElse kind = "any" OrElse kind = "")
        Dim queries As New List(Of String)()
        If wantReceipt Then
            ' The party is the debit side for receipt sheets (type 8) and the credit side
            ' otherwise; without receipt or payment as the kind, no type filter is added, so
            ' transfers can match too.
            queries.Add("SELECT TOP (3) CASE s.DocumentType WHEN 8 THEN N'receipt' WHEN 9 THEN N'payment' ELSE N'transfer' END AS Kind," &
                " e.EsalID AS DocId, e.DocumentType AS SheetId, s.SheetName, e.DocumentDate," &
                " CONVERT(decimal(18,3),ISNULL(e.EsalAlQema,0)) AS Amount," &
                " CASE s.DocumentType WHEN 8 THEN e.TreeID_da ELSE e.TreeID_ma END AS PartyId" &
                " FROM dbo.TblEsal e JOIN dbo.TblSheet s ON s.SheetID=e.DocumentType" &
                " WHERE ISNULL(e.Del,0)<>1 AND CONVERT(nvarchar(50),e.DocumentNo)=@n" &
                If(kind = "receipt", " AND s.DocumentType=8", If(kind = "payment", " AND s.DocumentType=9", "")) &
                " ORDER BY e.EsalID DESC")
        End If
        ' The receipt query is queued first, so with kind "any" a permitted receipt wins over an
        ' invoice with the same number.
        If wantInvoice Then
            queries.Add("SELECT TOP (3) N'invoice' AS Kind, f.FatoraID AS DocId, f.DocumentType AS SheetId," &
                " s.SheetName, f.DocumentDate, CONVERT(decimal(18,3),ISNULL(f.FatoraAlsafy,0)) AS Amount," &
                " f.TreeID AS PartyId FROM dbo.TblFatora f JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType" &
                " WHERE ISNULL(f.Del,0)<>1 AND s.DocumentType IN (1,2,3,4) AND CONVERT(nvarchar(50),f.DocumentNo)=@n" &
                " ORDER BY f.FatoraID DESC")
        End If
        ' Each query returns up to 3 rows, highest id first, and the first row on a permitted
        ' sheet ends the search; unlike Find, this uses ctx.LogContext without a Nothing check.
        For Each sql As String In queries
            Dim table As DataTable = SilaSqlExecutor.ExecuteLookup(sql, New SqlParameter() {
                New SqlParameter("@n", SqlDbType.NVarChar, 50) With {.Value = number}}, ctx.LogContext)
            For Each row As DataRow In table.Rows
                Dim sheetId As Integer = Convert.ToInt32(row("SheetId"), CultureInfo.InvariantCulture)
                If Not SilaPermissionService.CanUseSheetForCurrentContext(sheetId, ctx.LogContext) Then Continue For
                ' The party id is stored as text in PartyName for OriginParty to parse back;
                ' DocumentNo and SheetName stay empty on the origin.
                Return New Similar() With {
                    .Kind = Convert.ToString(row("Kind"), CultureInfo.InvariantCulture),
                    .DocId = Convert.ToInt64(row("DocId"), CultureInfo.InvariantCulture),
                    .SheetId = Convert.ToInt64(row("SheetId"), CultureInfo.InvariantCulture),
                    .DocumentDate = Convert.ToDateTime(row("DocumentDate"), CultureInfo.InvariantCulture),
                    .Amount = Convert.ToDecimal(row("Amount"), CultureInfo.InvariantCulture),
                    .PartyName = Convert.ToString(row("PartyId"), CultureInfo.InvariantCulture)}
            Next
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Parses the id that FindOrigin put into PartyName; empty or unparsable text, as from a null
    ''' PartyId, returns 0.
    ''' </summary>
    Private Shared Function OriginParty(origin As Similar) As Long
        Dim id As Long
        Long.TryParse(origin.PartyName, NumberStyles.Integer, CultureInfo.InvariantCulture, id)
        Return id
    End Function

    ''' <summary>
    ''' Reads at most one trimmed name; a missing account or any error yields empty text, which
    ''' Describe then omits.
    ''' </summary>
    Private Shared Function AccountName(account As Long) As String
        Try
            Dim table As DataTable = SilaSqlExecutor.ExecuteLookup(
                "SELECT TOP (1) ISNULL(TreeName,N'') AS N FROM dbo.TblTree WHERE TreeID=@a",
                New SqlParameter() {New SqlParameter("@a", SqlDbType.BigInt) With {.Value = account}}, Nothing)
            Return If(table.Rows.Count = 1,
                      Convert.ToString(table.Rows(0)("N"), CultureInfo.InvariantCulture).Trim(), "")
        Catch
            Return ""
        End Try
    End Function

#End Region

#Region "تنسيق"

    ''' <summary>
    ''' Writes the header, then one bullet per document with sheet, number, date, amount, the party
    ''' name only if non-empty, and a pending or approved tag; TrimEnd removes the trailing line
    ''' break left by the last AppendLine.
    ''' </summary>
    Private Shared Function Describe(found As List(Of Similar), header As String) As String
        Dim builder As New StringBuilder()
        builder.AppendLine(header)
        For Each s As Similar In found
            builder.AppendLine("- «" & s.SheetName & "» رقم " & s.DocumentNo &
                " بتاريخ " & s.DocumentDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture) &
                " بقيمة " & Money(s.Amount) &
                If(s.PartyName = "", "", " — «" & s.PartyName & "»") &
                If(s.Pending, " (معلّق)", " (معتمد)"))
        Next
        Return builder.ToString().TrimEnd()
    End Function

    ''' <summary>
    ''' Invariant grouping with up to three decimals and no trailing zeros: 1234.5 becomes 1,234.5
    ''' and 1000 becomes 1,000.
    ''' </summary>
    Private Shared Function Money(value As Decimal) As String
        Return value.ToString("#,##0.###", CultureInfo.InvariantCulture)
    End Function

#End Region

    ''' <summary>مستند مشابه: نفس الطرف والمبلغ تقريبًا.</summary>
    Friend NotInheritable Class Similar
        Public Property Kind As String = ""
        Public Property SheetName As String = ""
        Public Property DocumentNo As String = ""
        Public Property DocumentDate As Date
        Public Property Amount As Decimal
        ''' <summary>
        ''' True only when the stored wait flag equals 1.
        ''' </summary>
        Public Property Pending As Boolean
        ''' <summary>
        ''' Holds the account's display name in Find results, but the party id as text in the origin
        ''' returned by FindOrigin.
        ''' </summary>
        Public Property PartyName As String = ""
        ''' <summary>
        ''' The row id in its source table (EsalID, FatoraID or QaidID); with SheetId it identifies
        ''' the document excluded in Run.
        ''' </summary>
        Public Property DocId As Long
        Public Property SheetId As Long
    End Class

End Class
