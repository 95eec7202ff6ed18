' Closes a branch shift from a desktop request that carries an offline capture.
' DesktopShiftCloseBranch checks the envelope and the counted account lines and collects review
' reasons. If any reason blocks the close, it returns a waiting outcome through
' DesktopShiftWaiting, always with the counted summary first. Otherwise it fills the shift
' service's close rows and runs the close under the requesting user's scope. FinishBranchClose
' then moves the shift, member and settlement dates to the envelope moment, completes the recorded
' shift action and builds the outcome. Because the close action is marked before the close runs, a
' replayed request whose shift is already closed goes straight to FinishBranchClose.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json.Linq
Imports ZaldaTor.Core

Partial Public NotInheritable Class SilaWebRequests

    ' scalar SQL for the open-docs-block-close check: pending-review documents
    ' anchored to the shift.

    ' desktop review reason codes.

    ' soft review codes removable as a unit at desktop acceptance.

    ' ── branch shift close ──
    ' shift-scoped count + close; pending review docs anchored to the shift block close.
    Private Shared Function DesktopShiftCloseBranch(ByVal c As SqlConnection, ByVal tx As SqlTransaction,
                                                    ByVal row As DataRow, ByVal user As WebUser,
                                                    ByVal body As JObject, ByVal connectionString As String,
                                                    ByVal acceptRemarks As Boolean) As Outcome
        Allow(body, "", ShiftCloseBranchFields)
        Demand(user, "shifts.close.access", "kind")
        Dim off As OfflineCapture = OfflineOf(body)
        ' The offline capture is required. It is stamped on the row before review, and its device
        ' is later used to check shift_ref.
        If off Is Nothing Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "offline")
        StampOffline(c, tx, row, off)
        Dim review As DesktopReview = ReviewDesktopDocument(c, tx, row, body)
        ' This moment comes from the body, the review and the capture, and FinishBranchClose uses
        ' it for every close date it writes.
        Dim moment As DateTime = BranchShiftMoment(body, review, off)
        RequireShiftSchema(c, tx)
        Dim requestId As Guid = CType(row("RequestID"), Guid)
        ' counted lines carry both amounts (delivered + remaining).
        Dim accounts As JArray = TryCast(body("accounts"), JArray)
        ' Only 1 to 50 lines are accepted, and a missing or non-array value rejects the whole
        ' request.
        If accounts Is Nothing OrElse accounts.Count < 1 OrElse accounts.Count > 50 Then _
            Throw New SilaWebRejection("WEB_SHIFT_COUNT_REQUIRED", "accounts")
        Dim byKey As New Dictionary(Of String, BranchShiftCount)(StringComparer.Ordinal)
        Dim parts As New List(Of String)
        Dim ai As Integer = -1
        For Each token As JToken In accounts
            ai += 1
            Dim path As String = "accounts[" & ai.ToString(CultureInfo.InvariantCulture) & "]."
            Dim line As JObject = TryCast(token, JObject)
            If line Is Nothing Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "accounts")
            Allow(line, path, ShiftCloseBranchLineFields)
            Dim lineKind As String = Text(line, "type", 4, path & "type")
            If lineKind <> "cash" AndAlso lineKind <> "bank" Then _
                Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", path & "type")
            ' The key joins the type and the account id, so a bank line with account_id 17 gives
            ' "Bank|17". It must match the AccountType|TreeID key built from the service rows
            ' below, or the account set is reported as changed.
            Dim parsed As New BranchShiftCount With {
                .Key = If(lineKind = "bank", "Bank", "Cash") & "|" & Id(line, "account_id", path & "account_id", True).ToString(CultureInfo.InvariantCulture),
                .Counted = Amount(line, "counted", path & "counted", True),
                .Delivered = Amount(line, "delivered", path & "delivered", True),
                .Book = ShiftBookAmount(line, "book", path & "book"),
                .Settlement = Id(line, "settlement_account_id", path & "settlement_account_id", False),
                .Note = Text(line, "note", 300, path & "note"),
                .JournalNo = Text(line, "journal_no", 60, path & "journal_no"),
                .Field = path & "counted"}
            ' A second line for the same type and account is rejected rather than merged, for
            ' example two cash lines both naming account 5.
            If byKey.ContainsKey(parsed.Key) Then Throw New SilaWebRejection("WEB_DUPLICATE_LINE", path & "account_id")
            byKey.Add(parsed.Key, parsed)
            ' Each line adds a type label and its counted amount to three decimals; these are
            ' joined with " — " into the counted summary.
            parts.Add(If(lineKind = "bank", "المصرف", "الخزينة") & ": " & Amount3Text(parsed.Counted))
        Next
        Dim noteText As String = Text(body, "note", 500, "note")
        Dim journalSheetId As Long = Id(body, "journal_sheet_id", "journal_sheet_id", False)
        ' Built once and placed first in every waiting reason list, so the device always sees what
        ' was counted.
        Dim alreadyCounted As New SilaWebRejection(DesktopShiftCountedCode, String.Join(" — ", parts))
        Dim reasons As New List(Of SilaWebRejection)()
        If review IsNot Nothing Then reasons.AddRange(review.Reasons)
        ' With acceptRemarks, only the soft review codes are dropped; hard review reasons still
        ' block the close.
        If acceptRemarks Then reasons.RemoveAll(New Predicate(Of SilaWebRejection)(Function(r As SilaWebRejection) Array.IndexOf(ShiftCloseSoftCodes, r.Code) >= 0))
        ' Looks up a shift already recorded for this request's close action; a positive id whose
        ' shift is no longer open means an earlier run finished the close.
        Dim actionShiftId As Long = ShiftActionShift(c, tx, requestId, "close")
        If actionShiftId > 0 AndAlso Not ShiftIsOpen(c, tx, actionShiftId) Then
            ' replay of a close this request already carried out.
            Return FinishBranchClose(c, tx, requestId, actionShiftId, moment, off, review, New List(Of SilaWebRejection)())
        End If
        ' the shift is named by shift_ref (opened on this device) or by shift_id.
        Dim ref As JToken = body("shift_ref")
        Dim shiftId As Long
        If ref IsNot Nothing AndAlso ref.Type <> JTokenType.Null Then
            Dim shiftRef As String = Text(body, "shift_ref", 40, "shift_ref")
            ' The reference must be digits, a hyphen and 2 or 3 digits ending with this device, so
            ' "12345-07" passes only when off.Device is "07".
            If Not Regex.IsMatch(shiftRef, "^[0-9]{1,30}-[0-9]{2,3}$") OrElse Not shiftRef.EndsWith("-" & off.Device, StringComparison.Ordinal) Then
                Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "shift_ref")
            End If
            shiftId = ShiftOpenedByRef(c, tx, shiftRef)
            ' The shift was not yet opened on this side, so the close waits with shift id 0, the
            ' counted summary and the not-opened reason.
            If shiftId <= 0 Then
                reasons.Insert(0, alreadyCounted)
                reasons.Insert(1, New SilaWebRejection(DesktopShiftNotOpenedCode, "shift_ref"))
                Return DesktopShiftWaiting(c, tx, off, 0, reasons, review)
            End If
        Else
            shiftId = Id(body, "shift_id", "shift_id", True)
            If shiftId <= 0 Then Throw New SilaWebRejection("WEB_ID_REQUIRED", "shift_id")
        End If
        ' A shift that is not open only adds a reason, so the anchored-document check still runs
        ' and all reasons are reported together.
        If Not ShiftIsOpen(c, tx, shiftId) Then reasons.Add(New SilaWebRejection(DesktopShiftNotCurrentCode, "shift_id"))
        Dim anchored As Integer = Convert.ToInt32(VelratoStoreRepository.Scalar(c, tx, ShiftPendingCountSql, "@s", shiftId), CultureInfo.InvariantCulture)
        If anchored > 0 Then reasons.Add(New SilaWebRejection(DesktopShiftWaitingDocsCode, anchored.ToString(CultureInfo.InvariantCulture)))
        ' Any remaining reason (review, shift not current or anchored documents) makes the close
        ' wait, with the counted summary put first.
        If reasons.Count > 0 Then reasons.Insert(0, alreadyCounted) : Return DesktopShiftWaiting(c, tx, off, shiftId, reasons, review)
        Dim info As New List(Of SilaWebRejection)()
        Dim journalNos As New Dictionary(Of String, String)(StringComparer.Ordinal)
        ' A sent sheet id is kept only if exactly one undeleted sheet of document type 11 has that
        ' id; otherwise it falls back to 0.
        If journalSheetId > 0 AndAlso Convert.ToInt32(VelratoStoreRepository.Scalar(c, tx, "SELECT COUNT(*) FROM dbo.TblSheet WHERE SheetID=@s AND ISNULL(Del,0)<>1 AND DocumentType=11", "@s", journalSheetId), CultureInfo.InvariantCulture) <> 1 Then journalSheetId = 0
        ' sent journal numbers are carried only for a sheet named by the envelope.
        Dim doImport As Boolean = (journalSheetId > 0)
        If journalSheetId <= 0 Then
            ' fall back to the earliest sheet with an empty LoanTo, when that column exists.
            Dim loanSheetReady As Object = VelratoStoreRepository.Scalar(c, tx, "IF COL_LENGTH(N'dbo.TblSheet',N'LoanTo') IS NULL SELECT CONVERT(bigint,0) ELSE EXEC sys.sp_executesql N'SELECT ISNULL((SELECT TOP(1) SheetID FROM dbo.TblSheet WHERE ISNULL(Del,0)<>1 AND DocumentType=11 AND LEN(LTRIM(RTRIM(ISNULL(LoanTo,N''''))))=0 ORDER BY SheetID),0)'")
            If loanSheetReady IsNot Nothing AndAlso Not IsDBNull(loanSheetReady) Then _
                journalSheetId = Convert.ToInt64(loanSheetReady, CultureInfo.InvariantCulture)
        End If
        If doImport Then
            For Each bc As BranchShiftCount In byKey.Values
                If bc.JournalNo <> "" Then
                    ' a number already used locally is reported, a free one is carried.
                    If VelratoDocumentNumbering.NumberUsed(c, tx, journalSheetId, bc.JournalNo, 0, off.Device, False) = 1 Then
                        If Not info.Any(Function(r As SilaWebRejection) r.Code = DesktopNumberUsedCode) Then info.Add(New SilaWebRejection(DesktopNumberUsedCode, bc.JournalNo))
                    Else
                        journalNos(bc.Key) = bc.JournalNo
                    End If
                End If
            Next
        End If
        Dim closeResult As SilaShiftCloseResult = Nothing
        ' the shift service runs under the requesting user's scope.
        Using scope As IDisposable = BeginShiftUserScope(c, tx, connectionString, user)
            Dim closeRows As DataTable = SilaShiftService.GetShiftAccountCloseRows(shiftId)
            Dim accountSetError As SilaWebRejection = Nothing
            ' No rows means the shift's accounts are not set up, and a differing count means the
            ' device counted a different account set.
            If closeRows Is Nothing OrElse closeRows.Rows.Count = 0 Then
                accountSetError = New SilaWebRejection("WEB_SHIFT_SETUP_INCOMPLETE", "accounts")
            ElseIf closeRows.Rows.Count <> byKey.Count Then
                accountSetError = New SilaWebRejection("WEB_SHIFT_ACCOUNTS_CHANGED", "accounts")
            End If
            Dim bookRemarks As New List(Of String)()
            Dim closeNotes As New List(Of String)()
            If accountSetError Is Nothing Then
                For Each rr As DataRow In closeRows.Rows
                    Dim lineKey As String = Convert.ToString(rr("AccountType"), CultureInfo.InvariantCulture) _
                        & "|" & Convert.ToInt64(rr("TreeID"), CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture)
                    Dim match As BranchShiftCount = Nothing
                    ' Counts are equal and keys are unique, so every service row finding its line
                    ' proves the two sets match exactly.
                    If Not byKey.TryGetValue(lineKey, match) Then
                        accountSetError = New SilaWebRejection("WEB_SHIFT_ACCOUNTS_CHANGED", "accounts") : Exit For
                    End If
                    ' The company balance is rounded to three decimals before comparing, so
                    ' 100.0004 becomes 100.000 and equals a branch book of 100.
                    Dim companyBook As Decimal = Decimal.Round(Convert.ToDecimal(rr("BookBalance"), CultureInfo.InvariantCulture), 3)
                    If companyBook <> match.Book Then _
                        bookRemarks.Add(Convert.ToString(rr("TreeName"), CultureInfo.InvariantCulture).Trim() & ": الشركة " & Amount3Text(companyBook) & " — الفرع " & Amount3Text(match.Book))
                    ' The delivered amount goes to ActualAmount and the counted amount to
                    ' RemainingAmount, filling the rows the service closes with.
                    rr("ActualAmount") = match.Delivered
                    rr("RemainingAmount") = match.Counted
                    rr("SettlementTreeID") = match.Settlement
                    rr("SettlementTreeName") = ""
                    rr("AccountNote") = match.Note
                    If match.Note <> "" Then _
                        closeNotes.Add(Convert.ToString(rr("TreeName"), CultureInfo.InvariantCulture) & " : " & match.Note)
                Next
            End If
            ' Book differences block the close only when the set matched and remarks were not
            ' accepted, and then every differing account is listed.
            If accountSetError Is Nothing AndAlso bookRemarks.Count > 0 AndAlso Not acceptRemarks Then _
                accountSetError = New SilaWebRejection(DesktopShiftBookCode, String.Join(" | ", bookRemarks))
            If accountSetError IsNot Nothing Then _
                Return DesktopShiftWaiting(c, tx, off, shiftId, New List(Of SilaWebRejection) From {alreadyCounted, accountSetError}, review)
            ' the close reference is the sent note, else the account notes.
            Dim closeReference As String = If(noteText <> "", noteText, String.Join(" | ", closeNotes.ToArray()))
            ' Recorded before the close runs, so a replay of this request finds the shift through
            ' ShiftActionShift.
            MarkShiftAction(connectionString, requestId, user.UserNo, "close", shiftId)
            ' These copies are what the lambda below captures for the service call.
            Dim closeShiftId As Long = shiftId
            Dim closeTable As DataTable = closeRows
            Dim closeSheetId As Long = journalSheetId
            ' Nothing is passed when no journal number was carried.
            Dim closeNumbers As Dictionary(Of String, String) = If(journalNos.Count > 0, journalNos, Nothing)
            ' The reference goes with the close as its note. The caller blocks until the task
            ' finishes.
            closeResult = Task.Run(Function() SilaShiftService.CloseShiftByAccountsAsync(closeShiftId, closeTable, closeReference, closeSheetId, closeNumbers)).GetAwaiter().GetResult()
        End Using
        ' Succeeded goes on to numbering. AlreadyClosed counts only if this user closed the shift,
        ' Unknown throws, and any other outcome waits with the service message.
        Select Case closeResult.Outcome
            Case SilaShiftCloseOutcome.Succeeded
            Case SilaShiftCloseOutcome.AlreadyClosed
                ' accepted only when the shift was closed by this user.
                If Convert.ToInt32(VelratoStoreRepository.Scalar(c, tx,
                    "SELECT COUNT(*) FROM dbo.TblUserShift WHERE ShiftID=@s AND ISNULL(ShiftStatus,0)<>0 AND ISNULL(EditUser,0)=@u",
                    "@s", shiftId, "@u", user.UserNo), CultureInfo.InvariantCulture) = 0 Then
                    Return DesktopShiftWaiting(c, tx, off, shiftId,
                        New List(Of SilaWebRejection) From {alreadyCounted, New SilaWebRejection(DesktopShiftNotCurrentCode, "shift_id")}, review)
                End If
            Case SilaShiftCloseOutcome.Unknown
                Throw New SilaWebRejection("WEB_SHIFT_CLOSE_UNKNOWN", "shift_id")
            Case Else
                Return DesktopShiftWaiting(c, tx, off, shiftId, New List(Of SilaWebRejection) From {alreadyCounted, ShiftRejection(closeResult.Message, "accounts")}, review)
        End Select
        ' mark the carried journal numbers as occupied locally.
        For Each jn As String In journalNos.Values
            ' Each carried number is registered for the sheet and then allocated, so it counts as
            ' occupied; the carried list is cleared after the loop.
            VelratoDocumentNumbering.Carry(journalSheetId, jn)
            VelratoDocumentNumbering.TryAllocate(c, tx, journalSheetId, Nothing)
        Next
        VelratoDocumentNumbering.ClearCarried()
        Return FinishBranchClose(c, tx, requestId, shiftId, moment, off, review, info)
    End Function

    Private Shared Function FinishBranchClose(ByVal c As SqlConnection, ByVal tx As SqlTransaction, ByVal requestId As Guid, ByVal shiftId As Long, ByVal moment As DateTime, ByVal offline As OfflineCapture, ByVal review As DesktopReview, ByVal info As List(Of SilaWebRejection)) As Outcome
        ' shift, member and settlement times come only from the envelope moment.
        VelratoStoreRepository.Exec(c, tx, "UPDATE m SET LeaveDate=@d,LeaveTime=@t FROM dbo.TblUserShiftMember m JOIN dbo.TblUserShift s ON s.ShiftID=m.ShiftID WHERE m.ShiftID=@s AND ISNULL(m.MemberStatus,0)=1 AND ISNULL(s.ShiftStatus,0)<>0 AND m.LeaveDate=s.CloseDate AND ABS(DATEDIFF(second,m.LeaveTime,s.CloseTime))<=2;UPDATE n SET DocumentDate=@d FROM dbo.TblQaidNo n WHERE n.QaidID IN(SELECT SettlementQaidID FROM dbo.TblUserShiftAccountClose WHERE ShiftID=@s AND ISNULL(SettlementQaidID,0)<>0 UNION SELECT CashSettlementQaidID FROM dbo.TblUserShift WHERE ShiftID=@s AND ISNULL(CashSettlementQaidID,0)<>0 UNION SELECT BankSettlementQaidID FROM dbo.TblUserShift WHERE ShiftID=@s AND ISNULL(BankSettlementQaidID,0)<>0);UPDATE dbo.TblUserShift SET CloseDate=@d,CloseTime=@t WHERE ShiftID=@s AND ISNULL(ShiftStatus,0)<>0", "@d", moment.Date, "@t", moment.TimeOfDay, "@s", shiftId)
        ' Completes the shift action marked before the close; the replay path also reaches this
        ' step.
        FinishShiftAction(c, tx, requestId, shiftId)
        Dim result As Outcome = ShiftOutcome(c, tx, shiftId, "إقفال وردية من الفرع")
        ' Adds the capture, the info notes (such as a used journal number) and the review to the
        ' outcome.
        DesktopShiftResult(result, offline, info, review)
        Return result
    End Function

End Class
