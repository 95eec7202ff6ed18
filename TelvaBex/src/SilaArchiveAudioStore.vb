' Saves validated audio recordings into the archive database and records one audit row per saved
' file in dbo.TblArchiveAudio. Ensure creates that table under an exclusive application lock.
' SaveRecording checks the draft and its context, then passes a file entry either to the archive
' store or to the medical service path. Receipt and Complete work inside a connection and
' transaction supplied by their caller. Receipt makes a retried RequestID return its earlier
' FileID instead of saving twice, and Complete writes the audio and metadata rows for a new
' FileID. The file's SHA-256 hash ties each row to the exact audio bytes.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Security.Cryptography

Public NotInheritable Class SilaArchiveAudioStore
    ''' <summary>
    ''' The lock belongs to the transaction, so concurrent first runs wait up to 15 seconds and only
    ''' one creates the table. RequestID is UNIQUE, and the CHECK keeps DurationSeconds above 0 and
    ''' at most 7201.
    ''' </summary>
    Public Const SchemaSql As String = "SET XACT_ABORT ON; DECLARE @r int; EXEC @r=sys.sp_getapplock @Resource=N'Sila:ArchiveAudio:Schema:1',@LockMode='Exclusive',@LockOwner='Transaction',@LockTimeout=15000; IF @r<0 THROW 51000,N'تعذر تجهيز بيانات التسجيل',1; " &
        "IF OBJECT_ID('dbo.TblArchiveAudio','U') IS NULL CREATE TABLE dbo.TblArchiveAudio(StorageKind int NOT NULL,FileID bigint NOT NULL,RevisionID uniqueidentifier NOT NULL,RequestID uniqueidentifier NOT NULL UNIQUE,DocumentID bigint NOT NULL,DocumentType bigint NOT NULL,ServiceID uniqueidentifier NOT NULL,DurationSeconds float NOT NULL,Format nvarchar(32) NOT NULL,RecordedAt datetime2 NOT NULL,SaveUser bigint NOT NULL,SavedAt datetime2 NOT NULL DEFAULT SYSUTCDATETIME(),ContentHash binary(32) NOT NULL,PRIMARY KEY(StorageKind,FileID,RevisionID),CHECK(DurationSeconds>0 AND DurationSeconds<=7201));"

    Public Shared Sub Ensure(cs As String)
        Using connection = New SqlConnection(cs)
            connection.Open()
            ' The transaction is required because the application lock is owned by it. The commit
            ' both keeps the DDL and releases the lock.
            Using tx = connection.BeginTransaction()
                Using cmd = New SqlCommand(SchemaSql, connection, tx)
                    cmd.ExecuteNonQuery()
                    tx.Commit()
                End Using
            End Using
        End Using
    End Sub

    Public Shared Sub Validate(draft As VelratoAudioDraft)
        If draft.RequestID = Guid.Empty OrElse draft.DocumentID <= 0 Then Throw New ArgumentException("هوية التسجيل أو السجل غير صحيحة.")
        If String.IsNullOrWhiteSpace(draft.Title) OrElse draft.Title.Length > 240 OrElse draft.Description.Length > 2000 Then _
            Throw New ArgumentException("العنوان مطلوب بحد 240 حرفًا والوصف بحد 2000 حرف.")
        ' A tolerance of one second over the available time is allowed. With AvailableSeconds =
        ' 60, a duration of 60.8 passes and 61.5 throws.
        If draft.Seconds <= 0 OrElse draft.Seconds > draft.AvailableSeconds + 1 Then Throw New IOException("مدة التسجيل خارج الحد المتاح.")
        Dim size = New FileInfo(draft.AudioPath).Length
        ' The smaller of the draft's limit and 100 MiB applies. For a service draft (20 MiB), a 25
        ' MiB file fails, and so does an empty file.
        If size = 0 OrElse size > Math.Min(draft.ByteLimit, 104857600L) Then Throw New IOException("التسجيل يتجاوز حجم الحفظ المتاح لهذا الأرشيف؛ المسودة محفوظة محليًا.")
    End Sub

    Public Shared Function Hash(path As String) As Byte()
        ' The whole file is hashed, giving 32 bytes to match the binary(32) ContentHash column.
        Using algorithm = SHA256.Create(), stream = File.OpenRead(path) : Return algorithm.ComputeHash(stream) : End Using
    End Function

    Friend Shared Function Receipt(c As SqlConnection, tx As SqlTransaction, draft As VelratoAudioDraft) As Long
        ' Locks on the RequestID, so two saves of the same request run one after the other until
        ' the caller's transaction ends.
        Using lockCmd = VelratoArchiveSql.ArchiveCommand(c, tx, "DECLARE @r int; EXEC @r=sys.sp_getapplock @Resource=@key,@LockMode='Exclusive',@LockOwner='Transaction',@LockTimeout=15000; IF @r<0 THROW 51000,N'طلب التسجيل مشغول',1;", "@key", "Sila:AudioSave:" & draft.RequestID.ToString("N")) : lockCmd.ExecuteNonQuery() : End Using
        Using cmd = VelratoArchiveSql.ArchiveCommand(c, tx, "SELECT StorageKind,FileID,SaveUser,ContentHash,DocumentID,DocumentType,ServiceID FROM dbo.TblArchiveAudio WHERE RequestID=@request", "@request", draft.RequestID)
            Using reader = cmd.ExecuteReader()
                ' 0 means this RequestID has no stored row yet.
                If Not reader.Read Then Return 0L
                ' An earlier row counts only if the storage, user, document, type, service and
                ' file hash all match. Any difference throws rather than reusing or repeating the
                ' save. A match returns the earlier FileID.
                If reader.GetInt32(0) <> draft.Storage OrElse reader.GetInt64(2) <> draft.UserID OrElse reader.GetInt64(4) <> draft.DocumentID OrElse reader.GetInt64(5) <> draft.DocumentType OrElse reader.GetGuid(6) <> draft.ServiceID OrElse Not CType(reader(3), Byte()).SequenceEqual(Hash(draft.AudioPath)) Then Throw New DBConcurrencyException("نتيجة الطلب السابق مختلفة؛ لن يتكرر التسجيل.")
                Return reader.GetInt64(1)
            End Using
        End Using
    End Function

    Friend Shared Sub Complete(c As SqlConnection, tx As SqlTransaction, draft As VelratoAudioDraft, id As Long)
        ' The session is checked again inside the transaction, just before anything is written.
        If draft.SessionGuard IsNot Nothing Then draft.SessionGuard.Invoke()
        ' RevisionID is always Guid.Empty here, so the primary key allows only one audio row per
        ' storage kind and FileID. The format text is fixed.
        Using cmd = VelratoArchiveSql.ArchiveCommand(c, tx, "INSERT dbo.TblArchiveAudio(StorageKind,FileID,RevisionID,RequestID,DocumentID,DocumentType,ServiceID,DurationSeconds,Format,RecordedAt,SaveUser,ContentHash) VALUES(@storage,@file,@revision,@request,@doc,@kind,@service,@duration,N'AAC/M4A 48k mono 96k',@recorded,@user,@hash)", "@storage", draft.Storage, "@file", id, "@revision", Guid.Empty, "@request", draft.RequestID, "@doc", draft.DocumentID, "@kind", draft.DocumentType, "@service", draft.ServiceID, "@duration", draft.Seconds, "@recorded", draft.RecordedAt, "@user", draft.UserID, "@hash", Hash(draft.AudioPath))
            cmd.ExecuteNonQuery()
        End Using
        ' The search text is built from the title and the description together, so either can be
        ' matched.
        Using meta = VelratoArchiveSql.ArchiveCommand(c, tx, "INSERT dbo.TblArchiveFileMetadata(StorageKind,FileID,Title,Description,NormalizedText,EditUser) VALUES(@storage,@file,@title,@description,@normalized,@user)", "@storage", draft.Storage, "@file", id, "@title", draft.Title.Trim(), "@description", draft.Description, "@normalized", VelratoArchiveSearchText.Normalize(draft.Title & " " & draft.Description), "@user", draft.UserID) : meta.ExecuteNonQuery() : End Using
    End Sub

    Public Shared Function SaveRecording(store As SilaArchiveStore, draft As VelratoAudioDraft, Optional service As MedicalServiceContext = Nothing) As Long
        ' The session check runs before validation so a stale session fails before any file
        ' access.
        If draft.SessionGuard IsNot Nothing Then draft.SessionGuard.Invoke()
        Validate(draft)
        ' A non-empty ServiceID and a supplied service must go together. Either one without the
        ' other throws.
        If (draft.ServiceID <> Guid.Empty) <> (service IsNot Nothing) Then Throw New UnauthorizedAccessException("تسجيل الخدمة يتطلب مسار الخدمة المحمي.")
        ' The store must point at the same document, type, storage, user and company as the draft,
        ' with the company compared through the identity derived from each connection string.
        If store.DocumentID <> draft.DocumentID OrElse store.DocumentType <> draft.DocumentType OrElse store.StorageKind <> draft.Storage OrElse store.UserForReview <> draft.UserID OrElse VelratoAudioDraft.CompanyIdentity(store.ConnectionStringForReview) <> draft.CompanyKey Then Throw New UnauthorizedAccessException("تغير سياق التسجيل.")
        ' Characters not allowed in file names become underscores, so a title such as "a/b" gives
        ' the file name "a_b.m4a".
        Dim title = draft.Title.Trim() : For Each ch In Path.GetInvalidFileNameChars() : title = title.Replace(ch, "_"c) : Next
        Dim entry = New SilaArchiveEntry With {.FileName = title & ".m4a", .FileType = ".m4a", .FileGroup = draft.GroupName, .LocalPath = draft.AudioPath, .PreparationChosen = True}
        ' Non-service drafts go to the archive store. Service drafts go through the service, which
        ' is given the store's DemandAudio as a callback.
        Return If(service Is Nothing, store.InsertRecording(entry, draft), MedicalServiceExecutionService.AddAudioRecording(service, entry, draft, AddressOf store.DemandAudio))
    End Function
End Class
