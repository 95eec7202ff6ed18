' Handles Sila web requests that open, join and close user shifts, and requests that save
' cash-movement transfer receipts (form type 12). Each handler checks the JSON body against a list
' of allowed keys and checks permissions, then hands off to SilaShiftService or
' SilaReceiptEntryService. Shift service calls run inside the scope returned by
' BeginShiftUserScope, which fills SilaExecutionUserContext from the web user's security and
' program rows, and shift state is read back only after that scope is disposed. Open and close
' mark a ShiftAction row under the request ID before calling the service and finish it afterwards,
' so a replayed request ID is caught by the lookups at their start. Service failure messages are
' turned into rejection codes by ShiftRejection.
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaWebRequests

    ''' <summary>
    ''' Returns an isolated SilaExecutionUserContext scope for the caller to dispose, usually
    ''' through Using. The scope is filled with this user's identity, security row, program rows and
    ''' branch. If any step after the scope is opened throws, the Catch disposes it before
    ''' rethrowing, so a half-filled context is never left active.
    ''' </summary>
    Private Shared Function BeginShiftUserScope(c As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction, connectionString As String, user As WebUser) As IDisposable
        RequireDesktopCompany(connectionString)
        ' TOP(1) with a join on the user's security group means the table holds either zero rows
        ' or one row.
        Dim sec As DataTable = VelratoStoreRepository.Table(c, tx, "SELECT TOP(1) * FROM dbo.TblSecurity a JOIN dbo.TblUser b ON a.GroupNo=b.GroupNo WHERE b.UserNo=@u",
            "@u", user.UserNo)
        ' An administrator may continue without a security row while batchApproveActive or
        ' desktopRequestActive is set. In that case the fixed caption is used and UserDr stays
        ' Nothing.
        Dim adminShiftScope As Boolean =
            (batchApproveActive OrElse desktopRequestActive) AndAlso SilaOfflineActor.IsSilaAdministrator(user.UserNo)
        ' Example: no group row and no admin flag gives WEB_USER_NOT_ENABLED. An administrator who
        ' does have a row still takes the admin branch below.
        If sec.Rows.Count <> 1 AndAlso Not adminShiftScope Then Throw New SilaWebRejection("WEB_USER_NOT_ENABLED", "")
        Dim prog As DataTable = WebUserProg(c, tx, user)
        ' Nulls are replaced before the table goes into the context, so anything reading UserDt
        ' gets 0 or "0" instead of DBNull.
        ZeroNulls(sec)
        Dim scope As IDisposable = SilaExecutionUserContext.BeginIsolatedScope()
        Try
            Dim ctx As SilaExecutionUserContext = SilaExecutionUserContext.Current
            ctx.User = user.UserNo.ToString(Globalization.CultureInfo.InvariantCulture)
            ctx.UserDt = sec
            If adminShiftScope Then
                ctx.UserCaption = "Administrator"
                ctx.UserDr = Nothing
            Else
                ' The caption falls back to an empty string when the security query has no
                ' UserName column.
                ctx.UserCaption = If(sec.Columns.Contains("UserName"), Convert.ToString(sec.Rows(0)("UserName"), Globalization.CultureInfo.InvariantCulture), "")
                ctx.UserDr = sec.Rows(0)
                SilaLegacyPermissionProjection.Apply(ctx.UserDr, user.UserNo)
            End If
            ' When the user has no program rows, ProgDt and ProgDr are left as the fresh scope set
            ' them.
            If prog.Rows.Count > 0 Then
                ctx.ProgDt = prog
                ctx.ProgDr = prog.Rows(0)
            End If
            ctx.CurrentBranchID = user.Dims.CurrentBranchID
            ctx.CurrentBranchName = user.Dims.CurrentBranchName
            ' On success the open scope is returned, and disposing it becomes the caller's job.
            Return scope
        Catch
            scope.Dispose()
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Rewrites DBNull cells in place. String columns get "0". Primitive or Decimal columns get
    ''' zero converted to the column type, for example 0 for Int32 and False for Boolean. Columns of
    ''' other types, such as DateTime, stay DBNull. Read-only columns are skipped because assigning
    ''' to them would throw.
    ''' </summary>
    Private Shared Sub ZeroNulls(t As DataTable)
        For Each r As DataRow In t.Rows
            For Each col As DataColumn In t.Columns
                If IsDBNull(r(col)) AndAlso Not col.ReadOnly Then
                    If col.DataType Is GetType(String) Then
                        r(col) = "0"
                    ElseIf col.DataType.IsPrimitive OrElse col.DataType Is GetType(Decimal) Then
                        r(col) = Convert.ChangeType(0, col.DataType, Globalization.CultureInfo.InvariantCulture)
                    End If
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Counts a shift's non-deleted documents that still have DocumentWait=1, across invoices,
    ''' receipts and journal entries. A journal entry is left out when an invoice or receipt in the
    ''' same shift has the same DocumentID and DocumentType. Example: a waiting invoice plus its
    ''' waiting entry counts as 1, not 2.
    ''' </summary>
    Private Const ShiftPendingCountSql As String =
        "SELECT (SELECT COUNT(*) FROM dbo.TblFatora a WHERE a.ShiftID=@s AND ISNULL(a.Del,0)<>1 AND ISNULL(a.DocumentWait,0)=1)" & vbCrLf &
        " +(SELECT COUNT(*) FROM dbo.TblEsal a WHERE a.ShiftID=@s AND ISNULL(a.Del,0)<>1 AND ISNULL(a.DocumentWait,0)=1)" & vbCrLf &
        " +(SELECT COUNT(*) FROM dbo.TblQaidNo n WHERE n.ShiftID=@s AND ISNULL(n.Del,0)<>1 AND ISNULL(n.DocumentWait,0)=1" & vbCrLf &
        "    AND NOT EXISTS(SELECT 1 FROM dbo.TblFatora f WHERE f.ShiftID=@s AND f.FatoraID=n.DocumentID AND f.DocumentType=n.DocumentType)" & vbCrLf &
        "    AND NOT EXISTS(SELECT 1 FROM dbo.TblEsal e WHERE e.ShiftID=@s AND e.EsalID=n.DocumentID AND e.DocumentType=n.DocumentType))"

    ''' <summary>
    ''' Maps free-text service messages to rejection codes by substring, in the order written, and
    ''' the first match wins. A null message is treated as empty, and anything unmatched becomes
    ''' WEB_SHIFT_FAILED. Earlier checks take precedence over the broader substrings further down,
    ''' so reordering these lines changes which code is returned.
    ''' </summary>
    Private Shared Function ShiftRejection(message As String, field As String) As SilaWebRejection
        Dim messageText As String = If(message, "")
        If messageText.Contains("لا توجد وردية مفتوحة") Then Return New SilaWebRejection("WEB_SHIFT_NONE_OPEN", field)
        If messageText.Contains("توجد وردية مفتوحة لهذا المستخدم") Then Return New SilaWebRejection("WEB_SHIFT_ALREADY_OPEN", field)
        If messageText.Contains("يجب إقفالها أو الخروج منها") Then Return New SilaWebRejection("WEB_SHIFT_OTHER_OPEN", field)
        If messageText.Contains("ليس موظف وردية") Then Return New SilaWebRejection("WEB_SHIFT_NOT_EMPLOYEE", field)
        If messageText.Contains("ربط المستخدم بخزينة") OrElse messageText.Contains("تحديد خزينة للمستخدم") Then Return New SilaWebRejection("WEB_SHIFT_CASHBOX_REQUIRED", field)
        If messageText.Contains("ليس لديك صلاحية") Then Return New SilaWebRejection("WEB_PERMISSION_DENIED", field)
        If messageText.Contains("بدون مستخدم") Then Return New SilaWebRejection("WEB_USER_NOT_ENABLED", field)
        If messageText.Contains("مقفلة بالفعل") OrElse messageText.Contains("لم تعد متاحة للإقفال") OrElse messageText.Contains("لم يتم إقفال الوردية") Then
            Return New SilaWebRejection("WEB_SHIFT_ALREADY_CLOSED", field)
        End If
        If messageText.Contains("ولم تعد متاحة للدخول") OrElse messageText.Contains("وردية صحيحة") OrElse messageText.Contains("غير موجودة") Then Return New SilaWebRejection("WEB_SHIFT_NOT_OPEN", field)
        If messageText.Contains("يجب إدخال الفعلي") Then Return New SilaWebRejection("WEB_SHIFT_COUNT_REQUIRED", field)
        If messageText.Contains("قيم سالبة") Then Return New SilaWebRejection("WEB_AMOUNT_INVALID", field)
        ' This code always reports the field "note", whatever field the caller passed in.
        If messageText.Contains("يجب كتابة ملاحظة") Then Return New SilaWebRejection("WEB_SHIFT_NOTE_REQUIRED", "note")
        If messageText.Contains("سطر إقفال بدون حساب") Then Return New SilaWebRejection("WEB_SHIFT_ACCOUNTS_CHANGED", field)
        If messageText.Contains("العجز والزيادة غير محدد") OrElse messageText.Contains("لا يوجد دفتر قيد مالي") OrElse messageText.Contains("حساب التسوية") OrElse messageText.Contains("لا توجد حسابات خزائن") Then
            Return New SilaWebRejection("WEB_SHIFT_SETUP_INCOMPLETE", field)
        End If
        Return New SilaWebRejection("WEB_SHIFT_FAILED", field)
    End Function

    ''' <summary>
    ''' Builds a posted outcome that has no sheet and no journal entry; the shift number comes from
    ''' ShiftNoOf.
    ''' </summary>
    Private Shared Function ShiftOutcome(c As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction, shiftId As Long, historyText As String) As Outcome
        Return New Outcome With {.SheetID = 0, .DocumentID = shiftId, .DocumentNo = ShiftNoOf(c, tx, shiftId),
                                 .QaidID = 0, .Posted = True, .HistoryText = historyText}
    End Function

    Private Shared Function ShiftOpen(c As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction, row As DataRow, user As WebUser,
                                      body As JObject, connectionString As String) As Outcome
        Allow(body, "", {"version", "client_time", "opening_cash", "opening_bank", "note"})
        RequireShiftEmployee(user, "shifts.open.access")
        RequireShiftSchema(c, tx)
        Dim requestId As Guid = DirectCast(row("RequestID"), Guid)
        ' The opening cash amount is always required. The opening bank amount is required only
        ' when the user has a card box.
        Dim openingCash As Decimal = Amount(body, "opening_cash", "opening_cash", True)
        Dim cardBoxId As Integer = UserCardBox(c, tx, user)
        Dim openingBank As Decimal = Amount(body, "opening_bank", "opening_bank", cardBoxId > 0)
        ' Example: cardBoxId 0 with opening_bank 100 is rejected, because a user without a card
        ' box has no bank side to open with.
        If cardBoxId <= 0 AndAlso openingBank <> 0D Then Throw New SilaWebRejection("WEB_AMOUNT_INVALID", "opening_bank")
        Dim note As String = Text(body, "note", 500, "note")
        ' Replay lookup. If an earlier attempt with this request ID recorded an 'open' action, the
        ' user's first still-open shift with an ID above the recorded BaseShiftID is taken as the
        ' shift that attempt opened. Example: BaseShiftID 40 with open shift 41 returns 41 without
        ' opening again.
        Dim mappedShiftRaw = VelratoStoreRepository.Scalar(c, tx,
            "SELECT TOP(1) s.ShiftID FROM sila_web.ShiftAction a JOIN dbo.TblUserShift s ON s.UserNo=a.UserNo AND s.ShiftID>a.BaseShiftID AND ISNULL(s.ShiftStatus,0)=0 WHERE a.RequestID=@r AND a.Kind='open' ORDER BY s.ShiftID",
            "@r", requestId)
        Dim shiftId As Long
        If mappedShiftRaw IsNot Nothing AndAlso Not IsDBNull(mappedShiftRaw) Then
            shiftId = Convert.ToInt64(mappedShiftRaw, Globalization.CultureInfo.InvariantCulture)
        Else
            ' A fresh request is refused when the user already has a current shift.
            If CurrentShiftOf(c, tx, user.UserNo) > 0 Then Throw New SilaWebRejection("WEB_SHIFT_ALREADY_OPEN", "shift")
            Dim message As String = ""
            Dim opened As Boolean
            Using shiftScope As IDisposable = BeginShiftUserScope(c, tx, connectionString, user)
                ' The action is marked before the service call, so a retry after the service has
                ' opened the shift finds it through the replay lookup above.
                MarkShiftAction(connectionString, requestId, user.UserNo, "open", 0)
                opened = SilaShiftService.OpenCurrentUserShift(openingCash, openingBank, note, message)
            End Using
            ' The current shift is read after the scope is disposed, from the request's own
            ' connection and transaction.
            shiftId = CurrentShiftOf(c, tx, user.UserNo)
            ' If the service reports failure but the user now has a shift, the result is
            ' WEB_SHIFT_ALREADY_OPEN; otherwise the service message decides the code.
            If Not opened Then
                If shiftId > 0 Then Throw New SilaWebRejection("WEB_SHIFT_ALREADY_OPEN", "shift")
                Throw ShiftRejection(message, "shift")
            End If
            ' If the service reports success but no current shift can be found, the request fails
            ' with WEB_SHIFT_FAILED.
            If shiftId <= 0 Then Throw New SilaWebRejection("WEB_SHIFT_FAILED", "shift")
        End If
        ' Both the replayed path and the fresh path finish the action with the resolved shift ID.
        FinishShiftAction(c, tx, requestId, shiftId)
        Return ShiftOutcome(c, tx, shiftId, "فتح وردية من سيلا ويب")
    End Function

    ''' <summary>
    ''' Has no request-ID record. Repeats are harmless because joining the shift the user is already
    ''' in returns success before the service is called.
    ''' </summary>
    Private Shared Function ShiftJoin(c As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction, user As WebUser,
                                      body As JObject, connectionString As String) As Outcome
        Allow(body, "", {"version", "client_time", "shift_id"})
        RequireShiftEmployee(user, "shifts.join.access")
        RequireShiftSchema(c, tx)
        Dim shiftId As Long = Id(body, "shift_id", "shift_id", True)
        If shiftId <= 0 Then Throw New SilaWebRejection("WEB_ID_REQUIRED", "shift_id")
        Dim currentShiftId As Long = CurrentShiftOf(c, tx, user.UserNo)
        If currentShiftId = shiftId Then Return ShiftOutcome(c, tx, shiftId, "دخول وردية من سيلا ويب")
        ' A user already in a different shift must leave it first.
        If currentShiftId > 0 Then Throw New SilaWebRejection("WEB_SHIFT_OTHER_OPEN", "shift_id")
        If Not ShiftIsOpen(c, tx, shiftId) Then Throw New SilaWebRejection("WEB_SHIFT_NOT_OPEN", "shift_id")
        Dim message As String = ""
        Dim joined As Boolean
        Using shiftScope As IDisposable = BeginShiftUserScope(c, tx, connectionString, user)
            joined = SilaShiftService.JoinOpenShift(shiftId, message)
        End Using
        ' A failure reported by the service is ignored when the user ended up in the requested
        ' shift anyway.
        If Not joined AndAlso CurrentShiftOf(c, tx, user.UserNo) <> shiftId Then Throw ShiftRejection(message, "shift_id")
        Return ShiftOutcome(c, tx, shiftId, "دخول وردية من سيلا ويب")
    End Function

    Private Shared Function ShiftClose(c As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction, row As DataRow, user As WebUser,
                                       body As JObject, connectionString As String) As Outcome
        Allow(body, "", {"version", "client_time", "shift_id", "accounts", "note", "confirm_pending"})
        Demand(user, "shifts.close.access", "kind")
        RequireShiftSchema(c, tx)
        Dim requestId As Guid = DirectCast(row("RequestID"), Guid)
        Dim shiftId As Long = Id(body, "shift_id", "shift_id", True)
        If shiftId <= 0 Then Throw New SilaWebRejection("WEB_ID_REQUIRED", "shift_id")
        ' Replay check. If this request already recorded a 'close' for this shift, and the shift
        ' is now closed with EditUser equal to this user, the action is finished and success is
        ' returned without counting again.
        If Convert.ToInt32(VelratoStoreRepository.Scalar(c, tx,
            "SELECT COUNT(*) FROM sila_web.ShiftAction a JOIN dbo.TblUserShift s ON s.ShiftID=a.ShiftID WHERE a.RequestID=@r AND a.Kind='close' AND a.ShiftID=@s AND ISNULL(s.ShiftStatus,0)<>0 AND ISNULL(s.EditUser,0)=@u",
            "@r", requestId, "@s", shiftId, "@u", user.UserNo), Globalization.CultureInfo.InvariantCulture) > 0 Then
            FinishShiftAction(c, tx, requestId, shiftId)
            Return ShiftOutcome(c, tx, shiftId, "إقفال وردية من سيلا ويب")
        End If
        Dim currentShiftId As Long = CurrentShiftOf(c, tx, user.UserNo)
        ' No current shift gives WEB_SHIFT_NONE_OPEN; a current shift other than the requested one
        ' gives WEB_SHIFT_NOT_OPEN.
        If currentShiftId = 0 Then Throw New SilaWebRejection("WEB_SHIFT_NONE_OPEN", "shift_id")
        If currentShiftId <> shiftId Then Throw New SilaWebRejection("WEB_SHIFT_NOT_OPEN", "shift_id")
        Dim note As String = Text(body, "note", 500, "note")
        Dim confirmPending As Boolean = False
        ' A missing or null confirm_pending counts as false. Any token that is not a JSON boolean,
        ' such as the string "true", is rejected.
        Dim pendingToken As JToken = body("confirm_pending")
        If pendingToken IsNot Nothing AndAlso pendingToken.Type <> JTokenType.Null Then
            If pendingToken.Type <> JTokenType.Boolean Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "confirm_pending")
            confirmPending = pendingToken.Value(Of Boolean)()
        End If
        Dim accounts = TryCast(body("accounts"), JArray)
        ' Between 1 and 50 count lines are required.
        If accounts Is Nothing OrElse accounts.Count < 1 OrElse accounts.Count > 50 Then Throw New SilaWebRejection("WEB_SHIFT_COUNT_REQUIRED", "accounts")
        Dim counted As New Dictionary(Of String, ShiftCount)(StringComparer.Ordinal)
        Dim lineIndex As Integer = -1
        For Each lineToken In accounts
            lineIndex += 1
            Dim prefix As String = "accounts[" & lineIndex.ToString(Globalization.CultureInfo.InvariantCulture) & "]."
            Dim line = TryCast(lineToken, JObject)
            If line Is Nothing Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "accounts")
            Allow(line, prefix, {"type", "account_id", "counted", "note"})
            Dim accountType As String = Text(line, "type", 4, prefix & "type")
            If accountType <> "cash" AndAlso accountType <> "bank" Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", prefix & "type")
            Dim accountId As Integer = Id(line, "account_id", prefix & "account_id", True)
            ' The key matches the AccountType|TreeID format built from service rows further down.
            ' Example: type bank with id 7 gives "Bank|7". Because the comparer is ordinal,
            ' matching works only when the service's AccountType text is exactly "Cash" or "Bank".
            Dim key As String = (If(accountType = "bank", "Bank", "Cash")) & "|" & accountId.ToString(Globalization.CultureInfo.InvariantCulture)
            ' Two lines with the same type and account are rejected, so each key holds one count.
            If counted.ContainsKey(key) Then Throw New SilaWebRejection("WEB_DUPLICATE_LINE", prefix & "account_id")
            counted.Add(key, New ShiftCount With {.Counted = Amount(line, "counted", prefix & "counted", True),
                                                  .Note = Text(line, "note", 300, prefix & "note"),
                                                  .Field = prefix & "counted"})
        Next
        ' Delivered amounts and pending settlements come from the SQL function. A pending
        ' settlement on any account blocks the close.
        Dim closeRows As DataTable = VelratoStoreRepository.Table(c, tx,
            "SELECT AccountType,TreeID,Delivered,PendingSettlements FROM sila_web.v1_core_shift_accounts(@s)", "@s", shiftId)
        If closeRows.Rows.Cast(Of DataRow).Any(Function(r) Convert.ToInt32(r("PendingSettlements"), Globalization.CultureInfo.InvariantCulture) > 0) Then
            Throw New SilaWebRejection("WEB_SHIFT_SETTLEMENT_PENDING", "shift_id")
        End If
        Dim pendingDocuments As Integer = Convert.ToInt32(VelratoStoreRepository.Scalar(c, tx, ShiftPendingCountSql, "@s", shiftId), Globalization.CultureInfo.InvariantCulture)
        ' Waiting documents block the close unless the client sent confirm_pending true.
        If pendingDocuments > 0 AndAlso Not confirmPending Then Throw New SilaWebRejection("WEB_SHIFT_PENDING_DOCUMENTS", "confirm_pending")
        Dim result As SilaShiftCloseResult = Nothing
        Using shiftScope As IDisposable = BeginShiftUserScope(c, tx, connectionString, user)
            Dim accountTable As DataTable = SilaShiftService.GetShiftAccountCloseRows(shiftId)
            If accountTable Is Nothing OrElse accountTable.Rows.Count = 0 Then Throw New SilaWebRejection("WEB_SHIFT_SETUP_INCOMPLETE", "accounts")
            ' Equal counts plus every service row finding its key make the client lines and
            ' service rows match one to one. Example: 3 service rows against 2 client lines gives
            ' WEB_SHIFT_ACCOUNTS_CHANGED.
            If accountTable.Rows.Count <> counted.Count Then Throw New SilaWebRejection("WEB_SHIFT_ACCOUNTS_CHANGED", "accounts")
            Dim lineNotes As New List(Of String)()
            For Each accountRow As DataRow In accountTable.Rows
                Dim accountType As String = Convert.ToString(accountRow("AccountType"), Globalization.CultureInfo.InvariantCulture)
                Dim treeId As Long = Convert.ToInt64(accountRow("TreeID"), Globalization.CultureInfo.InvariantCulture)
                Dim key As String = accountType & "|" & treeId.ToString(Globalization.CultureInfo.InvariantCulture)
                Dim line As ShiftCount = Nothing
                If Not counted.TryGetValue(key, line) Then Throw New SilaWebRejection("WEB_SHIFT_ACCOUNTS_CHANGED", "accounts")
                ' Delivered is taken from the SQL function row with the same type and tree; if
                ' there is no such row, FirstOrDefault gives 0.
                Dim delivered As Decimal = closeRows.Rows.Cast(Of DataRow).Where(Function(x) x("AccountType").ToString = accountType AndAlso Convert.ToInt64(x("TreeID"), Globalization.CultureInfo.InvariantCulture) = treeId).Select(Function(x) Convert.ToDecimal(x("Delivered"), Globalization.CultureInfo.InvariantCulture)).FirstOrDefault()
                ' The service row is filled with the delivered amount as ActualAmount and the
                ' client's count as RemainingAmount, and its settlement account is cleared.
                accountRow("ActualAmount") = delivered
                accountRow("RemainingAmount") = line.Counted
                accountRow("SettlementTreeID") = 0L
                accountRow("SettlementTreeName") = ""
                accountRow("AccountNote") = line.Note
                ' Non-empty line notes are collected as "TreeName : note" for use as a fallback
                ' close note.
                If line.Note <> "" Then lineNotes.Add(Convert.ToString(accountRow("TreeName"), Globalization.CultureInfo.InvariantCulture) & " : " & line.Note)
                If delivered + line.Counted - Convert.ToDecimal(accountRow("BookBalance"), Globalization.CultureInfo.InvariantCulture) <> 0D Then
                End If
            Next
            ' A request-level note wins. Otherwise the line notes are joined with " | ", for
            ' example "Cash A : short | Bank B : over".
            Dim closeNote As String = If(note <> "", note, String.Join(" | ", lineNotes.ToArray()))
            ' The close is marked immediately before the service call, so the replay check at the
            ' start can recognise a close that completed.
            MarkShiftAction(connectionString, requestId, user.UserNo, "close", shiftId)
            ' The asynchronous close runs on the thread pool and is waited on synchronously while
            ' the user scope is still active.
            result = Task.Run(Function() SilaShiftService.CloseShiftByAccountsAsync(shiftId, accountTable, closeNote)).GetAwaiter().GetResult()
        End Using
        ' AlreadyClosed counts as success only when the closed shift's EditUser is this user.
        ' Unknown has its own code, and any other non-success outcome is mapped from the service
        ' message against the field "accounts".
        Select Case result.Outcome
            Case SilaShiftCloseOutcome.AlreadyClosed
                Dim closedByThisRequest As Integer = Convert.ToInt32(VelratoStoreRepository.Scalar(c, tx, "SELECT COUNT(*) FROM dbo.TblUserShift WHERE ShiftID=@s AND ISNULL(ShiftStatus,0)<>0 AND ISNULL(EditUser,0)=@u", "@s", shiftId, "@u", user.UserNo), Globalization.CultureInfo.InvariantCulture)
                If closedByThisRequest = 0 Then Throw New SilaWebRejection("WEB_SHIFT_ALREADY_CLOSED", "shift_id")
            Case SilaShiftCloseOutcome.Unknown
                Throw New SilaWebRejection("WEB_SHIFT_CLOSE_UNKNOWN", "shift_id")
            Case SilaShiftCloseOutcome.Succeeded
            Case Else
                Throw ShiftRejection(result.Message, "accounts")
        End Select
        FinishShiftAction(c, tx, requestId, shiftId)
        Return ShiftOutcome(c, tx, shiftId, "إقفال وردية من سيلا ويب")
    End Function

    ''' <summary>
    ''' Saves a form-type-12 cash-movement receipt that debits the receiving account and credits the
    ''' source account, within the caller's transaction and tagged with the user's open shift.
    ''' </summary>
    Private Shared Function SaveTransfer(c As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction, user As WebUser, body As JObject) As Outcome
        Allow(body, "", {"version", "client_time", "sheet_id", "from_account_id", "to_account_id", "currency_id", "amount", "note", "branch_id", "project_id", "project_item_id", "budget_ack", "rate", "debit_cost_center_id", "credit_cost_center_id"})
        Dim receiptCreatePermission As String = SilaPermissionCatalog.ReceiptPermissionKey(12, "create")
        ' An empty permission key from the catalog is treated as denied rather than skipping the
        ' check.
        If receiptCreatePermission = "" Then Throw New SilaWebRejection("WEB_PERMISSION_DENIED", "")
        Demand(user, receiptCreatePermission, "kind")
        DemandReceiptApprove(user, 12)
        Dim sh As DataRow = Sheet(c, tx, user, Id(body, "sheet_id", "sheet_id", False), 12)
        Dim feedSheetID As Integer = CInt(sh("SheetID"))
        Dim toAccount As Integer = Id(body, "to_account_id", "to_account_id", False)
        ' The receiving account defaults to the user's cashbox; with neither a given nor a default
        ' account, the request is rejected.
        If toAccount <= 0 Then toAccount = user.KhazenaID
        If toAccount <= 0 Then Throw New SilaWebRejection("WEB_CASHBOX_NOT_ALLOWED", "to_account_id")
        ' Moving into the user's own cashbox or card box needs neither the change-cashbox
        ' permission nor the sheet parent check.
        Dim toIsOwnCashbox As Boolean = (toAccount = user.KhazenaID OrElse toAccount = UserCardBox(c, tx, user))
        If Not toIsOwnCashbox Then Demand(user, "receipts.changecashbox.access", "to_account_id")
        RequireCashOrBankLeaf(c, tx, toAccount, "to_account_id")
        ' Users with accounting.showalltree.access skip the check that the account's parent
        ' matches the sheet's configured parents.
        If Not toIsOwnCashbox Then RequireSheetParent(c, tx, sh, "EsalTreeID_ma", "EsalTreeID_ma2", toAccount, "to_account_id", user.Can("accounting.showalltree.access"))
        Dim fromAccount As Integer = Id(body, "from_account_id", "from_account_id", True)
        If fromAccount <= 0 Then Throw New SilaWebRejection("WEB_ACCOUNT_REQUIRED", "from_account_id")
        RequireCashOrBankLeaf(c, tx, fromAccount, "from_account_id")
        RequireSheetParent(c, tx, sh, "EsalTreeID_da", "EsalTreeID_da2", fromAccount, "from_account_id", user.Can("accounting.showalltree.access"))
        Dim currencyId As Integer = Id(body, "currency_id", "currency_id", True)
        RequireBookCurrency(c, tx, CInt(NumberOf(sh, "EsalCurrID")), currencyId)
        Dim transferRate As Decimal = DocumentRate(c, tx, user, body, currencyId, 0, 0D)
        Dim transferAmount As Decimal = Amount(body, "amount", "amount", True)
        ' Only strictly positive amounts are accepted.
        If transferAmount <= 0 Then Throw New SilaWebRejection("WEB_AMOUNT_REQUIRED", "amount")
        Dim shMaCcId As Integer = CInt(NumberOf(sh, "EsalTreeCostID_ma"))
        Dim shDaCcId As Integer = CInt(NumberOf(sh, "EsalTreeCostID_da"))
        ' Sheet cost centers of 0 fall back to the user's default cost center before
        ' ResolveSideCostCenters runs.
        If shMaCcId <= 0 Then shMaCcId = user.TreeCostID
        If shDaCcId <= 0 Then shDaCcId = user.TreeCostID
        ResolveSideCostCenters(c, tx, user, body, shMaCcId, shDaCcId)
        ' Using the same account on both sides is allowed only when the two cost centers differ.
        ' Example: 501 to 501 with cost centers 3 and 3 is rejected, while 3 and 4 passes.
        If fromAccount = toAccount AndAlso shMaCcId = shDaCcId Then Throw New SilaWebRejection("WEB_ACCOUNT_UNAVAILABLE", "from_account_id")
        RequireCostCenter(c, tx, user, shMaCcId <= 0 OrElse Not (shDaCcId > 0), "sheet_id")
        RequireAccountNature(c, tx, user, toAccount, "to_account_id", fromAccount, "from_account_id", Nothing)
        ' الشاشة الأصلية (قيد ورقة حركة نقدية): ID ماخذ = الخزينة، ID معطي = الحساب.
        Dim transfer As New VelratoReceiptEntryDraft With {.SheetId = feedSheetID, .SheetName = CStr(sh("SheetName")), .SheetTblNoName = Convert.ToString(sh("TblNoName")), .FormTypeNumber = 12, .DebitAccountId = toAccount, .CreditAccountId = fromAccount, .Amount = transferAmount, .Discount = 0D, .CurrID = currencyId, .CurrSarf = transferRate, .CostCenterId = shMaCcId, .DebitCostCenterId = shMaCcId, .CreditCostCenterId = shDaCcId, .Note = Text(body, "note", 500, "note")}
        Dim transferDims = ResolveDimensions(c, tx, user, body, "", Nothing)
        DemandRequiredProject(user, transferDims, "project_id", toAccount, fromAccount)
        ' The budget check uses the local-currency value, rounded to three decimals. Example: 100
        ' at rate 3.75 gives 375.000.
        MarkBudgetAlerts(c, tx, {BudgetAlert(user, transferDims, "project_item_id", toAccount, fromAccount, Decimal.Round(transferAmount * transferRate, 3), 0D)})
        Dim transferShiftId As Long = OpenShift(c, tx, user, Nothing)
        Dim saved = SilaReceiptEntryService.SaveWebReceipt(c, tx, transfer, CInt(user.UserNo), transferShiftId, Nothing, False, Nothing)
        ' Dimension tags are applied first, then the currency fields, both to the receipt just
        ' saved.
        TagReceipt(c, tx, saved.DocumentType, saved.EsalID, saved.QaidID, transferDims, False)
        ApplyReceiptCurrency(c, tx, transfer, saved, Nothing)
        ' SheetID carries the saved DocumentType rather than feedSheetID.
        Return New Outcome With {.SheetID = saved.DocumentType, .DocumentID = saved.EsalID, .DocumentNo = saved.DocumentNo, .QaidID = saved.QaidID, .Posted = True}
    End Function

    Private Shared Sub RequireCashOrBankLeaf(c As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction, account As Integer, field As String)
        ' The recursive CTE walks up from the account through at most 61 levels (depth 0 to 60).
        ' One row is counted when the account is undeleted, not hidden and has no undeleted
        ' children, and when it, or an ancestor, is the cash or bank root taken from the first
        ' TblTreeStatic row by IDNumber. A root of 0 is ignored.
        Dim sql As String = "WITH up AS(SELECT TreeID,TreeParentID,0 Depth FROM dbo.TblTree WHERE TreeID=@a UNION ALL SELECT p.TreeID,p.TreeParentID,u.Depth+1 FROM dbo.TblTree p JOIN up u ON p.TreeID=u.TreeParentID WHERE u.Depth<60) SELECT COUNT(*) FROM dbo.TblTree t WHERE t.TreeID=@a AND ISNULL(t.Del,0)=0 AND ISNULL(t.HideTree,0)=0 AND NOT EXISTS(SELECT 1 FROM dbo.TblTree k WHERE k.TreeParentID=t.TreeID AND ISNULL(k.Del,0)=0) AND EXISTS(SELECT 1 FROM up JOIN (SELECT TOP(1) ISNULL(TreeID_Khazena,0) CashRoot,ISNULL(TreeID_Bank,0) BankRoot FROM dbo.TblTreeStatic ORDER BY IDNumber) r ON (r.CashRoot>0 AND up.TreeID=r.CashRoot) OR (r.BankRoot>0 AND up.TreeID=r.BankRoot))"
        If Convert.ToInt32(VelratoStoreRepository.Scalar(c, tx, sql, "@a", account), Globalization.CultureInfo.InvariantCulture) <> 1 Then Throw New SilaWebRejection("WEB_ACCOUNT_UNAVAILABLE", field)
    End Sub

    Private Shared Sub RequireSheetParent(c As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction, sh As DataRow, firstColumn As String, secondColumn As String, account As Integer, field As String, canOverrideBookGroup As Boolean)
        ' The check is skipped for users who may override the book group, and for sheets whose
        ' first parent column is 0.
        If canOverrideBookGroup Then Return
        Dim firstParent As Decimal = NumberOf(sh, firstColumn)
        If firstParent = 0 Then Exit Sub
        Dim secondParent As Decimal = NumberOf(sh, secondColumn)
        Dim accountParent As Decimal = Convert.ToDecimal(VelratoStoreRepository.Scalar(c, tx, "SELECT ISNULL(TreeParentID,0) FROM dbo.TblTree WHERE TreeID=@a", "@a", account), Globalization.CultureInfo.InvariantCulture)
        ' The account's direct parent must equal one of the sheet's two configured parent
        ' accounts.
        If accountParent <> firstParent AndAlso accountParent <> secondParent Then Throw New SilaWebRejection("WEB_ACCOUNT_UNAVAILABLE", field)
    End Sub

End Class
