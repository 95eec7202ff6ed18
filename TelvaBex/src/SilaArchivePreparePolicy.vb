' Reads and saves a settings flag that decides whether archive attachments get content preparation
' automatically, and moves files uploaded from a phone into the document archive. CreateLink
' stores only the SHA-256 hash of a random token and returns a URL that carries the token itself.
' Uploads filed under that hash are pulled in by Ingest for one token, or by IngestPending as a
' polling sweep; both run under one shared lock and call IngestCore. IngestCore claims each
' pending upload row, stages and inserts the file, logs history, may queue indexing, and then
' marks the row done or failed. Close retires a token and runs capped cleanup of old rows.
Option Strict On
Option Explicit On

Imports System.Data.SqlClient

Public NotInheritable Class SilaArchivePreparePolicy

    Public Const ColumnName As String = "ArchivePrepareMode"

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Reads the in-memory settings row ProgDr, not the database. A missing row, a missing column,
    ''' DBNull or a value that can't be converted all give False, so only a stored value equal to 1
    ''' means automatic.
    ''' </summary>
    Public Shared Function Automatic() As Boolean
        Try
            If ProgDr Is Nothing OrElse Not ProgDr.Table.Columns.Contains(ColumnName) OrElse IsDBNull(ProgDr(ColumnName)) Then Return False
            Return Convert.ToInt32(ProgDr(ColumnName)) = 1
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes the database first, then copies the value into ProgDr so that Automatic sees the
    ''' change without a reload.
    ''' </summary>
    Public Shared Sub Save(connectionString As String, automaticMode As Boolean)
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            ' The UPDATE is wrapped in sp_executesql behind a COL_LENGTH test, so on a schema
            ' without the column the batch does nothing instead of failing to compile. It changes
            ' every row whose ProgGroupNo is 0 or NULL.
            Using cmd As New SqlCommand("IF COL_LENGTH(N'dbo.TblProgSetting',N'ArchivePrepareMode') IS NOT NULL EXEC sp_executesql N'UPDATE dbo.TblProgSetting SET ArchivePrepareMode=@m WHERE ISNULL(ProgGroupNo,0)=0',N'@m int',@m", cn)
                cmd.Parameters.AddWithValue("@m", If(automaticMode, 1, 0))
                cmd.ExecuteNonQuery()
            End Using
        End Using
        If ProgDr IsNot Nothing AndAlso ProgDr.Table.Columns.Contains(ColumnName) Then ProgDr(ColumnName) = If(automaticMode, 1, 0)
    End Sub

End Class

Public NotInheritable Class SilaArchivePhoneLink
    Public Property Token As String = ""
    Public Property Url As String = ""
    Public Property ExpiresUtc As Date
End Class

Public NotInheritable Class SilaArchivePhoneUpload

    ''' <summary>
    ''' Lifetime of a phone link. CreateLink adds it to the current UTC time to get ExpiresUtc.
    ''' </summary>
    Public Const LifetimeMinutes As Integer = 15
    ''' <summary>
    ''' Stored on each token row as its file limit. IngestPending also uses it as a command timeout
    ''' in seconds.
    ''' </summary>
    Public Const MaxFiles As Integer = 20

    Public Const NoWebAddressMessage As String = "فعّل سيلا ويب أولًا من «الإعدادات» ← «سيلا ويب» ليعمل التصوير بالهاتف."
    ''' <summary>
    ''' A claim older than this many minutes counts as abandoned and can be taken over by a
    ''' different claimer.
    ''' </summary>
    Private Const ClaimMinutes As Integer = 5
    ''' <summary>
    ''' IngestPending skips uploads received within this many seconds. Ingest passes 0, so it takes
    ''' them at once.
    ''' </summary>
    Public Const WorkerGraceSeconds As Integer = 15

    ''' <summary>
    ''' Serializes Ingest and IngestPending inside this process. Between processes, rows are kept
    ''' apart by the ClaimedUtc claim in ClaimAndRead.
    ''' </summary>
    Private Shared ReadOnly IngestGate As New Object()

    Private Sub New()
    End Sub

    ''' <summary>
    ''' True only when both sila_web tables exist and settings row 1 is enabled. A SqlException,
    ''' including one from a failed Open, gives False; other exceptions propagate.
    ''' </summary>
    Public Shared Function Available(connectionString As String) As Boolean
        Try
            Using cn As New SqlConnection(connectionString)
                cn.Open()
                Using cmd As New SqlCommand("SELECT CASE WHEN OBJECT_ID(N'sila_web.ArchiveUploadToken') IS NOT NULL AND OBJECT_ID(N'sila_web.Settings') IS NOT NULL AND EXISTS(SELECT 1 FROM sila_web.Settings WHERE Id=1 AND Enabled=1) THEN 1 ELSE 0 END", cn)
                    cmd.CommandTimeout = 10
                    Return Convert.ToInt32(cmd.ExecuteScalar()) = 1
                End Using
            End Using
        Catch ex As SqlException
            Return False
        End Try
    End Function

    ''' <summary>
    ''' True when the claim column exists and enabled settings row 1 has a LastWorkerUtc within the
    ''' last two minutes.
    ''' </summary>
    Public Shared Function WorkerActive(connectionString As String) As Boolean
        Try
            Using cn As New SqlConnection(connectionString)
                cn.Open()
                Using cmd As New SqlCommand("SELECT CASE WHEN COL_LENGTH(N'sila_web.ArchiveUpload',N'ClaimedUtc') IS NOT NULL AND EXISTS(SELECT 1 FROM sila_web.Settings WHERE Id=1 AND Enabled=1 AND LastWorkerUtc>DATEADD(minute,-2,SYSUTCDATETIME())) THEN 1 ELSE 0 END", cn)
                    cmd.CommandTimeout = 10
                    Return Convert.ToInt32(cmd.ExecuteScalar()) = 1
                End Using
            End Using
        Catch ex As SqlException
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Tries the secure-link tunnel URL first, then a valid secure-link URL, then the LAN URL of a
    ''' locally located server. An exception from the status lookup falls through to the local
    ''' server. An empty result means no address, and CreateLink turns that into an error.
    ''' </summary>
    Public Shared Function WebOrigin() As String
        Try
            Dim status = SilaWebSecureLink.Status()
            If status IsNot Nothing AndAlso status.TunnelUrl <> "" Then Return SilaWebAppUrl.OriginOf(status.TunnelUrl)
            If status IsNot Nothing AndAlso status.Valid AndAlso status.Url <> "" Then Return SilaWebAppUrl.OriginOf(status.Url)
        Catch ex As Exception
        End Try
        Dim server = SilaWebLocalServer.Locate()
        If server Is Nothing Then Return ""
        Return SilaWebAppUrl.OriginOf(SilaWebLocalServer.LanUrl(server))
    End Function

    ''' <summary>
    ''' 32 random bytes become URL-safe Base64: 44 characters with one '=' pad, trimmed to 43, with
    ''' '+' and '/' swapped for '-' and '_'. The hash is taken over the raw bytes, not the text, so
    ''' HashOf has to undo the encoding before hashing.
    ''' </summary>
    Friend Shared Function NewToken() As Tuple(Of String, Byte())
        Dim raw(31) As Byte
        Using rng = Security.Cryptography.RandomNumberGenerator.Create()
            rng.GetBytes(raw)
        End Using
        Dim token = Convert.ToBase64String(raw).TrimEnd("="c).Replace("+"c, "-"c).Replace("/"c, "_"c)
        Using sha = Security.Cryptography.SHA256.Create()
            Return Tuple.Create(token, sha.ComputeHash(raw))
        End Using
    End Function

    Friend Shared Function HashOf(token As String) As Byte()
        ' Reverses NewToken's encoding. Example: a 43-character token gets (4 - 43 Mod 4) Mod 4 =
        ' 1 '=' back. Text that is not valid Base64 makes Convert.FromBase64String throw
        ' FormatException.
        Dim standard = token.Replace("-"c, "+"c).Replace("_"c, "/"c)
        standard &= New String("="c, (4 - standard.Length Mod 4) Mod 4)
        Using sha = Security.Cryptography.SHA256.Create()
            Return sha.ComputeHash(Convert.FromBase64String(standard))
        End Using
    End Function

    Public Shared Function CreateLink(connectionString As String, userNo As Long, documentType As Long, documentId As Long, sourceKey As String, title As String) As SilaArchivePhoneLink
        ' Both checks run before the INSERT, so neither failure leaves a token row behind.
        If documentId <= 0 Then Throw New InvalidOperationException("احفظ السجل أولًا ثم صوّر مرفقاته بالهاتف.")
        Dim origin = WebOrigin()
        If origin = "" Then Throw New InvalidOperationException(NoWebAddressMessage)
        Dim pair = NewToken()
        Dim expires = Date.UtcNow.AddMinutes(LifetimeMinutes)
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using cmd As New SqlCommand("INSERT sila_web.ArchiveUploadToken(TokenHash,UserNo,DocumentType,DocumentID,SourceKey,Title,ExpiresUtc,MaxFiles) VALUES(@h,@u,@t,@d,@s,@title,@e,@m)", cn)
                cmd.Parameters.Add("@h", SqlDbType.Binary, 32).Value = pair.Item2
                cmd.Parameters.AddWithValue("@u", userNo)
                cmd.Parameters.AddWithValue("@t", documentType)
                cmd.Parameters.AddWithValue("@d", documentId)
                cmd.Parameters.AddWithValue("@s", If(sourceKey, ""))
                ' The title is trimmed and cut to 200 characters. A Nothing title becomes empty.
                cmd.Parameters.AddWithValue("@title", Left(If(title, "").Trim(), 200))
                cmd.Parameters.Add("@e", SqlDbType.DateTime2).Value = expires
                cmd.Parameters.AddWithValue("@m", MaxFiles)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        ' The plain token exists only in this returned object; the database keeps its hash. The
        ' origin's trailing slash is trimmed so that "/ar/u/" is not preceded by a double slash.
        Return New SilaArchivePhoneLink With {.Token = pair.Item1, .Url = origin.TrimEnd("/"c) & "/ar/u/" & pair.Item1, .ExpiresUtc = expires}
    End Function

    Public Shared Function Ingest(connectionString As String, token As String) As List(Of String)
        SyncLock IngestGate
            ' Uses grace 0 and no override, so preparation follows Automatic() at the time each
            ' file is stored.
            Return IngestCore(connectionString, HashOf(token), Nothing, 0)
        End SyncLock
    End Function

    ''' <summary>
    ''' Handles one batch: at most 10 distinct token hashes whose pending uploads are past the grace
    ''' period and either unclaimed or held by a stale claim. Returns how many files were stored.
    ''' </summary>
    Public Shared Function IngestPending(connectionString As String) As Integer
        Dim hashes As New List(Of Byte())
        Dim automatic = False
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            ' The first query sits inside IF/EXEC, so on a schema without the table or column it
            ' produces no result set at all. The second SELECT always reports whether the policy
            ' column exists.
            Using cmd As New SqlCommand("IF OBJECT_ID(N'sila_web.ArchiveUpload') IS NOT NULL AND COL_LENGTH(N'sila_web.ArchiveUpload',N'ClaimedUtc') IS NOT NULL " &
                                        " EXEC(N'SELECT DISTINCT TOP(10) u.TokenHash FROM sila_web.ArchiveUpload u WHERE u.State=''pending'' " &
                                        "  AND u.ReceivedUtc<DATEADD(second,-" & WorkerGraceSeconds.ToString(Globalization.CultureInfo.InvariantCulture) & ",SYSUTCDATETIME()) " &
                                        "  AND (u.ClaimedUtc IS NULL OR u.ClaimedUtc<DATEADD(minute,-" & ClaimMinutes.ToString(Globalization.CultureInfo.InvariantCulture) & ",SYSUTCDATETIME()))');" &
                                        "SELECT CASE WHEN COL_LENGTH(N'dbo.TblProgSetting',N'ArchivePrepareMode') IS NULL THEN 0 ELSE 1 END;", cn)
                cmd.CommandTimeout = MaxFiles
                Using reader = cmd.ExecuteReader()
                    ' When the first set is missing, the only set is the one-column existence
                    ' flag. The column name "TokenHash" is what tells the two apart.
                    If reader.FieldCount = 1 AndAlso reader.GetName(0) = "TokenHash" Then
                        While reader.Read()
                            hashes.Add(CType(reader(0), Byte()))
                        End While
                        reader.NextResult()
                    End If
                    If reader.Read() AndAlso reader.GetInt32(0) = 1 Then automatic = True
                End Using
            End Using
            ' Returning here disposes the connection through Using, and no lock is taken.
            If hashes.Count = 0 Then Return 0
            ' The stored policy is read only if its column exists. It is read once per batch and
            ' passed as an override, so every file in the batch follows the same setting.
            If automatic Then
                Using cmd As New SqlCommand("EXEC(N'SELECT TOP(1) ISNULL(ArchivePrepareMode,0) FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0')", cn)
                    Dim value = cmd.ExecuteScalar()
                    automatic = value IsNot Nothing AndAlso Not IsDBNull(value) AndAlso Convert.ToInt32(value) = 1
                End Using
            End If
        End Using
        Dim stored = 0
        SyncLock IngestGate
            For Each hash In hashes
                stored += IngestCore(connectionString, hash, automatic, WorkerGraceSeconds).Count
            Next
        End SyncLock
        Return stored
    End Function

    ''' <summary>
    ''' Loads the token header and its pending ledger on one short connection and closes it. Each
    ''' upload then runs on its own connections. Returns the names of the files stored; an unknown
    ''' hash returns an empty list.
    ''' </summary>
    Private Shared Function IngestCore(connectionString As String, hash As Byte(), prepareOverride As Boolean?, graceSeconds As Integer) As List(Of String)
        Dim stored As New List(Of String)()
        Dim token As DataRow
        Dim ledger As New DataTable()
        Dim claims As Boolean

        Dim userNo As Long
        Dim documentType As Long
        Dim documentId As Long
        Dim sourceKey As String
        Dim title As String

        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Dim header As New DataTable()
            Using cmd As New SqlCommand("SELECT UserNo,DocumentType,DocumentID,SourceKey,Title,CASE WHEN COL_LENGTH(N'sila_web.ArchiveUpload',N'ClaimedUtc') IS NULL THEN 0 ELSE 1 END AS Claims FROM sila_web.ArchiveUploadToken WHERE TokenHash=@h", cn)
                cmd.Parameters.Add("@h", SqlDbType.Binary, 32).Value = hash
                Using adapter As New SqlDataAdapter(cmd)
                    adapter.Fill(header)
                End Using
            End Using
            ' A hash that matches no token, or more than one, stores nothing.
            If header.Rows.Count <> 1 Then Return stored
            token = header.Rows(0)
            ' Records whether the schema has ClaimedUtc. This chooses between the claiming UPDATE
            ' and a plain read in ClaimAndRead.
            claims = Convert.ToInt32(token("Claims")) = 1
            ' Rows come oldest first. A grace of 0 takes every pending row already received.
            Using cmd As New SqlCommand("SELECT UploadID,FileName FROM sila_web.ArchiveUpload WHERE TokenHash=@h AND State='pending' AND ReceivedUtc<DATEADD(second,-@g,SYSUTCDATETIME()) ORDER BY ReceivedUtc", cn)
                cmd.Parameters.Add("@h", SqlDbType.Binary, 32).Value = hash
                cmd.Parameters.AddWithValue("@g", graceSeconds)
                Using adapter As New SqlDataAdapter(cmd)
                    adapter.Fill(ledger)
                End Using
            End Using
        End Using
        If ledger.Rows.Count = 0 Then Return stored

        userNo = Convert.ToInt64(token("UserNo"))
        documentType = Convert.ToInt64(token("DocumentType"))
        documentId = Convert.ToInt64(token("DocumentID"))
        sourceKey = Convert.ToString(token("SourceKey"))
        title = Convert.ToString(token("Title"))
        ' Machine name plus process id, for example "PC1/4242", cut to 128 characters to fit the
        ' nvarchar(128) parameter.
        Dim claimer = Left(Environment.MachineName & "/" & Process.GetCurrentProcess().Id.ToString(Globalization.CultureInfo.InvariantCulture), 128)

        Using staging As New SilaArchiveStaging()
            For Each row As DataRow In ledger.Rows
                Dim uploadId = CType(row("UploadID"), Guid)
                Dim fileName = Convert.ToString(row("FileName"))
                Dim bytes As Byte() = Nothing
                ' False means another claimer holds the row or it is no longer pending. Such a row
                ' is skipped and left unmarked.
                If ClaimAndRead(connectionString, uploadId, claims, claimer, bytes) Then
                    Try
                        ' Empty content is raised as an error so that the catch below marks the
                        ' row failed.
                        If bytes Is Nothing OrElse bytes.Length = 0 Then Throw New IO.IOException("الملف فارغ.")
                        Dim path = staging.NewPath(fileName)
                        IO.File.WriteAllBytes(path, bytes)
                        Dim entry = staging.Capture(path, "")
                        entry.FileName = fileName
                        ' An override, passed by IngestPending, takes priority. Ingest passes
                        ' Nothing, so the in-memory policy is read for each file.
                        entry.PrepareContent = If(prepareOverride, SilaArchivePreparePolicy.Automatic())
                        entry.PreparationChosen = True
                        Dim store As New SilaArchiveStore(connectionString, documentId, documentType, userNo) With {.SourceKey = sourceKey}
                        entry.IDNumber = store.Insert(entry)
                        ' History is written inside an isolated scope set to the token's user, so
                        ' the entry is attributed to the person who created the link rather than
                        ' the current context user.
                        Using SilaExecutionUserContext.BeginIsolatedScope()
                            SilaExecutionUserContext.Current.User = userNo.ToString(Globalization.CultureInfo.InvariantCulture)
                            SetUserHistory(documentType, documentId, "إضافة مرفق للأرشيف من الهاتف", entry.FileName & " — " & title)
                        End Using
                        QueuePreparation(entry, documentId, documentType)
                        MarkDone(connectionString, uploadId, entry.IDNumber)
                        stored.Add(fileName)
                    Catch ex As Exception
                        MarkFailed(connectionString, uploadId, ex.Message)
                    End Try
                End If
            Next
        End Using
        Return stored
    End Function

    ''' <summary>
    ''' With claims, one UPDATE…OUTPUT both claims the row and returns its content. It matches only
    ''' a pending row that is unclaimed, claimed more than ClaimMinutes ago, or already claimed by
    ''' this same claimer. Without claims it only reads. NULL content returns True with Nothing,
    ''' which IngestCore rejects.
    ''' </summary>
    Private Shared Function ClaimAndRead(connectionString As String, uploadId As Guid, claims As Boolean, claimer As String, ByRef content As Byte()) As Boolean
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Dim sql = If(claims,
                "EXEC sp_executesql N'UPDATE sila_web.ArchiveUpload SET ClaimedUtc=SYSUTCDATETIME(),ClaimedBy=@by " &
                "OUTPUT INSERTED.Content " &
                "WHERE UploadID=@id AND State=''pending'' AND (ClaimedUtc IS NULL OR ClaimedUtc<DATEADD(minute,-" & ClaimMinutes.ToString(Globalization.CultureInfo.InvariantCulture) & ",SYSUTCDATETIME()) OR ClaimedBy=@by)',N'@id uniqueidentifier,@by nvarchar(128)',@id,@by",
                "SELECT Content FROM sila_web.ArchiveUpload WHERE UploadID=@id AND State='pending'")
            Using cmd As New SqlCommand(sql, cn)
                cmd.CommandTimeout = 60
                cmd.Parameters.AddWithValue("@id", uploadId)
                If claims Then cmd.Parameters.AddWithValue("@by", claimer)
                Using reader = cmd.ExecuteReader()
                    If Not reader.Read() Then Return False
                    content = If(reader.IsDBNull(0), Nothing, CType(reader(0), Byte()))
                    Return True
                End Using
            End Using
        End Using
    End Function

    Private Shared Sub QueuePreparation(entry As SilaArchiveEntry, documentId As Long, documentType As Long)
        ' Nothing is queued when preparation is off, when the insert gave no positive id, or when
        ' the audio player supports the file's type.
        If Not entry.PrepareContent OrElse entry.IDNumber <= 0 OrElse VelratoArchiveAudioPlayer.Supports(entry.FileName) Then Return
        Try
            Dim store = SilaArchiveCenterRuntime.CreateStore()
            store.EnsureSchema()
            ' Asks for indexing of the stored document file, passing 10 as the second argument,
            ' then starts the index runtime. The catch below discards errors, so an upload that is
            ' already stored is never failed because of indexing.
            store.RequestIndex({New VelratoArchiveFileRef With {.Storage = SilaArchiveStorageKind.Document, .FileID = entry.IDNumber}}, 10)
            SilaArchiveIndexRuntime.Start(store)
        Catch ex As Exception
        End Try
    End Sub

    Private Shared Sub MarkDone(connectionString As String, uploadId As Guid, fileId As Long)
        ' Clearing Content frees the uploaded bytes. The State='pending' guard stops an already
        ' finished row from being overwritten.
        Exec(connectionString, "UPDATE sila_web.ArchiveUpload SET State='done',FileID=@f,Content=NULL,DoneUtc=SYSUTCDATETIME() WHERE UploadID=@id AND State='pending'", uploadId, fileId, Nothing)
    End Sub

    Private Shared Sub MarkFailed(connectionString As String, uploadId As Guid, reason As String)
        Try
            ' The reason is cut to 150 characters. A SqlException here is discarded so it does not
            ' escape IngestCore's per-file catch.
            Exec(connectionString, "UPDATE sila_web.ArchiveUpload SET State='failed',ErrorCode=@r,Content=NULL,DoneUtc=SYSUTCDATETIME() WHERE UploadID=@id AND State='pending'", uploadId, 0, Left(If(reason, ""), 150))
        Catch ex As SqlException
        End Try
    End Sub

    Private Shared Sub Exec(connectionString As String, sql As String, uploadId As Guid, fileId As Long, reason As String)
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using cmd As New SqlCommand(sql, cn)
                cmd.Parameters.AddWithValue("@id", uploadId)
                ' Parameters are added only when their names appear in the SQL. This lets MarkDone
                ' and MarkFailed share the helper while passing unused values.
                If sql.Contains("@f") Then cmd.Parameters.AddWithValue("@f", fileId)
                If sql.Contains("@r") Then cmd.Parameters.AddWithValue("@r", If(reason, ""))
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Sets ClosedUtc only once per token, then runs housekeeping across all tokens. Pending rows
    ''' older than 7 days become failed, finished rows older than 14 days are deleted, and tokens
    ''' expired more than 14 days ago with no pending rows are deleted. Each step affects at most
    ''' 200 rows per call.
    ''' </summary>
    Public Shared Sub Close(connectionString As String, token As String)
        Try
            Using cn As New SqlConnection(connectionString)
                cn.Open()
                Using cmd As New SqlCommand("UPDATE sila_web.ArchiveUploadToken SET ClosedUtc=SYSUTCDATETIME() WHERE TokenHash=@h AND ClosedUtc IS NULL;" &
                                        "UPDATE TOP(200) sila_web.ArchiveUpload SET State='failed',ErrorCode=N'انتهى الاحتفاظ (7 أيام) قبل نقله إلى الأرشيف',Content=NULL,DoneUtc=SYSUTCDATETIME() WHERE State='pending' AND ReceivedUtc<DATEADD(day,-7,SYSUTCDATETIME());" &
                                        "DELETE TOP(200) sila_web.ArchiveUpload WHERE State<>'pending' AND ReceivedUtc<DATEADD(day,-14,SYSUTCDATETIME());" &
                                        "DELETE TOP(200) t FROM sila_web.ArchiveUploadToken t WHERE t.ExpiresUtc<DATEADD(day,-14,SYSUTCDATETIME()) AND NOT EXISTS(SELECT 1 FROM sila_web.ArchiveUpload u WHERE u.TokenHash=t.TokenHash AND u.State='pending');", cn)
                    ' HashOf runs inside the Try, but only SqlException is caught, so a token that
                    ' is not valid Base64 still throws.
                    cmd.Parameters.Add("@h", SqlDbType.Binary, 32).Value = HashOf(token)
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As SqlException
        End Try
    End Sub

    ''' <summary>
    ''' Shadows the VB Left function for this class. A Nothing value throws, so callers pass If(x,
    ''' "").
    ''' </summary>
    Private Shared Function Left(value As String, length As Integer) As String
        If value.Length > length Then Return value.Substring(0, length)
        Return value
    End Function

End Class
