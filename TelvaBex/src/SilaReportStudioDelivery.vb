' Stores a rendered report PDF per run and user in SQL Server, then queues it for WhatsApp
' delivery to a customer or supplier account's phone. Capture rechecks the caller's permission
' generations inside a serializable transaction and saves the PDF with a one-day expiry. Send
' reloads that artifact, repeats the same checks, resolves the recipient phone and records or
' reuses a delivery row keyed by a derived request id before handing the bytes to the queue
' repository. VerifyQueue and CanDispatch let queue code recheck a queued request against the
' stored delivery, artifact and account. PDFs are matched everywhere by the lowercase hex SHA-256
' from Hash.
Imports System.Data.SqlClient
Imports System.Globalization
Imports Newtonsoft.Json.Linq

''' <summary>حفظ ملف PDF المعاين للمستخدم ثم إرساله عبر طابور الواتساب.</summary>
Friend NotInheritable Class SilaReportStudioDelivery
    ''' <summary>
    ''' Keeps outside code from creating instances; every member is shared.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Creates both tables only when they are absent and never alters existing ones. The
    ''' transaction-owned app lock serializes concurrent callers so two of them cannot both see a
    ''' missing table and race the CREATE. The lock waits up to 10000 ms, a negative return raises
    ''' an error, and the lock is released when the transaction commits.
    ''' </summary>
    Friend Shared Sub EnsureSchema(source As String)
        Using c As New SqlConnection(source) : c.Open()
            Using tx = c.BeginTransaction(Data.IsolationLevel.Serializable)
                VelratoStoreRepository.Exec(c, tx, "DECLARE @r int; EXEC @r=sys.sp_getapplock @Resource=N'SilaReportStudioDelivery',@LockMode=N'Exclusive',@LockOwner=N'Transaction',@LockTimeout=10000; IF @r<0 THROW 51411,'Delivery schema busy',1; IF OBJECT_ID(N'dbo.SilaReportStudioArtifact',N'U') IS NULL CREATE TABLE dbo.SilaReportStudioArtifact(RunID uniqueidentifier NOT NULL PRIMARY KEY,UserNo bigint NOT NULL,DefinitionHash varchar(64) NOT NULL,PdfHash varchar(64) NOT NULL,Pdf varbinary(max) NULL,FileName nvarchar(200) NOT NULL,PrivacyGeneration bigint NOT NULL,NativeGeneration nvarchar(max) NOT NULL,SourceBinding nvarchar(400) NOT NULL,WebAuthority nvarchar(max) NULL,CreatedUtc datetime2 NOT NULL DEFAULT SYSUTCDATETIME(),ExpiresUtc datetime2 NOT NULL); IF OBJECT_ID(N'dbo.SilaReportStudioDelivery',N'U') IS NULL CREATE TABLE dbo.SilaReportStudioDelivery(RequestID uniqueidentifier NOT NULL PRIMARY KEY,RunID uniqueidentifier NOT NULL,UserNo bigint NOT NULL,AccountID bigint NOT NULL,Recipient nvarchar(40) NOT NULL,MessageText nvarchar(600) NOT NULL,PdfHash varchar(64) NOT NULL,CreatedUtc datetime2 NOT NULL DEFAULT SYSUTCDATETIME());")
                tx.Commit()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Saves one artifact row per run. RunID is the primary key, so capturing the same run twice
    ''' fails on the insert.
    ''' </summary>
    Friend Shared Sub Capture(context As VelratoReportStudioContext, rendered As VelratoReportStudioRendered)
        SilaReportStudioService.Demand(context)
        EnsureSchema(context.Source)
        ' Nothing for non-web callers; WebAuthority is then stored as NULL and Artifact skips that
        ' check later.
        Dim web = context.OriginalWebAuthority
        Using c As New SqlConnection(context.Source) : c.Open()
            Using tx = c.BeginTransaction(Data.IsolationLevel.Serializable)
                ' Compares the generations captured with the context against current values, so
                ' permissions changed after the preview reject the capture.
                DemandNative(c, tx, context.Actor, context.Generation, context.SourceBinding)
                If SilaAiArtifactAuthority.ReadPrivacyWithin(c, tx) <> context.PrivacyGeneration Then Throw New UnauthorizedAccessException("تغيرت صلاحيات البيانات؛ أعد المعاينة.")
                If web IsNot Nothing Then SilaAiArtifactAuthority.VerifyWithin(web, c, tx)
                ' The same batch first drops the PDF bytes of expired rows but keeps their hashes,
                ' so a later Send sees Pdf NULL and asks for a new preview. New rows expire one
                ' day after the server's insert time, and the file name is the run id as 32 hex
                ' digits. Hash rejects a PDF shorter than 5 bytes before anything is written.
                VelratoStoreRepository.Exec(c, tx, "UPDATE dbo.SilaReportStudioArtifact SET Pdf=NULL WHERE Pdf IS NOT NULL AND ExpiresUtc<=SYSUTCDATETIME(); INSERT dbo.SilaReportStudioArtifact(RunID,UserNo,DefinitionHash,PdfHash,Pdf,FileName,NativeGeneration,SourceBinding,PrivacyGeneration,WebAuthority,ExpiresUtc) VALUES(@run,@u,@hash,@pdfhash,@pdf,@file,@g,@binding,@privacy,@web,DATEADD(day,1,SYSUTCDATETIME()))",
                    "@run", rendered.RunID, "@u", context.Actor, "@hash", rendered.DefinitionHash, "@pdfhash", Hash(rendered.Pdf), "@pdf", rendered.Pdf, "@file", "SilaReport-" & rendered.RunID.ToString("N") & ".pdf",
                    "@g", context.Generation, "@binding", context.SourceBinding, "@privacy", context.PrivacyGeneration,
                    "@web", If(web Is Nothing, DBNull.Value, CObj(SilaAiArtifactAuthority.ToMetadata(web).ToString(Newtonsoft.Json.Formatting.None))))
                tx.Commit()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Returns either a "waiting_for_phone" object or a "queued" result. All reads and the delivery
    ''' row are committed before Enqueue runs outside the transaction.
    ''' </summary>
    Friend Shared Function Send(context As VelratoReportStudioContext, payload As JObject) As JObject
        SilaReportStudioService.Demand(context)
        ' Needs both the WhatsApp form access and the report-level permission.
        If Not GlobalVariables.FormAccess("الواتساب", False) OrElse Not context.ReportAllowed("BarWhatsApp") Then Throw New UnauthorizedAccessException("لا تملك صلاحية أو ترخيص واتساب.")
        Dim runId As Guid, accountId As Long
        If Not Guid.TryParse(CStr(payload("run_id")), runId) OrElse runId = Guid.Empty OrElse Not Long.TryParse(CStr(payload("account_id")), accountId) OrElse accountId <= 0 Then Throw New ArgumentException("اختر التقرير وحساب المستلم.")
        Dim definitionHash = CStr(payload("definition_hash"))
        ' The id is built from the run plus the actor and account, and the lookups below match on
        ' it, so a repeated send of one run to one account reaches the stored request instead of
        ' creating another.
        Dim requestId = SilaAiWebDocumentRunner.StableEffectId(runId, "report-whatsapp:" & context.Actor.ToString(CultureInfo.InvariantCulture) & ":" & accountId.ToString(CultureInfo.InvariantCulture))
        Dim message = If(CStr(payload("message")), "").Trim() : If message = "" Then message = "تقرير سيلا المرفق."
        ' The 600 limit matches the MessageText column size.
        If message.Length > 600 Then Throw New ArgumentException("نص الرسالة أطول من الحد المسموح.")

        Dim pdf As Byte(), fileName As String, pdfHash As String, phone As String, normalized As String, accountName As String, isMissingAccountPhone As Boolean
        Using c As New SqlConnection(context.Source) : c.Open()
            Using tx = c.BeginTransaction(Data.IsolationLevel.Serializable)
                ' Throws unless exactly one artifact exists for this run and user, and rechecks
                ' every permission generation recorded at capture.
                Dim artifactRow = Artifact(c, tx, runId, context.Actor, context.Source)
                If Not String.Equals(CStr(artifactRow("DefinitionHash")), definitionHash, StringComparison.Ordinal) Then Throw New ArgumentException("تغير التقرير؛ أعد المعاينة قبل الإرسال.")
                ' Web callers must also name a finished PDF print job whose bytes hash to the
                ' stored artifact hash, tying what is sent to what was previewed.
                If context.IsWeb Then
                    Dim printJobId As Guid
                    If Not Guid.TryParse(CStr(payload("print_job_id")), printJobId) Then Throw New ArgumentException("اختر ملف التقرير الذي عاينته.")
                    Dim printRows = VelratoStoreRepository.Table(c, tx, "SELECT Pdf FROM sila_web.PrintJob WHERE JobID=@job AND UserNo=@u AND AiRunID=@run AND AiDefinitionHash=@hash AND Kind='assistant' AND State='done' AND Output='pdf'", "@job", printJobId, "@u", context.Actor, "@run", runId, "@hash", definitionHash).Rows
                    If printRows.Count <> 1 OrElse printRows(0)(0) Is DBNull.Value OrElse Hash(CType(printRows(0)(0), Byte())) <> CStr(artifactRow("PdfHash")) Then Throw New UnauthorizedAccessException("ملف المعاينة غير متاح.")
                End If
                ' The join needs both a delivery row and an outbox row. A delivery row without an
                ' outbox row does not count here and is handled by the locked lookup further down.
                Dim existing = VelratoStoreRepository.Table(c, tx, "IF OBJECT_ID(N'dbo.TblWhatsAppOutbox',N'U') IS NOT NULL SELECT o.JobStatus,d.MessageText,d.Recipient,d.PdfHash,o.MessageText QueueText,o.RecipientE164 QueueRecipient,o.SourceId FROM dbo.TblWhatsAppOutbox o JOIN dbo.SilaReportStudioDelivery d ON d.RequestID=o.RequestId WHERE d.RequestID=@id AND d.UserNo=@u AND d.RunID=@run AND d.AccountID=@account AND o.SourceKind=N'SilaAi.Report'", "@id", requestId, "@u", context.Actor, "@run", runId, "@account", accountId).Rows
                If existing.Count > 0 Then
                    Dim row = existing(0)
                    ' Every stored value, including the SourceId string, must equal this request;
                    ' a mismatch raises instead of quietly returning a different job.
                    If CStr(row("MessageText")) <> message OrElse CStr(row("PdfHash")) <> CStr(artifactRow("PdfHash")) OrElse CStr(row("QueueText")) <> message OrElse CStr(row("QueueRecipient")) <> CStr(row("Recipient")) OrElse CStr(row("SourceId")) <> runId.ToString("N") & ":" & accountId.ToString(CultureInfo.InvariantCulture) Then Throw New DBConcurrencyException("بيانات الإرسال مختلفة عن الطلب المحفوظ؛ افتح معاينة جديدة.")
                    ' A phone is optional on a repeat, but if one is given it must normalize to
                    ' the stored recipient.
                    If Not String.IsNullOrWhiteSpace(CStr(payload("phone"))) Then
                        Dim requestedPhone As String
                        Try : requestedPhone = VelratoWhatsAppE164.Normalize(SilaWhatsAppCenterPresenter.NormalizePhone("218", CStr(payload("phone"))))
                        Catch : Throw New ArgumentException("رقم واتساب غير صالح.")
                        End Try
                        If requestedPhone <> CStr(row("Recipient")) Then Throw New DBConcurrencyException("رقم الإرسال مختلف عن الطلب المحفوظ؛ افتح معاينة جديدة.")
                    End If
                    tx.Commit()
                    ' Reports the existing job with its JobStatus and enqueues nothing. This runs
                    ' before the expiry check, so an already-queued request is still answered
                    ' after the PDF bytes are cleared.
                    Return Result(requestId, True, False, False, Convert.ToInt32(existing(0)(0), CultureInfo.InvariantCulture))
                End If
                If artifactRow("Pdf") Is DBNull.Value OrElse Convert.ToBoolean(artifactRow("Expired"), CultureInfo.InvariantCulture) Then Throw New ArgumentException("انتهت مدة الاحتفاظ بملف التقرير؛ أعد المعاينة لإنشاء نسخة جديدة.")
                pdf = CType(artifactRow("Pdf"), Byte())
                pdfHash = CStr(artifactRow("PdfHash"))
                fileName = CStr(artifactRow("FileName"))
                Dim account = AccountRow(c, tx, accountId)
                accountName = CStr(account("TreeName"))
                Dim templateCode = CStr(Convert.ToString(account("ContCode"), CultureInfo.InvariantCulture))
                Dim rawPhone = CStr(Convert.ToString(account("MobileNo"), CultureInfo.InvariantCulture))
                isMissingAccountPhone = VelratoWhatsAppE164.IsMissingAccountPhone(templateCode, rawPhone)
                ' With no phone on the account and none in the payload, nothing is written; a
                ' later call that carries a phone continues past this point.
                If isMissingAccountPhone AndAlso String.IsNullOrWhiteSpace(CStr(payload("phone"))) Then
                    Dim canSavePhone = SilaAiDocumentSender.CanSavePhoneWithinSource(c, tx, context.Actor, context.Source)
                    tx.Commit()
                    Return New JObject From {{"state", "waiting_for_phone"}, {"account_name", accountName}, {"can_save_phone", canSavePhone}}
                End If
                ' A phone on the account wins, and any payload phone is then ignored. Only when
                ' the account has none is the payload phone used, with the fixed "218" argument in
                ' place of the account's ContCode.
                Try : normalized = VelratoWhatsAppE164.Normalize(SilaWhatsAppCenterPresenter.NormalizePhone(If(isMissingAccountPhone, "218", templateCode), If(isMissingAccountPhone, CStr(payload("phone")), rawPhone)))
                Catch : Throw New ArgumentException("رقم واتساب غير صالح؛ اكتب رقمًا مع رمز الدولة.")
                End Try
                phone = normalized
                ' UPDLOCK with HOLDLOCK serializes concurrent sends with the same request id. A
                ' new id is inserted, and an existing one must carry identical recipient, message
                ' and hash.
                Dim rows = VelratoStoreRepository.Table(c, tx, "SELECT Recipient,MessageText,PdfHash FROM dbo.SilaReportStudioDelivery WITH(UPDLOCK,HOLDLOCK) WHERE RequestID=@id", "@id", requestId).Rows
                If rows.Count = 0 Then
                    VelratoStoreRepository.Exec(c, tx, "INSERT dbo.SilaReportStudioDelivery(RequestID,RunID,UserNo,AccountID,Recipient,MessageText,PdfHash) VALUES(@id,@run,@u,@account,@phone,@message,@hash)", "@id", requestId, "@run", runId, "@u", context.Actor, "@account", accountId, "@phone", normalized, "@message", message, "@hash", pdfHash)
                ElseIf CStr(rows(0)(0)) <> normalized OrElse CStr(rows(0)(1)) <> message OrElse CStr(rows(0)(2)) <> pdfHash Then
                    Throw New DBConcurrencyException("تغيرت بيانات طلب الإرسال؛ أعد المعاينة لإنشاء طلب جديد.")
                End If
                ' The delivery row is committed even if Enqueue later fails. A retry finds it at
                ' the locked lookup with the same values and enqueues again.
                tx.Commit()
            End Using
        End Using

        ' At queue time the permission callback accepts only this actor, only while the context is
        ' still valid, and only for permissions the report allows.
        Dim policy As New SilaWhatsAppRuntimeAuthorizationPolicy(Function(title) GlobalVariables.FormAccess(title, False), Function(u, permission) u.HasValue AndAlso u.Value = context.Actor AndAlso context.StillValid() AndAlso context.ReportAllowed(permission))
        Dim repo As New SilaWhatsAppQueueRepository(context.Source, policy)
        ' Saving the typed phone onto the account is allowed only for the same actor when
        ' CanSavePhoneWithinSource agrees.
        repo.AccountPhoneSaveWithinAllowed = Function(saveConnection, saveTransaction, saveUser) saveUser = context.Actor AndAlso SilaAiDocumentSender.CanSavePhoneWithinSource(saveConnection, saveTransaction, saveUser, context.Source)
        ' Carries the full bytes and their hash; VerifyQueue rehashes these bytes and compares
        ' them with the stored hashes.
        Dim attachment As New SilaWhatsAppOutboxAttachment With {
            .AttachmentKind = "Document", .SafeFileName = fileName, .MimeType = "application/pdf", .SizeBytes = pdf.Length,
            .ActualSizeBytes = pdf.LongLength, .Sha256 = pdfHash, .TemporaryBytes = pdf}
        Dim job = repo.Enqueue(New SilaWhatsAppEnqueueRequest With {.RequestId = requestId, .UserId = context.Actor, .RecipientE164 = phone, .Text = message,
            .SourceKind = "SilaAi.Report", .SourceId = runId.ToString("N") & ":" & accountId.ToString(CultureInfo.InvariantCulture), .MessageKind = SilaWhatsAppCenterPresenter.MessageKindForAttachment(attachment),
            .CreatingDeviceFingerprint = VelratoWhatsAppRuntimeComposition.CurrentDeviceFingerprint(), .AccountPhoneToSaveId = If(isMissingAccountPhone, accountId, CType(Nothing, Long?)), .Attachment = attachment})
        ' phone_not_saved is true when the account lacked a phone and the queue did not store the
        ' typed one.
        Return Result(requestId, False, job.AccountPhoneWasSaved, isMissingAccountPhone AndAlso Not job.AccountPhoneWasSaved, CInt(job.Status))
    End Function

    ''' <summary>
    ''' Builds the "queued" response; the existing flag picks which user message is returned.
    ''' </summary>
    Private Shared Function Result(id As Guid, existing As Boolean, saved As Boolean, notSaved As Boolean, status As Integer) As JObject
        Return New JObject From {
            {"state", "queued"}, {"request_id", id.ToString("D")}, {"existing", existing},
            {"phone_saved", saved}, {"phone_not_saved", notSaved}, {"queue_status", status},
            {"message", If(existing, "طلب الإرسال موجود؛ تابع حالته من مركز واتساب. لم يُنشأ إرسال مكرر.", "أضيف التقرير إلى طابور واتساب. تابع حالة التسليم من مركز واتساب.")}}
    End Function

    ''' <summary>
    ''' Takes the company read lock first, then rejects if the actor's native generation or the
    ''' source binding differs from the given values.
    ''' </summary>
    Private Shared Sub DemandNative(c As SqlConnection, tx As SqlTransaction, actor As Long, generation As String, binding As String)
        SilaPermissionPriorPolicyStore.LockCompanyForRead(c, tx)
        If SilaPermissionPriorPolicyStore.CurrentNativeGenerationWithin(c, tx, actor) <> generation OrElse SilaPermissionPriorPolicyStore.ReadSourceBinding(c, tx) <> binding Then Throw New UnauthorizedAccessException("تغيرت صلاحيات التقرير؛ أعد المعاينة.")
    End Sub

    ''' <summary>
    ''' HOLDLOCK keeps the matched key range locked until the caller's transaction ends. Expired is
    ''' computed with server time, so it uses the same clock as ExpiresUtc. Privacy, native and any
    ''' web authority stored at capture are all rechecked, so a change made since capture
    ''' invalidates the artifact.
    ''' </summary>
    Private Shared Function Artifact(c As SqlConnection, tx As SqlTransaction, run As Guid, actor As Long, source As String) As DataRow
        Dim rows = VelratoStoreRepository.Table(c, tx, "SELECT *,CAST(CASE WHEN ExpiresUtc<=SYSUTCDATETIME() THEN 1 ELSE 0 END AS bit) Expired FROM dbo.SilaReportStudioArtifact WITH(HOLDLOCK) WHERE RunID=@run AND UserNo=@u", "@run", run, "@u", actor).Rows
        If rows.Count <> 1 Then Throw New UnauthorizedAccessException("التقرير غير متاح لهذا المستخدم.")
        Dim row = rows(0)
        If SilaAiArtifactAuthority.ReadPrivacyWithin(c, tx) <> CLng(row("PrivacyGeneration")) Then Throw New UnauthorizedAccessException("تغيرت صلاحيات البيانات؛ أعد المعاينة.")
        DemandNative(c, tx, actor, CStr(row("NativeGeneration")), CStr(row("SourceBinding")))
        If row("WebAuthority") IsNot DBNull.Value Then SilaAiArtifactAuthority.VerifyWithin(SilaAiArtifactAuthority.FromMetadata(source, JObject.Parse(CStr(row("WebAuthority")))), c, tx)
        Return row
    End Function

    ''' <summary>
    ''' Accepts only accounts that are not deleted or hidden, with NULL flags treated as 0, and
    ''' locks the row for the rest of the transaction.
    ''' </summary>
    Private Shared Function AccountRow(c As SqlConnection, tx As SqlTransaction, account As Long) As DataRow
        Dim rows = VelratoStoreRepository.Table(c, tx, "SELECT TreeName,ContCode,MobileNo FROM dbo.TblTree WITH(UPDLOCK,HOLDLOCK) WHERE TreeID=@id AND ISNULL(Del,0)=0 AND ISNULL(HideTree,0)=0", "@id", account).Rows
        If rows.Count <> 1 Then Throw New UnauthorizedAccessException("حساب المستلم غير متاح.")
        ' Walks up the parent chain starting from the account itself. If any node is a
        ' TreeID_Khazena or TreeID_Bank entry of TblTreeStatic, the account is rejected.
        ' MAXRECURSION 20 caps the walk, and a deeper chain makes the query fail.
        If Convert.ToInt32(VelratoStoreRepository.Scalar(c, tx, "WITH parents AS (SELECT TreeID,TreeParentID FROM dbo.TblTree WHERE TreeID=@id UNION ALL SELECT t.TreeID,t.TreeParentID FROM dbo.TblTree t JOIN parents p ON t.TreeID=p.TreeParentID) SELECT COUNT(*) FROM parents p JOIN dbo.TblTreeStatic s ON p.TreeID IN(s.TreeID_Khazena,s.TreeID_Bank) OPTION(MAXRECURSION 20)", "@id", account), CultureInfo.InvariantCulture) <> 0 Then Throw New ArgumentException("اختر حساب العميل أو المورد؛ الخزينة والمصرف ليسا مستلمًا.")
        Return rows(0)
    End Function

    ''' <summary>
    ''' Runs inside the caller's transaction and throws on any mismatch between the queued request
    ''' and the stored delivery, the artifact and the current account data.
    ''' </summary>
    Friend Shared Sub VerifyQueue(c As SqlConnection, tx As SqlTransaction, request As SilaWhatsAppEnqueueRequest, source As String)
        If Not request.UserId.HasValue Then Throw New UnauthorizedAccessException
        Dim rows = VelratoStoreRepository.Table(c, tx, "SELECT * FROM dbo.SilaReportStudioDelivery WITH(HOLDLOCK) WHERE RequestID=@id AND UserNo=@u", "@id", request.RequestId, "@u", request.UserId.Value).Rows
        If rows.Count <> 1 Then Throw New UnauthorizedAccessException
        Dim row = rows(0), runId = CType(row("RunID"), Guid), account = CLng(row("AccountID")), artifactRow = Artifact(c, tx, runId, request.UserId.Value, source), recipientRow = AccountRow(c, tx, account)
        If request.SourceId <> runId.ToString("N") & ":" & account.ToString(CultureInfo.InvariantCulture) OrElse request.RecipientE164 <> CStr(row("Recipient")) OrElse request.Text <> CStr(row("MessageText")) OrElse request.Attachment Is Nothing OrElse request.Attachment.TemporaryBytes Is Nothing Then Throw New UnauthorizedAccessException
        ' The attachment bytes, the delivery row and the artifact must all share one hash, so
        ' altered bytes or a re-captured run are rejected.
        If request.Attachment.MimeType <> "application/pdf" OrElse request.Attachment.SafeFileName <> CStr(artifactRow("FileName")) OrElse Hash(request.Attachment.TemporaryBytes) <> CStr(row("PdfHash")) OrElse CStr(row("PdfHash")) <> CStr(artifactRow("PdfHash")) Then Throw New UnauthorizedAccessException
        Dim contCode = Convert.ToString(recipientRow("ContCode")), mobileNo = Convert.ToString(recipientRow("MobileNo"))
        ' If the account now has a phone, it must still normalize to the queued recipient. If it
        ' has none, the recipient came from the payload and is not compared.
        If Not VelratoWhatsAppE164.IsMissingAccountPhone(contCode, mobileNo) AndAlso VelratoWhatsAppE164.Normalize(SilaWhatsAppCenterPresenter.NormalizePhone(contCode, mobileNo)) <> request.RecipientE164 Then Throw New DBConcurrencyException("تغير رقم المستلم.")
    End Sub

    ''' <summary>
    ''' Opens its own serializable transaction on the caller's already open connection. Any thrown
    ''' check, including a permission change, turns into False. Unlike VerifyQueue it does not look
    ''' at the attachment bytes.
    ''' </summary>
    Friend Shared Function CanDispatch(c As SqlConnection, request As Guid, actor As Long, sourceId As String, source As String) As Boolean
        Try
            Using tx = c.BeginTransaction(Data.IsolationLevel.Serializable)
                Dim rows = VelratoStoreRepository.Table(c, tx, "SELECT RunID,AccountID,Recipient FROM dbo.SilaReportStudioDelivery WHERE RequestID=@id AND UserNo=@u", "@id", request, "@u", actor).Rows
                If rows.Count <> 1 Then Return False
                Dim runId = CType(rows(0)(0), Guid), account = CLng(rows(0)(1))
                If sourceId <> runId.ToString("N") & ":" & account.ToString(CultureInfo.InvariantCulture) Then Return False
                Artifact(c, tx, runId, actor, source)
                Dim recipientRow = AccountRow(c, tx, account), contCode = Convert.ToString(recipientRow("ContCode")), mobileNo = Convert.ToString(recipientRow("MobileNo"))
                If Not VelratoWhatsAppE164.IsMissingAccountPhone(contCode, mobileNo) AndAlso VelratoWhatsAppE164.Normalize(SilaWhatsAppCenterPresenter.NormalizePhone(contCode, mobileNo)) <> CStr(rows(0)("Recipient")) Then Return False
                ' Commits only on the success path; each early False return leaves the transaction
                ' to be disposed uncommitted.
                tx.Commit()
                Return True
            End Using
        Catch : Return False
        End Try
    End Function

    ''' <summary>
    ''' Produces 64 lowercase hex characters, matching the varchar(64) hash columns. Null input or
    ''' fewer than 5 bytes is rejected as an invalid report file.
    ''' </summary>
    Private Shared Function Hash(bytes As Byte()) As String
        If bytes Is Nothing OrElse bytes.Length < 5 Then Throw New ArgumentException("ملف التقرير غير صالح.")
        Using sha = Security.Cryptography.SHA256.Create() : Return BitConverter.ToString(sha.ComputeHash(bytes)).Replace("-", "").ToLowerInvariant()
        End Using
    End Function
End Class
