' Handles two offline desktop submissions, pricing the lines of an existing sales order and
' saving, approving and posting a payroll run, plus helpers that read JSON values into typed
' fields and DataTables. Each handler reads and stamps the offline capture, then checks the whole
' request before any numbering or write. Problems that need office review are collected as
' rejection reasons. OwnedWaiting turns those reasons into an awaiting-approval outcome through
' CompleteOffline, while bad input throws SilaWebRejection straight away. The payroll path follows
' a fixed order: save the draft, then approve, then post, and it resumes a run this request
' already started.
Imports System.Data.SqlClient
Imports System.Globalization
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaWebRequests

    ''' <summary>
    ''' Resolves the desktop order reference to a server order, maps each desktop line to one
    ''' unpriced server line, and then hands all prices to VelratoOrderPricingService in a single
    ''' call. If the same capture was already handled, the earlier outcome is returned and nothing
    ''' is priced again.
    ''' </summary>
    Private Shared Function DesktopOrderPrice(c As SqlConnection, tx As SqlTransaction, request As DataRow, user As WebUser, body As JObject) As Outcome
        Allow(body, "", DesktopOrderPriceFields)
        Dim capture = OfflineOf(body)
        If capture Is Nothing Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "offline")
        StampOffline(c, tx, request, capture)
        ' The duplicate check comes after StampOffline, so a repeated capture is recorded before
        ' the earlier outcome is returned.
        Dim duplicate = OfflineDuplicate(c, tx, request, capture, "order", 0)
        If duplicate IsNot Nothing Then Return duplicate

        ' كامل التحقق يسبق الترقيم أو الكتابة
        Dim sheet As Long
        Dim order_id As Long
        Dim order_desktop_id As String = Nothing
        ' Fills sheet, order_id and order_desktop_id, which every later query and line lookup
        ' depends on.
        DesktopRefDocument(c, tx, capture.Device, Text(body, "order_ref", 40, "order_ref"), DesktopOrderKindsSql, "order_ref", sheet, order_id, order_desktop_id)

        ' Rows with Del=1 are excluded, so a deleted order returns no rows and is reported as
        ' changed rather than missing.
        Dim order = VelratoStoreRepository.Table(c, tx, "SELECT TOP(1) ISNULL(DocumentWait,0) Wait,ISNULL(CONVERT(nvarchar(60),DocumentNo),N'') DocumentNo FROM dbo.TblFatora WHERE DocumentType=@s AND FatoraID=@d AND ISNULL(Del,0)<>1", "@s", sheet, "@d", order_id)

        If order.Rows.Count = 0 Then Throw New SilaWebRejection("WEB_DOCUMENT_CHANGED", "order_ref")
        ' A wait flag of exactly 1 means the order is still held, and it is reported with the
        ' dependency code rather than as a changed document.
        If NumberOf(order.Rows(0), "Wait") = 1D Then
            Throw New SilaWebRejection(OfflineDependencyCode, "order_ref")
        End If
        ' المخزون لا يرتبط بالأوردر إلا بعد الترحيل، وعند حذف الترحيل يعود معلقاً؛
        ' فلا يُمنع تسعير بند بسبب حركة صادقة لم تعد قائمة.

        Dim lines = TryCast(body("lines"), JArray)
        ' One request may price between 1 and 2000 lines.
        If lines Is Nothing OrElse lines.Count = 0 OrElse lines.Count > 2000 Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "lines")
        Dim source_prices As New Dictionary(Of Long, Decimal)
        For index = 0 To lines.Count - 1
            Dim path = "lines[" & index.ToString(CultureInfo.InvariantCulture) & "]"
            Dim line = TryCast(lines(index), JObject)
            If line Is Nothing Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", path)
            Allow(line, path & ".", "line", "price")
            Dim price As Decimal
            ' Only digits and a decimal point parse, so signs, group separators and exponents
            ' fail. For example, "12.5" passes, while "12.1234567" fails because rounding it to 6
            ' places changes the value, and "0" fails the positive check.
            If Not Decimal.TryParse(Text(line, "price", 40, path & ".price"), Globalization.NumberStyles.AllowDecimalPoint, Globalization.CultureInfo.InvariantCulture, price) OrElse price <= 0D OrElse price <> Decimal.Round(price, 6) OrElse price > 999999999999D Then Throw New SilaWebRejection("WEB_AMOUNT_INVALID", path & ".price")
            Dim source_line As Long
            Try
                ' A broken link between a desktop line and the order is reported against
                ' order_ref, because it means the order itself changed.
                source_line = DesktopSourceLine(c, tx, order_desktop_id, sheet, order_id, Text(line, "line", 40, path & ".line"), path & ".line")
            Catch rejection As SilaWebRejection When String.Equals(rejection.Code, DesktopOrderLinkCode, StringComparison.Ordinal)
                Throw New SilaWebRejection("WEB_DOCUMENT_CHANGED", "order_ref")
            End Try
            ' The dictionary is keyed by server line id, so two desktop ids that resolve to the
            ' same server line are also rejected.
            If source_prices.ContainsKey(source_line) Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", path & ".line")
            source_prices(source_line) = price
        Next
        ' Every line is checked before the pricing service runs, so one bad line leaves the whole
        ' order unpriced.
        For Each source_line In source_prices.Keys
            ' الإدراج الجزئي (كمية قبل السعر) يعني سطرين لبند واحد وليس لهما فرد يُسعَّر
            If CountOf(c, tx, "SELECT COUNT(*) FROM dbo.TblFatoraHaraka WHERE IDNumber=@l AND DocumentType=@s AND FatoraID=@f AND ISNULL(CurrSar,0)=0", "@l", source_line, "@s", sheet, "@f", order_id) <> 1 Then Throw New SilaWebRejection("WEB_DOCUMENT_CHANGED", "order_ref")
        Next

        ' الخدمة تغلف القيد والمخزون ومكافئ الترقيم وقيد مراجعة الخزنة معاً
        Dim priced = VelratoOrderPricingService.PriceOrder(c, tx, sheet, order_id, source_prices, user.UserNo, Function(ns) True)
        ' NeedsPermission is tested before Done, so a permission refusal is never reported as a
        ' pricing refusal. A null message becomes an empty inner exception message.
        If priced.NeedsPermission Then Throw New SilaWebRejection("WEB_PERMISSION_DENIED", "kind", New InvalidOperationException(If(priced.Message, "")))
        If Not priced.Done Then Throw New SilaWebRejection("WEB_ORDER_PRICE_REFUSED", "lines", New InvalidOperationException(If(priced.Message, "")))
        ' If the trimmed number is empty, the history text falls back to the numeric order id.
        Dim document_no = Convert.ToString(order.Rows(0)("DocumentNo"), Globalization.CultureInfo.InvariantCulture).Trim()
        ' The response starts from the capture's own offline JSON and adds the pricing service's
        ' counters.
        Dim result = OfflineJson(capture)
        result.Add("priced_lines", priced.PricedLines)
        result.Add("revalued_receipt_lines", priced.RevaluedReceiptLines)
        result.Add("rebuilt_journals", priced.RebuiltJournals)
        result.Add("pending_adjustments", priced.PendingAdjustments)
        result.Add("restamped_permit_lines", priced.RestampedPermitLines)

        Return New Outcome With {.SheetID = sheet, .DocumentID = order_id, .DocumentNo = document_no, .Posted = True, .State = "done", .ResultCode = "priced", .ResultJson = result.ToString(Newtonsoft.Json.Formatting.None), .Family = "", .HistoryText = "تسعير أمر البيع", .HistoryWasf = "تسعير أمر البيع رقم: [ " & If(document_no <> "", document_no, order_id.ToString(Globalization.CultureInfo.InvariantCulture)) & " ] من الفرع"}
    End Function

    ''' <summary>
    ''' A missing or null value gives 0, which cannot be told apart from an explicit 0. Integer
    ''' tokens and numeric strings with an optional sign are accepted, so "-15" gives -15. "1.0",
    ''' floats, booleans and values outside Long fail and are rejected against the field name.
    ''' </summary>
    Private Shared Function OwnedLong(j As JObject, name As String, field As String) As Long
        Dim value = j(name)
        If value Is Nothing OrElse value.Type = JTokenType.Null Then Return 0
        Dim number As Long
        If (value.Type <> JTokenType.Integer AndAlso value.Type <> JTokenType.String) OrElse Not Long.TryParse(Convert.ToString(value, Globalization.CultureInfo.InvariantCulture), Globalization.NumberStyles.AllowLeadingSign, Globalization.CultureInfo.InvariantCulture, number) Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", field)
        Return number
    End Function

    ''' <summary>
    ''' Numeric JSON tokens convert directly. Strings may have a sign and a decimal point but no
    ''' group separators or exponent, so "-2.50" gives -2.5 and "1,000" is rejected. A missing or
    ''' null value gives 0.
    ''' </summary>
    Private Shared Function OwnedDecimal(j As JObject, name As String, field As String) As Decimal
        Dim value = j(name)
        If value Is Nothing OrElse value.Type = JTokenType.Null Then Return 0D
        If value.Type = JTokenType.Integer OrElse value.Type = JTokenType.Float Then Return value.Value(Of Decimal)()
        Dim number As Decimal
        If value.Type <> JTokenType.String OrElse Not Decimal.TryParse(CType(value, String), Globalization.NumberStyles.AllowLeadingSign Or Globalization.NumberStyles.AllowDecimalPoint, Globalization.CultureInfo.InvariantCulture, number) Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", field)
        Return number
    End Function

    ''' <summary>
    ''' Only string tokens are accepted, so a number such as 5 is rejected rather than converted.
    ''' Text longer than maxLength is rejected, not cut.
    ''' </summary>
    Private Shared Function OwnedText(j As JObject, name As String, maxLength As Integer, field As String) As String
        Dim value = j(name)
        If value Is Nothing OrElse value.Type = JTokenType.Null Then Return ""
        If value.Type <> JTokenType.String Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", field)
        Dim content = CType(value, String)
        If content.Length > maxLength Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", field)
        Return content
    End Function

    ''' <summary>
    ''' Fills the given table with one row per JSON object, converting each property by its column's
    ''' DataType. Properties with no matching column, or named in skipped (case ignored), reject the
    ''' request. Columns the object leaves out keep the table's defaults. A missing array is
    ''' rejected, but an empty array returns an empty table.
    ''' </summary>
    Private Shared Function PayrollTableOf(body As JObject, name As String, table As DataTable, skipped As String()) As DataTable
        Dim rows = TryCast(body(name), JArray)
        If rows Is Nothing Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", name)
        For Each item In rows
            Dim source = TryCast(item, JObject)
            If source Is Nothing Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", name)
            Dim row = table.NewRow()
            For Each member In source.Properties()
                If Not table.Columns.Contains(member.Name) OrElse skipped.Contains(member.Name, StringComparer.OrdinalIgnoreCase) Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", name & "." & member.Name)
                Dim column = table.Columns(member.Name)
                If member.Value Is Nothing OrElse member.Value.Type = JTokenType.Null Then
                    row(column) = DBNull.Value
                ElseIf column.DataType Is GetType(Decimal) Then
                    row(column) = OwnedDecimal(source, member.Name, name & "." & member.Name)
                ElseIf column.DataType Is GetType(Long) Then
                    row(column) = OwnedLong(source, member.Name, name & "." & member.Name)
                ElseIf column.DataType Is GetType(Integer) Then
                    row(column) = CInt(OwnedLong(source, member.Name, name & "." & member.Name))
                Else
                    row(column) = OwnedText(source, member.Name, ImportMaxCellChars, name & "." & member.Name)
                End If
            Next
            ' Del is forced to 0 after the properties are copied, so the payload cannot send a row
            ' already marked deleted.
            If table.Columns.Contains("Del") Then row("Del") = 0
            table.Rows.Add(row)
        Next
        Return table
    End Function

    ''' <summary>
    ''' Records the capture as awaiting approval with no side effects. A document id at or below
    ''' zero is stored as 0 and a null number as "". The reasons and the review JSON go to
    ''' CompleteOffline.
    ''' </summary>
    Private Shared Function OwnedWaiting(c As SqlConnection, tx As SqlTransaction, offline As OfflineCapture, reasons As List(Of SilaWebRejection), review As DesktopReview, table As String, idColumn As String, documentId As Long, documentNo As String) As Outcome
        Dim waiting As New Outcome With {.State = "awaiting_approval", .SheetID = 0, .DocumentID = Math.Max(0L, documentId), .DocumentNo = If(documentNo, ""), .Posted = False, .NoSideEffects = True}
        CompleteOffline(c, tx, offline, table, idColumn, Math.Max(0L, documentId), 0, reasons, waiting, DesktopReviewJson(review))
        Return waiting
    End Function

    ''' <summary>
    ''' A null value becomes "". The text is trimmed before the 300-character cap, so only real
    ''' content counts toward the limit.
    ''' </summary>
    Private Shared Function Cut300(text As String) As String
        Dim value = If(text, "").Trim()
        Return If(value.Length <= 300, value, value.Substring(0, 300))
    End Function

    ' دفتر القيد هو الذي يرحّل القبض؛ تغييره بعد المراجعة ينتج قيداً غير ما عُرض عليه
    Private Shared Function JournalBookAllowed(sheetId As Long) As Boolean
        ' A sheet id at or below zero, or a missing sheets table, means the book is not allowed.
        ' Otherwise the id must match a TreeID row.
        If sheetId <= 0 Then Return False
        Dim table = FendaTraedAssetPostingService.QaidSheetsTable()
        Return table IsNot Nothing AndAlso table.Rows.Cast(Of DataRow)().Any(Function(row) CLng(row("TreeID")) = sheetId)
    End Function

    ''' <summary>
    ''' Keeps only the number-used reasons. It always returns a new list, even for a null review, so
    ''' callers can append to it.
    ''' </summary>
    Private Shared Function NumberReasons(review As DesktopReview) As List(Of SilaWebRejection)
        Dim reasons As New List(Of SilaWebRejection)()
        If review IsNot Nothing Then reasons.AddRange(review.Reasons.Where(Function(r) r.Code = DesktopNumberUsedCode))
        Return reasons
    End Function

    ''' <summary>
    ''' Payroll is reviewed in stages. Hard blockers stop the request before any write, failures
    ''' while saving or approving leave the run waiting, and number or journal reasons hold back
    ''' only the final post.
    ''' </summary>
    Private Shared Function DesktopPayrollRun(c As SqlConnection, tx As SqlTransaction, row As DataRow, user As WebUser, body As JObject, connectionString As String) As Outcome
        If Not IsDesktopRow(row) Then Throw New SilaWebRejection("WEB_KIND_NOT_AVAILABLE", "kind")
        Allow(body, "", PayrollRunFields)
        ' Returns 1 only when all four payroll tables exist. Otherwise the kind is treated as
        ' unavailable on this server.
        If CountOf(c, tx, "SELECT CASE WHEN OBJECT_ID(N'dbo.TblPayrollRun',N'U') IS NULL OR OBJECT_ID(N'dbo.TblPayrollLine',N'U') IS NULL OR OBJECT_ID(N'dbo.TblPayrollComponent',N'U') IS NULL OR OBJECT_ID(N'sila_web.PayrollAction',N'U') IS NULL THEN 0 ELSE 1 END") <> 1 Then Throw New SilaWebRejection("WEB_KIND_NOT_AVAILABLE", "kind")

        Dim offline = OfflineOf(body)
        If offline Is Nothing Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "offline")
        StampOffline(c, tx, row, offline)

        ' The RequestID of the request row identifies this submission, both when resuming its run
        ' and when tracking payroll actions.
        Dim location_ref = CType(row("RequestID"), Guid)
        Dim period_start = DateOf(body, "period_start", "period_start", True)
        Dim period_end = DateOf(body, "period_end", "period_end", True)
        Dim sheet = OwnedLong(body, "sheet_id", "sheet_id")
        Dim run_no = OwnedText(body, "run_no", 50, "run_no").Trim()
        Dim payroll_group = OwnedText(body, "payroll_group", ImportMaxDocumentRows, "payroll_group")
        Dim source_mode = OwnedText(body, "source_mode", 50, "source_mode")
        Dim note = OwnedText(body, "note", ImportMaxCellChars, "note")

        Dim lines = PayrollTableOf(body, "lines", SilaPayrollService.CreatePayrollLinesTable(), SilaBranchOwnedPayloads.PayrollLineSkipped)
        Dim components = PayrollTableOf(body, "components", SilaPayrollService.CreatePayrollComponentsTable(), SilaBranchOwnedPayloads.PayrollComponentSkipped)
        ' At least one line is required, but the components array may be empty.
        If lines.Rows.Count = 0 Then Throw New SilaWebRejection("WEB_LINES_REQUIRED", "lines")

        ' الحسابات تُفحص بحسابات المكتب قبل إنشاء أي صف ترقيم أو كتابة
        For Each line As DataRow In lines.Rows
            ' TreeID is clamped to the range 0 to Int32.MaxValue before the account check. For
            ' example, 5000000000 becomes 2147483647 and -4 becomes 0.
            DesktopAccountAccepted(c, tx, CInt(Math.Min(CLng(Integer.MaxValue), Math.Max(0L, Convert.ToInt64(line("TreeID"), CultureInfo.InvariantCulture)))), "lines.TreeID")
        Next
        Dim review = ReviewDesktopDocument(c, tx, row, body)
        ' A positive value means this request already started a run for the same period, and later
        ' steps continue that run instead of creating another.
        Dim own_run = PayrollResumedRun(c, tx, location_ref, user.UserNo, period_start, period_end)

        Dim reasons As New List(Of SilaWebRejection)
        If DesktopPeriodLocked(c, tx, period_end) Then reasons.Add(New SilaWebRejection(DesktopPeriodLockedCode, "period_end"))
        Dim workers = PayrollEmployeesPaid(c, tx, lines, period_start, period_end, own_run)
        If workers <> "" Then reasons.Add(New SilaWebRejection(DesktopPayrollEmployeePaidCode, workers))
        If review IsNot Nothing Then reasons.AddRange(review.Reasons.Where(Function(r) r.Code = "WEB_ACCOUNT_UNAVAILABLE"))
        Dim number_reasons = NumberReasons(review)
        ' A locked period, an employee already paid, or an unavailable account blocks the request
        ' before any save. Number-used reasons are attached only so the office sees them too, and
        ' on their own they do not stop the save.
        If reasons.Count > 0 Then
            reasons.AddRange(number_reasons)
            Return OwnedWaiting(c, tx, offline, reasons, review, "TblPayrollRun", "PayrollRunID", own_run, If(own_run > 0, run_no, ""))
        End If

        Dim post_failure As String = ""

        ' The save, approve and post steps run inside the scope returned by BeginShiftUserScope,
        ' and every early return leaves that scope through Using.
        Using BeginShiftUserScope(c, tx, connectionString, user)

            ' حسابات الترقيم ودفتر القيد لا يوقفان الحفظ الذي يستخدمهما: شاشة الكشف
            ' تظهر التغيير وتصلح المستند ثم تحفظه وتعتمده وتقيّده من الاعتماد
            ' المعتمد. وإلا استحال تصحيح المصدرية أو ترقيم غير المستعمل أبداً.
            Dim journal_changed As New List(Of String)()
            Dim expense_account = Convert.ToInt64(If(VelratoStoreRepository.Scalar(c, tx, "SELECT TOP(1) ISNULL(TreeID_Moratabat,0) FROM dbo.TblTreeStatic"), CObj(0L)), CultureInfo.InvariantCulture)
            ' A missing expense_account_id reads as 0, so it never matches a configured account
            ' and is reported as a change.
            If expense_account <= 0 OrElse expense_account <> OwnedLong(body, "expense_account_id", "expense_account_id") Then journal_changed.Add(PayrollExpenseCaption)
            If Not JournalBookAllowed(sheet) Then journal_changed.Add(JournalBookCaption)
            ' Journal changes join number_reasons, which hold back only posting, so the run is
            ' still saved and approved.
            If journal_changed.Count > 0 Then number_reasons.Add(New SilaWebRejection(DesktopJournalChangedCode, String.Join("، ", journal_changed)))

            Dim current_run_status = If(own_run > 0, Convert.ToString(VelratoStoreRepository.Scalar(c, tx, "SELECT ISNULL(RunStatus,N'') FROM dbo.TblPayrollRun WHERE PayrollRunID=@r", "@r", own_run), Globalization.CultureInfo.InvariantCulture).Trim(), "")
            ' A reviewed or posted run is never saved again, so a retry resumes at the first
            ' unfinished stage.
            If own_run <= 0 OrElse String.Equals(current_run_status, "Draft", StringComparison.OrdinalIgnoreCase) Then
                ' The action is marked before a new run exists and noted with its id after saving.
                ' If the save fails, the run is looked up again so the waiting outcome points at
                ' any run already created.
                If own_run <= 0 Then MarkPayrollAction(connectionString, location_ref, user.UserNo)
                Dim saved As SilaPayrollSaveResult = SilaPayrollService.SaveDraft(Math.Max(0L, own_run), period_start, period_end, source_mode, note, lines, components, payroll_group)
                If Not saved.Success Then
                    own_run = PayrollResumedRun(c, tx, location_ref, user.UserNo, period_start, period_end)
                    Dim blocked As New List(Of SilaWebRejection) From {New SilaWebRejection(DesktopPayrollNotPostedCode, Cut300(saved.ErrorMessage))}
                    Return OwnedWaiting(c, tx, offline, blocked, review, "TblPayrollRun", "PayrollRunID", own_run, "")
                End If
                own_run = saved.PayrollRunID
                NotePayrollAction(connectionString, location_ref, own_run)
            End If
            If run_no <> "" Then
                ' RunNo is written through a separate connection outside tx, and only when the
                ' value differs.
                Using resolve_run_no As New SqlConnection(connectionString)
                    resolve_run_no.Open()
                    VelratoStoreRepository.Exec(resolve_run_no, Nothing, "UPDATE dbo.TblPayrollRun SET RunNo=@n WHERE PayrollRunID=@r AND ISNULL(RunNo,N'')<>@n", "@n", run_no, "@r", own_run)
                End Using
            End If

            ' التسلسل: المكتب يراجع ويعتمد ثم يرحّل بحصرية. الترحيل لا يضغط مستنداً مسودة
            Dim run_status = Convert.ToString(VelratoStoreRepository.Scalar(c, tx, "SELECT ISNULL(RunStatus,N'') FROM dbo.TblPayrollRun WHERE PayrollRunID=@r", "@r", own_run), Globalization.CultureInfo.InvariantCulture).Trim()
            ' An empty string from ApproveRun means success. The status is then set to Reviewed
            ' locally without reading it back.
            If String.Equals(run_status, "Draft", StringComparison.OrdinalIgnoreCase) Then
                post_failure = SilaPayrollService.ApproveRun(own_run)
                If post_failure.Trim() <> "" Then
                    Dim blocked As New List(Of SilaWebRejection) From {New SilaWebRejection(DesktopPayrollNotPostedCode, Cut300(post_failure))}
                    blocked.AddRange(number_reasons)
                    Return OwnedWaiting(c, tx, offline, blocked, review, "TblPayrollRun", "PayrollRunID", own_run, run_no)
                End If
                run_status = "Reviewed"
            End If
            ' Posting is skipped when the run is already posted. Otherwise any number or journal
            ' reason leaves the run approved and waiting instead of posting it.
            If Not String.Equals(run_status, "Posted", StringComparison.OrdinalIgnoreCase) Then
                If number_reasons.Count > 0 Then Return OwnedWaiting(c, tx, offline, number_reasons, review, "TblPayrollRun", "PayrollRunID", own_run, run_no)
                Dim posted = SilaPayrollService.PostRun(own_run, sheet)
                If Not posted.Success Then
                    Dim blocked As New List(Of SilaWebRejection) From {New SilaWebRejection(DesktopPayrollNotPostedCode, Cut300(posted.ErrorMessage))}
                    Return OwnedWaiting(c, tx, offline, blocked, review, "TblPayrollRun", "PayrollRunID", own_run, run_no)
                End If
            End If
        End Using

        ' Reached only when the run ended up posted. QaidID is read back from the run, with null
        ' read as 0, and the capture completes with no reasons.
        FinishPayrollAction(c, tx, location_ref, own_run)
        Dim journal_header = Convert.ToInt64(If(VelratoStoreRepository.Scalar(c, tx, "SELECT ISNULL(QaidID,0) FROM dbo.TblPayrollRun WHERE PayrollRunID=@r", "@r", own_run), CObj(0L)), CultureInfo.InvariantCulture)
        Dim accepted As New Outcome With {.SheetID = 0, .DocumentID = own_run, .DocumentNo = run_no, .QaidID = journal_header, .Posted = True, .NoSideEffects = True, .HistoryText = "كشف مرتبات من الفرع"}
        CompleteOffline(c, tx, offline, "TblPayrollRun", "PayrollRunID", own_run, 0, New List(Of SilaWebRejection)(), accepted, DesktopReviewJson(review))
        Return accepted
    End Function

    ''' <summary>
    ''' Finds employees on these lines who already appear in another non-deleted Draft, Reviewed or
    ''' Posted run whose period overlaps this one. For example, a run covering days 15 to 45
    ''' overlaps a period of days 1 to 31. The query excludes this request's own run.
    ''' </summary>
    Private Shared Function PayrollEmployeesPaid(c As SqlConnection, tx As SqlTransaction, lines As DataTable, periodStart As DateTime, periodEnd As DateTime, ownRun As Long) As String
        Dim trees As New List(Of Long)()
        For Each line As DataRow In lines.Rows
            Dim tree = Convert.ToInt64(line("TreeID"), CultureInfo.InvariantCulture)
            If tree > 0 AndAlso Not trees.Contains(tree) Then trees.Add(tree)
        Next
        ' With no positive TreeID the query is skipped. The ids are formatted as invariant
        ' integers before they are put into the IN list.
        If trees.Count = 0 Then Return ""
        Dim paid = VelratoStoreRepository.Table(c, tx,
            "SELECT DISTINCT l.TreeID FROM dbo.TblPayrollLine l JOIN dbo.TblPayrollRun r ON r.PayrollRunID=l.PayrollRunID " &
            "WHERE ISNULL(l.Del,0)<>1 AND ISNULL(r.Del,0)<>1 AND ISNULL(r.RunStatus,N'') IN (N'Draft',N'Reviewed',N'Posted') " &
            "AND r.PeriodStart<=@e AND r.PeriodEnd>=@s AND r.PayrollRunID<>@own AND l.TreeID IN (" & String.Join(",", trees.Select(Function(x) x.ToString(CultureInfo.InvariantCulture))) & ")",
            "@s", periodStart.Date, "@e", periodEnd.Date, "@own", ownRun)
        If paid.Rows.Count = 0 Then Return ""
        Dim ids As New HashSet(Of Long)(paid.Rows.Cast(Of DataRow)().Select(Function(r) Convert.ToInt64(r("TreeID"), CultureInfo.InvariantCulture)))
        Dim names As New List(Of String)()
        For Each line As DataRow In lines.Rows
            Dim tree = Convert.ToInt64(line("TreeID"), CultureInfo.InvariantCulture)
            If Not ids.Contains(tree) Then Continue For
            Dim name = (If(IsDBNull(line("EmployeeName")), "", Convert.ToString(line("EmployeeName"), CultureInfo.InvariantCulture))).Trim()
            ' A blank employee name is shown as the tree id, so every paid employee stays
            ' identifiable.
            If name = "" Then name = tree.ToString(CultureInfo.InvariantCulture)
            If Not names.Contains(name) Then
                names.Add(name)
            End If
            ' The list stops at 10 distinct names, and the joined text is then capped at 300
            ' characters.
            If names.Count >= 10 Then Exit For
        Next
        Return Cut300(String.Join("، ", names))
    End Function

End Class
