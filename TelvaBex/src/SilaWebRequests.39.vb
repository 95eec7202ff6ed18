' Checks requests replayed from desktop offline devices: closing a shift, reviewing a document's
' captured local date and clock drift, and resolving the invoice references a receipt carries.
' Findings that should not stop the request are added to a reasons list as SilaWebRejection
' entries, while malformed input is thrown as a SilaWebRejection. Every lookup runs on the
' caller's connection and transaction. Optional columns are probed with COL_LENGTH, so the same
' queries run on databases that lack them. DesktopInvoiceTarget returns a state code (0 none, 1
' posted, 2 waiting, 3 unresolved), which DesktopReceiptLinks folds into waiting and missing flags
' for DesktopReceiptReplay.
Imports System.Globalization
Imports System.Text.RegularExpressions

Partial Public NotInheritable Class SilaWebRequests

    ' Desktop shift-close fact validation

    Private Shared Sub DesktopCloseFacts(ByVal c As SqlClient.SqlConnection, ByVal tx As SqlClient.SqlTransaction, ByVal row As DataRow, ByVal shiftId As Long, ByVal offline As OfflineCapture, ByVal moment As DateTime, ByVal openSeq As Long, ByVal reasons As List(Of SilaWebRejection))
        ' Adds close-time rejections for a desktop shift: gaps or unresolved requests in the
        ' device's sequence before this request's Seq, documents still pending, and documents
        ' saved after moment.
        Dim device As String = offline.Device
        Dim seq As Long = Convert.ToInt64(row("Seq"), CultureInfo.InvariantCulture)
        Dim shift As DataTable = VelratoStoreRepository.Table(c, tx, "SELECT OpenDate,OpenTime FROM dbo.TblUserShift WHERE ShiftID=@s", "@s", shiftId)
        Dim openedAt As New DateTime(1900, 1, 1, 0, 0, 0, DateTimeKind.Utc)
        ' OpenDate plus OpenTime is read as server local time and converted to UTC so it compares
        ' with CapturedUtc; without a shift row or OpenDate the 1900 fallback stays in place.
        If shift.Rows.Count = 1 AndAlso Not IsDBNull(shift.Rows(0)("OpenDate")) Then
            Dim d As DateTime = Convert.ToDateTime(shift.Rows(0)("OpenDate"), CultureInfo.InvariantCulture).Date
            If Not IsDBNull(shift.Rows(0)("OpenTime")) Then d = d.Add(DirectCast(shift.Rows(0)("OpenTime"), TimeSpan))
            openedAt = DateTime.SpecifyKind(d, DateTimeKind.Local).ToUniversalTime()
        End If
        ' @from is the last sequence already accounted for: openSeq when positive, else the
        ' device's highest Seq captured before the shift opened, else one below its lowest Seq,
        ' else @to-1. Expected counts the numbers strictly between @from and @to, Present the
        ' distinct ones received, and Bad the live requests in that range that are gap markers,
        ' still open for this user, or awaiting approval of a document kind with no document in
        ' this shift.
        Dim gap As DataTable = VelratoStoreRepository.Table(c, tx, "DECLARE @from bigint=CASE WHEN @os>0 THEN @os ELSE ISNULL((SELECT MAX(Seq) FROM sila_web.Request WHERE Origin='desktop' AND OfflineDevice=@d AND Seq<@to AND CapturedUtc<@open),ISNULL((SELECT MIN(Seq) FROM sila_web.Request WHERE Origin='desktop' AND OfflineDevice=@d),@to)-1) END;" & _
          "SELECT @to-@from-1 Expected,(SELECT COUNT(DISTINCT Seq) FROM sila_web.Request WHERE Origin='desktop' AND OfflineDevice=@d AND Seq>@from AND Seq<@to) Present," & _
          "(SELECT COUNT(*) FROM sila_web.Request r WHERE r.Origin='desktop' AND r.OfflineDevice=@d AND r.Seq>@from AND r.Seq<@to AND r.SupersededBy IS NULL" & _
          " AND (r.Kind='desktop.gap' OR (r.UserNo=@u AND r.State NOT IN('done','cancelled','awaiting_approval')) OR (r.UserNo=@u AND r.State='awaiting_approval'" & _
          " AND r.Kind IN('sale.invoice','sale.return','receipt.collection','receipt.payment','purchase.invoice','purchase.return','journal.entry','financialtxn.entry','currency.purchase','currency.sale','settlement.cash','settlement.card')" & _
          " AND NOT EXISTS(SELECT 1 FROM dbo.TblFatora f WHERE f.FatoraID=r.DocumentID AND f.DocumentType=r.SheetID AND f.ShiftID=@s)" & _
          " AND NOT EXISTS(SELECT 1 FROM dbo.TblEsal e WHERE e.EsalID=r.DocumentID AND e.DocumentType=r.SheetID AND e.ShiftID=@s)" & _
          " AND NOT EXISTS(SELECT 1 FROM dbo.TblQaidNo n WHERE n.DocumentID=r.DocumentID AND n.DocumentType=r.SheetID AND n.ShiftID=@s)))) Bad",
          "@d", device, "@to", seq, "@open", openedAt, "@u", Convert.ToInt64(row("UserNo"), CultureInfo.InvariantCulture), "@os", openSeq, "@s", shiftId)
        ' Example: @from 10 and @to 15 give Expected 4 (11 to 14); with Present 3 and Bad 1 the
        ' detail is "2". Extra Present rows never make the gap part negative.
        If gap.Rows.Count = 1 Then
            Dim expected As Long = Convert.ToInt64(gap.Rows(0)("Expected"), CultureInfo.InvariantCulture), present As Long = Convert.ToInt64(gap.Rows(0)("Present"), CultureInfo.InvariantCulture), bad As Long = Convert.ToInt64(gap.Rows(0)("Bad"), CultureInfo.InvariantCulture)
            If present < expected OrElse bad > 0 Then reasons.Add(New SilaWebRejection(DesktopShiftMissingCode, (Math.Max(0L, expected - present) + bad).ToString(CultureInfo.InvariantCulture)))
        End If
        Dim wait As Integer = Convert.ToInt32(VelratoStoreRepository.Scalar(c, tx, ShiftPendingCountSql, "@s", shiftId), CultureInfo.InvariantCulture)
        If wait > 0 Then reasons.Add(New SilaWebRejection(DesktopShiftWaitingDocsCode, wait.ToString(CultureInfo.InvariantCulture)))
        ' laterDay matches a document saved after the closing moment: a later SaveDate, or the
        ' same date with a later SaveTime. A null or unparsable time counts as 23:59:59, so such a
        ' same-day document counts as later. own matches OfflineRef values ending in "-" plus this
        ' device.
        Dim own As String = "%-" & device, laterDay As String = "(TRY_CONVERT(date,x.SaveDate)>@day OR (TRY_CONVERT(date,x.SaveDate)=@day AND ISNULL(TRY_CONVERT(time,x.SaveTime),CONVERT(time,'23:59:59'))>@time))"
        ' Bit 1 is set when TblFatora has an OfflineRef column and bit 2 when TblEsal has one,
        ' e.g. 3 for both. The own-reference filter is added only to a table whose bit is set.
        Dim ownRefs As Integer = Convert.ToInt32(VelratoStoreRepository.Scalar(c, tx, "SELECT CASE WHEN COL_LENGTH(N'dbo.TblFatora',N'OfflineRef') IS NULL THEN 0 ELSE 1 END+CASE WHEN COL_LENGTH(N'dbo.TblEsal',N'OfflineRef') IS NULL THEN 0 ELSE 2 END"), CultureInfo.InvariantCulture)
        ' Rows with Del=1 are skipped, and where the column exists, documents referenced by this
        ' device are excluded, so only other documents saved after the moment count as late.
        Dim late As Integer = Convert.ToInt32(VelratoStoreRepository.Scalar(c, tx, "SELECT (SELECT COUNT(*) FROM dbo.TblFatora x WHERE x.ShiftID=@s AND ISNULL(x.Del,0)<>1 AND " & laterDay & If((ownRefs And 1) <> 0, " AND ISNULL(x.OfflineRef,N'') NOT LIKE @own", "") & ")+(SELECT COUNT(*) FROM dbo.TblEsal x WHERE x.ShiftID=@s AND ISNULL(x.Del,0)<>1 AND " & laterDay & If((ownRefs And 2) <> 0, " AND ISNULL(x.OfflineRef,N'') NOT LIKE @own", "") & ")", "@s", shiftId, "@day", moment.Date, "@time", moment.TimeOfDay, "@own", own), CultureInfo.InvariantCulture)
        If late > 0 Then reasons.Add(New SilaWebRejection(DesktopShiftLateDocsCode, late.ToString(CultureInfo.InvariantCulture)))
    End Sub

    ''' <summary>
    ''' Returns a new list holding the review's reasons plus a currency-order rejection with detail
    ''' "kind". A Nothing review yields an empty list without that rejection.
    ''' </summary>
    Private Shared Function DesktopCurrencyReasons(ByVal review As DesktopReview) As List(Of SilaWebRejection)
        Dim out As New List(Of SilaWebRejection)()
        If review Is Nothing Then Return out
        out.AddRange(review.Reasons)
        out.Add(New SilaWebRejection(DesktopCurrencyOrderCode, "kind"))
        Return out
    End Function

    ''' <summary>
    ''' Returns Nothing for rows outside the desktop lane. Otherwise it collects non-fatal findings
    ''' in Reasons, while an inconsistent offline.local_date throws.
    ''' </summary>
    Friend Shared Function ReviewDesktopDocument(ByVal c As SqlClient.SqlConnection, ByVal tx As SqlClient.SqlTransaction, ByVal row As DataRow, ByVal body As Newtonsoft.Json.Linq.JObject) As DesktopReview
        If Not IsDesktopRow(row) Then Return Nothing
        Dim review As New DesktopReview()
        ' Without a LocalDate value the date checks are skipped and both dates stay unset, which
        ' makes DesktopReviewJson return an empty object.
        If row.Table.Columns.Contains("LocalDate") AndAlso Not IsDBNull(row("LocalDate")) Then
            review.CapturedDate = Convert.ToDateTime(row("LocalDate"), CultureInfo.InvariantCulture).Date
            review.EffectiveDate = review.CapturedDate
            Dim offline As Newtonsoft.Json.Linq.JObject = TryCast(body("offline"), Newtonsoft.Json.Linq.JObject)
            Dim token As Newtonsoft.Json.Linq.JToken = If(offline Is Nothing, Nothing, offline("local_date"))
            Dim parsed As DateTime
            ' offline.local_date is optional. When it is present and not null, it must be a
            ' yyyy-MM-dd string for the same day as the stored LocalDate; any other type, format
            ' or day rejects the whole envelope.
            If token IsNot Nothing AndAlso token.Type <> Newtonsoft.Json.Linq.JTokenType.Null AndAlso (token.Type <> Newtonsoft.Json.Linq.JTokenType.String OrElse Not DateTime.TryParseExact(CStr(token), "yyyy-MM-dd", CultureInfo.InvariantCulture, DateTimeStyles.None, parsed) OrElse DateTime.Compare(parsed.Date, review.CapturedDate.Value) <> 0) Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "offline.local_date")
            ' One day ahead of the server date is tolerated: with today the 10th, a captured 11th
            ' passes, while the 12th is flagged, saved as today and marked corrected.
            If DateTime.Compare(review.CapturedDate.Value, DateTime.Today.AddDays(1)) > 0 Then
                review.Reasons.Add(New SilaWebRejection(DesktopDateFutureCode, "offline.local_date"))
                review.EffectiveDate = DateTime.Today
                review.DateCorrected = True
            End If
            ' The lock test uses the effective date, so a corrected future date is tested as
            ' today.
            review.PeriodLocked = DesktopPeriodLocked(c, tx, review.EffectiveDate.Value)
            If review.PeriodLocked Then review.Reasons.Add(New SilaWebRejection(DesktopPeriodLockedCode, "offline.local_date"))
        End If
        ' Drift in either direction counts; only a magnitude above DesktopClockDriftLimitSeconds
        ' adds the reason.
        If row.Table.Columns.Contains("ClockDriftSeconds") AndAlso Not IsDBNull(row("ClockDriftSeconds")) AndAlso Math.Abs(Convert.ToInt64(row("ClockDriftSeconds"), CultureInfo.InvariantCulture)) > DesktopClockDriftLimitSeconds Then
            review.Reasons.Add(New SilaWebRejection(DesktopClockDriftCode, "offline.captured_utc"))
        End If
        TakeDesktopLaneReasons(review.Reasons)
        Return review
    End Function

    ''' <summary>
    ''' The date is locked when it falls on or before the latest ToDate of a non-deleted period with
    ''' TarheelCompleted=1, or strictly before the latest YearStartDate. Each query yields NULL when
    ''' a column it needs is absent, and that leaves its test false. Example: a ToDate on the 31st
    ''' locks the 31st but not the following 1st.
    ''' </summary>
    Private Shared Function DesktopPeriodLocked(ByVal c As SqlClient.SqlConnection, ByVal tx As SqlClient.SqlTransaction, ByVal documentDate As DateTime) As Boolean
        Dim closed As Object = VelratoStoreRepository.Scalar(c, tx, "SELECT CASE WHEN COL_LENGTH(N'dbo.TblFinancialStatementPeriod',N'TarheelCompleted') IS NULL OR COL_LENGTH(N'dbo.TblFinancialStatementPeriod',N'ToDate') IS NULL OR COL_LENGTH(N'dbo.TblFinancialStatementPeriod',N'Del') IS NULL THEN NULL ELSE (SELECT MAX(ToDate) FROM dbo.TblFinancialStatementPeriod WHERE ISNULL(Del,0)=0 AND ISNULL(TarheelCompleted,0)=1) END")
        If closed IsNot Nothing AndAlso Not IsDBNull(closed) AndAlso DateTime.Compare(documentDate.Date, Convert.ToDateTime(closed, CultureInfo.InvariantCulture).Date) <= 0 Then Return True
        Dim owner As Object = VelratoStoreRepository.Scalar(c, tx, "SELECT CASE WHEN COL_LENGTH(N'dbo.TblProgSetting',N'YearStartDate') IS NULL THEN NULL ELSE (SELECT MAX(YearStartDate) FROM dbo.TblProgSetting) END")
        Return owner IsNot Nothing AndAlso Not IsDBNull(owner) AndAlso DateTime.Compare(documentDate.Date, Convert.ToDateTime(owner, CultureInfo.InvariantCulture).Date) < 0
    End Function

    ''' <summary>
    ''' Only draft lines with at least one serial are checked. Each conflict becomes a reason whose
    ''' detail is the trimmed item name (empty when Nothing), a dash and the serial.
    ''' </summary>
    Private Shared Sub DesktopSerialReview(ByVal c As SqlClient.SqlConnection, ByVal tx As SqlClient.SqlTransaction, ByVal kind As Integer, ByVal draft As VelratoInvoiceEntryDraft, ByVal review As DesktopReview)
        If review Is Nothing OrElse draft Is Nothing Then Return
        For Each line As VelratoInvoiceEntryLineDraft In draft.Items
            If line.Serials Is Nothing OrElse line.Serials.Count = 0 Then Continue For
            For Each bad As VelratoOfflineSerials.Conflict In VelratoOfflineSerials.CheckLine(c, tx, kind, line.ItemId, line.Serials)
                review.Reasons.Add(New SilaWebRejection(bad.Code, (If(line.ItemName, "")).Trim() & " — " & bad.Serial))
            Next
        Next
    End Sub

    ''' <summary>
    ''' expiry and serials are cleared first so they return Nothing whenever a check does not apply.
    ''' The expiry-setting and serial-licence lookups are cached in state, so each runs at most once
    ''' per document however many lines it has.
    ''' </summary>
    Private Shared Sub DesktopStockLine(ByVal c As SqlClient.SqlConnection, ByVal tx As SqlClient.SqlTransaction, ByVal kind As Integer, ByVal store As Integer, ByVal line As Newtonsoft.Json.Linq.JObject, ByVal path As String, ByVal item As Integer, ByVal cat As DataRow, ByVal quantity As Decimal, ByVal state As DesktopStockLines, ByRef expiry As Date?, ByRef serials As List(Of String))
        expiry = Nothing
        serials = Nothing
        If Convert.ToInt64(cat("HasExpiry")) <> 0 Then
            If Not state.ExpiryEnabled.HasValue Then state.ExpiryEnabled = ExpiryDatesEnabled(c, tx)
            If state.ExpiryEnabled.Value Then
                ' A supplied expiry is parsed from the line. Otherwise kinds 6 and 10 leave it
                ' empty, and other kinds take NearestExpiry for the item in this store.
                If Present(line, "expiry") Then
                    expiry = DateOf(line, "expiry", path & "expiry", True)
                ElseIf kind <> 6 AndAlso kind <> 10 Then
                    expiry = NearestExpiry(c, tx, item, store)
                End If
            End If
        End If
        ' Serials are read only for kinds that ScreenKind accepts and only when licensed;
        ' otherwise they are ignored without error.
        If Present(line, "serials") AndAlso VelratoOfflineSerials.ScreenKind(kind) Then
            If Not state.SerialLicensed.HasValue Then state.SerialLicensed = SerialNumbersLicensed()
            If state.SerialLicensed.Value Then
                serials = SerialsOf(line, path, state.DocumentSerials)
                ' The cap is quantity times the category's UnitKmia, e.g. quantity 2 with UnitKmia
                ' 12 allows up to 24 serials. An empty list is returned as Nothing.
                If serials.Count > quantity * Convert.ToDecimal(cat("UnitKmia")) Then Throw New SilaWebRejection("WEB_SERIAL_COUNT", path & "serials")
                If serials.Count = 0 Then serials = Nothing
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds the date part of the review reply: an empty object when nothing was captured,
    ''' local_date otherwise, and saved_date only after a correction. For example, a captured 12th
    ''' saved as the 10th yields both fields.
    ''' </summary>
    Friend Shared Function DesktopReviewJson(ByVal review As DesktopReview) As Newtonsoft.Json.Linq.JObject
        Dim out As New Newtonsoft.Json.Linq.JObject()
        If review Is Nothing OrElse Not review.CapturedDate.HasValue Then Return out
        out.Add("local_date", review.CapturedDate.Value.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture))
        If review.DateCorrected AndAlso review.EffectiveDate.HasValue Then out.Add("saved_date", review.EffectiveDate.Value.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture))
        Return out
    End Function

    ''' <summary>
    ''' Selects the accepted receipt keys. It uses the plain set when offline capture is not allowed
    ''' and the offline set when it is, adding the desktop extras and party_ref while desktop
    ''' requests are active.
    ''' </summary>
    Private Shared Function ReceiptFieldNames(ByVal offlineAllowed As Boolean) As IEnumerable(Of String)
        If Not offlineAllowed Then Return ReceiptFields
        If desktopRequestActive Then Return OfflineReceiptFields.Concat(DesktopReceiptExtraFields).Concat(New String() {"party_ref"})
        Return OfflineReceiptFields
    End Function

    ''' <summary>
    ''' Exposes batchApproveActive read-only to code in the same assembly.
    ''' </summary>
    Friend Shared ReadOnly Property DesktopBatchApproveRunning As Boolean
        Get
            Return batchApproveActive
        End Get
    End Property

    ''' <summary>
    ''' Always reads holder("time"); field only names the path in the error. Accepts hh:mm or
    ''' hh:mm:ss in invariant culture and rejects any non-string or other format.
    ''' </summary>
    Private Shared Function DesktopReminderTime(ByVal holder As Newtonsoft.Json.Linq.JObject, ByVal field As String) As TimeSpan
        Dim token As Newtonsoft.Json.Linq.JToken = holder("time"), parsed As TimeSpan
        If token Is Nothing OrElse token.Type <> Newtonsoft.Json.Linq.JTokenType.String OrElse Not TimeSpan.TryParseExact(CStr(token), New String() {"hh\:mm", "hh\:mm\:ss"}, CultureInfo.InvariantCulture, parsed) Then Throw New SilaWebRejection("WEB_DATE_INVALID", field)
        Return parsed
    End Function

    ''' <summary>
    ''' Resolves one invoice reference to sheet and document ids. It returns 0 when neither a ref
    ''' nor a positive id is given, 1 for a live TblFatora row, 2 when that row's DocumentWait is 1,
    ''' and 3 when something was named but did not resolve. docSheet and docId are non-zero only for
    ''' states 1 and 2.
    ''' </summary>
    Private Shared Function DesktopInvoiceTarget(ByVal c As SqlClient.SqlConnection, ByVal tx As SqlClient.SqlTransaction, ByVal device As String, ByVal holder As Newtonsoft.Json.Linq.JObject, ByVal refName As String, ByVal idName As String, ByVal path As String, ByVal sheetHint As Long, ByRef docSheet As Long, ByRef docId As Long) As Integer
        docSheet = 0L
        docId = 0L
        Dim supplied As Long = If(Present(holder, idName), Id(holder, idName, path & idName, False), 0L)
        ' A bare id is usable only with a sheet hint. The error names invoice_sheet_id at top
        ' level, or sheet_id inside an invoice_links entry.
        If Not Present(holder, refName) Then
            If supplied <= 0L Then Return 0
            If sheetHint <= 0L Then Throw New SilaWebRejection("WEB_ID_REQUIRED", path & (If(path = "", "invoice_sheet_id", "sheet_id")))
            docSheet = sheetHint
            docId = supplied
        Else
            ' Ref and a positive id are mutually exclusive.
            If supplied > 0L Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", path & refName)
            Dim invoiceRef As String = Text(holder, refName, 40, path & refName)
            ' The ref must be 1–30 digits, a dash and a 2–3 digit suffix equal to this device,
            ' e.g. "1207-04" for device "04". Refs from other devices are rejected.
            If Not Regex.IsMatch(invoiceRef, "^[0-9]{1,30}-[0-9]{2,3}$") OrElse Not invoiceRef.EndsWith("-" & device, System.StringComparison.Ordinal) Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", path & refName)
            ' Among document-producing request kinds, a done request beats one awaiting approval,
            ' and then the most recently received wins.
            Dim tx1 As DataTable = VelratoStoreRepository.Table(c, tx, "SELECT TOP(1) ISNULL(SheetID,0) SheetID,ISNULL(DocumentID,0) DocumentID FROM sila_web.Request WHERE Origin='desktop' AND OfflineDevice=@d AND OfflineRef=@r AND State IN('done','awaiting_approval') AND ISNULL(DocumentID,0)>0 AND Kind IN('sale.invoice','sale.return','purchase.invoice','purchase.return','sale.quotation','sale.supplyorder','purchase.quotation','purchase.order','stock.transfer','stock.issue','stock.receipt','stock.opening','manufacturing.create') ORDER BY CASE WHEN State='done' THEN 0 ELSE 1 END,ReceivedUtc DESC", "@d", device, "@r", invoiceRef)
            If tx1.Rows.Count = 1 Then
                docSheet = CLng(NumberOf(tx1.Rows(0), "SheetID"))
                docId = CLng(NumberOf(tx1.Rows(0), "DocumentID"))
            Else
                ' Falls back to TblFatora.OfflineRef. sp_executesql keeps the column name out of
                ' the outer batch, so the batch compiles when the column is absent and simply
                ' returns no rows. The lowest FatoraID wins.
                Dim box As DataTable = VelratoStoreRepository.Table(c, tx, "IF COL_LENGTH(N'dbo.TblFatora',N'OfflineRef') IS NOT NULL EXEC sys.sp_executesql N'SELECT TOP(1) DocumentType SheetID,FatoraID DocumentID FROM dbo.TblFatora WHERE OfflineRef=@r AND ISNULL(Del,0)=0 ORDER BY FatoraID',N'@r nvarchar(40)',@r=@r", "@r", invoiceRef)
                If box.Rows.Count = 1 Then
                    docSheet = CLng(NumberOf(box.Rows(0), "SheetID"))
                    docId = CLng(NumberOf(box.Rows(0), "DocumentID"))
                End If
            End If
            ' A match on a sheet other than the hint is discarded and ends as state 3.
            If docId > 0L AndAlso sheetHint > 0L AndAlso docSheet <> sheetHint Then
                docSheet = 0L
                docId = 0L
            End If
        End If
        ' Every candidate, including a bare id with a hint, must exist as a non-deleted TblFatora
        ' row of that sheet. Otherwise the outputs are cleared and 3 is returned.
        If docId > 0L AndAlso docSheet > 0L Then
            Dim row As DataTable = VelratoStoreRepository.Table(c, tx, "SELECT ISNULL(DocumentWait,0) Waiting FROM dbo.TblFatora WHERE FatoraID=@f AND DocumentType=@s AND ISNULL(Del,0)=0", "@f", docId, "@s", docSheet)
            If row.Rows.Count = 1 Then Return If(NumberOf(row.Rows(0), "Waiting") = 1D, 2, 1)
        End If
        docSheet = 0L
        docId = 0L
        Return 3
    End Function

    ''' <summary>
    ''' Resolves the receipt's invoice, expense invoice and optional invoice_links. invoiceCheck
    ''' always accepts state 1, and accepts state 2 only when postedOnly is False. waiting reports
    ''' any state 2 and missing any state 3 across all targets, whether accepted or not; state 0
    ''' sets neither.
    ''' </summary>
    Private Shared Function DesktopReceiptLinks(ByVal c As SqlClient.SqlConnection, ByVal tx As SqlClient.SqlTransaction, ByVal device As String, ByVal body As Newtonsoft.Json.Linq.JObject, ByVal postedOnly As Boolean, ByRef waiting As Boolean, ByRef missing As Boolean) As SilaReceiptReplayFields
        Dim out As New SilaReceiptReplayFields() With {.InvoiceSheetId = Id(body, "invoice_sheet_id", "invoice_sheet_id", False)}
        Dim sheetId As Long, docId As Long
        Dim invoiceCheck As New Func(Of Integer, Boolean)(Function(v As Integer) v = 1 OrElse (v = 2 AndAlso Not postedOnly))
        Dim rawInvoiceId As Long
        Dim oneWaiting As New List(Of Integer)()
        Dim invoiceState As Integer = DesktopInvoiceTarget(c, tx, device, body, "invoice_ref", "invoice_id", "", out.InvoiceSheetId, sheetId, docId)
        oneWaiting.Add(invoiceState)
        If invoiceCheck(invoiceState) Then
            out.InvoiceId = docId
            ' When the body gives no invoice_sheet_id, the resolved sheet fills it in and then
            ' serves as the expense lookup's sheet hint.
            If out.InvoiceSheetId <= 0L Then out.InvoiceSheetId = sheetId
        End If
        ' docId is kept here because the expense lookup overwrites it, and the single-link
        ' fallback below needs the main invoice's id.
        rawInvoiceId = docId
        Dim expenseState As Integer = DesktopInvoiceTarget(c, tx, device, body, "expense_invoice_ref", "expense_invoice_id", "", out.InvoiceSheetId, sheetId, docId)
        ' A waiting expense target is treated as posted when ManufacturingDraftTarget returns True
        ' for it.
        If expenseState = 2 AndAlso ManufacturingDraftTarget(c, tx, sheetId, docId) Then expenseState = 1
        oneWaiting.Add(expenseState)
        If invoiceCheck(expenseState) Then
            out.ExpenseInvoiceId = docId
            If out.InvoiceSheetId <= 0L Then out.InvoiceSheetId = sheetId
        End If
        If Present(body, "invoice_links") Then
            Dim links As Newtonsoft.Json.Linq.JArray = TryCast(body("invoice_links"), Newtonsoft.Json.Linq.JArray)
            ' At most 50 links are allowed. Each must be an object with only sheet_id, ref and id,
            ' and an entry naming nothing (state 0) is an error rather than skipped.
            If links Is Nothing OrElse links.Count > 50 Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "invoice_links")
            out.InvoiceLinks = New List(Of KeyValuePair(Of Long, Long))()
            For i As Integer = 0 To links.Count - 1
                Dim row As Newtonsoft.Json.Linq.JObject = TryCast(links(i), Newtonsoft.Json.Linq.JObject)
                Dim path As String = "invoice_links[" & i.ToString(CultureInfo.InvariantCulture) & "]."
                If row Is Nothing Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "invoice_links")
                Allow(row, path, "sheet_id", "ref", "id")
                Dim state As Integer = DesktopInvoiceTarget(c, tx, device, row, "ref", "id", path, Id(row, "sheet_id", path & "sheet_id", False), sheetId, docId)
                If state = 0 Then Throw New SilaWebRejection("WEB_ID_REQUIRED", path & "ref")
                oneWaiting.Add(state)
                If invoiceCheck(state) Then out.InvoiceLinks.Add(New KeyValuePair(Of Long, Long)(sheetId, docId))
            Next
        ElseIf invoiceCheck(invoiceState) AndAlso rawInvoiceId > 0L AndAlso out.InvoiceSheetId > 0L Then
            out.InvoiceLinks = New List(Of KeyValuePair(Of Long, Long))() From {New KeyValuePair(Of Long, Long)(out.InvoiceSheetId, rawInvoiceId)}
        End If
        waiting = oneWaiting.Contains(2)
        missing = oneWaiting.Contains(3)
        Return out
    End Function

    Private Shared Function DesktopReceiptReplay(ByVal c As SqlClient.SqlConnection, ByVal tx As SqlClient.SqlTransaction, ByVal request As DataRow, ByVal body As Newtonsoft.Json.Linq.JObject, ByVal draft As VelratoReceiptEntryDraft, ByVal reasons As List(Of SilaWebRejection)) As SilaReceiptReplayFields
        ' Returns Nothing, skipping all desktop receipt handling, unless desktop requests are
        ' active, the row is from the desktop lane and the body carries at least one desktop extra
        ' field.
        If Not desktopRequestActive OrElse Not IsDesktopRow(request) OrElse Not DesktopReceiptExtraFields.Any(Function(key As String) Present(body, key)) Then Return Nothing
        Dim waiting As Boolean, missing As Boolean
        ' postedOnly True keeps waiting invoices unlinked; they only add a reason.
        Dim out As SilaReceiptReplayFields = DesktopReceiptLinks(c, tx, Convert.ToString(request("OfflineDevice"), CultureInfo.InvariantCulture), body, True, waiting, missing)
        ' At most one link reason is added, and waiting takes precedence over missing.
        If waiting Then
            reasons.Add(New SilaWebRejection(DesktopInvoiceWaitingCode, "invoice_ref"))
        ElseIf missing Then
            reasons.Add(New SilaWebRejection(DesktopInvoiceMissingCode, "invoice_ref"))
        End If
        Dim name As Newtonsoft.Json.Linq.JToken = body("credit_account_name")
        ' A null credit_account_name is ignored; a non-string value or one over 400 characters
        ' throws.
        If name IsNot Nothing AndAlso name.Type <> Newtonsoft.Json.Linq.JTokenType.Null Then
            If name.Type <> Newtonsoft.Json.Linq.JTokenType.String OrElse CStr(name).Length > 400 Then Throw New SilaWebRejection("WEB_TEXT_INVALID", "credit_account_name")
            out.CreditAccountName = CStr(name)
        End If
        If Present(body, "reminder") Then
            Dim reminder As Newtonsoft.Json.Linq.JObject = TryCast(body("reminder"), Newtonsoft.Json.Linq.JObject)
            If reminder Is Nothing Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "reminder")
            ' Each reminder key is optional, and keys other than date, time and note are refused.
            ' The note is capped at 500 characters.
            Allow(reminder, "reminder.", "date", "time", "note")
            If Present(reminder, "date") Then out.ReminderDate = HeaderDateValue(reminder("date"), "reminder.date", False)
            If Present(reminder, "time") Then out.ReminderTime = DesktopReminderTime(reminder, "reminder.time")
            If Present(reminder, "note") Then out.ReminderNote = Text(reminder, "note", 500, "reminder.note")
        End If
        ' local_amount is accepted only for a positive foreign-currency receipt. It is rejected
        ' when it is not positive, when the draft amount is absent or not positive, or when the
        ' draft currency is the base currency.
        If Present(body, "local_amount") Then
            Dim fx As Decimal = Amount(body, "local_amount", "local_amount", True)
            If fx <= 0D OrElse draft.Amount.GetValueOrDefault() <= 0D OrElse draft.CurrID = BaseCurrency(c, tx) Then Throw New SilaWebRejection("WEB_AMOUNT_INVALID", "local_amount")
            out.LocalAmount = fx
        End If
        DesktopDriverPayment(c, tx, request, body, draft, out, reasons)
        Return out
    End Function

    ''' <summary>
    ''' Returns Nothing for a Nothing or empty list. Otherwise each settlement becomes one entry
    ''' under currency_settlement, with its amount formatted by Amount3Text and side set to "loss"
    ''' or "profit" from the Loss flag.
    ''' </summary>
    Private Shared Function DesktopSettlementJson(ByVal settlements As List(Of SilaReceiptCurrencySettlement)) As Newtonsoft.Json.Linq.JObject
        If settlements Is Nothing OrElse settlements.Count = 0 Then Return Nothing
        Dim rows As New Newtonsoft.Json.Linq.JArray()
        For Each row As SilaReceiptCurrencySettlement In settlements
            rows.Add(New Newtonsoft.Json.Linq.JObject(New Newtonsoft.Json.Linq.JProperty("account_id", row.AccountId), New Newtonsoft.Json.Linq.JProperty("cost_center_id", row.CostCenterId), New Newtonsoft.Json.Linq.JProperty("amount", Amount3Text(row.Amount)), New Newtonsoft.Json.Linq.JProperty("side", If(row.Loss, "loss", "profit"))))
        Next
        Return New Newtonsoft.Json.Linq.JObject(New Newtonsoft.Json.Linq.JProperty("currency_settlement", rows))
    End Function
End Class
