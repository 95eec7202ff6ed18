Imports System.Data.SqlClient
Imports Newtonsoft.Json.Linq

''' <summary>
''' A snapshot of what a user may read when an AI artifact (a PDF, a workbook, a prepared message) is
''' made: the user's permission generation, the company's privacy generation and, for a web user,
''' the live web session. An artifact is stored or sent only while its snapshot is still current.
''' </summary>
Friend NotInheritable Class SilaAiArtifactAuthority

    Friend NotInheritable Class Snapshot
        Friend ConnectionString As String = ""
        Public UserNo As Long
        Public SessionId As Guid
        Public Generation As String = ""
        Public PrivacyGeneration As Long
    End Class

    Private Sub New()
    End Sub

    ''' <summary>Reads the user's rights now; a web session that is revoked or expired is refused.</summary>
    Friend Shared Function Capture(connectionString As String, userNo As Long, sessionId As Guid) As Snapshot
        Using c As New SqlConnection(connectionString)
            c.Open()
            Using tx = c.BeginTransaction(IsolationLevel.Serializable)
                Dim result = ReadWithin(c, tx, userNo, sessionId)
                result.ConnectionString = connectionString
                tx.Commit()
                Return result
            End Using
        End Using
    End Function

    ''' <summary>False when the snapshot is missing, changed or cannot be checked.</summary>
    Friend Shared Function IsCurrent(stamp As Snapshot) As Boolean
        If stamp Is Nothing OrElse String.IsNullOrEmpty(stamp.ConnectionString) Then Return False
        Try
            Using c As New SqlConnection(stamp.ConnectionString)
                c.Open()
                Using tx = c.BeginTransaction(IsolationLevel.Serializable)
                    VerifyWithin(stamp, c, tx)
                    tx.Commit()
                End Using
            End Using
            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary>Checks the snapshot on the caller's connection and transaction, so the check and the
    ''' caller's writes see the same state; any change is refused.</summary>
    Friend Shared Sub VerifyWithin(stamp As Snapshot, c As SqlConnection, tx As SqlTransaction)
        If stamp Is Nothing Then Throw New SilaWebRejection("WEB_PERMISSION_DENIED", "")
        Dim live As Snapshot
        Try
            live = ReadWithin(c, tx, stamp.UserNo, stamp.SessionId)
        Catch ex As SqlException
            Throw New SilaWebRejection("WEB_PERMISSION_DENIED", "")
        End Try
        If Not String.Equals(live.Generation, stamp.Generation, StringComparison.Ordinal) OrElse
           live.PrivacyGeneration <> stamp.PrivacyGeneration Then
            Throw New SilaWebRejection("WEB_PERMISSION_DENIED", "")
        End If
    End Sub

    ''' <summary>The company's document-classification generation: 0 while classification is off.</summary>
    Friend Shared Function ReadPrivacyWithin(c As SqlConnection, tx As SqlTransaction) As Long
        If IsDBNull(VelratoStoreRepository.Scalar(c, tx, "SELECT COL_LENGTH(N'dbo.TblProgSetting',N'DocumentClassificationEnabled')")) Then Return 0L
        Dim mode = Convert.ToInt32(VelratoStoreRepository.Scalar(c, tx, "SELECT ISNULL((SELECT TOP(1) CONVERT(int,ISNULL(DocumentClassificationEnabled,0)) FROM dbo.TblProgSetting WITH(HOLDLOCK) WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber),0)"), Globalization.CultureInfo.InvariantCulture)
        If mode = 0 Then Return 0L
        ' Classification is on but its generation cannot be read: nothing may be read under it.
        If IsDBNull(VelratoStoreRepository.Scalar(c, tx, "SELECT OBJECT_ID(N'dbo.TblDocumentClassificationSnapshotState',N'U')")) Then Throw New UnauthorizedAccessException("تعذر قراءة حالة تصنيف المستندات.")
        Dim value = VelratoStoreRepository.Scalar(c, tx, "SELECT Generation FROM dbo.TblDocumentClassificationSnapshotState WITH(HOLDLOCK) WHERE Id=1")
        If value Is Nothing OrElse IsDBNull(value) Then Throw New UnauthorizedAccessException("تعذر قراءة حالة تصنيف المستندات.")
        Return Convert.ToInt64(value, Globalization.CultureInfo.InvariantCulture)
    End Function

    Friend Shared Function ReadPrivacy(connectionString As String) As Long
        Using c As New SqlConnection(connectionString)
            c.Open()
            Return ReadPrivacyWithin(c, Nothing)
        End Using
    End Function

    Friend Shared Function ToMetadata(stamp As Snapshot) As JObject
        If stamp Is Nothing Then Return Nothing
        Return New JObject From {
            {"user_no", stamp.UserNo},
            {"session_id", stamp.SessionId.ToString("D")},
            {"generation", stamp.Generation},
            {"privacy_generation", stamp.PrivacyGeneration}}
    End Function

    ''' <summary>A snapshot saved by ToMetadata, bound again to its company's connection.</summary>
    Friend Shared Function FromMetadata(connectionString As String, metadata As JObject) As Snapshot
        If metadata Is Nothing Then Throw New SilaWebRejection("WEB_PERMISSION_DENIED", "")
        Return New Snapshot With {
            .ConnectionString = connectionString,
            .UserNo = metadata.Value(Of Long)("user_no"),
            .SessionId = Guid.Parse(metadata.Value(Of String)("session_id")),
            .Generation = If(metadata.Value(Of String)("generation"), ""),
            .PrivacyGeneration = metadata.Value(Of Long)("privacy_generation")}
    End Function

    ''' <summary>
    ''' Saves the file as a finished print job of the snapshot's user, stamped with the snapshot, in
    ''' the same transaction that checks it. Returns the job id the web reads the file by.
    ''' </summary>
    Friend Shared Function Store(stamp As Snapshot, bytes As Byte(), fileName As String, format As String, origin As String,
                                 sheetId As Long, documentId As Long, runId As Guid, definitionHash As String) As Guid
        If stamp Is Nothing Then Throw New SilaWebRejection("WEB_PERMISSION_DENIED", "")
        If bytes Is Nothing OrElse bytes.Length = 0 Then Throw New ArgumentException("الملف فارغ.", NameOf(bytes))
        Dim jobId = Guid.NewGuid()
        Dim provenance As New JObject From {
            {"sheet_id", sheetId}, {"document_id", documentId},
            {"run_id", If(runId = Guid.Empty, "", runId.ToString("D"))}, {"definition_hash", If(definitionHash, "")}}
        Using c As New SqlConnection(stamp.ConnectionString)
            c.Open()
            Using tx = c.BeginTransaction(IsolationLevel.Serializable)
                VerifyWithin(stamp, c, tx)
                VelratoStoreRepository.Exec(c, tx,
                    "INSERT sila_web.PrintJob(JobID,UserNo,SessionID,Kind,State,PaperName,Pdf,FileName,Output,Params,AiAuthorityGeneration,AiPrivacyGeneration,AiSessionID,AiSourceKey,DoneUtc) " &
                    "VALUES(@id,@u,@s,'assistant','done','A4',@p,@f,@o,@params,@g,@privacy,@s,@source,SYSUTCDATETIME())",
                    "@id", jobId, "@u", stamp.UserNo, "@s", stamp.SessionId, "@p", bytes, "@f", fileName,
                    "@o", If(format = "xlsx", CObj("xlsx"), DBNull.Value), "@params", provenance.ToString(Newtonsoft.Json.Formatting.None),
                    "@g", stamp.Generation, "@privacy", stamp.PrivacyGeneration, "@source", If(origin, ""))
                tx.Commit()
            End Using
        End Using
        Return jobId
    End Function

    Private Shared Function ReadWithin(c As SqlConnection, tx As SqlTransaction, userNo As Long, sessionId As Guid) As Snapshot
        If userNo <= 0 Then Throw New SilaWebRejection("WEB_PERMISSION_DENIED", "")
        If sessionId <> Guid.Empty AndAlso
           Convert.ToInt64(VelratoStoreRepository.Scalar(c, tx,
                "SELECT COUNT(*) FROM sila_web.Session WITH(HOLDLOCK) WHERE SessionID=@s AND UserNo=@u AND RevokedUtc IS NULL AND ExpiresUtc>SYSUTCDATETIME()",
                "@s", sessionId, "@u", userNo), Globalization.CultureInfo.InvariantCulture) <> 1 Then
            Throw New SilaWebRejection("WEB_PERMISSION_DENIED", "")
        End If
        SilaPermissionPriorPolicyStore.LockCompanyForRead(c, tx)
        Return New Snapshot With {
            .UserNo = userNo,
            .SessionId = sessionId,
            .Generation = SilaPermissionPriorPolicyStore.CurrentNativeGenerationWithin(c, tx, userNo),
            .PrivacyGeneration = ReadPrivacyWithin(c, tx)}
    End Function
End Class
