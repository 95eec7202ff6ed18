' Runs document requests from the assistant inside one SQL transaction per call, keyed by a
' request id so a retried call with the same id replays the stored outcome instead of creating a
' second document. Execute opens the connection, uses BeginEffect to check the web session and to
' claim or reuse the sila_web.Request row, and passes that row to SilaWebRequests.Execute. It then
' stores the outcome on the row and writes user history and a DocumentOrigin record before
' committing. Failures become a short code plus message on Result rather than exceptions. The
' remaining shared helpers read sheets, base currency and edit stamps, or write history, each on
' its own connection.
Imports Newtonsoft.Json.Linq

''' <summary>منفّذ المستندات المولّدة بالذكاء الاصطناعي.</summary>
Friend NotInheritable Class SilaAiWebDocumentRunner
    ''' <summary>
    ''' Returned to callers in place of exceptions. Succeeded is True only after a commit or a
    ''' replay of a completed request; otherwise Code and Message say why.
    ''' </summary>
    Friend NotInheritable Class Result
        Public Property Succeeded As Boolean
        Public Property Code As String = ""
        Public Property Field As String = ""
        Public Property Message As String = ""
        Public Property SheetId As Long
        Public Property DocumentId As Long
        Public Property DocumentNo As String = ""
        Public Property QaidId As Long
        Public Property Posted As Boolean
        Public Property RequestId As Guid
    End Class

    ''' <summary>
    ''' Maps a request kind to the origin family stored by RecordOrigin. It is used only when the
    ''' outcome names no family; a kind missing here then gets no origin row.
    ''' </summary>
    Private Shared ReadOnly OriginFamily As New Dictionary(Of String, String)(StringComparer.Ordinal) From {
        {"receipt.collection", "receipt"}, {"receipt.payment", "receipt"},
        {"currency.purchase", "receipt"}, {"currency.sale", "receipt"},
        {"journal.entry", "journal"},
        {"sale.invoice", "invoice"}, {"sale.return", "invoice"},
        {"purchase.invoice", "invoice"}, {"purchase.return", "invoice"},
        {"sale.quotation", "invoice"}, {"sale.supplyorder", "invoice"},
        {"purchase.quotation", "invoice"}, {"purchase.order", "invoice"},
        {"stock.transfer", "invoice"}, {"stock.issue", "invoice"},
        {"stock.receipt", "invoice"}, {"stock.opening", "invoice"}}

    ''' <summary>
    ''' All members are shared, so instances are never created.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' With no effectId a fresh Guid is used, so that call can never replay an earlier one. Callers
    ''' that retry should pass the same id, for example from StableEffectId.
    ''' </summary>
    Public Shared Function Execute(connectionString As String, userNo As Long, webSession As Guid,
                                   kind As String, payload As JObject, Optional serializable As Boolean = False,
                                   Optional effectId As Guid = Nothing) As Result
        Dim result As New Result With {.RequestId = If(effectId = Guid.Empty, Guid.NewGuid(), effectId)}
        If webSession = Guid.Empty Then
            result.Code = "WEB_SESSION_REQUIRED"
            result.Message = "إنشاء المستندات من سيلا AI يعمل من سيلا ويب (جلسة دخول فعّالة)."
            Return result
        End If
        ' This default is set on the caller's JObject before serializing. The stored Payload, and
        ' so the exact comparison in BeginEffect, therefore always includes a version.
        If payload("version") Is Nothing Then payload("version") = CType("1", JToken)
        Dim documentJson = payload.ToString(Newtonsoft.Json.Formatting.None)
        Using connection As New SqlClient.SqlConnection(connectionString)
            connection.Open()
            ' Approval of financial transactions is always forced to serializable, even when the
            ' caller did not ask for it.
            Dim needsSerializable = serializable OrElse String.Equals(kind, "financialtxn.approve", StringComparison.Ordinal)
            Try
                ' When serializable was requested the transaction starts at that level. Otherwise
                ' it starts at ReadCommitted, and the line below raises it for kinds that need it.
                Using tx = connection.BeginTransaction(If(serializable, IsolationLevel.Serializable, IsolationLevel.ReadCommitted))
                    If needsSerializable AndAlso Not serializable Then VelratoStoreRepository.Exec(connection, tx, "SET TRANSACTION ISOLATION LEVEL SERIALIZABLE")
                    Dim row = BeginEffect(connection, tx, result.RequestId, userNo, webSession, kind, documentJson)
                    ' A request already marked done or awaiting_approval is answered from its
                    ' stored columns, and no work is repeated.
                    If IsCompletedEffect(row) Then
                        ReadEffectResult(row, result)
                        tx.Commit()
                        Return result
                    End If
                    Dim released = VelratoStoreRepository.Table(connection, tx,
                        "SELECT * FROM sila_web.Settings WHERE Id=1 AND Enabled=1").Rows
                    ' Nothing is created unless settings row 1 is enabled. The row is handed on to
                    ' the request executor.
                    If released.Count = 0 Then Throw New SilaWebRejection("WEB_DISABLED", "")
                    Dim outcome = SilaWebRequests.Execute(connection, tx, row, released(0), connectionString)
                    ' State comes from the outcome when it sets one; otherwise it is "done" when
                    ' posted, else "awaiting_approval". Either value makes IsCompletedEffect true
                    ' on replay. A QaidID of zero or less is stored as NULL.
                    VelratoStoreRepository.Exec(connection, tx,
                        "UPDATE sila_web.Request SET State=@st,SheetID=@s,DocumentID=@d,DocumentNo=@n,QaidID=@q,Attempts=Attempts+1,ProcessedUtc=SYSUTCDATETIME() WHERE RequestID=@id",
                        "@st", If(outcome.State <> "", outcome.State, If(outcome.Posted, "done", "awaiting_approval")),
                        "@s", outcome.SheetID, "@d", outcome.DocumentID, "@n", outcome.DocumentNo,
                        "@q", If(outcome.QaidID > 0, CObj(outcome.QaidID), DBNull.Value), "@id", result.RequestId)
                    ' Outcomes that report no side effects leave history and origin untouched.
                    If Not outcome.NoSideEffects Then
                        WriteHistory(connection, tx, userNo, outcome, kind)
                        RecordOrigin(connection, tx, kind, outcome, userNo, result.RequestId)
                    End If
                    tx.Commit()
                    result.Succeeded = True
                    result.SheetId = outcome.SheetID : result.DocumentId = outcome.DocumentID
                    result.DocumentNo = outcome.DocumentNo : result.QaidId = outcome.QaidID
                    result.Posted = outcome.Posted
                End Using
            Catch ex As Exception
                ' The transaction is already disposed, and so rolled back, by the time this runs.
                ' Each exception type becomes a code, and only unexpected types are logged.
                Dim rejection = TryCast(ex, SilaWebRejection)
                If rejection IsNot Nothing Then
                    result.Code = rejection.Code : result.Field = rejection.Field
                ElseIf TypeOf ex Is InvalidOperationException AndAlso ex.Message.StartsWith("WEB_", StringComparison.Ordinal) Then
                    result.Code = ex.Message
                ElseIf TypeOf ex Is UnauthorizedAccessException Then
                    result.Code = "WEB_PERMISSION_DENIED"
                ElseIf TypeOf ex Is DBConcurrencyException Then
                    result.Code = "WEB_DOCUMENT_CHANGED"
                Else
                    result.Code = "WEB_IMPORT_" & ex.GetType().Name
                    SilaAiRuntimeLogger.WriteRuntimeEvent("SILAAI_DOCUMENT_FAILED", "تعذر حفظ مستند من سيلا AI.", New Dictionary(Of String, Object) From {
                        {"kind", kind}, {"exception", ex.GetType().Name}, {"message", SilaAgentText.Truncate(ex.Message, 300)}})
                End If
                result.Message = SilaWebSyncCenterService.ErrorText(result.Code, result.Field, "")
                ' The inner chain is walked past reflection wrappers and nested rejections to the
                ' deepest message. That message is appended after " — " and cut to 300 characters.
                If rejection IsNot Nothing AndAlso rejection.InnerException IsNot Nothing Then
                    Dim detail As Exception = rejection.InnerException
                    While (TypeOf detail Is System.Reflection.TargetInvocationException OrElse TypeOf detail Is SilaWebRejection) AndAlso detail.InnerException IsNot Nothing
                        detail = detail.InnerException
                    End While
                    If Not String.IsNullOrWhiteSpace(detail.Message) Then
                        result.Message &= If(result.Message = "", "", " — ") & SilaAgentText.Truncate(detail.Message, 300)
                    End If
                End If
                ' This runs without the rolled-back transaction so the failure is saved on its
                ' own. It only matches a row still in 'processing', and the code and field are cut
                ' to 150 and 200 characters. Errors here are ignored so the mapped result is still
                ' returned.
                Try
                    VelratoStoreRepository.Exec(connection, Nothing,
                        "UPDATE sila_web.Request SET State='failed',ErrorCode=@c,ErrorField=@f,Attempts=Attempts+1,ProcessedUtc=SYSUTCDATETIME() WHERE RequestID=@id AND State='processing'",
                        "@c", result.Code.Substring(0, Math.Min(150, result.Code.Length)),
                        "@f", result.Field.Substring(0, Math.Min(200, result.Field.Length)), "@id", result.RequestId)
                Catch
                End Try
            Finally
                ' The isolation level stays on the session after the transaction ends, so it is
                ' reset before the connection goes back to the pool. If the reset fails, the pool
                ' is cleared so no connection keeps serializable.
                If needsSerializable Then
                    Try
                        VelratoStoreRepository.Exec(connection, Nothing, "SET TRANSACTION ISOLATION LEVEL READ COMMITTED")
                    Catch
                        SqlClient.SqlConnection.ClearPool(connection)
                    End Try
                End If
            End Try
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Gives the same Guid for the same owner and operation every time: the first 16 bytes of
    ''' SHA-256 over a fixed prefix, the owner in "D" form and the operation. Repeats of one
    ''' operation therefore land on one Request row.
    ''' </summary>
    Friend Shared Function StableEffectId(owner As Guid, operation As String) As Guid
        If owner = Guid.Empty OrElse String.IsNullOrWhiteSpace(operation) Then Throw New ArgumentException("An effect owner and operation are required.")
        Using hash = Security.Cryptography.SHA256.Create()
            Dim bytes = hash.ComputeHash(System.Text.Encoding.UTF8.GetBytes("SilaAi.Effect.v1|" & owner.ToString("D") & "|" & operation))
            Dim value(15) As Byte
            Array.Copy(bytes, value, value.Length)
            Return New Guid(value)
        End Using
    End Function

    ''' <summary>
    ''' Must run inside the caller's transaction. The app lock and the UPDLOCK/HOLDLOCK read are
    ''' held until commit or rollback, which serializes concurrent calls that use the same id.
    ''' </summary>
    Friend Shared Function BeginEffect(c As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction, id As Guid, actor As Long, session As Guid, kind As String, payload As String) As DataRow
        If id = Guid.Empty OrElse session = Guid.Empty OrElse actor <= 0 Then Throw New SilaWebRejection("WEB_SESSION_REQUIRED", "")
        ' The session id is put in session context so sila_web.v1_ctx() can resolve its user. A
        ' missing user, or one other than actor, is rejected.
        VelratoStoreRepository.Exec(c, tx, "EXEC sys.sp_set_session_context @key=N'sila_web_session',@value=@session", "@session", session)
        Dim userValue = VelratoStoreRepository.Scalar(c, tx, "SELECT UserNo FROM sila_web.v1_ctx()")
        If userValue Is Nothing OrElse IsDBNull(userValue) OrElse Convert.ToInt64(userValue, Globalization.CultureInfo.InvariantCulture) <> actor Then Throw New SilaWebRejection("WEB_SESSION_INVALID", "")
        ' sp_getapplock returns a negative value on timeout (15 s) or deadlock, and THROW then
        ' ends the batch with a WEB_REQUEST_CONFLICT error.
        VelratoStoreRepository.Exec(c, tx, "DECLARE @lock int; EXEC @lock=sys.sp_getapplock @Resource=@key,@LockMode='Exclusive',@LockOwner='Transaction',@LockTimeout=15000; IF @lock<0 THROW 51411,'WEB_REQUEST_CONFLICT',1;", "@key", "SilaAi.Effect:" & id.ToString("D"))
        Dim existing = VelratoStoreRepository.Table(c, tx, "SELECT * FROM sila_web.Request WITH(UPDLOCK,HOLDLOCK) WHERE RequestID=@id", "@id", id).Rows
        If existing.Count > 0 Then
            Dim row = existing(0)
            ' Reusing an id needs the same user, session, kind and exact payload text. Any
            ' difference, even in whitespace or key order, counts as a conflict.
            If Convert.ToInt64(row("UserNo"), Globalization.CultureInfo.InvariantCulture) <> actor OrElse CType(row("SessionID"), Guid) <> session OrElse
               Not String.Equals(Convert.ToString(row("Kind"), Globalization.CultureInfo.InvariantCulture), kind, StringComparison.Ordinal) OrElse
               Not String.Equals(Convert.ToString(row("Payload"), Globalization.CultureInfo.InvariantCulture), payload, StringComparison.Ordinal) Then
                Throw New SilaWebRejection("WEB_REQUEST_CONFLICT", "")
            End If
            ' An unfinished row is reopened as 'processing' with its error cleared, unless it was
            ' cancelled. The returned DataRow still holds the values read before this update.
            If Not IsCompletedEffect(row) Then
                If Convert.ToString(row("State"), Globalization.CultureInfo.InvariantCulture) = "cancelled" Then Throw New SilaWebRejection("WEB_REQUEST_CONFLICT", "")
                VelratoStoreRepository.Exec(c, tx, "UPDATE sila_web.Request SET State='processing',ErrorCode=NULL,ErrorField=NULL WHERE RequestID=@id", "@id", id)
            End If
            Return row
        End If
        ' A new row starts in 'processing' and stores a SHA2_256 hash of the payload. It is read
        ' back so callers get every column, defaults included.
        VelratoStoreRepository.Exec(c, tx, "INSERT sila_web.Request(RequestID,UserNo,SessionID,Kind,Payload,PayloadHash,State) VALUES(@id,@u,@s,@k,@p,HASHBYTES('SHA2_256',@p),'processing')",
            "@id", id, "@u", actor, "@s", session, "@k", kind, "@p", payload)
        Return VelratoStoreRepository.Table(c, tx, "SELECT * FROM sila_web.Request WHERE RequestID=@id", "@id", id).Rows(0)
    End Function

    ''' <summary>
    ''' Only done and awaiting_approval count as completed. Processing, failed, cancelled and any
    ''' other state are run again.
    ''' </summary>
    Friend Shared Function IsCompletedEffect(row As DataRow) As Boolean
        Dim state = Convert.ToString(row("State"), Globalization.CultureInfo.InvariantCulture)
        Return state = "done" OrElse state = "awaiting_approval"
    End Function

    ''' <summary>
    ''' NULL ids become 0 and a NULL DocumentNo becomes an empty string. Posted is True only for
    ''' "done", so an awaiting_approval replay reports a saved but unposted document.
    ''' </summary>
    Private Shared Sub ReadEffectResult(row As DataRow, result As Result)
        result.Succeeded = True
        result.SheetId = If(IsDBNull(row("SheetID")), 0L, Convert.ToInt64(row("SheetID"), Globalization.CultureInfo.InvariantCulture))
        result.DocumentId = If(IsDBNull(row("DocumentID")), 0L, Convert.ToInt64(row("DocumentID"), Globalization.CultureInfo.InvariantCulture))
        result.DocumentNo = Convert.ToString(row("DocumentNo"), Globalization.CultureInfo.InvariantCulture)
        result.QaidId = If(IsDBNull(row("QaidID")), 0L, Convert.ToInt64(row("QaidID"), Globalization.CultureInfo.InvariantCulture))
        result.Posted = Convert.ToString(row("State"), Globalization.CultureInfo.InvariantCulture) = "done"
    End Sub

    ''' <summary>
    ''' Does nothing when dbo.TblUserHitory does not exist. The action text is the outcome's own
    ''' text if it has one, then a fixed journal.post text, then a posted or pending text.
    ''' </summary>
    Private Shared Sub WriteHistory(c As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction,
                                    userNo As Long, outcome As SilaWebRequests.Outcome, kind As String)
        If IsDBNull(VelratoStoreRepository.Scalar(c, tx, "SELECT OBJECT_ID('dbo.TblUserHitory')")) Then Return
        Dim now = Date.Now
        Dim action = If(outcome.HistoryText <> "", outcome.HistoryText, If(String.Equals(kind, "journal.post", StringComparison.Ordinal), "ترحيل من سيلا AI", If(outcome.Posted, "حفظ واعتماد من سيلا AI", "حفظ معلّق من سيلا AI")))
        ' With no document number the label is "#" plus the id, for example "#42", giving a
        ' description such as "sale.invoice #42".
        Dim label = If(outcome.DocumentNo <> "", outcome.DocumentNo, "#" & outcome.DocumentID.ToString(Globalization.CultureInfo.InvariantCulture))
        ' Local time is split into separate date and time columns. HistoryDocumentID wins whenever
        ' it is zero or more.
        VelratoStoreRepository.Exec(c, tx, "INSERT dbo.TblUserHitory(DocumentType,DocumentID,HarakaType,EventDate,EventTime,HarakaWasf,UserNo,ComputerName) VALUES(@t,@d,@h,@date,@time,@w,@u,N'SilaAi')",
            "@t", outcome.SheetID, "@d", If(outcome.HistoryDocumentID >= 0, outcome.HistoryDocumentID, outcome.DocumentID), "@h", action, "@date", now.Date, "@time", now.TimeOfDay,
            "@w", If(outcome.HistoryWasf <> "", outcome.HistoryWasf, kind & " " & label), "@u", userNo)
    End Sub

    Private Shared Sub RecordOrigin(c As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction,
                                    kind As String, outcome As SilaWebRequests.Outcome, userNo As Long, request As Guid)
        ' For example, kind "sale.return" with no outcome family gives "invoice".
        Dim family = If(outcome.Family <> "", outcome.Family, Nothing)
        If family Is Nothing AndAlso Not OriginFamily.TryGetValue(kind, family) Then Return
        If outcome.DocumentID <= 0 OrElse outcome.SheetID <= 0 Then Return
        If IsDBNull(VelratoStoreRepository.Scalar(c, tx, "SELECT OBJECT_ID('sila_web.DocumentOrigin')")) Then Return
        ' Only the first request to create a given sheet and document pair records its origin.
        ' Later requests leave the row as it is.
        VelratoStoreRepository.Exec(c, tx, "IF NOT EXISTS(SELECT 1 FROM sila_web.DocumentOrigin WHERE SheetID=@s AND DocumentID=@d) INSERT sila_web.DocumentOrigin(SheetID,DocumentID,Family,UserNo,RequestID) VALUES(@s,@d,@f,@u,@r)",
            "@s", outcome.SheetID, "@d", outcome.DocumentID, "@f", family, "@u", userNo, "@r", request)
    End Sub

    ''' <summary>
    ''' When the session resolves to exactly one non-null current branch, sheets are limited to that
    ''' branch or to no branch. Otherwise branch is not filtered.
    ''' </summary>
    Public Shared Function AllowedSheets(connectionString As String, userNo As Long, webSession As Guid, documentType As Integer) As DataTable
        Using connection As New SqlClient.SqlConnection(connectionString)
            connection.Open()
            Dim branchId As Long = 0
            If webSession <> Guid.Empty AndAlso Not IsDBNull(VelratoStoreRepository.Scalar(connection, Nothing, "SELECT OBJECT_ID('sila_web.v1_core_dimension_context')")) Then
                Dim dimensions = VelratoStoreRepository.Table(connection, Nothing, "SELECT CurrentBranchID FROM sila_web.v1_core_dimension_context(@s)", "@s", webSession)
                If dimensions.Rows.Count = 1 AndAlso Not IsDBNull(dimensions.Rows(0)(0)) Then
                    branchId = Convert.ToInt64(dimensions.Rows(0)(0), Globalization.CultureInfo.InvariantCulture)
                End If
            End If
            ' A sheet is listed only if it is not deleted and is linked to the user's own group or
            ' to a group from any of the user's security roles. Missing currency ids come back as
            ' 0.
            Return VelratoStoreRepository.Table(connection, Nothing,
                "SELECT s.SheetID,s.SheetName,ISNULL(s.EsalCurrID,0) EsalCurrID,ISNULL(s.QaidCurrID,0) QaidCurrID,ISNULL(s.FatoraCurrID,0) FatoraCurrID " &
                "FROM dbo.TblSheet s WHERE s.DocumentType=@k AND ISNULL(s.Del,0)=0 " & If(branchId > 0, "AND ISNULL(s.BranchID,0) IN(0,@b) ", "") &
                "AND EXISTS(SELECT 1 FROM dbo.TblGroupAndSheet g WHERE g.SheetID=s.SheetID AND g.GroupNo IN(" &
                "SELECT u.GroupNo FROM dbo.TblUser u WHERE u.UserNo=@u AND ISNULL(u.GroupNo,0)>0 UNION SELECT r.GroupNo FROM dbo.TblUserSecurityRole r WHERE r.UserNo=@u)) ORDER BY s.SheetID",
                "@k", documentType, "@u", userNo, "@b", branchId)
        End Using
    End Function

    ''' <summary>
    ''' Uses the first settings row with group 0 by IDNumber. A missing, NULL or non-positive
    ''' currency gives 1.
    ''' </summary>
    Public Shared Function BaseCurrency(connectionString As String) As Integer
        Using connection As New SqlClient.SqlConnection(connectionString)
            connection.Open()
            Dim value = VelratoStoreRepository.Scalar(connection, Nothing,
            "SELECT TOP(1) ISNULL(CurrID,1) FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber")
            If value Is Nothing OrElse IsDBNull(value) OrElse Convert.ToInt32(value, Globalization.CultureInfo.InvariantCulture) <= 0 Then Return 1
            Return Convert.ToInt32(value, Globalization.CultureInfo.InvariantCulture)
        End Using
    End Function

    ''' <summary>
    ''' Writes one history row outside any transaction. The given document id is also set as
    ''' HistoryDocumentID, so it is the id recorded.
    ''' </summary>
    Public Shared Sub WriteAssistantHistory(connectionString As String, userNo As Long,
                                            sheetId As Long, documentId As Long, action As String, wasf As String)
        Using connection As New SqlClient.SqlConnection(connectionString)
            connection.Open()
            WriteHistory(connection, Nothing, userNo,
                New SilaWebRequests.Outcome With {.SheetID = sheetId, .DocumentID = documentId,
                    .HistoryText = action, .HistoryWasf = wasf, .HistoryDocumentID = documentId}, "")
        End Using
    End Sub

    ''' <summary>
    ''' The family becomes part of a function name in the SQL text, so only these four values are
    ''' accepted; any other returns an empty string. A NULL stamp also comes back empty.
    ''' </summary>
    Public Shared Function EditStamp(connectionString As String, family As String, sheetId As Long, documentId As Long) As String
        If family <> "journal" AndAlso family <> "receipt" AndAlso family <> "invoice" AndAlso family <> "financialtxn" Then Return ""
        Using connection As New SqlClient.SqlConnection(connectionString)
            connection.Open()
            Return Convert.ToString(VelratoStoreRepository.Scalar(connection, Nothing,
                "SELECT TOP(1) EditStamp FROM sila_web.v1_core_" & family & "_stamp(@s,@d)",
                "@s", sheetId, "@d", documentId), Globalization.CultureInfo.InvariantCulture)
        End Using
    End Function

End Class
