' Copies user files into a per-session temp folder and moves them to and from SQL Server archive
' tables keyed by a document ID and type. SilaArchiveStaging gives each captured file its own GUID
' subfolder, builds the SilaArchiveEntry that points at that copy, and removes its session folder
' on Dispose. Shell exports live in a separate folder that a later construction sweeps once they
' are a day old. SilaArchiveStore routes every operation through OpenConnection, which runs the
' optional guard and a clearance check before listing, streaming, inserting, recovering or
' deleting rows in TblScanner or TblGeneralArchiveFile. Inserts, deletes and group changes each
' commit their row changes, review events and derived cleanup in one transaction.
Imports System.Data.SqlClient
Imports System.IO

''' <summary>
''' مجلد العمل داخل فهرس %TEMP%\SilaArchive\&lt;جلسة عشوائية&gt; (يُنظف عند الإغلاق).
''' </summary>
Partial Public NotInheritable Class SilaArchiveStaging
    Implements IDisposable

    ''' <summary>
    ''' Set once by the constructor to a fresh folder directly under %TEMP%\SilaArchive; Dispose
    ''' deletes it only when its parent is still exactly that base.
    ''' </summary>
    Public ReadOnly Property Root As String

    Sub New()
        ' The "N" GUID format gives 32 hex digits with no hyphens, so each session gets its own
        ' folder name under the shared base.
        Root = IO.Path.Combine(IO.Path.GetTempPath(), "SilaArchive", Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Root)
        ' Shell exports belong to no instance and Dispose does not touch them, so stale ones are
        ' swept each time a staging area is created.
        CleanupShellExports()
    End Sub

    ''' <summary>
    ''' يعيد نسخة مؤقتة عامة للفتح خارج الأرشيف الرسمي.
    ''' </summary>
    Public Shared Function ExportForShell(source As String) As String
        ' Each export gets its own GUID folder so the original file name can be kept even when two
        ' exports share a name.
        Dim folder = IO.Path.Combine(IO.Path.GetTempPath(), "SilaArchiveShell", Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Dim target = IO.Path.Combine(folder, IO.Path.GetFileName(source))
        ' The returned copy outlives this call and the staging session; it is removed only by a
        ' later CleanupShellExports once it is older than a day.
        File.Copy(source, target, False)
        Return target
    End Function

    Private Shared Sub CleanupShellExports()
        ' The root is normalised with GetFullPath so the parent comparison below compares paths in
        ' the same form.
        Dim shellRoot = Path.GetFullPath(Path.Combine(IO.Path.GetTempPath(), "SilaArchiveShell"))
        If Not Directory.Exists(shellRoot) Then Return
        For Each folder In Directory.GetDirectories(shellRoot)
            Dim token As Guid
            ' Only folders whose names parse as 32-digit GUIDs are considered, so anything else
            ' placed under the shell root is left alone.
            If Not Guid.TryParseExact(Path.GetFileName(folder), "N", token) Then Continue For
            ' After normalisation the folder must sit directly under shellRoot, otherwise it is
            ' skipped.
            If Not String.Equals(Path.GetDirectoryName(Path.GetFullPath(folder)), shellRoot,
                StringComparison.OrdinalIgnoreCase) Then Continue For
            Try
                ' Junctions and symbolic links are skipped so the recursive delete does not follow
                ' a link outside the temp tree.
                If (File.GetAttributes(folder) And FileAttributes.ReparsePoint) <> 0 Then Continue For
                ' Age is measured from UTC creation time: a folder created 25 hours ago is
                ' deleted, one created 23 hours ago is kept. IO and access errors are swallowed so
                ' one locked export does not stop the sweep or the constructor.
                If Directory.GetCreationTimeUtc(folder) < DateTime.UtcNow.AddDays(-1) Then Directory.Delete(folder, True)
            Catch ex As IOException
            Catch ex As UnauthorizedAccessException
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Each call makes a new GUID subfolder, so two attachments both named "scan.pdf" can be staged
    ''' side by side without overwriting.
    ''' </summary>
    Public Function NewPath(name As String) As String
        Dim unit = Path.Combine(Root, Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(unit)
        ' GetFileName drops any directory part, so "..\x\report.pdf" becomes "report.pdf" and the
        ' result stays inside the unit folder.
        Dim safe = Path.GetFileName(name)
        If String.IsNullOrWhiteSpace(safe) Then safe = "attachment.bin"
        ' Each invalid file-name character becomes an underscore, so the name is always usable on
        ' disk.
        For Each invalid In Path.GetInvalidFileNameChars()
            safe = safe.Replace(invalid, "_"c)
        Next
        Return Path.Combine(unit, safe)
    End Function

    Public Function Capture(source As String, group As String) As SilaArchiveEntry
        ' File.Exists is False for directories, so a folder path raises the same error as a
        ' missing file.
        If Not File.Exists(source) Then Throw New IOException("الملف غير موجود أو أنه مجلد.")
        ' The entry keeps the original name and a lowercased extension ("Report.PDF" gives
        ' FileType ".pdf"), while LocalPath points at the staged copy that InsertRecording later
        ' streams.
        Dim staged = NewPath(Path.GetFileName(source))
        File.Copy(source, staged, False)            ' أصل المستخدم لا يُعدّل
        Return New SilaArchiveEntry With {
            .FileName = Path.GetFileName(source),
            .FileType = Path.GetExtension(source).ToLowerInvariant(),
            .FileGroup = group,
            .LocalPath = staged,
            .SavedAt = Date.Now
        }
    End Function

    ''' <summary>
    ''' Deletes the session folder only after confirming its parent is the SilaArchive base; IO and
    ''' access errors are swallowed so Dispose never throws from cleanup.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dim base = Path.GetFullPath(Path.Combine(IO.Path.GetTempPath(), "SilaArchive"))
        If String.Equals(Path.GetDirectoryName(Path.GetFullPath(Root)), base,
            StringComparison.OrdinalIgnoreCase) Then
            Try
                If Directory.Exists(Root) Then Directory.Delete(Root, True)
            Catch ex As IOException
            Catch ex As UnauthorizedAccessException
            End Try
        End If
    End Sub
End Class

''' <summary>
''' قناة حفظ/قراءة/حذف ملفات الأرشيف. المستندات المدارة تستخدم الشكل الجدولي:
''' (IDNumber, DocumentID, DocumentType, FileName, FileType, FileGroup, FileData, QRCodeID,
'''  SaveUser, SaveDate, SaveTime, Del, DelNote, DeleteUser, DeleteDate, DeleteTime) في TblScanner،
''' أو في TblGeneralArchiveFile للأرشيف العام.
''' (DocumentID, DocumentType) هما مفتاح الربط بأي مستند.
''' </summary>
Public NotInheritable Class SilaArchiveStore
    ''' <summary>
    ''' 0 selects dbo.TblScanner and 1 selects dbo.TblGeneralArchiveFile; the constructor rejects
    ''' any other value.
    ''' </summary>
    Public ReadOnly StorageKind As Integer
    Public Property SourceKey As String = ""
    ''' <summary>
    ''' With a non-empty SourceKey, this narrows TblScanner reads to files linked to that key in
    ''' TblArchiveSourceLink and makes DemandSourceMutation check deletes and group changes.
    ''' </summary>
    Public Property RestrictSource As Boolean

    Private ReadOnly Property SourceFilter As String
        Get
            ' Yields an EXISTS clause bound to @archiveSource, which Key always supplies, or an
            ' empty string when restriction does not apply.
            Return If(RestrictSource AndAlso StorageKind = 0 AndAlso SourceKey.Length > 0,
                " AND EXISTS(SELECT 1 FROM dbo.TblArchiveSourceLink link WHERE link.FileID=TblScanner.IDNumber AND link.SourceKey=@archiveSource)", "")
        End Get
    End Property
    ''' <summary>
    ''' Called with the connection, the current transaction (Nothing on plain reads) and an action
    ''' name such as "Read", "Add", "Delete" or "Edit"; it denies by throwing.
    ''' </summary>
    Private ReadOnly accessGuard As Action(Of SqlConnection, SqlTransaction, String)
    Private ReadOnly cs As String
    Private ReadOnly _DocumentID As Long
    Private ReadOnly _DocumentType As Long
    Private ReadOnly userNo As Long

    Public ReadOnly Property DocumentID As Long
        Get
            Return _DocumentID
        End Get
    End Property

    Public ReadOnly Property DocumentType As Long
        Get
            Return _DocumentType
        End Get
    End Property

    ''' <summary>
    ''' The short form targets TblScanner with no guard, so Demand does nothing for stores built
    ''' this way.
    ''' </summary>
    Public Sub New(connectionString As String, id As Long, kind As Long, user As Long)
        Me.New(connectionString, id, kind, user, 0, Nothing)
    End Sub

    Public Sub New(connectionString As String, id As Long, kind As Long, user As Long,
                   storage As Integer, guard As Action(Of SqlConnection, SqlTransaction, String))
        ' AndAlso binds tighter than OrElse, so this rejects a storage kind outside 0..1, or kind
        ' 1 without a guard.
        If storage < 0 OrElse storage > 1 OrElse storage = 1 AndAlso guard Is Nothing Then
            Throw New ArgumentException("General archive requires an authorization guard.")
        End If
        ' The general archive is accepted only with this fixed DocumentType value.
        If storage = 1 AndAlso kind <> -2147483000 Then
            Throw New ArgumentException("Invalid general archive context.")
        End If
        StorageKind = storage
        accessGuard = guard
        cs = connectionString : _DocumentID = id : _DocumentType = kind : userNo = user
    End Sub

    Private Function SourceTable() As String
        Return If(StorageKind = 1, "dbo.TblGeneralArchiveFile", "dbo.TblScanner")
    End Function

    Friend ReadOnly Property ConnectionStringForReview As String
        Get
            Return cs
        End Get
    End Property

    Friend ReadOnly Property UserForReview As Long
        Get
            Return userNo
        End Get
    End Property

    ''' <summary>
    ''' Lets audio code run the same "Add" check on the caller's connection and transaction.
    ''' </summary>
    Friend Sub DemandAudio(c As SqlConnection, tx As SqlTransaction)
        Demand(c, tx, "Add")
    End Sub

    Private Sub Demand(c As SqlConnection, tx As SqlTransaction, action As String)
        If accessGuard IsNot Nothing Then accessGuard(c, tx, action)
    End Sub

    Private Sub DemandDocumentReadable(c As SqlConnection)
        ' The clearance check applies only to TblScanner and only when the session is restricted.
        If StorageKind <> 0 OrElse Not SilaDocumentClassification.IsRestrictedSession() Then Return
        ' If the level function is absent the query yields 0; otherwise a document level of 2
        ' against a clearance of 1 throws.
        Using r As New SqlCommand("IF OBJECT_ID(N'dbo.fnSilaDocumentReferenceLevel',N'FN') IS NULL SELECT 0 ELSE SELECT dbo.fnSilaDocumentReferenceLevel(@doc,@kind)", c)
            r.Parameters.Add("@doc", SqlDbType.BigInt).Value = DocumentID
            r.Parameters.Add("@kind", SqlDbType.BigInt).Value = DocumentType
            If Convert.ToInt32(r.ExecuteScalar(), Globalization.CultureInfo.InvariantCulture) > CInt(SilaDocumentClassification.CurrentClearance()) Then
                Throw New UnauthorizedAccessException("هذا المستند سري، ولا تملك صلاحية الاطلاع على مرفقاته.")
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Every public read and write opens here, so the "Read" guard and clearance check run before
    ''' any other work; on failure the connection is disposed before rethrowing.
    ''' </summary>
    Private Function OpenConnection() As SqlConnection
        Dim c As New SqlConnection(cs)
        c.Open()
        Try
            Demand(c, Nothing, "Read")
            DemandDocumentReadable(c)
            Return c
        Catch
            c.Dispose()
            Throw
        End Try
    End Function

    ''' <summary>
    ''' All three key parameters are added every time, so any query can append SourceFilter without
    ''' extra parameter wiring.
    ''' </summary>
    Private Sub Key(command As SqlCommand)
        command.Parameters.Add("@archiveSource", SqlDbType.NVarChar, 80).Value = SourceKey
        command.Parameters.Add("@doc", SqlDbType.BigInt).Value = DocumentID
        command.Parameters.Add("@kind", SqlDbType.BigInt).Value = DocumentType
    End Sub

    ''' <summary>
    ''' COL_LENGTH returns NULL when the column is missing, so this reports whether this database's
    ''' TblScanner has MedicalServiceID; the general archive is treated as never having it.
    ''' </summary>
    Private Function HasServiceColumn(c As SqlConnection, Optional tx As SqlTransaction = Nothing) As Boolean
        If StorageKind = 1 Then Return False
        Using q As New SqlCommand("SELECT COL_LENGTH('dbo.TblScanner','MedicalServiceID')", c, tx)
            Return Not Convert.IsDBNull(q.ExecuteScalar())
        End Using
    End Function

    Public Function List() As List(Of SilaArchiveEntry)
        Using c = OpenConnection()
            ' A typed NULL keeps the column list identical, so the reader below works against both
            ' schemas.
            Dim serviceColumn = If(HasServiceColumn(c), "MedicalServiceID", "CAST(NULL AS uniqueidentifier) AS MedicalServiceID")
            ' Newest rows come first, and soft-deleted rows (Del=1) are excluded.
            Using f As New SqlCommand("SELECT IDNumber,FileName,FileType,FileGroup,SaveDate,SaveTime," & serviceColumn & " FROM " & SourceTable() &
            " WHERE DocumentID=@doc AND DocumentType=@kind AND ISNULL(Del,0)=0" & SourceFilter &
            " ORDER BY IDNumber DESC", c)
                Key(f)
                Dim result As New List(Of SilaArchiveEntry)
                Using r = f.ExecuteReader()
                    While r.Read()
                        Dim id = Convert.ToInt64(r("IDNumber"))
                        ' Rows with a NULL FileName are older image rows: they get a display name
                        ' built from the ID with a .png extension, and ReadToFile reads their
                        ' DocumentImage column instead of FileData.
                        Dim legacyImage = Convert.IsDBNull(r("FileName"))
                        ' A missing SaveDate yields Date.MinValue, to which the time part is still
                        ' added when present.
                        Dim savedAt = If(Convert.IsDBNull(r("SaveDate")), Date.MinValue, Convert.ToDateTime(r("SaveDate")))
                        If Not Convert.IsDBNull(r("SaveTime")) Then savedAt = savedAt.Add(CType(r("SaveTime"), TimeSpan))
                        result.Add(New SilaArchiveEntry With {.IDNumber = id,
                            .FileName = If(legacyImage, "مستند " & id.ToString() & ".png", Convert.ToString(r("FileName"))),
                            .FileType = If(legacyImage, ".png", Convert.ToString(r("FileType"))),
                            .FileGroup = Convert.ToString(r("FileGroup")), .SavedAt = savedAt, .LegacyImage = legacyImage,
                            .MedicalServiceID = If(Convert.IsDBNull(r("MedicalServiceID")), Guid.Empty, CType(r("MedicalServiceID"), Guid))})
                    End While
                End Using
                Return result
            End Using
        End Using
    End Function

    Public Sub ReadToFile(entry As SilaArchiveEntry, target As String)
        Using c = OpenConnection()
            ' Uses the same deletion and source filters as List, so a file deleted or unlinked
            ' since listing produces the IOException below.
            Using q As New SqlCommand("SELECT " & If(entry.LegacyImage, "DocumentImage", "FileData") & " FROM " & SourceTable() &
            " WHERE IDNumber=@id AND DocumentID=@doc AND DocumentType=@kind AND ISNULL(Del,0)=0" & SourceFilter, c)
                Key(q)
                q.Parameters.Add("@id", SqlDbType.BigInt).Value = entry.IDNumber
                ' SequentialAccess streams the blob in chunks rather than buffering the whole row.
                Using r = q.ExecuteReader(CommandBehavior.SequentialAccess)
                    If Not r.Read() OrElse r.IsDBNull(0) Then Throw New IOException("المستند غير موجود أو لم يعد متاحًا.")
                    ' CreateNew fails if the target already exists, so callers pass a fresh path
                    ' such as one from NewPath.
                    Using output As New FileStream(target, FileMode.CreateNew, FileAccess.Write, FileShare.None)
                        Dim buffer(65535) As Byte
                        Dim offset = 0L
                        Do
                            ' Each call copies up to 65,536 bytes from offset: a 150,000-byte file
                            ' reads as 65,536, 65,536 and 18,928, then 0 ends the loop.
                            Dim count = CInt(r.GetBytes(0, offset, buffer, 0, buffer.Length))
                            If count = 0 Then Exit Do
                            output.Write(buffer, 0, count)
                            offset += count
                        Loop
                    End Using
                End Using
            End Using
        End Using
    End Sub

    Public Function AudioCaption(entry As SilaArchiveEntry) As String
        ' When no TblUser row matches, the numeric SaveUser is shown as text instead.
        Using c = OpenConnection(), q As New SqlCommand("SELECT COALESCE(u.UserName,CONVERT(nvarchar(30),f.SaveUser)),f.SaveDate,f.SaveTime FROM " & SourceTable() & " f LEFT JOIN dbo.TblUser u ON u.UserNo=f.SaveUser WHERE f.IDNumber=@id AND f.DocumentID=@doc AND f.DocumentType=@kind AND ISNULL(f.Del,0)=0", c)
            Key(q) : q.Parameters.AddWithValue("@id", CObj(entry.IDNumber))
            Using r = q.ExecuteReader()
                If Not r.Read() Then Throw New IOException("الملف لم يعد متاحًا.")
                ' Only the user name comes from the query; the name and time come from the entry,
                ' with "g" giving a short date and time in the current culture.
                Return entry.FileName & "  •  " & Convert.ToString(r(0)) & "  •  " & entry.SavedAt.ToString("g")
            End Using
        End Using
    End Function

    ''' <summary>إضافة ملف. التسجيل الصوتي يستخدم InsertRecording.</summary>
    Public Function Insert(entry As SilaArchiveEntry) As Long
        Return InsertRecording(entry, Nothing)
    End Function

    ''' <summary>يجمع INSERT الملف ومستند الصوت في عملية واحدة؛ فلا ينتج عن التسجيل إلا ملف مرتبط المصدر.</summary>
    Friend Function InsertRecording(entry As SilaArchiveEntry, recording As VelratoAudioDraft) As Long
        ' Recordings need a guard because the audio steps run the "Add" demand through it.
        If recording IsNot Nothing AndAlso accessGuard Is Nothing Then Throw New UnauthorizedAccessException("التسجيل يتطلب حارس صلاحيات السجل الحالي.")
        Using c = OpenConnection(), tx = c.BeginTransaction()
            ' النسخة المؤقتة تُفتح للقراءة فقط طوال مدة الحفظ، فلا تتغير البايتات التي تُسجل في قاعدة البيانات.
            Using snapshot As New FileStream(entry.LocalPath, FileMode.Open, FileAccess.Read, FileShare.Read)
                ' The "Add" check runs inside the transaction, so the guard sees the same
                ' uncommitted state as the insert.
                Demand(c, tx, "Add")
                If recording IsNot Nothing Then
                    Dim audio = SilaArchiveAudioStore.Receipt(c, tx, recording)
                    ' A positive receipt from the audio store ends the call with that ID and
                    ' commits without inserting a new file row.
                    If audio > 0 Then tx.Commit() : Return audio
                End If
                ' OUTPUT INSERTED.IDNumber returns the new row's ID through ExecuteScalar; save
                ' date and time come from the server clock.
                Dim ix = "INSERT " & SourceTable() & "(DocumentID,DocumentType,FileName,FileType,FileGroup," &
                    If(entry.LegacyImage, "DocumentImage", "FileData") &
                    ",QRCodeID,SaveUser,SaveDate,SaveTime,Del) OUTPUT INSERTED.IDNumber " &
                    "VALUES(@doc,@kind,@name,@type,@group,@data,@qr,@user,CAST(GETDATE() AS date),CAST(GETDATE() AS time),0)"
                Using q As New SqlCommand(ix, c, tx)
                    Key(q)
                    ' Image rows keep FileName and FileType NULL, which is how List recognises
                    ' them later.
                    q.Parameters.Add("@name", SqlDbType.NVarChar, -1).Value = If(entry.LegacyImage, CObj(DBNull.Value), entry.FileName)
                    q.Parameters.Add("@type", SqlDbType.NVarChar, -1).Value = If(entry.LegacyImage, CObj(DBNull.Value), entry.FileType)
                    q.Parameters.Add("@group", SqlDbType.NVarChar, -1).Value = entry.FileGroup
                    q.Parameters.Add("@qr", SqlDbType.NVarChar, -1).Value = entry.QRCode
                    q.Parameters.Add("@user", SqlDbType.BigInt).Value = userNo
                    ' The open FileStream is passed as the value, so SqlClient streams the
                    ' snapshot into varbinary(max).
                    q.Parameters.Add("@data", SqlDbType.VarBinary, -1).Value = snapshot
                    ' AttemptedID is set before commit so that, if the commit outcome is unknown,
                    ' Recover can look the row up by this ID.
                    entry.AttemptedID = Convert.ToInt64(q.ExecuteScalar())
                End Using
                If StorageKind = 0 AndAlso SourceKey.Length > 0 Then
                    ' An explicit source must match a registry definition that is ambiguous and
                    ' fixed to this DocumentType; otherwise the throw rolls back the insert.
                    If SilaArchiveSourceRegistry.Definitions().FirstOrDefault(Function(d) d.Key = SourceKey AndAlso d.Ambiguous AndAlso d.FixedType = DocumentType) Is Nothing Then Throw New InvalidOperationException("مصدر الأرشيف الصريح لا يطابق نوع المستند.")
                    ' The transaction-owned exclusive app lock serialises creating the link table
                    ' and inserting links; it is released at commit or rollback, and a negative
                    ' lock result raises error 51000.
                    Using mark As New SqlCommand("DECLARE @r int; EXEC @r=sys.sp_getapplock @Resource=N'Sila:ArchiveSourceLinks',@LockMode='Exclusive',@LockOwner='Transaction',@LockTimeout=10000; IF @r<0 THROW 51000,N'تعذر تثبيت مصدر الأرشيف',1; IF OBJECT_ID('dbo.TblArchiveSourceLink','U') IS NULL CREATE TABLE dbo.TblArchiveSourceLink(FileID bigint NOT NULL PRIMARY KEY,SourceKey nvarchar(80) NOT NULL,SaveUser bigint NOT NULL,CreatedAt datetime2 NOT NULL DEFAULT SYSUTCDATETIME()); INSERT dbo.TblArchiveSourceLink(FileID,SourceKey,SaveUser) VALUES(@file,@source,@user);", c, tx)
                        mark.Parameters.AddWithValue("@file", CObj(entry.AttemptedID)) : mark.Parameters.AddWithValue("@source", SourceKey) : mark.Parameters.AddWithValue("@user", CObj(userNo))
                        mark.ExecuteNonQuery()
                    End Using
                End If
                ' The review event joins the same transaction, so it exists only if the file row
                ' commits.
                SilaArchiveReviewStore.RecordEvent(c, tx, DocumentID, DocumentType, Guid.Empty, entry.AttemptedID, userNo, "إضافة ملف", entry.FileName, StorageKind)
                ' The guard is re-checked before Complete ties the recording to the new file ID,
                ' still before commit.
                If recording IsNot Nothing Then Demand(c, tx, "Add") : SilaArchiveAudioStore.Complete(c, tx, recording, entry.AttemptedID)
                tx.Commit()
                Return entry.AttemptedID
            End Using
        End Using
    End Function

    ' عند استرجاع حفظ غير مؤكد، تعاد قراءة سجل مطابق من قاعدة البيانات والتحقق من محتواه قبل
    ' إدخال جديد، فلا يتكرر الإدراج.
    Public Function Recover(entry As SilaArchiveEntry, staging As SilaArchiveStaging) As Boolean
        ' Zero means no insert reached the database, so there is nothing to recover.
        If entry.AttemptedID = 0 Then Return False
        Dim saved = List().FirstOrDefault(Function(x) x.IDNumber = entry.AttemptedID)
        ' No matching row means the insert rolled back; resetting AttemptedID lets the caller
        ' insert again.
        If saved Is Nothing Then entry.AttemptedID = 0 : Return False
        ' The check copy goes under the staging root, so Dispose removes it with the session.
        Dim check = staging.NewPath(saved.FileName)
        ReadToFile(saved, check)
        ' A mismatch throws instead of returning False, so the caller does not insert a second
        ' copy.
        If Not SameContent(check, entry.LocalPath) Then Throw New IOException("تعذر مطابقة نتيجة الحفظ السابقة؛ لن يتكرر الإدراج.")
        entry.IDNumber = saved.IDNumber
        Return True
    End Function

    Public Shared Function SameContent(first As String, second As String) As Boolean
        ' Files of different lengths are rejected before any hashing.
        If New FileInfo(first).Length <> New FileInfo(second).Length Then Return False
        Using sha = Security.Cryptography.SHA256.Create(), left As FileStream = File.OpenRead(first),
                right As FileStream = File.OpenRead(second)
            ' One SHA256 instance serves both files, since each ComputeHash call starts a fresh
            ' hash.
            Return sha.ComputeHash(left).SequenceEqual(sha.ComputeHash(right))
        End Using
    End Function

    ' يدعم الحذف الفردي الناعم (ملف واحد مع سبب الحذف) والحذف النهائي الشامل لكل ملفات السجل.
    ' إذا وُجد ملف خدمة طبية ضمن نطاق الحذف فشلت العملية كلها، فلا يُحذف جزء من الملفات بصمت.
    Public Sub Delete(id As Long, reason As String, all As Boolean)
        If DocumentID <= 0 Then Throw New InvalidOperationException("يجب تحديد السجل أولًا.")
        ' A reason is required only for a single soft delete, not for deleting all.
        If Not all AndAlso String.IsNullOrWhiteSpace(reason) Then Throw New ArgumentException("يجب إدخال سبب الحذف.")
        ' Serializable isolation keeps the checks below valid until the delete commits.
        Using c = OpenConnection(), tx = c.BeginTransaction(IsolationLevel.Serializable)
            Demand(c, tx, "Delete")
            ' Passing 0 checks every file of the record; otherwise only the named file.
            DemandSourceMutation(c, tx, If(all, 0L, id))
            If HasServiceColumn(c, tx) Then
                ' UPDLOCK and HOLDLOCK hold the checked range until commit, so a medical-service
                ' file cannot appear between this count and the delete.
                Using q As New SqlCommand("SELECT COUNT(*) FROM " & SourceTable() & " WITH(UPDLOCK,HOLDLOCK) WHERE DocumentID=@doc AND DocumentType=@kind AND MedicalServiceID IS NOT NULL" & If(all, "", " AND IDNumber=@id"), c, tx)
                    Key(q)
                    If Not all Then q.Parameters.Add("@id", SqlDbType.BigInt).Value = id
                    If Convert.ToInt32(q.ExecuteScalar()) > 0 Then Throw New InvalidOperationException("تحتوي العملية على مرفقات خدمة طبية؛ استخدم أرشيف الخدمة لحذفها وفق صلاحياتها.")
                End Using
            End If
            ' Dependent review rows are removed before the file rows when the whole record is
            ' cleared.
            If all Then SilaArchiveReviewStore.DeleteDependents(c, tx, DocumentID, DocumentType, StorageKind)
            ' Derived data is removed for the single file, or for all files when 0 is passed.
            SilaArchiveCenterSchema.DeleteDerived(c, tx, StorageKind, DocumentID, DocumentType, If(all, 0L, id))
            ' الحذف الشامل نهائي؛ الحذف الفردي ناعم بتعليم Del=1.
            Dim s = If(all, "DELETE FROM " & SourceTable() & " WHERE DocumentID=@doc AND DocumentType=@kind",
                "UPDATE " & SourceTable() & " SET Del=1,DelNote=@reason,DeleteUser=@user,DeleteDate=CAST(GETDATE() AS date),DeleteTime=CAST(GETDATE() AS time) WHERE IDNumber=@id AND DocumentID=@doc AND DocumentType=@kind AND ISNULL(Del,0)=0")
            Using q As New SqlCommand(s, c, tx)
                Key(q)
                If Not all Then
                    q.Parameters.Add("@id", SqlDbType.BigInt).Value = id
                    q.Parameters.Add("@reason", SqlDbType.NVarChar, -1).Value = reason
                    q.Parameters.Add("@user", SqlDbType.BigInt).Value = userNo
                End If
                ' A single soft delete must touch exactly one row; 0 means the file is already
                ' deleted or no longer matches, and the throw rolls back. Deleting all accepts any
                ' row count.
                If q.ExecuteNonQuery() <> 1 AndAlso Not all Then Throw New DBConcurrencyException("الملف لم يعد متاحًا للحذف.")
            End Using
            tx.Commit()
        End Using
    End Sub

    Public Function ReadGroups(serviceId As Guid) As DataTable
        ' The general archive has no groups, so an empty table with the usual columns lets callers
        ' bind the same way.
        If StorageKind = 1 Then
            Dim empty As New DataTable()
            empty.Columns.Add("GroupID", GetType(Long))
            empty.Columns.Add("GroupName", GetType(String))
            empty.Columns.Add("ParentGroupName", GetType(String))
            empty.Columns.Add("Version", GetType(Byte()))
            Return empty
        End If
        Using c = OpenConnection()
            ' EnsureSchema runs before reading so the groups tables exist on first use.
            VelratoArchiveGroups.EnsureSchema(c)
            Return VelratoArchiveGroups.Read(c, Nothing, DocumentID, DocumentType, serviceId)
        End Using
    End Function

    Public Sub ChangeGroup(action As String, name As String, replacement As String,
        selected As IList(Of SilaArchiveEntry))
        If StorageKind = 1 Then Throw New InvalidOperationException("أدر المجلدات العامة من الأرشيف الكامل.")
        ' Group changes need a saved record with positive ID and type.
        If DocumentID <= 0 OrElse DocumentType <= 0 Then Throw New InvalidOperationException("حدد سجلًا محفوظًا أولًا.")
        Using c = OpenConnection()
            VelratoArchiveGroups.EnsureSchema(c)
            ' The schema is ensured outside the transaction, and the change itself runs
            ' serializable.
            Using tx = c.BeginTransaction(IsolationLevel.Serializable)
                Demand(c, tx, "Edit")
                ' Passing 0 requires every file of the record to be linked to this source before
                ' groups change.
                DemandSourceMutation(c, tx, 0L)
                VelratoArchiveGroups.Change(c, tx, DocumentID, DocumentType, Guid.Empty,
                    userNo, action, name, replacement, selected)
                ' The event carries file ID 0 and storage kind 0, recording the action, name and
                ' replacement together.
                SilaArchiveReviewStore.RecordEvent(c, tx, DocumentID, DocumentType, Guid.Empty,
                    0L, userNo, "إدارة المجلدات", action & ": " & name & " → " & replacement, 0)
                tx.Commit()
            End Using
        End Using
    End Sub

    ''' <summary>لا تعدل أو تحذف ملفًا في dbo.TblScanner ما لم يكن مرتبطًا صراحة بمصدر هذا الأرشيف.</summary>
    Private Sub DemandSourceMutation(c As SqlConnection, tx As SqlTransaction, file As Long)
        ' Without an active source filter there is nothing to check.
        If SourceFilter.Length = 0 Then Return
        ' Counts files in scope not linked to this source key; any one of them blocks the change.
        Using q As New SqlCommand("SELECT COUNT(*) FROM dbo.TblScanner WHERE DocumentID=@doc AND DocumentType=@kind AND (@file=0 OR IDNumber=@file) AND NOT EXISTS(SELECT 1 FROM dbo.TblArchiveSourceLink link WHERE link.FileID=TblScanner.IDNumber AND link.SourceKey=@archiveSource)", c, tx)
            Key(q) : q.Parameters.AddWithValue("@file", CObj(file))
            If Convert.ToInt32(q.ExecuteScalar()) > 0 Then Throw New UnauthorizedAccessException("يتداخل هذا الأرشيف القديم مع مصدر آخر؛ استخدم شاشة المصدر لإدارة مجموعاته أو الحذف الكامل.")
        End Using
    End Sub
End Class
