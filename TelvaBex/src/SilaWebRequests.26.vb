' Checks, builds, sends and records customer-account and document messages over SMS or WhatsApp
' for web requests. Callers first check access with RequireChannel and LoadMessageAccount or
' LoadMessageDocument, then check sending limits, resolve the recipient phone and build the text.
' Each attempt is recorded in sila_web.MessageAction, keyed by the request's RequestID.
' MarkMessage inserts a 'sending' row, and FinishMessage later sets it to queued, failed or
' unconfirmed. Both open their own connection instead of using the caller's transaction. When a
' request ID is seen again, ResumeMessage reads that row to decide whether to report the stored
' result, mark it, or send again.
Imports System.Globalization
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaWebRequests

    ''' <summary>
    ''' A channel of "sms" needs the SMS permission and complete SMS settings. Any other value goes
    ''' through the WhatsApp checks in turn: entitlement, permission, desktop company, device table,
    ''' and dispatcher readiness for this device.
    ''' </summary>
    Private Shared Sub RequireChannel(c As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction, user As WebUser,
                                           channel As String, connectionString As String)
        If channel = "sms" Then
            Demand(user, "settings.sms.access", "channel")
            If Not SmsConfigured(ProgRow(c, tx, user)) Then Throw New SilaWebRejection("WEB_SMS_NOT_CONFIGURED", "channel")
            Exit Sub
        End If
        If Not WhatsAppEntitled() Then Throw New SilaWebRejection("WEB_WHATSAPP_NOT_LICENSED", "channel")
        Demand(user, "settings.whatsapp.access", "channel")
        ' Any SilaWebRejection from RequireDesktopCompany is reported as WhatsApp not configured.
        ' Other exception types pass through unchanged.
        Try : RequireDesktopCompany(connectionString)
        Catch ex As SilaWebRejection
            Throw New SilaWebRejection("WEB_WHATSAPP_NOT_CONFIGURED", "channel")
        End Try
        ' OrElse stops evaluation early, so the readiness query never runs when the device config
        ' table does not exist.
        If Not ObjectExists(c, tx, "dbo.TblWhatsAppDeviceConfig") OrElse
                Not WhatsAppDispatcherReady(c, tx, DeviceFingerprintOrEmpty()) Then
            Throw New SilaWebRejection("WEB_WHATSAPP_NOT_CONFIGURED", "channel")
        End If
    End Sub
    ''' <summary>
    ''' If the current device fingerprint throws InvalidOperationException, this returns an empty
    ''' string, and WhatsAppDispatcherReady then reports the device as not ready.
    ''' </summary>
    Private Shared Function DeviceFingerprintOrEmpty() As String
        Try : Return VelratoWhatsAppRuntimeComposition.CurrentDeviceFingerprint()
        Catch ex As InvalidOperationException : Return "" : End Try
    End Function
    Private Shared Function WhatsAppEntitled() As Boolean
        ' When WhatsAppEntitlementOverride is set, its result fully replaces the form-access
        ' lookup.
        Return If(WhatsAppEntitlementOverride IsNot Nothing, WhatsAppEntitlementOverride(), GlobalVariables.FormAccess("الواتساب", False))
    End Function
    ''' <summary>
    ''' All three settings must be non-empty and not "0". For example, an API key and secret that
    ''' are both set with a caller ID of "0" still return False.
    ''' </summary>
    Private Shared Function SmsConfigured(prog As DataRow) As Boolean
        For Each f In New String() {"SMSApiKey", "SMSSecretKey", "SMSCallerID"}
            Dim v = TextOf(prog, f)
            If v = "" OrElse v = "0" Then Return False
        Next
        Return True
    End Function
    Private Shared Function WhatsAppDispatcherReady(c As SqlClient.SqlConnection,
                             tx As SqlClient.SqlTransaction, fingerprint As String) As Boolean
        If String.IsNullOrWhiteSpace(fingerprint) Then Return False
        ' Counts this device's config row. A device whose DeviceMode is not 2 is ready if its own
        ' SessionId is non-blank. A mode-2 device is ready if the row whose fingerprint equals its
        ' DispatcherFingerprint has a non-blank SessionId. The join can only match for mode 2.
        Return CountOf(c, tx,
            "SELECT COUNT(*) FROM dbo.TblWhatsAppDeviceConfig d " &
            "LEFT JOIN dbo.TblWhatsAppDeviceConfig x ON d.DeviceMode=2 AND x.DeviceFingerprint=d.DispatcherFingerprint " &
            "WHERE d.DeviceFingerprint=@f AND ((d.DeviceMode<>2 AND ISNULL(d.SessionId,N'')<>N'') " &
            "OR (d.DeviceMode=2 AND ISNULL(x.SessionId,N'')<>N''))", "@f", fingerprint.Trim()) > 0
    End Function

    ''' <summary>
    ''' For a claim, the user needs the customer-debts permission and the account must be a leaf
    ''' under the customer tree. For a statement, the account must be a postable leaf. The selected
    ''' fields are then read, with NULLs returned as empty strings.
    ''' </summary>
    Private Shared Function LoadMessageAccount(c As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction,
                                             user As WebUser, account As Integer, isClaim As Boolean) As MessageAccount
        If account <= 0 Then Throw New SilaWebRejection("WEB_ACCOUNT_REQUIRED", "account_id")
        If isClaim Then
            Demand(user, "accounting.customerdebts.access", "account_id")
            RequireLeafUnder(c, tx, account, "TreeID_Customer", "account_id")
        Else
            ' Without the account-movement permission, the user still passes if at least one
            ' TblFatora row on this account was saved by them.
            If Not user.Can("accounting.accountmovement.access") AndAlso
               CountOf(c, tx, "SELECT COUNT(*) FROM dbo.TblFatora WHERE TreeID=@a AND SaveUser=@u", "@a", account, "@u", user.UserNo) = 0 Then
                Throw New SilaWebRejection("WEB_PERMISSION_DENIED", "account_id")
            End If
            RequirePostableLeaf(c, tx, account, "account_id")
        End If
        Dim t = VelratoStoreRepository.Table(c, tx,
            "SELECT TreeID,ISNULL(TreeNum,N'') TreeNum,ISNULL(TreeName,N'') TreeName," &
            "ISNULL(MobileNo,N'') MobileNo,ISNULL(ContCode,N'') ContCode FROM dbo.TblTree WHERE TreeID=@a", "@a", account)
        ' Zero rows or several rows for the ID are both rejected.
        If t.Rows.Count <> 1 Then Throw New SilaWebRejection("WEB_ACCOUNT_UNAVAILABLE", "account_id")
        Dim r = t.Rows(0)
        Return New MessageAccount With {.TreeID = account, .TreeNum = TextOf(r, "TreeNum"), .TreeName = TextOf(r, "TreeName"),
                                        .MobileNo = TextOf(r, "MobileNo"), .CountryCode = TextOf(r, "ContCode")}
    End Function
    Private Shared Sub RequireMessageQuota(c As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction,
                                           account As Integer, channel As String, kind As String)
        ' Rows in state 'failed' are not counted. This check rejects a second active message for
        ' the same account, channel and kind within ten minutes.
        If CountOf(c, tx,
            "SELECT COUNT(*) FROM sila_web.MessageAction WHERE AccountID=@a AND Channel=@ch AND Kind=@k " &
            "AND State IN('sending','sent','queued','unconfirmed') AND CreatedUtc>DATEADD(minute,-10,SYSUTCDATETIME())",
            "@a", account, "@ch", channel, "@k", kind) > 0 Then Throw New SilaWebRejection("WEB_MESSAGE_DUPLICATE", "account_id")
        ' This limit is counted across all channels and kinds. With two active messages in the
        ' last day, a third is allowed and a fourth is rejected.
        If CountOf(c, tx,
            "SELECT COUNT(*) FROM sila_web.MessageAction WHERE AccountID=@a " &
            "AND State IN('sending','sent','queued','unconfirmed') AND CreatedUtc>DATEADD(day,-1,SYSUTCDATETIME())",
            "@a", account) >= 3 Then Throw New SilaWebRejection("WEB_MESSAGE_RATE_LIMIT", "account_id")
    End Sub
    Private Shared Function MessageRecipient(acc As MessageAccount, channel As String) As String
        If channel = "sms" Then
            Dim mobile = SMS_Sender.CleanSmsMobileNo(acc.MobileNo)
            ' A cleaned number equal to the literal "218" is treated the same as an empty one: no
            ' phone.
            If mobile = "" OrElse mobile = "218" Then Throw New SilaWebRejection("WEB_MESSAGE_NO_PHONE", "account_id")
            If Not SMS_Sender.IsValidSmsMobileNo(mobile) Then Throw New SilaWebRejection("WEB_MESSAGE_PHONE_INVALID", "account_id")
            Return mobile
        End If
        If VelratoWhatsAppE164.IsMissingAccountPhone(acc.CountryCode, acc.MobileNo) Then
            Throw New SilaWebRejection("WEB_MESSAGE_NO_PHONE", "account_id")
        End If
        Try
            Return VelratoWhatsAppE164.Normalize(SilaWhatsAppCenterPresenter.NormalizePhone(acc.CountryCode, acc.MobileNo))
        Catch ex As Exception When Not TypeOf ex Is SilaWebRejection
            Throw New SilaWebRejection("WEB_MESSAGE_PHONE_INVALID", "account_id")
        End Try
    End Function
    ''' <summary>
    ''' Text typed by the user wins. Otherwise a claim uses the channel's saved template, falling
    ''' back to the built-in default when that is empty or "0". A statement uses a default report
    ''' message. Placeholders are then filled with the account name, balance, currency and company
    ''' title.
    ''' </summary>
    Private Shared Function MessageText(c As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction,
                                        user As WebUser, acc As MessageAccount, channel As String, isClaim As Boolean,
                                        capturedBalance As Decimal, currencyName As String, typed As String) As String
        Dim prog = ProgRow(c, tx, user)
        Dim template = (If(typed, "")).Trim()
        If template = "" Then
            If isClaim Then
                template = TextOf(prog, If(channel = "sms", "SMSLastMelsavelMessage", "WhatsAppLastMelsavelMessage"))
                If template = "" OrElse template = "0" Then template = SMS_Sender.BuildDefaultMelsavelSmsTemplate()
            Else
                template = SilaWhatsAppReportSendWorkflow.BuildDefaultMessage("تقرير كشف حساب " & acc.TreeName, acc.TreeNum)
            End If
        End If
        Dim company = Convert.ToString(VelratoStoreRepository.Scalar(c, tx, "SELECT TOP(1) ISNULL(Titel,N'') FROM dbo.TblInfo"), CultureInfo.InvariantCulture)
        ' G29 with the invariant culture drops trailing zeros and always uses a dot, so a balance
        ' of 1250.500 becomes "1250.5". Trimming happens after substitution, so a template that
        ' resolves to whitespace is rejected next.
        Dim final = template.Replace("{TreeName}", acc.TreeName).
                             Replace("{TreeMelsavel}", capturedBalance.ToString("G29", CultureInfo.InvariantCulture)).
                             Replace("{CurrName}", currencyName).Replace("{CompanyTitle}", company).Trim()
        If final = "" Then Throw New SilaWebRejection("WEB_MESSAGE_TEXT_REQUIRED", "message")
        ' The length limit applies to the final text after substitution, not to the template.
        If final.Length > 2000 Then Throw New SilaWebRejection("WEB_TEXT_INVALID", "message")
        Return final
    End Function
    Private Shared Function SendSms(c As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction,
                                    user As WebUser, connectionString As String, smsRow As VelratoSmsDebtRow) As VelratoSmsSendResult
        ' When SmsSendOverride is set, it alone handles the row.
        If SmsSendOverride IsNot Nothing Then Return SmsSendOverride(smsRow)
        Using BeginShiftUserScope(c, tx, connectionString, user)
            ' The async sender is waited on synchronously, so a failure is rethrown as its own
            ' exception rather than wrapped in AggregateException. The shift user scope is
            ' disposed after the send returns or throws.
            Return SMS_Sender.SendMelsavelSMSRowsAsync({smsRow}).GetAwaiter().GetResult()
        End Using
    End Function
    Private Shared Function EnqueueWhatsApp(connectionString As String, user As WebUser, requestId As Guid,
                                            recipient As String, message As String, sourceKind As String,
                                            sourceId As String, attachment As SilaWhatsAppOutboxAttachment) As Long
        ' Entitlement ignores the title it is given. A permission is granted only when the queried
        ' user ID equals this user's number and the user holds it. A null user ID makes the
        ' comparison Nothing, which ends as False.
        Dim policy = New SilaWhatsAppRuntimeAuthorizationPolicy(Function(title As String) WhatsAppEntitled(),
            Function(userId As Long?, permission As String) user.UserNo = userId AndAlso user.Can(permission))
        Dim repository = New SilaWhatsAppQueueRepository(connectionString, policy)
        Try
            Return repository.Enqueue(New SilaWhatsAppEnqueueRequest With {
                .RequestId = requestId, .RecipientE164 = recipient, .Text = message,
                .MessageKind = SilaWhatsAppCenterPresenter.MessageKindForAttachment(attachment),
                .SourceKind = sourceKind, .SourceId = sourceId,
                .CreatingDeviceFingerprint = VelratoWhatsAppRuntimeComposition.CurrentDeviceFingerprint(),
                .UserId = user.UserNo, .Attachment = attachment}).OutboxId
        Catch ex As InvalidOperationException When ex.Message.StartsWith("SILA_WHATSAPP_D", StringComparison.Ordinal)
            Throw New SilaWebRejection("WEB_WHATSAPP_NOT_CONFIGURED", "channel")
        Catch ex As InvalidOperationException When ex.Message = "SILA_WHATSAPP_ENQUEUE_UNAUTHORIZED"
            Throw New SilaWebRejection("WEB_PERMISSION_DENIED", "channel")
        Catch ex As ArgumentException
            Throw New SilaWebRejection("WEB_MESSAGE_PHONE_INVALID", "account_id")
        End Try
    End Function
    Private Shared Function StatementAttachment(connectionString As String, user As WebUser, acc As MessageAccount,
                                                fromDate As Date, toDate As Date) As SilaWhatsAppOutboxAttachment
        ' The statement PDF is rendered for the account and date range in the user's session. A
        ' null or zero-length result is rejected.
        Dim pdf = SilaWebPrints.RenderStatementForMessage(connectionString, user.UserNo, acc.TreeID, fromDate, toDate, user.Dims.SessionID)
        If pdf Is Nothing OrElse pdf.Length = 0 Then Throw New SilaWebRejection("WEB_PRINT_FAILED", "attach_statement")
        Dim sha As String
        Using hash = Security.Cryptography.SHA256.Create()
            ' Each hash byte becomes two lowercase hex digits, giving a 64-character SHA-256
            ' string.
            sha = String.Concat(hash.ComputeHash(pdf).Select(Function(b) b.ToString("x2", CultureInfo.InvariantCulture)))
        End Using
        Return New SilaWhatsAppOutboxAttachment With {.AttachmentKind = "Document", .SafeFileName = SafeAttachmentName("كشف حساب " & acc.TreeNum),
            .MimeType = "application/pdf", .SizeBytes = pdf.Length, .ActualSizeBytes = pdf.LongLength, .Sha256 = sha, .TemporaryBytes = pdf}
    End Function
    ''' <summary>
    ''' Each invalid file-name character becomes "_" and trailing dots are removed. An empty result
    ''' becomes "Statement", and the name is cut to ImportMaxDocumentRows characters before ".pdf"
    ''' is added. For example, "a/b." gives "a_b.pdf" where "/" is invalid.
    ''' </summary>
    Private Shared Function SafeAttachmentName(title As String) As String
        Dim name = (If(title, "")).Trim()
        For Each bad In IO.Path.GetInvalidFileNameChars() : name = name.Replace(bad, "_"c) : Next
        name = name.TrimEnd("."c)
        If name = "" Then name = "Statement"
        If name.Length > ImportMaxDocumentRows Then name = name.Substring(0, ImportMaxDocumentRows)
        Return name & ".pdf"
    End Function
    Private Shared Function DateOf(j As JObject, name As String, field As String, required As Boolean) As DateTime
        Dim t = j(name)
        ' A missing token, a JSON null or an empty string counts as absent. A required field is
        ' rejected; an optional one returns DateTime.MinValue, which callers must treat as no
        ' date.
        If t Is Nothing OrElse t.Type = JTokenType.Null OrElse (t.Type = JTokenType.String AndAlso CType(t, String) = "") Then
            If required Then Throw New SilaWebRejection("WEB_DATE_REQUIRED", field)
            Return DateTime.MinValue
        End If
        Dim v As DateTime
        ' Only JSON strings in exact yyyy-MM-dd form are accepted. A JSON number, a time part, or
        ' a single-digit month or day is rejected as invalid.
        If t.Type <> JTokenType.String OrElse Not DateTime.TryParseExact(CType(t, String), "yyyy-MM-dd",
                CultureInfo.InvariantCulture, DateTimeStyles.None, v) Then Throw New SilaWebRejection("WEB_DATE_INVALID", field)
        Return v
    End Function

    Private Shared Sub MarkMessage(connectionString As String, requestId As Guid, userNo As Long, kind As String,
                                     channel As String, account As Integer, recipient As String, message As String)
        Using c As New SqlClient.SqlConnection(connectionString) : c.Open()
            ' The insert runs only when no row has this RequestID, so repeating the same request
            ' never creates a second row.
            VelratoStoreRepository.Exec(c, Nothing,
                "IF NOT EXISTS(SELECT 1 FROM sila_web.MessageAction WHERE RequestID=@r) " &
                "INSERT sila_web.MessageAction(RequestID,UserNo,Kind,Channel,AccountID,Recipient,MessageText,State) " &
                "VALUES(@r,@u,@k,@ch,@a,@to,@t,'sending')", "@r", requestId, "@u", userNo, "@k", kind, "@ch", channel,
                "@a", account, "@to", recipient, "@t", message)
        End Using
    End Sub
    Private Shared Sub FinishMessage(connectionString As String, requestId As Guid, state As String,
                                     outboxId As Long, errorCode As String, errorText As String)
        ' Null codes and text become empty strings. Empty values are stored as NULL, and non-empty
        ' ones are cut to 150 and 300 characters to fit the columns. An outbox ID of zero or less
        ' is also stored as NULL.
        Dim code = If(errorCode, "")
        Dim text = If(errorText, "")
        Using c As New SqlClient.SqlConnection(connectionString) : c.Open()
            VelratoStoreRepository.Exec(c, Nothing,
                "UPDATE sila_web.MessageAction SET State=@s,OutboxId=@o,ErrorCode=@e,ErrorText=@x,DoneUtc=SYSUTCDATETIME() WHERE RequestID=@r",
                "@s", state, "@o", If(outboxId > 0, CType(outboxId, Object), DBNull.Value),
                "@e", If(code <> "", CType(code.Substring(0, Math.Min(150, code.Length)), Object), DBNull.Value),
                "@x", If(text <> "", CType(text.Substring(0, Math.Min(300, text.Length)), Object), DBNull.Value), "@r", requestId)
        End Using
    End Sub
    Private Shared Function ResumeMessage(c As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction,
                                          connectionString As String, prior As DataRow,
                                          acc As MessageAccount, isClaim As Boolean) As Outcome
        Dim state = CStr(prior("State")), channel = CStr(prior("Channel")), recipient = CStr(prior("Recipient")), requestId = CType(prior("RequestID"), Guid)
        ' A failed attempt is reported again with its stored error code, or with the generic
        ' failure code when that column is NULL.
        If state = "failed" Then Throw New SilaWebRejection(If(IsDBNull(prior("ErrorCode")), "WEB_MESSAGE_FAILED", CStr(prior("ErrorCode"))), "channel")
        ' Any finished state, such as sent, queued or unconfirmed, is reported again without
        ' sending anything.
        If state <> "sending" Then Return MessageOutcome(acc, channel, isClaim, state, recipient)
        ' An interrupted WhatsApp attempt counts as queued if the outbox already holds a row for
        ' this request. Otherwise the function returns Nothing, and the caller enqueues again with
        ' the stored recipient and text.
        If channel = "whatsapp" Then
            Dim outboxId As Object = Nothing
            If ObjectExists(c, tx, "dbo.TblWhatsAppOutbox") Then outboxId = VelratoStoreRepository.Scalar(c, tx, "SELECT OutboxId FROM dbo.TblWhatsAppOutbox WHERE RequestId=@r", "@r", requestId)
            If outboxId Is Nothing OrElse IsDBNull(outboxId) Then Return Nothing
            FinishMessage(connectionString, requestId, "queued", Convert.ToInt64(outboxId, CultureInfo.InvariantCulture), "", "")
            Return MessageOutcome(acc, channel, isClaim, "queued", recipient)
        End If
        ' An interrupted SMS attempt cannot be checked, so it is closed as unconfirmed rather than
        ' risking a second send.
        FinishMessage(connectionString, requestId, "unconfirmed", 0, "WEB_MESSAGE_UNCONFIRMED", "")
        Return MessageOutcome(acc, channel, isClaim, "unconfirmed", recipient)
    End Function
    ''' <summary>
    ''' Builds a finished Outcome that carries the account as the document. The history text names
    ''' the kind and channel, and the description gets a different suffix for 'unconfirmed' and
    ''' 'queued' results, with none otherwise.
    ''' </summary>
    Private Shared Function MessageOutcome(acc As MessageAccount, channel As String, isClaim As Boolean, result As String, recipient As String) As Outcome
        Dim kind = If(isClaim, "مطالبة بالديون", "كشف حساب")
        Dim channelText = If(channel = "sms", "رسالة نصية SMS", "واتساب")
        Return New Outcome With {.SheetID = 0L, .DocumentID = acc.TreeID, .DocumentNo = acc.TreeNum, .QaidID = 0L,
            .Posted = True, .State = "done", .ResultCode = result, .HistoryDocumentID = 0L, .HistoryText = "إرسال " & kind & " (" & channelText & ")",
            .HistoryWasf = "إرسال " & kind & " [ " & acc.TreeNum & " - " & acc.TreeName & " ] إلى " & recipient & " من سيلا ويب" &
                If(result = "unconfirmed", " (غير مؤكد)", If(result = "queued", " (في قائمة واتساب)", ""))}
    End Function
    Private Shared Function SendDocumentMessage(c As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction,
                                                row As DataRow, user As WebUser, body As JObject, connectionString As String,
                                                family As String) As Outcome
        Allow(body, "", DocumentMessageFields)
        Dim requestId = CType(row("RequestID"), Guid), kind = CStr(row("Kind")), channel = Text(body, "channel", 10, "channel")
        ' Document messages accept only WhatsApp. Any other channel is rejected before any
        ' permission or configuration check.
        If channel <> "whatsapp" Then Throw New SilaWebRejection("WEB_MESSAGE_CHANNEL_INVALID", "channel")
        RequireChannel(c, tx, user, channel, connectionString)
        Dim document = LoadMessageDocument(c, tx, user, family, Id(body, "sheet_id", "sheet_id", True), Id(body, "document_id", "document_id", True))
        Dim acc = LoadDocumentAccount(c, tx, document.AccountID)
        Dim prior = VelratoStoreRepository.Table(c, tx, "SELECT * FROM sila_web.MessageAction WHERE RequestID=@r", "@r", requestId)
        Dim recipient As String, message As String
        ' On a repeated request, the quota check is skipped on purpose. The request's own earlier
        ' 'sending' row would otherwise fail the ten-minute duplicate check.
        If prior.Rows.Count = 1 Then
            Dim resumed = ResumeMessage(c, tx, connectionString, prior.Rows(0), acc, False)
            If resumed IsNot Nothing Then Return DocumentOutcome(resumed, document, CStr(prior.Rows(0)("Recipient")))
            recipient = CStr(prior.Rows(0)("Recipient")) : message = CStr(prior.Rows(0)("MessageText"))
        Else
            RequireMessageQuota(c, tx, acc.TreeID, channel, kind)
            recipient = MessageRecipient(acc, channel)
            ' The typed message is limited to 1000 characters here, before the document text and
            ' share URL are combined.
            message = DocumentMessageText(document, Text(body, "message", 1000, "message"), ShareUrlOf(body))
            MarkMessage(connectionString, requestId, user.UserNo, kind, channel, acc.TreeID, recipient, message)
            MarkMessageDocument(connectionString, requestId, document)
        End If
        Dim outboxId As Long
        Try
            ' The attachment is rebuilt on every attempt, including a resumed one, and is never
            ' stored with the MessageAction row.
            Dim attachment = DocumentAttachment(connectionString, user, family, document)
            ' The source ID joins the family, sheet and document. Family X, sheet 5 and document
            ' 42 give "web:X:5:42".
            outboxId = EnqueueWhatsApp(connectionString, user, requestId, recipient, message,
                "Report", "web:" & family & ":" & document.SheetID.ToString(CultureInfo.InvariantCulture) & ":" & document.DocumentID.ToString(CultureInfo.InvariantCulture), attachment)
        Catch ex As Exception When Not TypeOf ex Is SqlClient.SqlException
            FinishMessage(connectionString, requestId, "failed", 0L, If(TypeOf ex Is SilaWebRejection, CType(ex, SilaWebRejection).Code, "WEB_MESSAGE_FAILED"), "")
            Throw
        End Try
        FinishMessage(connectionString, requestId, "queued", outboxId, "", "")
        Return DocumentOutcome(MessageOutcome(acc, channel, False, "queued", recipient), document, recipient)
    End Function
    Private Shared Function LoadMessageDocument(c As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction,
                                                user As WebUser, family As String, sheetId As Integer, documentId As Integer) As MessageDocument
        ' The classification column is selected only when labeling is enabled, so
        ' DemandClassifiedLevel sees it only in that case.
        Dim classificationSelect = If(SilaDocumentClassification.LabelEnabled(), "d.DocumentClassification,", "")
        ' The invoice family reads TblFatora. Every other family reads TblEsal, where form types 8
        ' and 20 take the account from TreeID_da and all others from TreeID_ma. Rows with Del = 1
        ' are excluded.
        Dim sql = If(family = LockFamilyInvoice,
            "SELECT " & classificationSelect & "s.SheetName,s.DocumentType FormType,ISNULL(d.DocumentNo,N'') DocumentNo,ISNULL(d.TreeID,0) AccountID,ISNULL(d.SaveUser,0) SaveUser,ISNULL(d.DocumentWait,0) DocumentWait,d.TreeID,d.TreeCostID FROM dbo.TblFatora d JOIN dbo.TblSheet s ON s.SheetID=d.DocumentType WHERE d.DocumentType=@s AND d.FatoraID=@d AND ISNULL(d.Del,0)<>1",
            "SELECT " & classificationSelect & "s.SheetName,s.DocumentType FormType,ISNULL(d.DocumentNo,N'') DocumentNo,CASE WHEN s.DocumentType IN(8,20) THEN ISNULL(d.TreeID_da,0) ELSE ISNULL(d.TreeID_ma,0) END AccountID,ISNULL(d.SaveUser,0) SaveUser,ISNULL(d.DocumentWait,0) DocumentWait,d.TreeID_ma,d.TreeID_da,d.TreeCostID_ma,d.TreeCostID_da FROM dbo.TblEsal d JOIN dbo.TblSheet s ON s.SheetID=d.DocumentType WHERE d.DocumentType=@s AND d.EsalID=@d AND ISNULL(d.Del,0)<>1")
        Dim t = VelratoStoreRepository.Table(c, tx, sql, "@s", sheetId, "@d", documentId)
        If t.Rows.Count <> 1 Then Throw New SilaWebRejection("WEB_DOCUMENT_NOT_FOUND", "document_id")
        Dim r = t.Rows(0) : DemandClassifiedLevel(user, r)
        Dim formType = CLng(NumberOf(r, "FormType"))
        ' The receipt family accepts only form types 8, 9, 19 and 20.
        If family = LockFamilyReceipt AndAlso formType <> 8L AndAlso formType <> 9L AndAlso formType <> 19L AndAlso formType <> 20L Then Throw New SilaWebRejection("WEB_KIND_NOT_AVAILABLE", "document_id")
        If family = LockFamilyInvoice Then DemandInvoiceVisible(c, tx, user, r) Else DemandReceiptVisible(c, tx, user, r, CInt(formType))
        ' The sheet must be linked to the user's primary group (when it is above zero) or to a
        ' security-role group. If not, the document is reported as not found instead of forbidden.
        If CountOf(c, tx, "SELECT COUNT(*) FROM dbo.TblGroupAndSheet g WHERE g.SheetID=@s AND g.GroupNo IN(SELECT u.GroupNo FROM dbo.TblUser u WHERE u.UserNo=@u AND ISNULL(u.GroupNo,0)>0 UNION SELECT x.GroupNo FROM dbo.TblUserSecurityRole x WHERE x.UserNo=@u)", "@s", sheetId, "@u", user.UserNo) = 0 Then Throw New SilaWebRejection("WEB_DOCUMENT_NOT_FOUND", "document_id")
        ' When the form type has a print key, the user must pass the owner-or-manager check and
        ' also hold that key. Without a key, only the user who saved the document may send it.
        Dim printKey = SilaPermissionCatalog.DocumentPermissionKey(formType, "Print")
        If Not String.IsNullOrEmpty(printKey) Then
            DemandOwnerOrManager(user, Convert.ToInt64(r("SaveUser"), CultureInfo.InvariantCulture), ResourceOf(printKey))
            If Not user.Can(printKey) Then Throw New SilaWebRejection("WEB_PERMISSION_DENIED", "document_id")
        ElseIf Convert.ToInt64(r("SaveUser"), CultureInfo.InvariantCulture) <> user.UserNo Then
            Throw New SilaWebRejection("WEB_NOT_YOUR_DOCUMENT", "document_id")
        End If
        ' Any non-zero DocumentWait blocks sending while the document is waiting.
        If NumberOf(r, "DocumentWait") <> 0D Then Throw New SilaWebRejection("WEB_PRINT_WAITING", "document_id")
        Dim accountId = CInt(NumberOf(r, "AccountID"))
        ' A document with no account has no phone to send to, so it gets the no-phone code.
        If accountId <= 0 Then Throw New SilaWebRejection("WEB_MESSAGE_NO_PHONE", "document_id")
        Return New MessageDocument With {.SheetID = sheetId, .DocumentID = documentId, .SheetName = TextOf(r, "SheetName").Trim(), .DocumentNo = TextOf(r, "DocumentNo").Trim(), .AccountID = accountId}
    End Function
End Class
