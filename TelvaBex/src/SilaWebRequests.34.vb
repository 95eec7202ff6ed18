' Validates and records CRM visit location captures, and builds, stores and re-checks outbound
' financial messages backed by account reports. PrepareCollectionFinancialMessage reads a
' statement and an aging report in one serializable transaction and renders the text and PDF.
' SaveFinancialMessage then stores the result as a snapshot keyed by a new request ID. Later,
' VerifyFinancialMessageQueue and CanDispatchFinancialMessage use ReadFinancialQueueSource to
' compare an enqueue request against that snapshot. The SilaAiArtifactAuthority value captured at
' preparation is stored with each snapshot and re-verified inside every later transaction that
' depends on it.
Imports System.Globalization
Imports System.Security.Cryptography
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaWebRequests

    ''' <summary>
    ''' Validates the envelope and then runs sila_web.proc_set_crm_visit through RunAsWebUser, which
    ''' also receives WEB_CRM_UNAVAILABLE as its error code. The outcome echoes the caller's
    ''' activity_id rather than any value returned by the procedure.
    ''' </summary>
    Private Shared Function CrmVisitAction(ByVal c As SqlClient.SqlConnection,
                                           ByVal tx As SqlClient.SqlTransaction,
                                           ByVal user As WebUser,
                                           ByVal body As JObject,
                                           ByVal action As String,
                                           ByVal connectionString As String) As Outcome
        Allow(body, "", "version", "client_time", "activity_id", "lat", "lng", "accuracy", "captured_utc", "denied")
        Dim activityID As String = Id(body, "activity_id", "activity_id", True)
        Dim denied As JToken = body("denied")
        ' denied is mandatory and must be a JSON boolean, so a missing key or the string "true" is
        ' rejected.
        If denied Is Nothing OrElse denied.Type <> JTokenType.Boolean Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "denied")
        Dim deniedValue As Boolean = CBool(denied)
        Dim lat As Decimal = 0D, lng As Decimal = 0D
        Dim hasLat As Boolean = CrmCoordinate(body, "lat", -90D, 90D, lat)
        Dim hasLng As Boolean = CrmCoordinate(body, "lng", -180D, 180D, lng)
        ' A refused capture may not carry any coordinate, and the error names "lat" whether lat or
        ' lng was sent.
        If deniedValue AndAlso (hasLat OrElse hasLng) Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "lat")
        ' Coordinates come as a pair, and the error names the missing one: lat=24.5 with no lng
        ' gives hasLat True and hasLng False, so the rejection names "lng".
        If hasLat Xor hasLng Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", If(hasLat, "lng", "lat"))
        Dim accuracyToken As JToken = body("accuracy"), accuracy As Integer = 0
        ' A JSON null accuracy counts as absent, the same as a missing key.
        Dim hasAccuracy As Boolean = accuracyToken IsNot Nothing AndAlso accuracyToken.Type <> JTokenType.Null
        If hasAccuracy Then
            ' Accuracy must be a JSON integer token, so 5.0 (a Float token) is rejected even
            ' though its value is whole; it must also lie between 0 and MaxSlabRows.
            If accuracyToken.Type <> JTokenType.Integer OrElse accuracyToken.Value(Of Integer)() < 0 OrElse
               accuracyToken.Value(Of Integer)() > MaxSlabRows Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "accuracy")
            accuracy = accuracyToken.Value(Of Integer)()
        End If
        ' Denied captures with coordinates were already rejected above, so in practice this
        ' clearing only drops a supplied accuracy.
        If deniedValue Then
            ' Record the refusal without coordinates or accuracy.
            hasLat = False : hasLng = False : hasAccuracy = False
        End If
        Dim captured As String = Text(body, "captured_utc", 40, "captured_utc")
        Dim capturedUtc As Date
        ' Values without an offset are read as UTC, and values with one are converted to UTC.
        ' Anything empty, unparseable or more than one day away from the server's UTC clock is
        ' rejected; a capture stamped two days ago fails.
        If captured = "" OrElse Not Date.TryParse(captured, CultureInfo.InvariantCulture,
                 DateTimeStyles.AdjustToUniversal Or DateTimeStyles.AssumeUniversal, capturedUtc) OrElse
           capturedUtc < Date.UtcNow.AddDays(-1) OrElse capturedUtc > Date.UtcNow.AddDays(1) Then
            Throw New SilaWebRejection("WEB_DATE_INVALID", "captured_utc")
        End If
        RunAsWebUser(c, tx, user, connectionString, Sub()
            Using command = VelratoStoreRepository.Cmd(c, tx, "EXEC sila_web.proc_set_crm_visit
                @UserNo=@u,@SessionID=@s,@RequestID=@r,@Version=@v,@Action=@action,@ActivityID=@a,
                @Latitude=@lat,@Longitude=@lng,@AccuracyMeters=@acc,@CapturedUtc=@cap,@Denied=@den,
                @ConnectionString=@cs,@IsConfirmed=@ok")
                command.Parameters.Add("@u", SqlDbType.BigInt).Value = user.UserNo
                command.Parameters.Add("@s", SqlDbType.UniqueIdentifier).Value = user.Dims.SessionID
                command.Parameters.Add("@r", SqlDbType.UniqueIdentifier).Value = user.RequestID
                ' The procedure version is always sent as 1; the body's version field is not
                ' consulted here.
                command.Parameters.Add("@v", SqlDbType.SmallInt).Value = 1S
                command.Parameters.Add("@action", SqlDbType.NVarChar, 16).Value = action
                ' An empty or missing activity id is sent as SQL NULL.
                command.Parameters.Add("@a", SqlDbType.NVarChar, 64).Value =
                    If(String.IsNullOrEmpty(activityID), CType(DBNull.Value, Object), activityID)
                ' If() mixes a boxed Decimal? with DBNull, so absent or cleared coordinates reach
                ' the procedure as NULL rather than 0.
                command.Parameters.Add("@lat", SqlDbType.Decimal).Value =
                    If(hasLat, CType(lat, Decimal?), CType(DBNull.Value, Object))
                command.Parameters.Add("@lng", SqlDbType.Decimal).Value =
                    If(hasLng, CType(lng, Decimal?), CType(DBNull.Value, Object))
                command.Parameters.Add("@acc", SqlDbType.Int).Value = If(hasAccuracy, CType(accuracy, Integer?), CType(DBNull.Value, Object))
                command.Parameters.Add("@cap", SqlDbType.DateTime2).Value = capturedUtc
                command.Parameters.Add("@den", SqlDbType.Bit).Value = deniedValue
                command.Parameters.Add("@cs", SqlDbType.NVarChar, 4000).Value = connectionString
                command.Parameters.Add("@ok", SqlDbType.Bit).Direction = ParameterDirection.Output
                command.ExecuteNonQuery()
            End Using
        End Sub, "WEB_CRM_UNAVAILABLE")
        Return New Outcome With {.State = "done", .DocumentID = activityID, .NoSideEffects = True}
    End Function

    ''' <summary>
    ''' Returns False, leaving value untouched, when the field is missing or null. Otherwise it
    ''' returns True with the parsed value, or throws WEB_AMOUNT_INVALID. Strings are parsed with
    ''' the invariant culture, allowing only a leading sign and a decimal point, so exponents and
    ''' group separators are refused.
    ''' </summary>
    Private Shared Function CrmCoordinate(ByVal body As JObject, ByVal name As String, ByVal minimum As Decimal,
                                          ByVal maximum As Decimal, ByRef value As Decimal) As Boolean
        Dim token As JToken = body(name)
        If token Is Nothing OrElse token.Type = JTokenType.Null Then Return False
        Dim parsed As Decimal
        If token.Type = JTokenType.Integer OrElse token.Type = JTokenType.Float Then
            parsed = token.Value(Of Decimal)()
        ElseIf token.Type <> JTokenType.String OrElse
               Not Decimal.TryParse(CStr(token), NumberStyles.AllowDecimalPoint Or NumberStyles.AllowLeadingSign,
                                    CultureInfo.InvariantCulture, parsed) Then
            Throw New SilaWebRejection("WEB_AMOUNT_INVALID", name)
        End If
        ' More than six decimals is rejected: "24.1234567" rounds to 24.123457, which differs from
        ' the parsed value. Values outside the range are also rejected, so lng 181 fails against
        ' the 180 maximum.
        If parsed <> Decimal.Round(parsed, 6) OrElse parsed < minimum OrElse parsed > maximum Then
            Throw New SilaWebRejection("WEB_AMOUNT_INVALID", name)
        End If
        value = parsed
        Return True
    End Function

    ''' <summary>
    ''' Works in two phases. First, a short serializable transaction resolves the account's report
    ''' level and the customer root. Then the scoped customer-debts report is run for that single
    ''' level as of asOf, returning its TreeMelsavel value and, via ByRef, the CurrName currency.
    ''' </summary>
    Private Shared Function ReadNativeClaimAmount(ByVal cs As String, ByVal user As WebUser,
                                                  ByVal account As MessageAccount, ByVal asOf As Date,
                                                  ByRef currencyName As String) As Decimal
        Dim customerRoot As Long, leafLevel As Integer
        Using c As New SqlClient.SqlConnection(cs)
            c.Open()
            Using tx = c.BeginTransaction(IsolationLevel.Serializable)
                ' A row comes back only if the account exists, is not deleted and has no live
                ' child accounts. CustomerRoot is TreeID_Customer from the lowest-IDNumber row of
                ' TblTreeStatic, and HOLDLOCK keeps both reads stable until commit.
                Dim pathRows = VelratoStoreRepository.Table(c, tx,
                    "SELECT t.TreeLevel,(SELECT TOP(1) TreeID_Customer FROM dbo.TblTreeStatic WITH(HOLDLOCK) ORDER BY IDNumber) CustomerRoot FROM dbo.TblTree t WITH(HOLDLOCK) WHERE t.TreeID=@tree AND ISNULL(t.Del,0)=0 AND NOT EXISTS(SELECT 1 FROM dbo.TblTree ch WHERE ch.TreeParentID=t.TreeID AND ISNULL(ch.Del,0)=0)",
                    "@tree", account.TreeID)
                If pathRows.Rows.Count <> 1 OrElse IsDBNull(pathRows.Rows(0)("TreeLevel")) OrElse
                   IsDBNull(pathRows.Rows(0)("CustomerRoot")) Then
                    Throw New SilaWebRejection("WEB_REPORT_SOURCE_UNAVAILABLE", "")
                End If
                customerRoot = Convert.ToInt64(pathRows.Rows(0)("CustomerRoot"), CultureInfo.InvariantCulture)
                ' The report level is TreeLevel plus one; TreeLevel 3 gives level 4, used as both
                ' the start and end level of the selection.
                leafLevel = Convert.ToInt32(pathRows.Rows(0)("TreeLevel"), CultureInfo.InvariantCulture) + 1
                ' Committing releases the range locks before the report call, which works from the
                ' connection string on its own connection.
                tx.Commit()
            End Using
        End Using
        ' A non-positive root or a level outside 1 to 10 means the report cannot be scoped, so the
        ' request is refused.
        If customerRoot <= 0 OrElse leafLevel < 1 OrElse leafLevel > 10 Then _
            Throw New SilaWebRejection("WEB_REPORT_SOURCE_UNAVAILABLE", "")
        Dim selection As New SilaAccountBalanceReportSelection(account.TreeID, leafLevel, leafLevel, True, False,
                                                               "", "", False, asOf, asOf, 0, True)
        ' The report is bounded by the day after asOf's date, so movements anywhere within asOf's
        ' calendar day are included.
        Dim report = SilaScopedAccountBalance.ReadWebAccountReportScoped(cs, user.Dims.SessionID, user.UserNo,
                                                                         selection, "accounting.customerdebts",
                                                                         customerRoot, Nothing, asOf.Date.AddDays(1),
                                                                         Nothing, 0, Nothing, Nothing)
        ' The report must be ready and complete, must return exactly one row belonging to this
        ' account, and must still be current; any failure is reported as an unavailable source.
        If report Is Nothing OrElse Not report.Ready OrElse Not report.AllComplete OrElse report.Rows.Rows.Count <> 1 OrElse
           Convert.ToInt64(report.Rows.Rows(0)("TreeID"), CultureInfo.InvariantCulture) <> account.TreeID OrElse
           Not SilaScopedAccountBalance.IsAccountReportCurrent(report) Then _
            Throw New SilaWebRejection("WEB_REPORT_SOURCE_UNAVAILABLE", "")
        currencyName = Convert.ToString(report.Rows.Rows(0)("CurrName"), CultureInfo.InvariantCulture)
        Return Convert.ToDecimal(report.Rows.Rows(0)("TreeMelsavel"), CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Reloads a snapshot stored by SaveFinancialMessage, matching on request, user, session,
    ''' account, channel and kind, and returns Nothing when none matches. A found snapshot is still
    ''' refused if its authority belongs to another user or session or is no longer current. It is
    ''' also refused if the account's present recipient for the channel differs from the stored one,
    ''' for example after a phone number change.
    ''' </summary>
    Private Shared Function ReadFinancialMessage(ByVal cs As String, ByVal requestID As Guid, ByVal user As WebUser,
                                                 ByVal account As MessageAccount, ByVal channel As String,
                                                 ByVal kind As String) As FinancialMessageCapture
        Dim captured As FinancialMessageCapture
        Using c As New SqlClient.SqlConnection(cs)
            c.Open()
            Dim rows = VelratoStoreRepository.Table(c, Nothing,
                "SELECT * FROM sila_web.FinancialMessageSnapshot WHERE RequestID=@r AND UserNo=@u AND SessionID=@s AND AccountID=@a AND Channel=@ch AND Kind=@k",
                "@r", requestID, "@u", user.UserNo, "@s", user.Dims.SessionID, "@a", account.TreeID, "@ch", channel,
                "@k",
                kind)
            ' SaveFinancialMessage refuses a second row for the same RequestID, so at most one row
            ' can match here.
            If rows.Rows.Count = 0 Then Return Nothing
            Dim row = rows.Rows(0)
            captured = New FinancialMessageCapture With {
                .Recipient = CStr(row("Recipient")), .Message = CStr(row("MessageText")),
                .FileName = CStr(row("FileName")),
                .Pdf = If(IsDBNull(row("Pdf")), Nothing, CType(row("Pdf"), Byte())),
                .Authority = SilaAiArtifactAuthority.FromMetadata(cs, JObject.Parse(CStr(row("AuthorityJson"))))}
            If captured.Authority.UserNo <> user.UserNo OrElse captured.Authority.SessionId <> user.Dims.SessionID OrElse
               captured.Recipient <> MessageRecipient(account, channel) OrElse
               Not SilaAiArtifactAuthority.IsCurrent(captured.Authority) Then _
                Throw New SilaWebRejection("WEB_PERMISSION_DENIED", "")
        End Using
        Return captured
    End Function

    ''' <summary>
    ''' Rejects PDFs larger than 33554432 bytes before any connection is opened. In one serializable
    ''' transaction it then re-verifies the authority and inserts the snapshot.
    ''' </summary>
    Private Shared Sub SaveFinancialMessage(ByVal cs As String, ByVal requestID As Guid, ByVal user As WebUser,
                                            ByVal account As MessageAccount, ByVal channel As String,
                                            ByVal kind As String, ByVal captured As FinancialMessageCapture,
                                            ByVal amount As Decimal)
        If captured.Pdf IsNot Nothing AndAlso captured.Pdf.Length > 33554432 Then _
            Throw New SilaWebRejection("WEB_PRINT_TOO_LARGE", "")
        Using c As New SqlClient.SqlConnection(cs)
            c.Open()
            Using tx = c.BeginTransaction(IsolationLevel.Serializable)
                SilaAiArtifactAuthority.VerifyWithin(captured.Authority, c, tx)
                ' UPDLOCK with HOLDLOCK holds the key range for this RequestID, so two concurrent
                ' saves cannot both pass the existence check. The loser gets error 51411 with
                ' WEB_REQUEST_CONFLICT. The amount is stored as invariant G29 text, so 1250.50 is
                ' stored as "1250.5".
                VelratoStoreRepository.Exec(c, tx,
                    "IF EXISTS(SELECT 1 FROM sila_web.FinancialMessageSnapshot WITH(UPDLOCK,HOLDLOCK) WHERE RequestID=@r) THROW 51411,'WEB_REQUEST_CONFLICT',1; INSERT sila_web.FinancialMessageSnapshot(RequestID,UserNo,SessionID,AccountID,Channel,Kind,Recipient,MessageText,AmountText,Pdf,FileName,AuthorityJson) VALUES(@r,@u,@s,@a,@ch,@k,@to,@text,@amount,@pdf,@file,@authority)",
                    "@r", requestID, "@u", user.UserNo, "@s", user.Dims.SessionID, "@a", account.TreeID, "@ch", channel,
                    "@k", kind, "@to",
                    captured.Recipient, "@text", captured.Message, "@amount", amount.ToString("G29",
                    CultureInfo.InvariantCulture), "@pdf",
                    If(captured.Pdf Is Nothing, DirectCast(DBNull.Value, Object), captured.Pdf), "@file",
                    captured.FileName, "@authority", SilaAiArtifactAuthority.ToMetadata(captured.Authority).ToString(Newtonsoft.Json.Formatting.None))
                tx.Commit()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Turns a snapshot into an outbox attachment. No bytes and no file name means no attachment,
    ''' while a file name without bytes is treated as an expired print. Sha256 is the lowercase hex
    ''' of the PDF's SHA-256, 64 characters long.
    ''' </summary>
    Private Shared Function FinancialAttachment(ByVal captured As FinancialMessageCapture) As SilaWhatsAppOutboxAttachment
        If captured.Pdf Is Nothing Then
            If Not String.IsNullOrEmpty(captured.FileName) Then Throw New SilaWebRejection("WEB_PRINT_EXPIRED", "")
            Return Nothing
        End If
        Dim hash As String
        Using sha = SHA256.Create()
            hash = String.Concat(sha.ComputeHash(captured.Pdf).Select(Function(b As Byte) b.ToString(
                "x2", CultureInfo.InvariantCulture)))
        End Using
        Return New SilaWhatsAppOutboxAttachment With {
            .AttachmentKind = "Document", .SafeFileName = captured.FileName, .MimeType = "application/pdf",
            .SizeBytes = captured.Pdf.Length, .ActualSizeBytes = captured.Pdf.Length, .Sha256 = hash,
            .TemporaryBytes = captured.Pdf}
    End Function

    ''' <summary>
    ''' Runs inside the caller's transaction to confirm that an enqueue request is exactly what was
    ''' prepared. The request's user and source must resolve to the stored snapshot, and the
    ''' authority must still verify. Recipient, text and attachment bytes must all be identical to
    ''' the snapshot.
    ''' </summary>
    Friend Shared Sub VerifyFinancialMessageQueue(ByVal c As SqlClient.SqlConnection,
                                                  ByVal tx As SqlClient.SqlTransaction,
                                                  ByVal request As SilaWhatsAppEnqueueRequest)
        If request Is Nothing OrElse Not request.UserId.HasValue OrElse
           request.SourceKind <> "SilaWeb.Financial" Then
            Throw New SilaWebRejection("WEB_PERMISSION_DENIED", "")
        End If
        Dim row = ReadFinancialQueueSource(c, tx, request.RequestId, request.UserId.Value,
                                           request.SourceId)
        ' Collection messages are limited to one per account within the last 24 hours. The lock
        ' hints make concurrent enqueues for the same account serialize, and the request's own
        ' RequestId is excluded so a retry of the same request does not count against itself. A
        ' collection message queued five hours earlier for the account gives a count of 1 and
        ' WEB_MESSAGE_DUPLICATE.
        If CStr(row("Kind")) = "message.collection" Then
            If Convert.ToInt64(VelratoStoreRepository.Scalar(c, tx,
                "SELECT COUNT(*) FROM dbo.TblWhatsAppOutbox o WITH(UPDLOCK,HOLDLOCK) JOIN sila_web.FinancialMessageSnapshot s ON s.RequestID=o.RequestId WHERE s.Kind=N'message.collection' AND s.AccountID=@a AND o.RequestId<>@r AND o.SourceKind=N'SilaWeb.Financial' AND o.CreatedUtc>DATEADD(day,-1,SYSUTCDATETIME())",
                "@a", row("AccountID"), "@r", request.RequestId), CultureInfo.InvariantCulture) > 0 Then _
                Throw New SilaWebRejection("WEB_MESSAGE_DUPLICATE", "")
        End If
        SilaAiArtifactAuthority.VerifyWithin(SilaAiArtifactAuthority.FromMetadata(c.ConnectionString,
                                                                                  JObject.Parse(CStr(row("AuthorityJson")))), c, tx)
        If request.RecipientE164 <> CStr(row("Recipient")) OrElse request.Text <> CStr(row("MessageText")) Then _
            Throw New SilaWebRejection("WEB_REQUEST_CONFLICT", "")
        ' If the snapshot has no PDF, the request must carry no attachment. If it has one, the
        ' attachment's TemporaryBytes must be byte-for-byte equal to it.
        Dim pdf = If(IsDBNull(row("Pdf")), Nothing, CType(row("Pdf"), Byte()))
        If pdf Is Nothing Then
            If Not String.IsNullOrEmpty(CStr(row("FileName"))) Then _
                Throw New SilaWebRejection("WEB_PRINT_EXPIRED", "")
            If request.Attachment IsNot Nothing Then Throw New SilaWebRejection("WEB_REQUEST_CONFLICT", "")
        ElseIf request.Attachment Is Nothing OrElse request.Attachment.TemporaryBytes Is Nothing OrElse
               Not pdf.SequenceEqual(request.Attachment.TemporaryBytes) Then
            Throw New SilaWebRejection("WEB_REQUEST_CONFLICT", "")
        End If
    End Sub

    ''' <summary>
    ''' Loads the WhatsApp snapshot for this request and user, provided its account is not deleted.
    ''' The source string must be "account:" followed by the account id, so account 42 must arrive
    ''' as "account:42". The phone is rebuilt from the account's current ContCode and MobileNo and
    ''' must still equal the stored recipient. The stored authority must name the same user and
    ''' session as the snapshot row.
    ''' </summary>
    Private Shared Function ReadFinancialQueueSource(ByVal c As SqlClient.SqlConnection,
                                                     ByVal tx As SqlClient.SqlTransaction, ByVal requestID As Guid,
                                                     ByVal actor As Long, ByVal source As String) As DataRow
        Dim rows = VelratoStoreRepository.Table(c, tx,
            "SELECT s.*,t.ContCode,t.MobileNo FROM sila_web.FinancialMessageSnapshot s JOIN dbo.TblTree t ON t.TreeID=s.AccountID WHERE s.RequestID=@r AND s.UserNo=@u AND s.Channel='whatsapp' AND ISNULL(t.Del,0)=0",
            "@r", requestID, "@u", actor)
        If rows.Rows.Count <> 1 Then Throw New SilaWebRejection("WEB_PERMISSION_DENIED", "")
        Dim row = rows.Rows(0)
        If source <> "account:" & Convert.ToInt64(row("AccountID"), CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture) Then _
            Throw New SilaWebRejection("WEB_REQUEST_CONFLICT", "")
        If VelratoWhatsAppE164.Normalize(
            SilaWhatsAppCenterPresenter.NormalizePhone(Convert.ToString(row("ContCode")), Convert.ToString(row("MobileNo")))) <>
           CStr(row("Recipient")) Then _
            Throw New SilaWebRejection("WEB_REQUEST_CONFLICT", "")
        Dim authority = SilaAiArtifactAuthority.FromMetadata(c.ConnectionString,
                                                             JObject.Parse(CStr(row("AuthorityJson"))))
        If authority.UserNo <> actor OrElse authority.SessionId <> CType(row("SessionID"), Guid) Then _
            Throw New SilaWebRejection("WEB_PERMISSION_DENIED", "")
        Return row
    End Function

    ''' <summary>
    ''' Runs the same checks without a transaction and also requires the stored authority to be
    ''' current. Any exception, including rejections and JSON parse errors, yields False instead of
    ''' propagating.
    ''' </summary>
    Friend Shared Function CanDispatchFinancialMessage(ByVal c As SqlClient.SqlConnection, ByVal requestID As Guid,
                                                       ByVal actor As Long, ByVal source As String,
                                                       ByVal connectionString As String) As Boolean
        Try
            Dim row = ReadFinancialQueueSource(c, Nothing, requestID, actor, source)
            Return SilaAiArtifactAuthority.IsCurrent(
                SilaAiArtifactAuthority.FromMetadata(connectionString, JObject.Parse(CStr(row("AuthorityJson")))))
        Catch
            Return False
        End Try
    End Function

    Friend Shared Function PrepareCollectionFinancialMessage(ByVal cs As String, ByVal sessionID As Guid,
                                                             ByVal actor As Long, ByVal accountID As Long,
                                                             ByVal days As Integer,
                                                             ByVal template As String) As JObject
        ' The account id must fit in Integer because LoadMessageAccount receives CInt(accountID).
        ' days must lie between 0 and 3650, and an empty session is refused.
        If accountID <= 0 OrElse accountID > Integer.MaxValue OrElse days < 0 OrElse days > 3650 OrElse
           sessionID = Guid.Empty Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "")
        Dim authority = SilaAiArtifactAuthority.Capture(cs, actor, sessionID)
        Dim user As WebUser, account As MessageAccount, capture As SilaWebNativeStatement
        Dim amount As Decimal, currentBalance As Decimal, companyName As String = ""
        ' The statement window is clamped to 1 to 366 days: days 0 gives one day and days 500
        ' gives 366. The aging selection below starts at toDate minus the unclamped days.
        Dim toDate As Date = Date.Today, fromDate As Date = Date.Today.AddDays(
            -Math.Min(366, Math.Max(1, days)))
        ' With pooling off, this physical connection, together with the session context set on it,
        ' is closed rather than returned to a pool when disposed.
        Dim builder As New SqlClient.SqlConnectionStringBuilder(cs) With {.Pooling = False}
        Using c As New SqlClient.SqlConnection(builder.ConnectionString)
            c.Open()
            ' The session key is set before the transaction begins, so SQL objects queried on this
            ' connection can read it through SESSION_CONTEXT.
            VelratoStoreRepository.Exec(c, Nothing,
                                     "EXEC sys.sp_set_session_context @key=N'sila_web_session',@value=@s",
                                     "@s", sessionID.ToString())
            Using tx = c.BeginTransaction(IsolationLevel.Serializable)
                ' The user and session are confirmed first, and the licence and both permissions
                ' are checked before any account or statement data is read.
                user = LoadCollectionUser(c, tx, cs, sessionID, actor)
                If Not WhatsAppEntitled() Then Throw New SilaWebRejection("WEB_WHATSAPP_NOT_LICENSED", "")
                Demand(user, "settings.whatsapp.access", "channel")
                Demand(user, "accounting.accountmovement.access", "account_id")
                account = LoadMessageAccount(c, tx, user, CInt(accountID), True)
                capture = SilaScopedAccountBalance.ReadWebStatementCaptured(
                c, tx, cs, sessionID, actor, accountID, fromDate, toDate, Nothing, 0, Nothing, Nothing,
                    "accounting.accountmovement", False, True)
                ' Unlike ReadNativeClaimAmount, this lookup does not require the account to be a
                ' leaf; the root comes from the same lowest-IDNumber TblTreeStatic row.
                Dim root = VelratoStoreRepository.Table(c, tx,
                                                     "SELECT t.TreeLevel,(SELECT TOP(1) TreeID_Customer FROM dbo.TblTreeStatic WITH(HOLDLOCK) ORDER BY IDNumber) RootID FROM dbo.TblTree t WITH(HOLDLOCK) WHERE t.TreeID=@a AND ISNULL(t.Del,0)=0",
                    "@a", accountID)
                If root.Rows.Count <> 1 OrElse IsDBNull(root.Rows(0)("RootID")) OrElse
                   IsDBNull(root.Rows(0)("TreeLevel")) Then Throw New SilaWebRejection("WEB_REPORT_SOURCE_UNAVAILABLE", "")
                Dim leafLevel = Convert.ToInt32(root.Rows(0)("TreeLevel"), CultureInfo.InvariantCulture) + 1
                ' The root id is written into the captured statement request so that the aging
                ' report reads under the same captured scope.
                capture.Request.AccountRootID = Convert.ToInt64(root.Rows(0)("RootID"), CultureInfo.InvariantCulture)
                If capture.Request.AccountRootID <= 0 Then Throw New SilaWebRejection("WEB_REPORT_SOURCE_UNAVAILABLE", "")
                Dim selection As New SilaAccountBalanceReportSelection(
                    accountID, leafLevel, leafLevel, True, False, "", capture.CurrencyName, True,
                    toDate.AddDays(-days), toDate, 1, True)
                Dim report = SilaScopedAccountBalance.ReadAccountReportCaptured(c, tx, capture.Request, selection)
                If report Is Nothing OrElse Not report.Ready OrElse Not report.AllComplete OrElse
                   report.Rows.Rows.Count <> 1 OrElse Convert.ToInt64(report.Rows.Rows(0)("TreeID"), CultureInfo.InvariantCulture) <> accountID Then _
                    Throw New SilaWebRejection("WEB_REPORT_SOURCE_UNAVAILABLE", "")
                ' MelsavelMa must be positive, otherwise there is nothing to collect and
                ' WEB_MESSAGE_NO_DEBT is raised.
                amount = Convert.ToDecimal(report.Rows.Rows(0)("MelsavelMa"), CultureInfo.InvariantCulture)
                currentBalance = Convert.ToDecimal(report.Rows.Rows(0)("TreeMelsavel"), CultureInfo.InvariantCulture)
                If amount <= 0D Then Throw New SilaWebRejection("WEB_MESSAGE_NO_DEBT", "")
                ' The report's TreeMelsavel must equal the statement's captured value. A mismatch
                ' means the two sources disagree, and the message is refused rather than sent with
                ' inconsistent figures.
                If currentBalance <> capture.Amount(2, "__Number_TreeMelsavel") Then _
                    Throw New SilaWebRejection("WEB_REPORT_SOURCE_UNAVAILABLE", "")
                companyName =
                    Convert.ToString(VelratoStoreRepository.Scalar(c, tx, "SELECT TOP(1) Titel FROM dbo.TblInfo WITH(HOLDLOCK)"),
                                     CultureInfo.InvariantCulture).Trim()
                ' The authority is verified inside the same transaction, after all reads, so the
                ' commit covers both the data and the permission state.
                SilaAiArtifactAuthority.VerifyWithin(authority, c, tx)
                tx.Commit()
            End Using
        End Using
        ' The captured statement must still be current after commit, before any message or PDF is
        ' rendered.
        If Not SilaScopedAccountBalance.IsWebStatementCurrent(capture) Then _
            Throw New SilaWebRejection("WEB_PERMISSION_DENIED", "")
        ' A fresh request ID per call becomes the snapshot key and is returned as
        ' financial_request_id for the later enqueue checks.
        Dim requestID As Guid = Guid.NewGuid()
        Dim arguments As New JObject From {
                {"account_id", accountID}, {"name", account.TreeName}, {"amount", amount},
                {"current_balance", currentBalance}, {"days", days},
                {"from", fromDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)},
                {"phone", MessageRecipient(account, "whatsapp")}, {"basis", "native_account_aging"},
                {"scope", capture.Request.ScopeLabel}, {"currency", capture.CurrencyName},
                {"financial_request_id", requestID.ToString("D")}}
        ' The recipient is taken from the phone already placed in arguments, so the stored
        ' snapshot and the returned data always name the same number.
        Dim captured = New FinancialMessageCapture With {.Authority = authority,
            .Recipient = arguments.Value(Of String)("phone"),
                .Message = SilaAiCollection.Render(template, arguments, companyName),
                .FileName = SafeAttachmentName("كشف حساب " & account.TreeNum),
                .Pdf = SilaWebPrints.RenderCapturedStatementForMessage(cs, actor, sessionID, capture)}
        ' An empty or missing PDF fails the whole preparation, so a collection snapshot is never
        ' saved without its statement.
        If captured.Pdf Is Nothing OrElse captured.Pdf.Length = 0 Then _
            Throw New SilaWebRejection("WEB_PRINT_FAILED", "")
        SaveFinancialMessage(cs, requestID, user, account, "whatsapp", "message.collection", captured, amount)
        ' message_text is added only after the snapshot is saved, so callers receive exactly the
        ' text that enqueue verification will compare against.
        arguments("message_text") = captured.Message
        Return arguments
    End Function

    ''' <summary>
    ''' Requires sila_web.v1_ctx() to return exactly one row for this session and actor. It then
    ''' loads the user, the permission subject and the dimension context built from that row.
    ''' </summary>
    Private Shared Function LoadCollectionUser(ByVal c As SqlClient.SqlConnection, ByVal tx As SqlClient.SqlTransaction,
                                               ByVal cs As String, ByVal sessionID As Guid,
                                               ByVal actor As Long) As WebUser
        Dim ctx = VelratoStoreRepository.Table(c, tx,
                                            "SELECT SessionID FROM sila_web.v1_ctx() WHERE SessionID=@s AND UserNo=@u", "@s",
                                            sessionID, "@u", actor)
        If ctx.Rows.Count <> 1 Then Throw New SilaWebRejection("WEB_PERMISSION_DENIED", "")
        Dim user = LoadUser(c, tx, actor, cs)
        user.Subject = SilaPermissionSubject.ForUser(actor, SilaPermissionDiagnostics.LoadLegacyRow(actor, cs),
                                                     SilaPermissionEvaluator.SnapshotForSource(actor, cs,
                                                         SilaPermissionEvaluator.GenerationForReader(cs, actor)))
        user.Dims = LoadDimensionContext(c, tx, ctx.Rows(0))
        Return user
    End Function
End Class
