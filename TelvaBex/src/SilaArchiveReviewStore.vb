' Keeps the review data for one archived document in SQL Server: file revisions with their stored
' bytes and SHA-256 hash, notes kept as an append-only history of add, edit and hide rows, and an
' audit trail of events. An instance is fixed at construction to one document, document type,
' user, service and storage kind. The private Command helper attaches those values as parameters
' to every query, and the reads and writes filter their rows by them. Each public read or write
' opens its own connection and transaction and runs Guard before touching data, and each write
' adds its event row inside that same transaction. The queries need the tables and StorageKind
' columns that SchemaSql creates, and the shared helpers let other code delete or log rows inside
' a transaction it already holds.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.IO
Imports System.Security.Cryptography

Public NotInheritable Class SilaArchiveReviewStore
    ''' <summary>
    ''' These scope values never change after construction, and Command binds each of them as a
    ''' parameter, so every scoped query filters by the same document, type, user and service.
    ''' </summary>
    Private ReadOnly cs As String, doc As Long, kind As Long, user As Long
    ''' <summary>
    ''' authorize is the caller's check and runs first in Guard, receiving an action name such as
    ''' Read, Edit, Moderate, CorrectNote or Comment. storageKind is 0 or 1 and selects which file
    ''' table Guard checks.
    ''' </summary>
    Private ReadOnly service As Guid, storageKind As Integer, authorize As Action(Of SqlConnection, SqlTransaction, String)
    Private Const Scope = "StorageKind=@storage AND DocumentID=@doc AND DocumentType=@kind AND ServiceID=@service"
    ''' <summary>
    ''' This array also acts as the allow-list: HasPermission rejects any name not in it before
    ''' joining the name into SQL, and SchemaSql adds one bit column per name to TblSecurity.
    ''' </summary>
    Public Shared ReadOnly PermissionNames() As String = {"ChArchiveComment", "ChArchiveEdit", "ChArchiveModerate", "ChArchiveAddendum"}
    ''' <summary>
    ''' When this is non-empty and the storage kind is 0, Guard demands a specific file and exactly
    ''' one TblArchiveSourceLink row pairing that file with this key. The empty default turns the
    ''' check off.
    ''' </summary>
    Public Property ExplicitSourceKey As String = ""

    Public Sub New(connectionString As String, document As Long, documentType As Long, userId As Long, serviceId As Guid, guard As Action(Of SqlConnection, SqlTransaction, String))
        ' Chains to the full constructor with storage kind 0.
        Me.New(connectionString, document, documentType, userId, serviceId, guard, 0)
    End Sub
    ''' <summary>
    ''' Guard calls the callback without a null check, so a null callback is rejected here. Storage
    ''' kind 1 is accepted only with the single document type value tested below, so a kind-1 store
    ''' cannot be built for other types.
    ''' </summary>
    Public Sub New(connectionString As String, document As Long, documentType As Long, userId As Long, serviceId As Guid, guard As Action(Of SqlConnection, SqlTransaction, String), storage As Integer)
        If guard Is Nothing Then Throw New ArgumentNullException("guard")
        If storage < 0 OrElse storage > 1 Then Throw New ArgumentOutOfRangeException("storage")
        If storage = 1 AndAlso documentType <> -2147483000 Then Throw New ArgumentException("Invalid general archive review context.")
        storageKind = storage
        cs = connectionString : doc = document : kind = documentType : user = userId : service = serviceId : authorize = guard
    End Sub

    ''' <summary>
    ''' Every command gets all six scope parameters even when its SQL uses only a few, which lets
    ''' the callers skip the parameter setup. file defaults to 0, the value used when no single file
    ''' is targeted.
    ''' </summary>
    Private Function Command(c As SqlConnection, tx As SqlTransaction, sql As String, Optional file As Long = 0) As SqlCommand
        Dim result As New SqlCommand(sql, c, tx)
        result.Parameters.Add("@doc", SqlDbType.BigInt).Value = doc
        result.Parameters.Add("@kind", SqlDbType.BigInt).Value = kind
        result.Parameters.Add("@service", SqlDbType.UniqueIdentifier).Value = service
        result.Parameters.Add("@file", SqlDbType.BigInt).Value = file
        result.Parameters.Add("@user", SqlDbType.BigInt).Value = user
        result.Parameters.Add("@storage", SqlDbType.Int).Value = storageKind
        Return result
    End Function

    Public Sub EnsureSchema()
        Using c As New SqlConnection(cs)
            ' The app lock inside SchemaSql is owned by the transaction, so Commit releases it,
            ' and a failure releases it when the transaction is disposed.
            c.Open() : Using tx = c.BeginTransaction(), command As New SqlCommand(SchemaSql, c, tx)
                command.ExecuteNonQuery() : tx.Commit()
            End Using
        End Using
    End Sub

    Public Shared ReadOnly Property SchemaSql As String
        Get
            ' sp_getapplock makes concurrent setups wait for one another for up to 15 seconds. A
            ' negative return makes the batch throw, and XACT_ABORT then rolls everything back.
            ' Each table is created only when missing, and its scope index is created in the same
            ' block, so running this again adds no duplicate index.
            Dim sql = "SET XACT_ABORT ON; DECLARE @lock int; EXEC @lock=sys.sp_getapplock @Resource=N'Sila:ArchiveReview:Schema',@LockMode='Exclusive',@LockOwner='Transaction',@LockTimeout=15000; IF @lock<0 THROW 51000,N'تعذر تجهيز مراجعة الأرشيف',1; " &
"IF OBJECT_ID('dbo.TblArchiveRevision','U') IS NULL BEGIN CREATE TABLE dbo.TblArchiveRevision(Sequence bigint IDENTITY PRIMARY KEY,RevisionID uniqueidentifier NOT NULL UNIQUE,ParentRevisionID uniqueidentifier NULL,DocumentID bigint NOT NULL,DocumentType bigint NOT NULL,ServiceID uniqueidentifier NOT NULL,FileID bigint NOT NULL,FileName nvarchar(255) NOT NULL,Payload varbinary(max) NOT NULL,ContentHash binary(32) NOT NULL,Recipe nvarchar(max) NOT NULL,FormatVersion int NOT NULL DEFAULT 1,Description nvarchar(1000) NOT NULL,SaveUser bigint NOT NULL,UserName nvarchar(255) NOT NULL,CreatedAt datetime2 NOT NULL DEFAULT SYSUTCDATETIME()); " &
"CREATE INDEX IX_ArchiveRevision_Scope ON dbo.TblArchiveRevision(DocumentID,DocumentType,ServiceID,FileID,Sequence DESC); END; " &
"IF OBJECT_ID('dbo.TblArchiveNote','U') IS NULL BEGIN CREATE TABLE dbo.TblArchiveNote(Sequence bigint IDENTITY PRIMARY KEY,RequestID uniqueidentifier NOT NULL UNIQUE,NoteID uniqueidentifier NOT NULL,ReplyTo uniqueidentifier NULL,DocumentID bigint NOT NULL,DocumentType bigint NOT NULL,ServiceID uniqueidentifier NOT NULL,FileID bigint NOT NULL,Operation nvarchar(16) NOT NULL,Body nvarchar(max) NOT NULL,SaveUser bigint NOT NULL,UserName nvarchar(255) NOT NULL,CreatedAt datetime2 NOT NULL DEFAULT SYSUTCDATETIME()); " &
"CREATE INDEX IX_ArchiveNote_Scope ON dbo.TblArchiveNote(DocumentID,DocumentType,ServiceID,FileID,Sequence); END; " &
"IF OBJECT_ID('dbo.TblArchiveReviewEvent','U') IS NULL BEGIN CREATE TABLE dbo.TblArchiveReviewEvent(Sequence bigint IDENTITY PRIMARY KEY,RequestID uniqueidentifier NOT NULL UNIQUE,DocumentID bigint NOT NULL,DocumentType bigint NOT NULL,ServiceID uniqueidentifier NOT NULL,FileID bigint NOT NULL,EventType nvarchar(40) NOT NULL,Description nvarchar(1000) NOT NULL,SaveUser bigint NOT NULL,UserName nvarchar(255) NOT NULL,CreatedAt datetime2 NOT NULL DEFAULT SYSUTCDATETIME()); " &
"CREATE INDEX IX_ArchiveReviewEvent_Scope ON dbo.TblArchiveReviewEvent(DocumentID,DocumentType,ServiceID,FileID,Sequence DESC); END; "
            ' StorageKind is added separately so tables that exist without it still gain the
            ' column. WITH VALUES puts 0 into the existing rows, so earlier rows count as storage
            ' kind 0.
            Dim storageColumns = String.Join(" ", {"TblArchiveRevision", "TblArchiveNote", "TblArchiveReviewEvent"}.Select(Function(table) "IF COL_LENGTH('dbo." & table & "','StorageKind') IS NULL EXEC(N'ALTER TABLE dbo." & table & " ADD StorageKind int NOT NULL DEFAULT 0 WITH VALUES');"))
            ' These columns are added only when TblSecurity exists. Their default of 0 means no
            ' group holds a new permission until one is granted.
            Dim permissions = String.Join(" ", PermissionNames.Select(Function(name) "IF OBJECT_ID('dbo.TblSecurity','U') IS NOT NULL AND COL_LENGTH('dbo.TblSecurity','" & name & "') IS NULL EXEC(N'ALTER TABLE dbo.TblSecurity ADD " & name & " bit NOT NULL DEFAULT 0 WITH VALUES');"))
            Return sql & storageColumns & permissions
        End Get
    End Property

    ''' <summary>
    ''' The checks run in this order: a name outside the list gives false, user 0 always gives true,
    ''' the signed-in user is checked through SilaPermissionEvaluator (ChArchiveEdit maps to
    ''' archive.file.edit), and any other user is checked through the TblSecurity row of their
    ''' group.
    ''' </summary>
    Public Shared Function HasPermission(c As SqlConnection, tx As SqlTransaction, userId As Long, permission As String) As Boolean
        If Not PermissionNames.Contains(permission) Then Return False
        If userId = 0 Then Return True
        If userId = VelratoWorkspaceAuthorizationService.CurrentUserNumber() Then
            If permission.Equals("ChArchiveEdit", StringComparison.OrdinalIgnoreCase) Then
                Return SilaPermissionEvaluator.Evaluate("archive.file.edit", False).ExecuteAllowed
            Else
                Return SilaPermissionEvaluator.EvaluateLegacyPermission(permission, False).ExecuteAllowed
            End If
        End If
        ' The column name is joined into the SQL only after the allow-list check above. The result
        ' must be exactly 1, so a user who matches zero rows, or several rows, is refused.
        Using command As New SqlCommand("SELECT COUNT(*) FROM dbo.TblUser u JOIN dbo.TblSecurity s ON s.GroupNo=u.GroupNo WHERE u.UserNo=@user AND s." & permission & "=1", c, tx)
            command.Parameters.Add("@user", SqlDbType.BigInt).Value = userId
            Return Convert.ToInt32(command.ExecuteScalar()) = 1
        End Using
    End Function
    ''' <summary>
    ''' The order matters: the caller's callback runs first, then the source-key link check, then
    ''' the file check. UPDLOCK,HOLDLOCK keeps the file row locked until the surrounding transaction
    ''' ends, so the file cannot be deleted while the read or save is still running.
    ''' </summary>
    Private Sub Guard(c As SqlConnection, tx As SqlTransaction, action As String, file As Long)
        authorize(c, tx, action)
        ' With a source key set, file 0 (the document-level rows) is refused outright, so reads
        ' that pass 0, such as ReadHeads, throw in that case.
        If storageKind = 0 AndAlso ExplicitSourceKey.Length > 0 AndAlso file = 0 Then Throw New UnauthorizedAccessException("اختر ملفًا لعرض ملاحظاته؛ الملاحظات العامة لهذا الربط القديم غير معتمدة في العرض المجمع.")
        If storageKind = 0 AndAlso ExplicitSourceKey.Length > 0 Then
            Using linked = Command(c, tx, "SELECT COUNT(*) FROM dbo.TblArchiveSourceLink WHERE FileID=@file AND SourceKey=@source", file)
                linked.Parameters.AddWithValue("@source", ExplicitSourceKey)
                If Convert.ToInt32(linked.ExecuteScalar()) <> 1 Then Throw New UnauthorizedAccessException("الملف خارج مصدر الأرشيف المحدد.")
            End Using
        End If
        If file <> 0 Then
            ' Storage kind 1 checks TblGeneralArchiveFile and kind 0 checks TblScanner. Rows
            ' marked Del=1 don't count. When a service is set, the file must also belong to that
            ' service, and exactly one row must match.
            Using query = Command(c, tx, "SELECT COUNT(*) FROM dbo." & If(storageKind = 1, "TblGeneralArchiveFile", "TblScanner") & " WITH(UPDLOCK,HOLDLOCK) WHERE IDNumber=@file AND DocumentID=@doc AND DocumentType=@kind AND ISNULL(Del,0)=0" & If(service = Guid.Empty, "", " AND MedicalServiceID=@service"), file)
                If Convert.ToInt32(query.ExecuteScalar()) <> 1 Then Throw New IOException("الملف لم يعد متاحًا في هذا الأرشيف.")
            End Using
            ' With no service on scanner storage, a file tied to any medical service is refused,
            ' so such a file is reachable only through a store built with its service id.
            ' COL_LENGTH comes first because it returns NULL when TblScanner has no
            ' MedicalServiceID column.
            If service = Guid.Empty AndAlso storageKind = 0 Then
                Using column As New SqlCommand("SELECT COL_LENGTH('dbo.TblScanner','MedicalServiceID')", c, tx)
                    If Not Convert.IsDBNull(column.ExecuteScalar()) Then
                        Using query = Command(c, tx, "SELECT COUNT(*) FROM dbo.TblScanner WHERE IDNumber=@file AND MedicalServiceID IS NOT NULL", file)
                            If Convert.ToInt32(query.ExecuteScalar()) > 0 Then Throw New UnauthorizedAccessException("افتح الملف من أرشيف الخدمة الطبية.")
                        End Using
                    End If
                End Using
            End If
        End If
    End Sub
    ''' <summary>
    ''' User 0 gets a fixed administrator label without a lookup. For anyone else, a missing row
    ''' makes Convert.ToString return an empty string, and that triggers the throw, which aborts the
    ''' caller's whole save.
    ''' </summary>
    Private Function Actor(c As SqlConnection, tx As SqlTransaction) As String
        If user = 0 Then Return "مدير النظام"
        Using query = Command(c, tx, "SELECT UserName FROM dbo.TblUser WHERE UserNo=@user")
            Dim name = Convert.ToString(query.ExecuteScalar())
            If name.Length = 0 Then Throw New UnauthorizedAccessException("المستخدم غير متاح.")
            Return name
        End Using
    End Function
    ''' <summary>
    ''' The request id goes into the unique RequestID column, so logging the same id twice fails.
    ''' legacyColumns leaves out StorageKind for an event table that has no such column.
    ''' </summary>
    Private Sub EventRow(c As SqlConnection, tx As SqlTransaction, request As Guid, file As Long, operation As String, description As String, Optional legacyColumns As Boolean = False)
        Using query = Command(c, tx, "INSERT dbo.TblArchiveReviewEvent(" & If(legacyColumns, "", "StorageKind,") & "RequestID,DocumentID,DocumentType,ServiceID,FileID,EventType,Description,SaveUser,UserName) VALUES(" & If(legacyColumns, "", "@storage,") & "@request,@doc,@kind,@service,@file,@operation,@text,@user,@name)", file)
            query.Parameters.Add("@request", SqlDbType.UniqueIdentifier).Value = request
            query.Parameters.Add("@operation", SqlDbType.NVarChar, 40).Value = operation
            query.Parameters.Add("@text", SqlDbType.NVarChar, 1000).Value = description
            query.Parameters.Add("@name", SqlDbType.NVarChar, 255).Value = Actor(c, tx)
            query.ExecuteNonQuery()
        End Using
    End Sub

    Public Function ReadRevisions(file As Long) As DataTable
        ' VersionNumber counts from the oldest revision while the rows come back newest first. For
        ' example, Sequences 4, 9 and 12 come back as 12 with version 3, then 9 with 2, then 4
        ' with 1.
        Return ReadTable(file, "SELECT RevisionID,ParentRevisionID,Sequence,ROW_NUMBER() OVER(ORDER BY Sequence) AS VersionNumber,FileName,Description,SaveUser,UserName,CreatedAt FROM dbo.TblArchiveRevision WHERE StorageKind=@storage AND DocumentID=@doc AND DocumentType=@kind AND ServiceID=@service AND FileID=@file ORDER BY Sequence DESC")
    End Function
    Public Function ReadHeads() As DataTable
        ' This gives one row per file. Position=1 picks the newest revision, and its VersionNumber
        ' equals the file's revision count, so a file with three revisions reports 3. Passing file
        ' 0 makes Guard skip the file checks.
        Return ReadTable(0, "SELECT FileID,RevisionID,Sequence,VersionNumber,UserName,CreatedAt FROM (SELECT FileID,RevisionID,Sequence,UserName,CreatedAt,ROW_NUMBER() OVER(PARTITION BY FileID ORDER BY Sequence) AS VersionNumber,ROW_NUMBER() OVER(PARTITION BY FileID ORDER BY Sequence DESC) AS Position FROM dbo.TblArchiveRevision WHERE StorageKind=@storage AND DocumentID=@doc AND DocumentType=@kind AND ServiceID=@service) r WHERE Position=1")
    End Function
    Public Function ReadNotes(file As Long, Optional history As Boolean = False) As DataTable
        ' Edits and hides add rows instead of changing old ones. Without history, only the newest
        ' row of each NoteID is kept, so a hidden note comes back as its Hide row. With history,
        ' every row comes back.
        Dim notes = ReadTable(file, "SELECT n.* FROM dbo.TblArchiveNote n WHERE StorageKind=@storage AND DocumentID=@doc AND DocumentType=@kind AND ServiceID=@service AND FileID=@file" & If(history, "", " AND n.Sequence=(SELECT MAX(x.Sequence) FROM dbo.TblArchiveNote x WHERE x.NoteID=n.NoteID)") & " ORDER BY Sequence")
        If history Then
            Using c As New SqlConnection(cs)
                c.Open()
                ' This runs on a separate connection with no transaction. A user without the
                ' moderate permission keeps only the history rows they saved themselves.
                If Not HasPermission(c, Nothing, user, "ChArchiveModerate") Then
                    ' DataTable.Select returns an array, so rows can be removed during this loop,
                    ' which would fail while looping over notes.Rows itself.
                    For Each row As DataRow In notes.Select("SaveUser<>" & user.ToString(CultureInfo.InvariantCulture))
                        notes.Rows.Remove(row)
                    Next
                End If
            End Using
        End If
        ' The parent is searched for only among the rows returned here. When it was filtered out,
        ' the caption is the bare reply label without a name.
        notes.Columns.Add("ReplyCaption", GetType(String))
        For Each row As DataRow In notes.Rows
            If Not row.IsNull("ReplyTo") Then
                Dim parent = notes.AsEnumerable.FirstOrDefault(Function(candidate) CType(candidate("NoteID"), Guid) = CType(row("ReplyTo"), Guid))
                row("ReplyCaption") = If(parent Is Nothing, "رد", "رد على " & CStr(parent("UserName")))
            End If
        Next
        Return notes
    End Function
    Public Function ReadEvents(file As Long) As DataTable
        ' File 0 drops the file filter and returns events for every file of the document. Only the
        ' newest 500 are kept.
        Return ReadTable(file, "SELECT TOP(500) * FROM dbo.TblArchiveReviewEvent WHERE StorageKind=@storage AND DocumentID=@doc AND DocumentType=@kind AND ServiceID=@service" & If(file = 0, "", " AND FileID=@file") & " ORDER BY Sequence DESC")
    End Function
    Private Function ReadTable(file As Long, sql As String) As DataTable
        Using c As New SqlConnection(cs)
            ' Guard runs in the same transaction as the query, so its locks on the file row last
            ' until the commit that follows the fill. An exception disposes the transaction
            ' without committing it.
            c.Open() : Using tx = c.BeginTransaction() : Guard(c, tx, "Read", file)
                Dim table As New DataTable()
                Using query = Command(c, tx, sql, file)
                    Using adapter As New SqlDataAdapter(query) : adapter.Fill(table) : End Using
                End Using
                tx.Commit() : Return table
            End Using
        End Using
    End Function
    ''' <summary>
    ''' Writes the revision's bytes to path and returns its recipe. FileMode.CreateNew throws if
    ''' path already exists, so an existing file is never overwritten. An unknown revision id throws
    ''' IOException.
    ''' </summary>
    Public Function MaterializeRevision(file As Long, revision As Guid, path As String) As String
        Using c As New SqlConnection(cs)
            c.Open() : Using tx = c.BeginTransaction() : Guard(c, tx, "Read", file)
                Using query = Command(c, tx, "SELECT Recipe,Payload FROM dbo.TblArchiveRevision WHERE StorageKind=@storage AND DocumentID=@doc AND DocumentType=@kind AND ServiceID=@service AND FileID=@file AND RevisionID=@revision", file)
                    query.Parameters.Add("@revision", SqlDbType.UniqueIdentifier).Value = revision
                    ' SequentialAccess requires the columns to be read in order, which is why
                    ' Recipe is selected before Payload and read first.
                    Using reader = query.ExecuteReader(CommandBehavior.SequentialAccess)
                        If Not reader.Read Then Throw New IOException("الإصدار غير متاح.")
                        Dim recipe = reader.GetString(0)
                        ' The payload is streamed into the file in 64 KB chunks instead of being
                        ' loaded into memory whole.
                        Using target As New FileStream(path, FileMode.CreateNew, FileAccess.Write), source = reader.GetStream(1) : source.CopyTo(target, 65536) : End Using
                        reader.Close() : tx.Commit() : Return recipe
                    End Using
                End Using
            End Using
        End Using
    End Function
    ''' <summary>
    ''' The revision id works as a retry key, and parent works as an optimistic-concurrency token.
    ''' file must be positive. description must not be blank and can be at most 1000 characters, the
    ''' column size. The hash is computed before the transaction opens, so hashing the file holds no
    ''' database locks.
    ''' </summary>
    Public Sub SaveRevision(file As Long, revision As Guid, parent As Guid, path As String, name As String, recipe As String, description As String)
        If file <= 0 OrElse revision = Guid.Empty OrElse String.IsNullOrWhiteSpace(description) OrElse description.Length > 1000 Then Throw New ArgumentException("احفظ الملف أولًا وأدخل وصفًا مختصرًا للتعديل.")
        Dim hash As Byte()
        Using sha As SHA256 = SHA256.Create(), stream As FileStream = System.IO.File.OpenRead(path) : hash = sha.ComputeHash(stream) : End Using
        Using c As New SqlConnection(cs)
            ' Serializable isolation keeps the head check and the insert from interleaving with
            ' another save of the same file.
            c.Open() : Using tx = c.BeginTransaction(IsolationLevel.Serializable)
                Guard(c, tx, "Edit", file)
                Using existing = Command(c, tx, "SELECT ContentHash,Recipe,FileName,Description,SaveUser FROM dbo.TblArchiveRevision WHERE StorageKind=@storage AND DocumentID=@doc AND DocumentType=@kind AND ServiceID=@service AND FileID=@file AND RevisionID=@revision", file)
                    existing.Parameters.Add("@revision", SqlDbType.UniqueIdentifier).Value = revision
                    Using ready = existing.ExecuteReader()
                        ' A retry with an id already stored commits and returns without a new row
                        ' or event, but only if the hash, recipe, name, description and user all
                        ' match. Any difference throws, so one id can never stand for two
                        ' contents.
                        If ready.Read Then
                            If Not CType(ready.GetValue(0), Byte()).SequenceEqual(hash) OrElse ready.GetString(1) <> recipe OrElse ready.GetString(2) <> name OrElse ready.GetString(3) <> description OrElse ready.GetInt64(4) <> user Then Throw New InvalidOperationException("معرف الحفظ مستخدم لمحتوى أو وصف مختلف.")
                            ready.Close() : tx.Commit() : Return
                        End If
                    End Using
                End Using
                ' parent must equal the current head, and an empty parent is accepted only when
                ' the file has no revisions. For example, two editors both load head A, and the
                ' first saves B. The second still sends parent A, which is no longer the head, so
                ' that save throws DBConcurrencyException.
                Using head = Command(c, tx, "SELECT TOP(1) RevisionID FROM dbo.TblArchiveRevision WHERE StorageKind=@storage AND DocumentID=@doc AND DocumentType=@kind AND ServiceID=@service AND FileID=@file ORDER BY Sequence DESC", file)
                    Dim current = head.ExecuteScalar() : If If(current Is Nothing, Guid.Empty, CType(current, Guid)) <> parent Then Throw New DBConcurrencyException("حفظ مستخدم آخر إصدارًا جديدًا. مسودتك محفوظة؛ راجع الإصدار الأحدث قبل إعادة الحفظ.")
                End Using
                Using insert = Command(c, tx, "INSERT dbo.TblArchiveRevision(StorageKind,RevisionID,ParentRevisionID,DocumentID,DocumentType,ServiceID,FileID,FileName,Payload,ContentHash,Recipe,Description,SaveUser,UserName) VALUES(@storage,@revision,@parent,@doc,@kind,@service,@file,@name,@data,@hash,@recipe,@description,@user,@actor)", file), source As FileStream = System.IO.File.OpenRead(path)
                    insert.Parameters.Add("@revision", SqlDbType.UniqueIdentifier).Value = revision
                    insert.Parameters.Add("@parent", SqlDbType.UniqueIdentifier).Value = If(parent = Guid.Empty, CObj(DBNull.Value), parent)
                    insert.Parameters.Add("@name", SqlDbType.NVarChar, 255).Value = name
                    ' A FileStream value on a VarBinary(-1) parameter lets SqlClient stream the
                    ' file contents into Payload.
                    insert.Parameters.Add("@data", SqlDbType.VarBinary, -1).Value = source
                    insert.Parameters.Add("@hash", SqlDbType.Binary, 32).Value = hash
                    insert.Parameters.Add("@recipe", SqlDbType.NVarChar, -1).Value = recipe
                    insert.Parameters.Add("@description", SqlDbType.NVarChar, 1000).Value = description
                    insert.Parameters.Add("@actor", SqlDbType.NVarChar, 255).Value = Actor(c, tx)
                    insert.ExecuteNonQuery()
                End Using
                ' The revision id becomes the event's RequestID, so each stored revision produces
                ' exactly one event.
                EventRow(c, tx, revision, file, "إصدار جديد", description) : tx.Commit()
            End Using
        End Using
    End Sub
    ''' <summary>
    ''' Add, Edit and Hide each add a row and never update one. request is the retry key, note
    ''' identifies the note thread, and expectedSequence is the Sequence of the newest row the
    ''' caller last saw.
    ''' </summary>
    Public Sub SaveNote(file As Long, request As Guid, note As Guid, reply As Guid, operation As String, body As String, expectedSequence As Long)
        ' Hide also needs a non-empty body, which holds the reason. 16000 characters is the upper
        ' limit for any body.
        If Not {"Add", "Edit", "Hide"}.Contains(operation) OrElse request = Guid.Empty OrElse note = Guid.Empty OrElse String.IsNullOrWhiteSpace(body) OrElse body.Length > 16000 Then Throw New ArgumentException("أدخل ملاحظة أو سببًا لا يتجاوز 16000 حرف.")
        Using c As New SqlConnection(cs)
            c.Open() : Using tx = c.BeginTransaction(IsolationLevel.Serializable)
                ' Each operation is checked under its own action name: Hide under Moderate, Edit
                ' under CorrectNote, and Add under Comment.
                Guard(c, tx, If(operation = "Hide", "Moderate", If(operation = "Edit", "CorrectNote", "Comment")), file)
                ' Retry detection looks up RequestID within this file and scope. A match with the
                ' same note, body and user commits and returns without adding anything.
                Using existing = Command(c, tx, "SELECT NoteID,Body,SaveUser FROM dbo.TblArchiveNote WHERE StorageKind=@storage AND DocumentID=@doc AND DocumentType=@kind AND ServiceID=@service AND RequestID=@request AND FileID=@file", file)
                    existing.Parameters.Add("@request", SqlDbType.UniqueIdentifier).Value = request
                    Using ready = existing.ExecuteReader()
                        If ready.Read Then
                            If ready.GetGuid(0) <> note OrElse ready.GetString(1) <> body OrElse ready.GetInt64(2) <> user Then Throw New InvalidOperationException("تم حفظ الطلب السابق بمحتوى مختلف؛ حدّث الملاحظات قبل متابعة التصحيح.")
                            ready.Close() : tx.Commit() : Return
                        End If
                    End Using
                End Using
                Using current = Command(c, tx, "SELECT TOP(1) Sequence,SaveUser,Operation FROM dbo.TblArchiveNote WHERE StorageKind=@storage AND DocumentID=@doc AND DocumentType=@kind AND ServiceID=@service AND FileID=@file AND NoteID=@note ORDER BY Sequence DESC", file)
                    current.Parameters.Add("@note", SqlDbType.UniqueIdentifier).Value = note
                    Using ready = current.ExecuteReader()
                        ' Edit and Hide need an existing newest row whose Sequence equals
                        ' expectedSequence. For example, with rows 10 (Add) and 15 (Edit), an Edit
                        ' that sends 10 throws. Only Edit checks the author and the hidden state.
                        ' Add ignores expectedSequence and fails if the NoteID already has any
                        ' row.
                        If operation <> "Add" Then
                            If Not ready.Read OrElse ready.GetInt64(0) <> expectedSequence Then Throw New DBConcurrencyException("تغيرت الملاحظة؛ حدّث القائمة قبل التصحيح.")
                            If operation = "Edit" AndAlso (ready.GetInt64(1) <> user OrElse ready.GetString(2) = "Hide") Then Throw New UnauthorizedAccessException("يمكنك تصحيح ملاحظتك المتاحة فقط.")
                        ElseIf ready.Read Then
                            Throw New InvalidOperationException("الملاحظة موجودة بالفعل.")
                        End If
                    End Using
                End Using
                ' A reply must point to a NoteID that already has a row in the same file and
                ' scope.
                If reply <> Guid.Empty Then
                    Using parent = Command(c, tx, "SELECT COUNT(*) FROM dbo.TblArchiveNote WHERE StorageKind=@storage AND DocumentID=@doc AND DocumentType=@kind AND ServiceID=@service AND FileID=@file AND NoteID=@reply", file)
                        parent.Parameters.Add("@reply", SqlDbType.UniqueIdentifier).Value = reply
                        If Convert.ToInt32(parent.ExecuteScalar()) = 0 Then Throw New ArgumentException("الملاحظة الأصلية غير متاحة.")
                    End Using
                End If
                Dim storedOperation = operation
                ' When the service's execution status is Completed or Cancelled, an Add is stored
                ' as Addendum. A missing status row gives an empty string, so the operation stays
                ' Add. The event label still follows the requested operation.
                If service <> Guid.Empty AndAlso operation = "Add" Then
                    Using status = Command(c, tx, "SELECT Status FROM dbo.TblMedicalServiceExecution WHERE MedicalServiceID=@service")
                        If {"Completed", "Cancelled"}.Contains(Convert.ToString(status.ExecuteScalar())) Then storedOperation = "Addendum"
                    End Using
                End If
                Using insert = Command(c, tx, "INSERT dbo.TblArchiveNote(StorageKind,RequestID,NoteID,ReplyTo,DocumentID,DocumentType,ServiceID,FileID,Operation,Body,SaveUser,UserName) VALUES(@storage,@request,@note,@reply,@doc,@kind,@service,@file,@operation,@body,@user,@actor)", file)
                    insert.Parameters.Add("@request", SqlDbType.UniqueIdentifier).Value = request
                    insert.Parameters.Add("@note", SqlDbType.UniqueIdentifier).Value = note
                    insert.Parameters.Add("@reply", SqlDbType.UniqueIdentifier).Value = If(reply = Guid.Empty, CObj(DBNull.Value), reply)
                    insert.Parameters.Add("@operation", SqlDbType.NVarChar, 16).Value = storedOperation
                    insert.Parameters.Add("@body", SqlDbType.NVarChar, -1).Value = body
                    insert.Parameters.Add("@actor", SqlDbType.NVarChar, 255).Value = Actor(c, tx)
                    insert.ExecuteNonQuery()
                End Using
                ' The event gets a fixed description instead of the note body, so the note text
                ' stays only in TblArchiveNote, where ReadNotes filters its history by permission.
                EventRow(c, tx, request, file, If(operation = "Add", "ملاحظة", If(operation = "Edit", "تصحيح ملاحظة", "إخفاء ملاحظة")), "تفاصيل الملاحظة متاحة في سجلها حسب الصلاحية.") : tx.Commit()
            End Using
        End Using
    End Sub
    ''' <summary>
    ''' Removes the document's rows from all three tables inside the caller's transaction, for every
    ''' service and file. When a table has no StorageKind column, storage 0 deletes all matching
    ''' rows, because such rows count as kind 0, and other kinds add 1=0 so nothing is deleted.
    ''' </summary>
    Public Shared Sub DeleteDependents(c As SqlConnection, tx As SqlTransaction, document As Long, documentType As Long, Optional storage As Integer = 0)
        For Each table In {"TblArchiveRevision", "TblArchiveNote", "TblArchiveReviewEvent"}
            Dim storageFilter As String
            Using columns As New SqlCommand("SELECT COL_LENGTH('dbo." & table & "','StorageKind')", c, tx)
                storageFilter = If(Convert.IsDBNull(columns.ExecuteScalar()), If(storage = 0, "", "1=0 AND "), "StorageKind=@storage AND ")
            End Using
            ' COL_LENGTH is also NULL when the table does not exist. The OBJECT_ID test then skips
            ' the DELETE.
            Using delete As New SqlCommand("IF OBJECT_ID('dbo." & table & "','U') IS NOT NULL DELETE dbo." & table & " WHERE " & storageFilter & "DocumentID=@doc AND DocumentType=@kind", c, tx)
                ' @storage is always added, even when the filter does not use it.
                delete.Parameters.Add("@doc", SqlDbType.BigInt).Value = document : delete.Parameters.AddWithValue("@storage", storage) : delete.Parameters.Add("@kind", SqlDbType.BigInt).Value = documentType : delete.ExecuteNonQuery()
            End Using
        Next
    End Sub
    ''' <summary>
    ''' Does nothing when the event table is missing. Otherwise it builds a store with a callback
    ''' that does nothing and calls EventRow on the caller's connection and transaction, so Guard
    ''' does not run here. The constructor still checks the storage kind and document type.
    ''' </summary>
    Public Shared Sub RecordEvent(c As SqlConnection, tx As SqlTransaction, document As Long, documentType As Long, serviceId As Guid, fileId As Long, userId As Long, operation As String, description As String, Optional storage As Integer = 0)
        Using exists As New SqlCommand("SELECT OBJECT_ID('dbo.TblArchiveReviewEvent','U')", c, tx)
            If Convert.IsDBNull(exists.ExecuteScalar()) Then Return
        End Using
        Dim store As New SilaArchiveReviewStore(c.ConnectionString, document, documentType, userId, serviceId, Sub(connection, transaction, action)
                                                                                                            End Sub, storage)
        Dim legacyColumns As Boolean
        Using columns As New SqlCommand("SELECT COL_LENGTH('dbo.TblArchiveReviewEvent','StorageKind')", c, tx) : legacyColumns = Convert.IsDBNull(columns.ExecuteScalar()) : End Using
        ' A table without StorageKind can hold only kind-0 rows, so any other kind is refused
        ' until the schema has the column.
        If legacyColumns AndAlso storage <> 0 Then Throw New InvalidOperationException("جهّز مخطط الأرشيف العام أولًا.")
        ' A new Guid makes every call a separate event, and descriptions longer than 1000
        ' characters are cut to fit the column.
        store.EventRow(c, tx, Guid.NewGuid(), fileId, operation, If(description.Length > 1000, description.Substring(0, 1000), description), legacyColumns)
    End Sub
End Class
