' Queues a WhatsApp collection message with a financial PDF for an account, and runs the desktop
' offline lane that replays requests captured on registered desktop devices. DesktopPrepare checks
' the lane switch, the device row and its seal, then either settles gap, note and void kinds
' itself or turns on the shared desktop state that the other helpers read. While that state is on,
' several checks (kind rights, negative lines, leaf accounts, reused document numbers) record wait
' reasons through DesktopWaits; TakeDesktopLaneReasons moves them out, and EndDesktopRequest
' discards them along with the carried number. The numbering helpers read an offline number from
' the body, check it against the sheet, carry it forward, and after an accepted review may replace
' a reused number with a fresh one.
Imports System.Globalization
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaWebRequests

    ''' <summary>
    ''' Works in two phases: a short serializable transaction resolves the user, channel, permission
    ''' and account, then the report read and enqueue run after that connection has closed.
    ''' </summary>
    Friend Shared Sub EnqueueCollectionFinancialMessage(cs As String, sessionID As Guid, actor As Long, accountID As Long, requestID As Guid)
        ' accountID is later narrowed with CInt, so values above Integer.MaxValue are refused here
        ' instead of overflowing; zero, negative ids and an empty request id get the same envelope
        ' code.
        If accountID <= 0L OrElse accountID > Integer.MaxValue OrElse requestID = Guid.Empty Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "")
        Dim user As WebUser
        Dim account As MessageAccount
        ' Pooling is off, so the session-context key set below lives only on this physical
        ' connection and ends when it closes.
        Dim store As New SqlClient.SqlConnectionStringBuilder(cs) With {.Pooling = False}
        Using con As New SqlClient.SqlConnection(store.ConnectionString)
            con.Open()
            ' Set before the transaction begins, so every query inside it runs with the web
            ' session id in SESSION_CONTEXT.
            VelratoStoreRepository.Exec(con, Nothing, "EXEC sys.sp_set_session_context @key=N'sila_web_session',@value=@s", "@s", sessionID.ToString())
            Using tx = con.BeginTransaction(IsolationLevel.Serializable)
                ' The account is loaded only after the user, channel and permission steps have all
                ' returned.
                user = LoadCollectionUser(con, tx, cs, sessionID, actor)
                RequireChannel(con, tx, user, "whatsapp", cs)
                Demand(user, "accounting.accountmovement.access", "account_id")
                account = LoadMessageAccount(con, tx, user, CInt(accountID), True)
                tx.Commit()
            End Using
        End Using
        Dim source = ReadFinancialMessage(cs, requestID, user, account, "whatsapp", "message.collection")
        ' A source without a PDF is refused before FinancialAttachment is built from it.
        If source Is Nothing OrElse source.Pdf Is Nothing Then Throw New SilaWebRejection("WEB_REPORT_SOURCE_UNAVAILABLE", "")
        Dim attachment = FinancialAttachment(source)
        ' The queue authorizes at run time through two callbacks: form access by title via
        ' GlobalVariables.FormAccess with False as its second argument, and the loaded user's own
        ' template check.
        Dim runtimeAuth = New SilaWhatsAppRuntimeAuthorizationPolicy(Function(title As String) GlobalVariables.FormAccess(title, False), AddressOf user.WhatsAppTemplateAllowed)
        Dim queue = New SilaWhatsAppQueueRepository(cs, runtimeAuth)
        ' SourceId ties the queued item back to the account; for example, account 42 gives
        ' "account:42" with invariant digits.
        queue.Enqueue(New SilaWhatsAppEnqueueRequest With {
  .RequestId = requestID,
  .RecipientE164 = source.Recipient,
  .Text = source.Message,
  .MessageKind = SilaWhatsAppCenterPresenter.MessageKindForAttachment(attachment),
  .SourceKind = "SilaWeb.Financial",
  .SourceId = "account:" & accountID.ToString(CultureInfo.InvariantCulture),
  .CreatingDeviceFingerprint = VelratoWhatsAppRuntimeComposition.CurrentDeviceFingerprint(),
  .UserId = actor,
  .Attachment = attachment})
    End Sub

    ''' <summary>
    ''' True only when the row exists, its table has an Origin column, and that value is non-null
    ''' and ordinally equal to DesktopOrigin; rows from tables without the column count as
    ''' non-desktop.
    ''' </summary>
    Friend Shared Function IsDesktopRow(row As DataRow) As Boolean
        Return row IsNot Nothing AndAlso row.Table.Columns.Contains("Origin") AndAlso
      Not IsDBNull(row("Origin")) AndAlso
      String.Equals(Convert.ToString(row("Origin"), CultureInfo.InvariantCulture), DesktopOrigin, StringComparison.Ordinal)
    End Function

    ''' <summary>
    ''' The key list depends on the lane flag, so DesktopPrepare must have run first for the desktop
    ''' keys to apply.
    ''' </summary>
    Private Shared Function OfflineKeyNames() As String()
        If Not desktopRequestActive Then Return WebOfflineKeys
        Return DesktopOfflineKeys
    End Function
    ''' <summary>
    ''' Resets every piece of per-request desktop state, including the carried number and the shift
    ''' and work-order state, so nothing reaches the next request through these shared fields.
    ''' </summary>
    Friend Shared Sub EndDesktopRequest()
        desktopRequestActive = False
        desktopLaneReasons = Nothing
        desktopNumber = Nothing
        desktopNumberSheet = 0L
        VelratoDocumentNumbering.ClearCarried()
        EndDesktopShift()
        EndDesktopWorkOrder()
    End Sub
    ''' <summary>
    ''' Clears the pending number first, so a refused or non-desktop body never leaves the previous
    ''' request's number behind.
    ''' </summary>
    Private Shared Sub DesktopNumberRead(body As JObject, offline As JObject)
        desktopNumber = Nothing
        desktopNumberSheet = 0L
        ' Outside the desktop lane the number is ignored, so a number is kept only when
        ' DesktopPrepare has already run.
        If Not desktopRequestActive Then Return
        Dim value As JToken = offline("document_no")
        If value Is Nothing OrElse value.Type = JTokenType.Null Then Return
        If value.Type <> JTokenType.String Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "offline.document_no")
        Dim nv = CStr(value)
        ' Accepts only 1 to 60 characters with no surrounding whitespace and no control
        ' characters; for example, " A-12" is refused rather than trimmed.
        If nv.Length = 0 OrElse nv.Length > 60 OrElse nv <> nv.Trim() OrElse nv.Any(Function(ch) Char.IsControl(ch)) Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "offline.document_no")
        Dim sid As JToken = body("sheet_id")
        Dim s As Long
        ' sheet_id must be plain digits (NumberStyles.None allows no sign, spaces or separators)
        ' and positive; a missing or bad sheet id drops the number silently instead of refusing
        ' the request.
        If sid Is Nothing OrElse Not Long.TryParse(Convert.ToString(sid, CultureInfo.InvariantCulture), NumberStyles.None, CultureInfo.InvariantCulture, s) OrElse s <= 0 Then Return
        desktopNumber = nv
        desktopNumberSheet = s
    End Sub
    ''' <summary>
    ''' Consumes the number read earlier and decides, inside the caller's transaction, whether to
    ''' carry it into numbering for the document about to be posted.
    ''' </summary>
    Private Shared Sub DesktopNumberReview(c As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction, request As DataRow)
        If desktopNumber Is Nothing Then Return
        Dim nv = desktopNumber
        Dim s = desktopNumberSheet
        ' Cleared before the kind check, so the number is used at most once even when this kind
        ' takes none; the sheet value is left as it is.
        desktopNumber = Nothing
        If request Is Nothing OrElse Array.IndexOf(DesktopNumberKinds, Convert.ToString(request("Kind"), CultureInfo.InvariantCulture)) < 0 Then Return
        ' Checked with document id 0; a negative result carries nothing, and a result of 1 records
        ' the DesktopNumberUsedCode wait reason.
        Dim used = VelratoDocumentNumbering.NumberUsed(c, tx, s, nv, 0L, DesktopNumberDevice(request), False)
        If used < 0 Then Return
        If used = 1 Then DesktopWaits(DesktopNumberUsedCode, "offline.document_no")
        ' A stock count whose number is used is not carried, and DesktopNumberRenumber skips that
        ' kind too; other kinds still carry the used number, which an accepted review can later
        ' swap.
        If used = 1 AndAlso Convert.ToString(request("Kind"), CultureInfo.InvariantCulture) = "stock.count.submit" Then Return
        VelratoDocumentNumbering.Carry(s, nv)
    End Sub
    ''' <summary>
    ''' Finds the oldest desktop stock-count request awaiting approval whose DocumentID (null read
    ''' as 0) equals sessionId, and passes its payload to DesktopCountBranchRow.
    ''' </summary>
    Friend Shared Function CountWaitingIsBranchMemo(c As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction, sessionId As Long) As Boolean
        Try
            Dim rows = VelratoStoreRepository.Table(c, tx, "SELECT TOP(1) r.* FROM sila_web.Request r WHERE r.Kind='stock.count.submit' AND r.State='awaiting_approval' AND ISNULL(r.DocumentID,0)=@d ORDER BY r.ReceivedUtc", "@d", sessionId)
            If rows.Rows.Count <> 1 OrElse Not IsDesktopRow(rows.Rows(0)) OrElse Not rows.Columns.Contains("Payload") OrElse IsDBNull(rows.Rows(0)("Payload")) Then Return False
            Dim body As JObject
            ' DateParseHandling.None keeps date-like strings as plain strings, so the payload is
            ' read as it was stored.
            Using reader = New JsonTextReader(New IO.StringReader(Convert.ToString(rows.Rows(0)("Payload"), CultureInfo.InvariantCulture))) With {.DateParseHandling = DateParseHandling.None}
                body = JObject.Load(reader)
            End Using
            Return DesktopCountBranchRow(body)
        Catch ex As SqlClient.SqlException
            Throw
        Catch
            Return False
        End Try
    End Function
    ''' <summary>
    ''' The number already carried in this request wins; otherwise the waiting desktop count's own
    ''' offline number is returned if still free, and Nothing in every other case.
    ''' </summary>
    Friend Shared Function CountPrintedNumber(c As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction, sessionId As Long) As Tuple(Of Long, String)
        If VelratoDocumentNumbering.CarriedPending IsNot Nothing Then
            Return Tuple.Create(VelratoDocumentNumbering.CarriedSheet, VelratoDocumentNumbering.CarriedPending)
        End If
        Try
            Dim rows = VelratoStoreRepository.Table(c, tx, "SELECT TOP(1) r.* FROM sila_web.Request r WHERE r.Kind='stock.count.submit' AND r.State='awaiting_approval' AND ISNULL(r.DocumentID,0)=@d ORDER BY r.ReceivedUtc", "@d", sessionId)
            If rows.Rows.Count <> 1 OrElse Not IsDesktopRow(rows.Rows(0)) OrElse Not rows.Columns.Contains("Payload") OrElse IsDBNull(rows.Rows(0)("Payload")) Then Return Nothing
            Dim body As JObject
            Using reader = New JsonTextReader(New IO.StringReader(Convert.ToString(rows.Rows(0)("Payload"), CultureInfo.InvariantCulture))) With {.DateParseHandling = DateParseHandling.None}
                body = JObject.Load(reader)
            End Using
            Dim offline = TryCast(body("offline"), JObject)
            ' Unlike DesktopNumberRead, this trims the stored value instead of refusing
            ' surrounding whitespace, then applies the same 60-character and positive-sheet
            ' limits.
            If offline Is Nothing OrElse offline("document_no") Is Nothing OrElse offline("document_no").Type <> JTokenType.String Then Return Nothing
            Dim nv = CStr(offline("document_no")).Trim()
            Dim s As Long
            If nv = "" OrElse nv.Length > 60 OrElse body("sheet_id") Is Nothing OrElse Not Long.TryParse(Convert.ToString(body("sheet_id"), CultureInfo.InvariantCulture), NumberStyles.None, CultureInfo.InvariantCulture, s) OrElse s <= 0 Then Return Nothing
            Dim device = DesktopNumberDevice(rows.Rows(0))
            ' Only a result of exactly 0 counts as free.
            If VelratoDocumentNumbering.NumberUsed(c, tx, s, nv, 0L, device, False) <> 0 Then Return Nothing
            Return Tuple.Create(s, nv)
        Catch ex As JsonException
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Gives an empty string when the row, column or value is missing, so the numbering checks then
    ''' run with a blank device.
    ''' </summary>
    Private Shared Function DesktopNumberDevice(request As DataRow) As String
        If request Is Nothing OrElse Not request.Table.Columns.Contains("OfflineDevice") OrElse IsDBNull(request("OfflineDevice")) Then Return ""
        Return Convert.ToString(request("OfflineDevice"), CultureInfo.InvariantCulture).Trim()
    End Function
    ''' <summary>
    ''' For a posted desktop document whose used-number reason a review accepted, issues a fresh
    ''' number if its own is still taken; returns that number, or an empty string when nothing
    ''' changed.
    ''' </summary>
    Private Shared Function DesktopNumberRenumber(c As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction, request As DataRow, sheetId As Integer, documentId As Integer) As String
        If Not IsDesktopRow(request) OrElse Not request.Table.Columns.Contains("ResultJson") OrElse IsDBNull(request("ResultJson")) Then Return ""
        If Convert.ToString(request("Kind"), CultureInfo.InvariantCulture) = "stock.count.submit" Then Return ""
        Dim rj = Convert.ToString(request("ResultJson"), CultureInfo.InvariantCulture)
        ' A cheap substring test comes before AcceptedReviewCodes parses the JSON; the parsed list
        ' then confirms the code was actually accepted.
        If rj.IndexOf(DesktopNumberUsedCode, StringComparison.Ordinal) < 0 Then Return ""
        If Not AcceptedReviewCodes(rj).Any(Function(code) CStr(code) = DesktopNumberUsedCode) Then Return ""
        ' The sheet's DocumentType picks the header table: 8, 9, 12, 19, 20 and 21 use TblEsal; 11
        ' uses TblQaidNo; 25 uses TblFinancialTxn; anything else uses TblFatora. UPDLOCK holds the
        ' row until the transaction ends, so the number cannot change between this read and the
        ' updates below.
        Dim head = VelratoStoreRepository.Table(c, tx, "DECLARE @t bigint=(SELECT ISNULL(DocumentType,0) FROM dbo.TblSheet WHERE SheetID=@s); IF @t IN(8,9,12,19,20,21) SELECT @t FormType,DocumentNo FROM dbo.TblEsal WITH(UPDLOCK) WHERE DocumentType=@s AND EsalID=@d ELSE IF @t=11 SELECT @t FormType,DocumentNo FROM dbo.TblQaidNo WITH(UPDLOCK) WHERE DocumentType=@s AND DocumentID=@d AND ISNULL(Del,0)<>1 ELSE IF @t=25 SELECT @t FormType,DocumentNo FROM dbo.TblFinancialTxn WITH(UPDLOCK) WHERE DocumentType=@s AND FinancialTxnID=@d ELSE SELECT @t FormType,DocumentNo FROM dbo.TblFatora WITH(UPDLOCK) WHERE DocumentType=@s AND FatoraID=@d", "@s", sheetId, "@d", documentId)
        If head.Rows.Count <> 1 Then Return ""
        Dim owned = Convert.ToString(head.Rows(0)("DocumentNo"), CultureInfo.InvariantCulture).Trim()
        ' Here the document's own id goes to NumberUsed instead of the 0 used at intake, and
        ' renumbering proceeds only on a result of exactly 1.
        If owned = "" OrElse VelratoDocumentNumbering.NumberUsed(c, tx, sheetId, owned, documentId, DesktopNumberDevice(request), False) <> 1 Then Return ""
        Dim formType = Convert.ToInt64(head.Rows(0)("FormType"), CultureInfo.InvariantCulture)
        Dim fresh = VelratoDocumentNumbering.IssueNextFree(c, tx, sheetId, documentId)
        ' Mirrors the query's mapping; type 11 has no separate source table because its number
        ' lives in TblQaidNo, which is updated in every case. src and srcKey come only from fixed
        ' literals.
        Dim src = If(formType = 11L, "", If(formType = 25L, "TblFinancialTxn", If(Array.IndexOf(New Long() {8L, 9L, 12L, 19L, 20L, 21L}, formType) >= 0, "TblEsal", "TblFatora")))
        Dim srcKey = If(src = "TblFinancialTxn", "FinancialTxnID", If(src = "TblEsal", "EsalID", "FatoraID"))
        If src <> "" Then VelratoStoreRepository.Exec(c, tx, "UPDATE dbo." & src & " SET DocumentNo=@n WHERE DocumentType=@s AND " & srcKey & "=@d", "@n", fresh, "@s", sheetId, "@d", documentId)
        VelratoStoreRepository.Exec(c, tx, "UPDATE dbo.TblQaidNo SET DocumentNo=@n WHERE DocumentType=@s AND DocumentID=@d", "@n", fresh, "@s", sheetId, "@d", documentId)
        ' The request row also takes the new number, so it reports what the document now carries.
        VelratoStoreRepository.Exec(c, tx, "UPDATE sila_web.Request SET DocumentNo=@n WHERE RequestID=@id", "@n", fresh, "@id", CType(request("RequestID"), Guid))
        Return fresh
    End Function
    ''' <summary>
    ''' Records a reason only in the desktop lane and returns whether it did; the list is created on
    ''' first use and stays Nothing while no reason is recorded.
    ''' </summary>
    Private Shared Function DesktopWaits(code As String, field As String) As Boolean
        If Not desktopRequestActive Then Return False
        If desktopLaneReasons Is Nothing Then desktopLaneReasons = New List(Of SilaWebRejection)
        desktopLaneReasons.Add(New SilaWebRejection(code, field))
        Return True
    End Function
    Friend Shared ReadOnly Property DesktopLaneActive As Boolean
        Get
            Return desktopRequestActive
        End Get
    End Property
    ''' <summary>
    ''' Returns Nothing unless the exception's exact type is InvalidOperationException, it was
    ''' thrown by a method declared in this assembly, and its whitespace-collapsed message is not a
    ''' WEB_ or STORE_ code and has at least one character in the Arabic block U+0600 to U+06FF; the
    ''' text is cut to 400 characters.
    ''' </summary>
    Friend Shared Function DesktopPostingRefusal(ex As Exception) As String
        If ex Is Nothing OrElse ex.GetType() IsNot GetType(InvalidOperationException) Then Return Nothing
        Dim site = ex.TargetSite
        If site Is Nothing OrElse site.DeclaringType Is Nothing OrElse site.DeclaringType.Assembly IsNot GetType(SilaWebRequests).Assembly Then Return Nothing
        Dim m = System.Text.RegularExpressions.Regex.Replace(If(ex.Message, String.Empty), "\s+", " ").Trim()
        If m.Length = 0 OrElse m.StartsWith("WEB_", StringComparison.Ordinal) OrElse m.StartsWith("STORE_", StringComparison.Ordinal) OrElse Not m.Any(Function(ch) ch >= ChrW(1536) AndAlso ch <= ChrW(1791)) Then Return Nothing
        Return If(m.Length > 400, m.Substring(0, 400), m)
    End Function
    ''' <summary>
    ''' In the desktop lane a missing right becomes a wait reason and Demand is skipped, unless the
    ''' user's snapshot reports the store unavailable; then Demand runs as for web requests. A user
    ''' who holds the right always reaches Demand.
    ''' </summary>
    Private Shared Sub DemandKind(user As WebUser, permissionKey As String)
        If desktopRequestActive AndAlso Not user.Can(permissionKey) Then
            If user.Subject Is Nothing OrElse user.Subject.Snapshot Is Nothing OrElse Not user.Subject.Snapshot.StoreUnavailable Then
                DesktopWaits(DesktopKindRightCode, "kind")
                Return
            End If
        End If
        Demand(user, permissionKey, "kind")
    End Sub
    ''' <summary>
    ''' Web requests use the shared Amount parser; desktop lines take a JSON number, or a string
    ''' with only an optional leading sign and a decimal point (no thousands separators, exponent or
    ''' spaces).
    ''' </summary>
    Private Shared Function DesktopLineAmount(j As JObject, name As String, field As String) As Decimal
        If Not desktopRequestActive Then Return SilaWebRequests.Amount(j, name, field, True)
        Dim token = j(name)
        If token Is Nothing OrElse token.Type = JTokenType.Null Then Throw New SilaWebRejection("WEB_AMOUNT_REQUIRED", field)
        Dim amount As Decimal
        If token.Type = JTokenType.String Then
            If Not Decimal.TryParse(CStr(token), NumberStyles.AllowLeadingSign Or NumberStyles.AllowDecimalPoint, CultureInfo.InvariantCulture, amount) Then Throw New SilaWebRejection("WEB_AMOUNT_INVALID", field)
        ElseIf token.Type = JTokenType.Integer OrElse token.Type = JTokenType.Float Then
            amount = token.Value(Of Decimal)()
        Else
            Throw New SilaWebRejection("WEB_AMOUNT_INVALID", field)
        End If
        ' Allows at most three decimals and a magnitude up to 999,999,999,999; for example,
        ' "12.3456" rounds to 12.346, differs, and is refused, while "-12.345" passes.
        If amount <> Math.Round(amount, 3) OrElse amount > 999999999999D OrElse amount < -999999999999D Then Throw New SilaWebRejection("WEB_AMOUNT_INVALID", field)
        Return amount
    End Function
    ''' <summary>
    ''' True only for a negative value in the desktop lane, after its wait reason is recorded;
    ''' otherwise False with nothing recorded.
    ''' </summary>
    Private Shared Function DesktopNegativeLine(field As String, value As Decimal) As Boolean
        If value >= 0D OrElse Not desktopRequestActive Then Return False
        DesktopWaits(DesktopNegativeLineCode, field)
        Return True
    End Function
    Private Shared Function MaxLinesOf(webCap As Integer) As Integer
        ' Desktop requests have no line cap.
        If Not desktopRequestActive Then Return webCap
        Return Integer.MaxValue
    End Function
    ''' <summary>
    ''' Moves the reasons into target and clears them, so a second call adds nothing; a Nothing
    ''' target leaves them in place.
    ''' </summary>
    Private Shared Sub TakeDesktopLaneReasons(target As List(Of SilaWebRejection))
        If desktopLaneReasons IsNot Nothing AndAlso target IsNot Nothing Then
            target.AddRange(desktopLaneReasons)
            desktopLaneReasons = Nothing
        End If
    End Sub
    ''' <summary>
    ''' False outside the lane, leaving the check to the caller; in the lane it is always True, and
    ''' an account that is missing, deleted or has undeleted children only records
    ''' WEB_ACCOUNT_UNAVAILABLE.
    ''' </summary>
    Private Shared Function DesktopAccountAccepted(c As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction, account As Integer, field As String) As Boolean
        If Not desktopRequestActive Then Return False
        Const sql As String = "SELECT COUNT(*) FROM dbo.TblTree t WHERE t.TreeID=@a AND ISNULL(t.Del,0)=0 AND NOT EXISTS(SELECT 1 FROM dbo.TblTree k WHERE k.TreeParentID=t.TreeID AND ISNULL(k.Del,0)=0)"
        If CountOf(c, tx, sql, "@a", account) <> 1 Then DesktopWaits("WEB_ACCOUNT_UNAVAILABLE", field)
        Return True
    End Function
    Friend Shared Function DesktopSwitchOn(c As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction) As Boolean
        ' COL_LENGTH covers databases without UseDesktopOffline, and sp_executesql lets the batch
        ' compile when the column is absent. The result is true only when a group-0 (or
        ' null-group) settings row has the flag at 1.
        Dim v = VelratoStoreRepository.Scalar(c, tx, "IF COL_LENGTH(N'dbo.TblProgSetting',N'UseDesktopOffline') IS NULL SELECT 0 ELSE EXEC sys.sp_executesql N'SELECT CASE WHEN EXISTS(SELECT 1 FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 AND ISNULL(UseDesktopOffline,0)=1) THEN 1 ELSE 0 END'")
        Return v IsNot Nothing AndAlso Not IsDBNull(v) AndAlso Convert.ToInt32(v, CultureInfo.InvariantCulture) = 1
    End Function
    Private Shared Function SettingsSqlFor(c As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction, row As DataRow) As String
        ' Desktop rows read the full settings row only while the lane switch is on.
        If Not IsDesktopRow(row) OrElse Not DesktopSwitchOn(c, tx) Then Return WebSettingsSql
        Return "SELECT * FROM sila_web.Settings WHERE Id=1"
    End Function
    Private Shared Function LaneSql(desktopDevice As String) As String
        ' Nothing selects the normal query; a device code is concatenated into the SQL, so it must
        ' be exactly two or three digits.
        If desktopDevice Is Nothing Then Return NextRequestSql
        If Not System.Text.RegularExpressions.Regex.IsMatch(desktopDevice, "^[0-9]{2,3}$") Then Throw New ArgumentException("device")
        ' UPDLOCK with READPAST lets parallel workers skip locked requests. NOT EXISTS keeps
        ' capture order per device: with A captured at 10:00 and B at 10:05, both pending for
        ' device 07, B is not taken while A is pending, even if A's NextAttemptUtc is still in the
        ' future. Ties on CapturedUtc fall back to ReceivedUtc, and quotes in CashierPrioritySql
        ' are doubled because it sits inside the N'' literal.
        Return "IF COL_LENGTH(N'sila_web.Request',N'Origin') IS NULL SELECT TOP(0) r.* FROM sila_web.Request r ELSE EXEC sys.sp_executesql N'SELECT TOP(1) r.* FROM sila_web.Request r WITH(UPDLOCK,READPAST) WHERE r.State=''pending'' AND r.NextAttemptUtc<=SYSUTCDATETIME() AND r.Origin=''desktop'' AND r.OfflineDevice=''" & desktopDevice & "'' AND NOT EXISTS(SELECT 1 FROM sila_web.Request p WHERE p.OfflineDevice=r.OfflineDevice AND p.State=''pending'' AND p.RequestID<>r.RequestID AND (p.CapturedUtc<r.CapturedUtc OR (p.CapturedUtc=r.CapturedUtc AND p.ReceivedUtc<r.ReceivedUtc))) ORDER BY " & CashierPrioritySql.Replace("'", "''") & ",r.ReceivedUtc'"
    End Function
    Friend Shared Function ProcessNextDesktop(connectionString As String, deviceCode As String, ByRef processedKind As String) As Boolean
        processedKind = ""
        If Not System.Text.RegularExpressions.Regex.IsMatch(If(deviceCode, ""), "^[0-9]{2,3}$") Then Throw New ArgumentException("device")
        SilaBackdatedCostReplay.LaneTouched(connectionString)
        ' The outer context is captured before the scope replaces Current, so its ProgDr and
        ' ProgDt can be copied into the scope.
        Dim v = SilaExecutionUserContext.Current
        Using SilaExecutionUserContext.BeginCompanyServiceScope()
            SilaExecutionUserContext.Current.ProgDr = v.ProgDr
            SilaExecutionUserContext.Current.ProgDt = v.ProgDt
            Return ProcessNextInScope(connectionString, processedKind, deviceCode)
        End Using
    End Function
    ''' <summary>
    ''' Returns a finished Outcome for kinds settled here, or Nothing after turning on the desktop
    ''' lane so the caller continues with normal posting.
    ''' </summary>
    Private Shared Function DesktopPrepare(c As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction, row As DataRow) As Outcome
        If Not DesktopSwitchOn(c, tx) Then Throw New SilaWebRejection(DesktopDisabledCode, "")
        Dim kind = Convert.ToString(row("Kind"), CultureInfo.InvariantCulture)
        Dim n As Integer
        ' OfflineDevice must be plain digits matching DeviceCode; for example, "07" parses to 7.
        If Not Integer.TryParse(Convert.ToString(row("OfflineDevice"), CultureInfo.InvariantCulture), NumberStyles.None, CultureInfo.InvariantCulture, n) Then Throw New SilaWebRejection(DesktopDeviceInvalidCode, "")
        Dim dev = VelratoStoreRepository.Table(c, tx, "SELECT ISNULL(Released,0) Released,ISNULL(Stopped,0) Stopped,SignKey FROM sila_web.PosDevice WHERE DeviceCode=@c AND Kind='desktop'", "@c", n)
        ' The device must be exactly one desktop row, not released, with a sign key; a stopped
        ' device gets its own code.
        If dev.Rows.Count <> 1 OrElse Convert.ToBoolean(dev.Rows(0)("Released"), CultureInfo.InvariantCulture) OrElse IsDBNull(dev.Rows(0)("SignKey")) Then Throw New SilaWebRejection(DesktopDeviceInvalidCode, "")
        If Convert.ToBoolean(dev.Rows(0)("Stopped"), CultureInfo.InvariantCulture) Then Throw New SilaWebRejection(DesktopDeviceStoppedCode, "")
        ' The seal is checked against the device's key, except for resubmissions an admin has
        ' edited.
        If Not IsAdminEditedResubmission(row) Then VerifyDesktopSeal(c, tx, row, Convert.ToString(dev.Rows(0)("SignKey"), CultureInfo.InvariantCulture))
        ' Gap and note requests finish as done with no side effects and leave the lane off.
        If kind = DesktopGapKind Then Return New Outcome With {.State = "done", .ResultCode = DesktopGapKind, .NoSideEffects = True}
        If kind = DesktopNoteKind Then Return New Outcome With {.State = "done", .ResultCode = DesktopNoteKind, .NoSideEffects = True}
        If kind = DesktopVoidKind Then Return DesktopVoid(c, tx, row)
        If Array.IndexOf(DesktopDocumentKinds, kind) < 0 Then Throw New SilaWebRejection("WEB_KIND_NOT_AVAILABLE", "kind")
        ' Set only after every check passes, so any earlier refusal leaves the lane off;
        ' EndDesktopRequest turns it off again.
        desktopRequestActive = True
        desktopLaneReasons = Nothing
        Return Nothing
    End Function

End Class
