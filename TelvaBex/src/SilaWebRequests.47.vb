' Validates and saves two kinds of desktop-captured documents, plus a driver-payment link, all
' inside the caller's SqlConnection and transaction. DesktopReservation and DesktopMarbleWage
' follow the same path: check the kind and the permissions, stamp the offline identity, return any
' earlier outcome for a replayed request, validate the body, and then write the document. Problems
' that should not refuse the request are collected in a reasons list instead of being thrown, and
' that list is passed to CompleteOffline so the document waits for approval. DesktopReservation
' fills TblEsal and TblQaidNo rows through ReservationPut and commits them with
' VelratoReceiptFastSave, building the journal lines lazily. DesktopMarbleWage delegates the save
' to SilaMarbleFactoryService and then reads the accrual back by its source id.
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaWebRequests

#Region "Logistics posting"

    ''' <summary>
    ''' Character limit for the note and for welvezo string values.
    ''' </summary>
    Private Const ImportMaxCellChars As Integer = 4000

    ' a marble daily wage that cannot be created (module off, no journal sheet)

    ' welvezo.* overrides: a closed set of column names, never free-form SQL.

    ' welvezo.driver_reservation links a payment to a reservation, addressed either
    ' by the Desktop ref it was captured under or by sheet_id + id. A link that
    ' cannot be found becomes a waiting reason.
    Private Shared Sub DesktopDriverPayment(
        c As SqlConnection, tx As SqlTransaction,
        request As DataRow, body As JObject,
        draft As VelratoReceiptEntryDraft, r As SilaReceiptReplayFields,
        reasons As List(Of SilaWebRejection))
        ' With neither driver key present, nothing on r is touched, so driver fields stay optional
        ' for every other payment.
        If Not (Present(body, "driver_id") OrElse Present(body, "driver_reservation")) Then Return
        ' Driver fields belong only to a draft whose FormTypeNumber is 9; on any other draft, or
        ' with no draft, the rejection names driver_id if it was sent, else driver_reservation.
        If draft Is Nothing OrElse draft.FormTypeNumber <> 9 Then _
            Throw New SilaWebRejection("WEB_INVALID_ENVELOPE",
                If(Present(body, "driver_id"), "driver_id", "driver_reservation"))
        If Present(body, "driver_id") Then
            r.DriverId = Id(body, "driver_id", "driver_id", True)
        End If
        ' A payment may carry driver_id alone; the reservation lookup below runs only when
        ' driver_reservation is sent.
        If Not Present(body, "driver_reservation") Then Return
        Dim res = TryCast(body("driver_reservation"), JObject)
        ' A string, number or array sent as driver_reservation fails the TryCast and is refused as
        ' an envelope error.
        If res Is Nothing Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "driver_reservation")
        Allow(res, "driver_reservation.", "sheet_id", "ref", "id")
        ' This is the device code of the current request; references captured on any other device
        ' fail the suffix check below.
        Dim ownDevice = Convert.ToString(request("OfflineDevice"), CultureInfo.InvariantCulture)
        ' sheet_id is optional at this point; only the id branch insists on it, and the ref branch
        ' ignores it.
        Dim resSheet As Long = Id(res, "sheet_id", "driver_reservation.sheet_id", False)
        ' Both ids start at zero, and a zero left in either one after lookup turns the link into a
        ' waiting reason rather than a rejection.
        Dim resSheetId As Long = 0
        Dim resDocumentId As Long = 0
        If Present(res, "ref") Then
            ' ref and id are alternative ways to address the reservation, so sending both is
            ' refused.
            If Present(res, "id") Then _
                Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "driver_reservation.ref")
            ' After the 40-character cap, the ref must be 1 to 30 digits, a dash and 2 or 3 digits
            ' ending in "-" plus the own device; for device "07", "1234-07" passes, "1234-7" fails
            ' the pattern and "1234-08" fails the suffix.
            Dim resRef = Text(res, "ref", 40, "driver_reservation.ref")
            ' the composite is "{voucher}-{device}" with the same device suffix as
            ' this request's own offline ref
            If Not Regex.IsMatch(resRef, "^[0-9]{1,30}-[0-9]{2,3}$") _
                OrElse Not resRef.EndsWith("-" & ownDevice, StringComparison.Ordinal) Then _
                Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "driver_reservation.ref")
            ' the reservation is found by the (device, ref) stamped when its own
            ' request captured it
            Dim scanned = VelratoStoreRepository.Table(c, tx,
                "SELECT TOP(1) ISNULL(SheetID,0) SheetID,ISNULL(DocumentID,0) DocumentID" &
                " FROM sila_web.Request" &
                " WHERE Origin='desktop' AND OfflineDevice=@d AND OfflineRef=@r" &
                " AND Kind=@k AND State IN('done','awaiting_approval')" &
                " AND ISNULL(DocumentID,0)>0" &
                " ORDER BY CASE WHEN State='done' THEN 0 ELSE 1 END,ReceivedUtc DESC",
                "@d", ownDevice, "@r", resRef, "@k", ReservationKind)
            ' TOP(1) prefers a done request over one awaiting approval, then the newest; with no
            ' matching row both ids stay zero.
            If scanned.Rows.Count = 1 Then
                resSheetId = Convert.ToInt64(NumberOf(scanned.Rows(0), "SheetID"))
                resDocumentId = Convert.ToInt64(NumberOf(scanned.Rows(0), "DocumentID"))
            End If
        Else
            ' Addressing by id requires a positive sheet_id, and a missing one is a hard
            ' rejection, unlike an unresolved ref.
            resDocumentId = Id(res, "id", "driver_reservation.id", True)
            If resSheet <= 0 Then _
                Throw New SilaWebRejection("WEB_ID_REQUIRED", "driver_reservation.sheet_id")
            resSheetId = resSheet
        End If
        ' Whichever branch produced the ids, the document must be a non-deleted TblEsal row under
        ' that sheet, and the sheet must be of DocumentType 21; AndAlso skips the query when
        ' either id is zero.
        If resDocumentId > 0 AndAlso resSheetId > 0 AndAlso CountOf(c, tx,
            "SELECT COUNT(*) FROM dbo.TblEsal e JOIN dbo.TblSheet s" &
            " ON s.SheetID=e.DocumentType WHERE e.EsalID=@e AND e.DocumentType=@s" &
            " AND s.DocumentType=21 AND ISNULL(e.Del,0)<>1",
            "@e", resDocumentId, "@s", resSheetId) = 1 Then
            ' The link is written onto r only when exactly one such row exists; otherwise r keeps
            ' whatever it held before.
            r.DriverReservationSheetId = resSheetId
            r.DriverReservationId = resDocumentId
        Else
            ' An unresolved reservation is added to the reasons list instead of thrown, so the
            ' payment can still be saved and wait.
            reasons.Add(New SilaWebRejection(DesktopReservationMissingCode, "driver_reservation"))
        End If
    End Sub

    ''' <summary>
    ''' desktop_captured lane: a receipt reservation — header, cash box, credit
    ''' account, discount, naqaba/balady/driver amounts, invoice links, the welvezo.*
    ''' columns, branch and project. Any waiting reason keeps the document waiting
    ''' for approval.
    ''' </summary>
    Private Shared Function DesktopReservation(
        c As SqlConnection, tx As SqlTransaction,
        request As DataRow, user As WebUser, body As JObject, connectionString As String) As Outcome

        ' Only desktop-origin request rows may use this lane.
        If Not IsDesktopRow(request) Then Throw New SilaWebRejection("WEB_KIND_NOT_AVAILABLE", "kind")
        Allow(body, "", DesktopReservationFields)
        ' Administrators skip the group check. Others need exactly one matching TblUser row whose
        ' group has BarAllowConfirmGarmetraAmal non-zero.
        If Not SilaOfflineActor.IsSilaAdministrator(user.UserNo) AndAlso CountOf(c, tx,
            "SELECT COUNT(*) FROM dbo.TblUser u JOIN dbo.TblSecurity g ON g.GroupNo=u.GroupNo" &
            " WHERE u.UserNo=@u AND ISNULL(g.BarAllowConfirmGarmetraAmal,0)<>0",
            "@u", user.UserNo) <> 1 Then
            Throw New SilaWebRejection("WEB_PERMISSION_DENIED", "kind")
        End If

        ' An envelope without offline data is refused before anything is stamped.
        Dim offline = OfflineOf(body)
        If offline Is Nothing Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "offline")
        ' The offline identity is stamped on the request before the duplicate check, so a replay
        ' of the same capture returns the earlier outcome instead of creating a second receipt.
        StampOffline(c, tx, request, offline)
        Dim duplicate = OfflineDuplicate(c, tx, request, offline, LockFamilyReceipt, 21)
        If duplicate IsNot Nothing Then Return duplicate

        ' The header account reference is resolved before account_id is read below.
        ResolveHeaderRef(c, tx, request, body, offline, "account_ref")
        ' The sheet must belong to form 21, the same form number used for the duplicate check and
        ' for the fast save.
        Dim sheetRow = Sheet(c, tx, user, Id(body, "sheet_id", "sheet_id", False), 21)
        Dim sheetId = CInt(sheetRow("SheetID"))
        Dim numberTable = Convert.ToString(sheetRow("TblNoName"), CultureInfo.InvariantCulture).Trim
        ' The number table name comes from the sheet row and must pass IsSafeNumberTable before it
        ' is handed to the fast save.
        If Not VelratoReceiptFastSave.IsSafeNumberTable(numberTable) Then _
            Throw New SilaWebRejection("WEB_NUMBER_TABLE_INVALID", "sheet_id")

        ' Throws refuse the whole request, while entries in this list only keep the saved document
        ' waiting.
        Dim reasons As New List(Of SilaWebRejection)
        Dim cashBoxId = Id(body, "cash_box_id", "cash_box_id", True)
        ' The cash box is mandatory and becomes the debit side; account_id is optional, and a
        ' value of zero means none.
        If cashBoxId <= 0 Then Throw New SilaWebRejection("WEB_ACCOUNT_REQUIRED", "cash_box_id")
        DesktopAccountAccepted(c, tx, cashBoxId, "cash_box_id")
        Dim accountId = Id(body, "account_id", "account_id", False)
        If accountId > 0 Then DesktopAccountAccepted(c, tx, accountId, "account_id")
        ' a reservation between the same account is not a receipt
        If accountId > 0 AndAlso accountId = cashBoxId Then DesktopWaits(DesktopSameAccountCode, "account_id")
        ' Every amount is optional here, including the receipt amount itself.
        Dim receiptAmount = Amount(body, "amount", "amount", False)
        Dim discount = Amount(body, "discount", "discount", False)
        Dim naqabaAmount = Amount(body, "naqaba_amount", "naqaba_amount", False)
        Dim baladyAmount = Amount(body, "balady_amount", "balady_amount", False)
        Dim driverAmount = Amount(body, "driver_amount", "driver_amount", False)
        ' driver_cost counts only when it is present and true.
        Dim driverCost = Present(body, "driver_cost") AndAlso Bool(body, "driver_cost", "driver_cost")
        ' An absent note is stored as an empty string, and a sent note is capped at
        ' ImportMaxCellChars.
        Dim note = If(Present(body, "note"), Text(body, "note", ImportMaxCellChars, "note"), "")

        ' The overrides come back sorted by ordinal name, which fixes the order in which they are
        ' applied later.
        Dim welvezo = ReservationColumnsOf(body)
        Dim reservationType = ReservationInt(welvezo, "WelvezoHajezType")
        ' ReservationInt also parses string overrides, so 1, "1" or 1.9 all truncate to 1 for the
        ' driver-worker test.
        Dim reservationCancel = ReservationInt(welvezo, "WelvezoAlsefa")
        ' This needs both welvezo values equal to 1 and an account. ReservationInt gives -1 for an
        ' absent or null override, so missing overrides leave it false.
        Dim driverIsWorker = reservationType = 1 AndAlso reservationCancel = 1 AndAlso accountId <> 0

        ' These three tree ids come from the sheet row; the check below decides which of them must
        ' be positive.
        Dim naqabaTreeId = Convert.ToInt64(NumberOf(sheetRow, "TreeID_NaqabaNisba"))
        Dim baladyTreeId = Convert.ToInt64(NumberOf(sheetRow, "TreeID_BaladyNisba"))
        Dim driverTreeId = Convert.ToInt64(NumberOf(sheetRow, "TreeID_DriverNisba"))
        ' Naqaba and balady accounts are always required; the driver account is required only for
        ' a driver cost when the driver is not a worker. For example, driverCost with both
        ' overrides at 1 and account 5 passes even when driverTreeId is 0.
        If naqabaTreeId <= 0 OrElse baladyTreeId <= 0 OrElse (driverCost AndAlso Not driverIsWorker AndAlso driverTreeId <= 0) Then
            Throw New SilaWebRejection("WEB_ACCOUNT_REQUIRED", "sheet_id")
        End If
        ' The allowed-discount account is read from the first TblTreeStatic row, and a missing row
        ' gives 0.
        Dim discountRuleTree = Convert.ToInt64(Convert.ToDecimal(If(VelratoStoreRepository.Scalar(c, tx,
            "SELECT TOP(1) ISNULL(TreeID_AlKhasmAlMasmoh,0) FROM dbo.TblTreeStatic"), 0),
            CultureInfo.InvariantCulture))
        ' A non-zero discount needs both the discount rule account and a credit account; a zero
        ' discount needs neither.
        If discount <> 0D Then
            If discountRuleTree <= 0 OrElse accountId <= 0 Then
                Throw New SilaWebRejection("WEB_ACCOUNT_REQUIRED", "discount")
            End If
        End If

        Dim costCenterId = Id(body, "cost_center_id", "cost_center_id", False)
        ' This call follows the cost center read, and it runs again after ResolveDimensions.
        TakeDesktopLaneReasons(reasons)
        Dim dims = ResolveDimensions(c, tx, user, body, "", Nothing)
        TakeDesktopLaneReasons(reasons)
        ' The project requirement is checked against both the cash box and the account, where the
        ' account may be 0.
        DemandRequiredProject(user, dims, "project_id", New Integer() {cashBoxId, accountId})

        Dim invoiceWaiting = False, invoiceMissing = False
        Dim invoices As SilaReceiptReplayFields = Nothing
        ' Invoice links are resolved only when at least one of the five invoice keys is sent;
        ' otherwise invoices stays Nothing and FatoraType is written as 0.
        If Present(body, "invoice_ref") OrElse Present(body, "invoice_id") _
            OrElse Present(body, "expense_invoice_ref") OrElse Present(body, "expense_invoice_id") _
            OrElse Present(body, "invoice_sheet_id") Then
            invoices = DesktopReceiptLinks(c, tx,
                Convert.ToString(request("OfflineDevice"), CultureInfo.InvariantCulture),
                body, True, invoiceWaiting, invoiceMissing)
            ' InvoiceLinks is cleared because the links are written separately with
            ' WriteReceiptInvoiceLinks after commit.
            invoices.InvoiceLinks = Nothing
            ' Waiting takes precedence over missing, so at most one invoice reason is added.
            If invoiceWaiting Then reasons.Add(New SilaWebRejection(DesktopInvoiceWaitingCode, "invoice_ref"))
            If invoiceMissing AndAlso Not invoiceWaiting Then _
                reasons.Add(New SilaWebRejection(DesktopInvoiceMissingCode, "invoice_ref"))
        End If

        Dim review = ReviewDesktopDocument(c, tx, request, body)
        ' the occurred date is today unless the review accepted the device's date
        Dim requestedDate = Date.Today
        ' The device's date is used only when the review returned one that was neither corrected
        ' nor inside a locked period; otherwise the server's today applies.
        If review IsNot Nothing AndAlso review.EffectiveDate.HasValue AndAlso
            Not review.DateCorrected AndAlso Not review.PeriodLocked Then
            requestedDate = review.EffectiveDate.Value.Date
        End If
        ' any reason keeps the document waiting; its links are written after approval
        Dim waiting = reasons.Count > 0
        ' A waiting document gets its invoice links deferred, and the write after commit is
        ' skipped.
        If waiting AndAlso invoices IsNot Nothing Then invoices.DeferLinks()

        Dim esalRow As DataRow = Nothing, qaidNoRow As DataRow = Nothing
        ' Both rows are created within this connection and transaction, and then filled by
        ' ReservationPut.
        VelratoReceiptFastSave.NewRowsWithin(connectionString, c, tx, esalRow, qaidNoRow)
        ' SaveTime is kept to whole seconds.
        Dim serverNow = DateTime.Now, serverTime = New TimeSpan(serverNow.Hour, serverNow.Minute, serverNow.Second)
        Dim baseCurrencyId = BaseCurrency(c, tx)

        ' Columns missing from a row's table are skipped by ReservationPut, so each put below is a
        ' no-op if the schema lacks that column.
        ReservationPut(esalRow, "DocumentType", sheetId)
        ReservationPut(esalRow, "DocumentDate", requestedDate)
        ReservationPut(esalRow, "TreeID_ma", cashBoxId)
        ' Passing Nothing stores DBNull, so a missing account or cost center leaves the column
        ' null rather than 0.
        ReservationPut(esalRow, "TreeID_da", If(accountId > 0, CType(accountId, Object), Nothing))
        ReservationPut(esalRow, "TreeCostID_ma", If(costCenterId > 0, CType(costCenterId, Object), Nothing))
        ReservationPut(esalRow, "EsalAlQema", receiptAmount)
        ReservationPut(esalRow, "EsalAlkhasm", discount)
        ReservationPut(esalRow, "EsalNote", note)
        ReservationPut(esalRow, "NaqabaQema", naqabaAmount)
        ReservationPut(esalRow, "BaladyQema", baladyAmount)
        ReservationPut(esalRow, "DriverQema", driverAmount)
        ' The flag is stored as 1 or 0; a Boolean column receives true or false through
        ' ReservationPut.
        ReservationPut(esalRow, "ChDriverCost", If(driverCost, CType(1, Object), 0))
        ReservationPut(esalRow, "SaveUser", user.UserNo)
        ReservationPut(esalRow, "SaveDate", serverNow.Date)
        ReservationPut(esalRow, "SaveTime", serverTime)
        ReservationPut(esalRow, "Del", 0)
        ReservationPut(esalRow, "DocumentWait", 0)
        ' FatoraType takes the resolved purchase invoice sheet id, else zero
        ReservationPut(esalRow, "FatoraID", 0)
        ' When invoice links were resolved this is their invoice sheet id; otherwise it is 0L.
        ReservationPut(esalRow, "FatoraType", If(invoices IsNot Nothing, invoices.InvoiceSheetId, 0L))
        ReservationPut(esalRow, "FatoraMasrofID", 0)
        ReservationPut(esalRow, "ItemID", 0)
        ReservationPut(esalRow, "WelvezoReturnQaidID", 0)
        ReservationPut(esalRow, "EsalSarfWelvezoDriver", 0)
        ReservationPut(esalRow, "EsalSarfTypeWelvezoDriver", 0)
        If Present(body, "credit_account_name") Then
            Dim creditAccountName = body("credit_account_name")
            ' credit_account_name must be a JSON string of at most 400 characters; numbers and
            ' other token types are refused.
            If creditAccountName.Type <> JTokenType.String OrElse CType(creditAccountName, String).Length > 400 Then _
                Throw New SilaWebRejection("WEB_TEXT_INVALID", "credit_account_name")
            ReservationPut(esalRow, "TreeName_da", CType(creditAccountName, String))
        End If
        ' Overrides are applied after every fixed column above, in ordinal name order. If a name
        ' in ReservationColumns matches one of those columns, the welvezo value replaces the fixed
        ' one. A null override writes DBNull.
        For Each column In welvezo
            ' For example, a welvezo DocumentWait of 1 would replace the 0 written above, and a
            ' null override would write DBNull there.
            ReservationPut(esalRow, column.Key, column.Value)
        Next
        ' Dimensions are written after the overrides, so they win over any override of the same
        ' name; ProjectItemID is written only together with a project.
        If dims.ProjectID > 0 Then ReservationPut(esalRow, "ProjectID", dims.ProjectID)
        If dims.ProjectID > 0 AndAlso dims.ProjectItemID > 0 Then ReservationPut(esalRow, "ProjectItemID", dims.ProjectItemID)
        If dims.BranchID > 0 Then ReservationPut(esalRow, "BranchID", dims.BranchID)

        ' The journal header row repeats the sheet, date, user and save stamp of the receipt row.
        ReservationPut(qaidNoRow, "DocumentType", sheetId)
        ReservationPut(qaidNoRow, "DocumentDate", requestedDate)
        ReservationPut(qaidNoRow, "SaveUser", user.UserNo)
        ReservationPut(qaidNoRow, "SaveDate", serverNow.Date)
        ReservationPut(qaidNoRow, "SaveTime", serverTime)
        ReservationPut(qaidNoRow, "Del", 0)
        ReservationPut(qaidNoRow, "DocumentWait", 0)

        Dim sheetName = Convert.ToString(sheetRow("SheetName"), CultureInfo.InvariantCulture)
        ' Absent dimensions are passed as empty strings, not zero.
        Dim dimensionTags = SilaDimensionTags.QaidFragment(
            If(dims.ProjectID > 0, CType(dims.ProjectID, Object), ""),
            If(dims.BranchID > 0, CType(dims.BranchID, Object), ""),
            If(dims.ProjectItemID > 0, CType(dims.ProjectItemID, Object), ""))
        ' fastSave is declared before the lambda so the lambda captures the variable; it is
        ' assigned below, and it refers to the request by the time JournalLines is invoked.
        Dim fastSave As VelratoReceiptFastSaveRequest = Nothing
        Dim costCenterValue = New Decimal(costCenterId)
        Dim journalLines As Func(Of String, String, List(Of String)) =
            Function(first As String, second As String) ReservationJournalLines(
                fastSave, first, second, sheetId, cashBoxId, costCenterValue, dimensionTags,
                receiptAmount, note, baseCurrencyId, discount, discountRuleTree, sheetName,
                naqabaTreeId, naqabaAmount, baladyTreeId, baladyAmount, driverCost,
                driverIsWorker, accountId, driverTreeId, driverAmount)
        ' CreditTreeID falls back to the cash box when there is no account, and in that case
        ' CreditTreeText is empty.
        fastSave = New VelratoReceiptFastSaveRequest With {
            .ConnectionString = connectionString,
            .Culture = CultureInfo.InvariantCulture, .UiCulture = CultureInfo.InvariantCulture,
            .SheetID = sheetId, .FormType = 21, .NumberTable = numberTable,
            .UserNo = user.UserNo, .TypedDocumentNo = "",
            .EsalRow = esalRow, .QaidNoRow = qaidNoRow,
            .QaidNotePrefix = sheetName & " رقم: ",
            .DebitTreeID = cashBoxId,
            .CreditTreeID = If(accountId > 0, CLng(accountId), CLng(cashBoxId)),
            .CreditTreeText = If(accountId > 0, accountId.ToString(CultureInfo.InvariantCulture), ""),
            .ProjectID = If(dims.ProjectID > 0, CType(dims.ProjectID, Object), ""),
            .ProjectItemID = If(dims.ProjectItemID > 0, CType(dims.ProjectItemID, Object), ""),
            .BranchID = If(dims.BranchID > 0, CType(dims.BranchID, Object), ""),
            .ProjectsEnabled = user.Dims.ProjectsOn,
            .BranchSessionActive = user.Dims.CurrentBranchID > 0,
            .BaseCurrencyID = baseCurrencyId, .BalanceGridTreeID = cashBoxId,
            .JournalLines = journalLines}
        ' The commit runs in the caller's transaction, so a later throw in this method rolls the
        ' receipt back together with the request.
        Dim created = VelratoReceiptFastSave.CommitWithin(fastSave, c, tx)
        ' Links are written only for a posted receipt, using the new EsalID.
        If invoices IsNot Nothing AndAlso Not waiting Then _
            SilaReceiptEntryService.WriteReceiptInvoiceLinks(c, tx, CInt(created.EsalID),
                sheetId, invoices.InvoiceSheetId, invoices.InvoiceId, invoices.ExpenseInvoiceId, Nothing)
        ' A waiting receipt keeps its draft, so it can be posted after approval.
        If waiting Then PreserveReceiptDraft(c, tx, sheetId, created.EsalID, created.QaidID, CInt(baseCurrencyId))
        Dim outcomeFinal = New Outcome With {
            .SheetID = sheetId, .DocumentID = created.EsalID,
            .DocumentNo = created.DocumentNo, .QaidID = created.QaidID,
            .Posted = Not waiting, .Family = LockFamilyReceipt}
        ' CompleteOffline receives the reasons list, and any entry in it leaves the outcome
        ' waiting.
        CompleteOffline(c, tx, offline, "TblEsal", "EsalID", created.EsalID, sheetId, reasons, outcomeFinal, Nothing)
        Return outcomeFinal
    End Function

    ''' <summary>
    ''' Writes one value into a row while tolerating schema differences: an unknown column is
    ''' ignored, and Nothing or DBNull stores DBNull.
    ''' </summary>
    Private Shared Sub ReservationPut(row As DataRow, column As String, value As Object)
        If row Is Nothing OrElse Not row.Table.Columns.Contains(column) Then Return
        If value Is Nothing OrElse TypeOf value Is DBNull Then
            row(column) = DBNull.Value
            Return
        End If
        ' a time(7) column takes a TimeSpan; every other column goes through
        ' Convert.ChangeType
        Dim dataType = row.Table.Columns(column).DataType
        ' A TimeSpan is written as-is only into a TimeSpan column; other values for that column
        ' fall through to ChangeType.
        If dataType Is GetType(TimeSpan) AndAlso TypeOf value Is TimeSpan Then row(column) = value : Return
        ' A Boolean column takes any numeric value, with non-zero meaning true, so 1 or 2.5
        ' becomes True and 0 becomes False; a non-numeric string throws.
        If dataType Is GetType(Boolean) Then
            row(column) = Convert.ToDecimal(value, CultureInfo.InvariantCulture) <> 0D
            Return
        End If
        ' ChangeType converts to the column type with the invariant culture, for example a Long
        ' override into an Int32 column, and it throws when the value does not fit.
        row(column) = Convert.ChangeType(value, dataType, CultureInfo.InvariantCulture)
    End Sub

    ' The welvezo.* overrides the header can carry; each name must be one of
    ' ReservationColumns.
    Private Shared Function ReservationColumnsOf(body As JObject) As SortedDictionary(Of String, Object)
        ' An ordinal comparer gives a fixed, culture-independent order in which DesktopReservation
        ' applies the overrides.
        Dim values As New SortedDictionary(Of String, Object)(StringComparer.Ordinal)
        If Not Present(body, "welvezo") Then Return values
        Dim welvezo = TryCast(body("welvezo"), JObject)
        ' A welvezo value that is not a JSON object is refused.
        If welvezo Is Nothing Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "welvezo")
        For Each field In welvezo.Properties
            ' Names are matched exactly and case-sensitively against ReservationColumns.
            If Array.IndexOf(ReservationColumns, field.Name) < 0 Then _
                Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "welvezo." & field.Name)
            Select Case field.Value.Type
                Case JTokenType.Null
                    ' explicit null keeps the receipt's own default
                    values(field.Name) = Nothing
                Case JTokenType.Integer
                    ' Integer tokens are kept as Long and float tokens as Decimal; ReservationPut
                    ' converts them to the column type later.
                    values(field.Name) = field.Value.Value(Of Long)()
                Case JTokenType.Float
                    values(field.Name) = field.Value.Value(Of Decimal)()
                Case JTokenType.String
                    Dim cellText = CType(field.Value, String)
                    If cellText.Length > ImportMaxCellChars Then _
                        Throw New SilaWebRejection("WEB_TEXT_INVALID", "welvezo." & field.Name)
                    values(field.Name) = cellText
                ' Booleans, arrays, objects, dates and any other token types are refused.
                Case Else
                    Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "welvezo." & field.Name)
            End Select
        Next
        Return values
    End Function

    Private Shared Function ReservationInt(values As SortedDictionary(Of String, Object), column As String) As Integer
        Dim raw As Object = Nothing
        ' -1 stands for an absent or null override, which no flag compares equal to.
        If Not values.TryGetValue(column, raw) OrElse raw Is Nothing Then Return -1
        Dim number As Decimal
        ' A value is read through its invariant string, so "2.7" becomes 2 after truncation and
        ' "abc" gives -1; magnitudes beyond Int32 make Convert.ToInt32 throw.
        If Not Decimal.TryParse(Convert.ToString(raw, CultureInfo.InvariantCulture),
            NumberStyles.Number, CultureInfo.InvariantCulture, number) Then Return -1
        Return Convert.ToInt32(Decimal.Truncate(number))
    End Function

    ''' <summary>
    ''' desktop_captured lane: a marble factory technician's daily wage, posted
    ''' through the configured journal sheet.
    ''' </summary>
    Private Shared Function DesktopMarbleWage(
        c As SqlConnection, tx As SqlTransaction,
        request As DataRow, user As WebUser, body As JObject, connectionString As String) As Outcome

        If Not IsDesktopRow(request) Then Throw New SilaWebRejection("WEB_KIND_NOT_AVAILABLE", "kind")
        Allow(body, "", DesktopMarbleWageFields)
        ' The wage needs the marble wages permission plus journal approval.
        Demand(user, "sales.marble.wages", "kind")
        ' the daily wage posts its accrual journal itself
        Demand(user, "accounting.journal.approve", "kind")

        Dim offline = OfflineOf(body)
        If offline Is Nothing Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "offline")
        StampOffline(c, tx, request, offline)
        ' Duplicates are looked up in the journal family with form 11, the same form the journal
        ' sheet must have below.
        Dim duplicate = OfflineDuplicate(c, tx, request, offline, "journal", 11)
        If duplicate IsNot Nothing Then Return duplicate

        Dim sourceId As Guid
        ' source_id must parse as a non-empty Guid; it later keys the read-back from
        ' TblMarbleDailyWage.
        If Not Guid.TryParse(Text(body, "source_id", 40, "source_id"), sourceId) OrElse sourceId = Guid.Empty Then _
            Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "source_id")
        Dim technicianAccountId = Id(body, "technician_account_id", "technician_account_id", True)
        ' work_date is required, and a missing or unparseable value is refused.
        Dim workDate = HeaderDateValue(body("work_date"), "work_date", False)
        If workDate Is Nothing Then Throw New SilaWebRejection("WEB_DATE_INVALID", "work_date")
        Dim dayCount = Amount(body, "day_count", "day_count", True)
        Dim dayRate = MarbleRate(body)
        Dim note = Text(body, "note", 1000, "note")

        ' The query returns 0 when the setting column or the wage table does not exist; the inner
        ' read goes through sp_executesql so that a missing column is never compiled.
        Dim marbleMode As Object =
            VelratoStoreRepository.Scalar(c, tx, "IF COL_LENGTH(N'dbo.TblProgSetting',N'SystemEdit_Marble') IS NULL OR OBJECT_ID(N'dbo.TblMarbleDailyWage',N'U') IS NULL SELECT 0 ELSE EXEC sys.sp_executesql N'SELECT TOP(1) CONVERT(int,ISNULL(SystemEdit_Marble,0)) FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber'")
        ' Any mode other than exactly 1, including null, refuses the request.
        If marbleMode Is Nothing OrElse IsDBNull(marbleMode) OrElse
            Convert.ToInt32(marbleMode, CultureInfo.InvariantCulture) <> 1 Then _
            Throw New SilaWebRejection(MarbleWageRefusedCode,
                "نشاط مصانع قص الرخام غير مفعل في هذه الشركة.")

        Dim reasons As New List(Of SilaWebRejection)
        TakeDesktopLaneReasons(reasons)

        ' the freeze window: the wage's decision date is the work date
        If DesktopPeriodLocked(c, tx, workDate.Value.Date) Then _
            reasons.Add(New SilaWebRejection(DesktopPeriodLockedCode, "work_date"))

        Dim sheetId = Id(body, "sheet_id", "sheet_id", False)
        Dim documentNo As String = Nothing
        ' A carried document number is used only when the sent sheet_id matches the carried sheet,
        ' and the carry is cleared either way.
        If sheetId > 0 AndAlso VelratoDocumentNumbering.CarriedSheet = sheetId Then _
            documentNo = VelratoDocumentNumbering.CarriedPending
        ' a pending election must never bleed into another document's save
        VelratoDocumentNumbering.ClearCarried()
        ' waiting is fixed before the save and passed to it, so later reasons do not change how it
        ' is saved.
        Dim waiting = reasons.Count > 0

        Dim draft As New SilaMarbleDailyWageDraft With {
            .SourceID = sourceId, .TechnicianTreeID = technicianAccountId,
            .WorkDate = workDate.Value.Date, .DayCount = dayCount, .DayRate = dayRate, .Note = note}
        ' a blank journal sheet configuration refuses the whole request
        Dim configured = VelratoStoreRepository.Scalar(c, tx,
            "SELECT TOP(1) ISNULL(MarbleJournalSheetID,0) FROM dbo.TblProgSetting" &
            " WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber")
        ' A null setting counts as 0, which is refused just below.
        Dim journalSheetId = If(configured Is Nothing OrElse IsDBNull(configured), 0,
            Convert.ToInt32(configured, CultureInfo.InvariantCulture))
        If journalSheetId <= 0 Then _
            Throw New SilaWebRejection(MarbleWageRefusedCode,
                "اختر دفتر قيد استحقاق الفنيين من زر «إعدادات الرخام» في شريط الفواتير.")
        ' The configured sheet must be a form 11 sheet that the user can reach through Sheet.
        Dim journalSheet = Sheet(c, tx, user, journalSheetId, 11)
        Dim saved As SilaMarbleAccrualResult
        Try
            saved = SilaMarbleFactoryService.SaveDailyWageWithin(
                c, tx, draft, BaseCurrency(c, tx), user.UserNo, documentNo, waiting, journalSheet)
        Catch ex As Exception When TypeOf ex Is InvalidOperationException OrElse
            TypeOf ex Is ArgumentException OrElse TypeOf ex Is DBConcurrencyException
            Throw New SilaWebRejection(MarbleWageRefusedCode, ex.Message)
        End Try

        ' The result is read back by source id, and anything other than exactly one row is
        ' refused.
        Dim accrualRows = VelratoStoreRepository.Table(c, tx,
            "SELECT w.JournalSheetID,w.JournalDocumentID,w.QaidID,ISNULL(q.DocumentNo,N'') DocumentNo," &
            "ISNULL(q.DocumentWait,0) Waiting FROM dbo.TblMarbleDailyWage w" &
            " LEFT JOIN dbo.TblQaidNo q ON q.QaidID=w.QaidID WHERE w.SourceID=@s", "@s", sourceId)
        If accrualRows.Rows.Count <> 1 Then _
            Throw New SilaWebRejection(MarbleWageRefusedCode, "source_id")
        Dim accrualRow = accrualRows.Rows(0)
        Dim postedSheetId = Convert.ToInt64(NumberOf(accrualRow, "JournalSheetID"))
        Dim documentID = Convert.ToInt64(NumberOf(accrualRow, "JournalDocumentID"))
        ' Posted means DocumentWait is 0; when there is no matching TblQaidNo row, ISNULL also
        ' yields 0.
        Dim posted = NumberOf(accrualRow, "Waiting") = 0D
        Dim outcomeWage = New Outcome With {
            .SheetID = postedSheetId, .DocumentID = documentID,
            .DocumentNo = Convert.ToString(accrualRow("DocumentNo"), CultureInfo.InvariantCulture),
            .QaidID = Convert.ToInt64(NumberOf(accrualRow, "QaidID")),
            .Posted = posted, .Family = "journal"}
        ' a waiting accrual with no other reason means its number was already used
        If Not posted AndAlso reasons.Count = 0 Then _
            reasons.Add(New SilaWebRejection(DesktopNumberUsedCode, "offline.document_no"))
        CompleteOffline(c, tx, offline, "TblQaidNo", "DocumentID", documentID, postedSheetId, reasons, outcomeWage, Nothing)
        ' The unchanged code is set after CompleteOffline, on the same outcome object that is
        ' returned.
        If saved.WasUnchanged Then outcomeWage.ResultCode = "unchanged"
        Return outcomeWage
    End Function

    ''' <summary>
    ''' Reads day_rate from a JSON number or a string; it is required and must be positive.
    ''' </summary>
    Private Shared Function MarbleRate(body As JObject) As Decimal
        Dim token = body("day_rate")
        If token Is Nothing OrElse token.Type = JTokenType.Null Then _
            Throw New SilaWebRejection("WEB_AMOUNT_REQUIRED", "day_rate")
        Dim value As Decimal
        If token.Type = JTokenType.String Then
            ' String rates allow only digits and a decimal point: "12.5" passes, while "-3",
            ' "1,000" and "1e3" are refused.
            If Not Decimal.TryParse(CType(token, String), NumberStyles.AllowDecimalPoint,
                CultureInfo.InvariantCulture, value) Then _
                Throw New SilaWebRejection("WEB_AMOUNT_INVALID", "day_rate")
        ElseIf token.Type = JTokenType.Integer OrElse token.Type = JTokenType.Float Then
            value = token.Value(Of Decimal)()
        Else
            Throw New SilaWebRejection("WEB_AMOUNT_INVALID", "day_rate")
        End If
        ' The rate must have at most six decimals and be below 10^12; for example 0.1234567 fails
        ' the rounding test and 0 fails the positivity test.
        If value <= 0D OrElse value <> Decimal.Round(value, 6) OrElse value >= 1000000000000D Then _
            Throw New SilaWebRejection("WEB_AMOUNT_INVALID", "day_rate")
        Return value
    End Function

#End Region


End Class
