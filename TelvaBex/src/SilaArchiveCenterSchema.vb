' Sets up and maintains the SQL Server objects behind the archive center. Ensure runs the
' SchemaSql script once in its own transaction. EnsureFullText then builds the full-text catalog
' and index on TblArchiveSearchPart.SearchText, so it needs that table and its
' PK_ArchiveSearchPart key to exist first. FullTextAvailable and IsFullTextFailure let callers
' probe for search support without failing on known full-text errors. DeleteDerived runs inside a
' caller's transaction and clears the side-table rows for one document's files.
Imports System.Threading

Public NotInheritable Class SilaArchiveCenterSchema

    ''' <summary>
    ''' The private constructor means no instances are made, and every member is shared.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Storage 1 selects TblGeneralArchiveFile, and any other value selects TblScanner. A file of 0
    ''' covers every file of the document. All work runs on the caller's connection and transaction,
    ''' and the caller decides whether to commit.
    ''' </summary>
    Public Shared Sub DeleteDerived(c As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction, storage As Integer, doc As Long, kind As Long, file As Long)
        Dim table = If(storage = 1, "dbo.TblGeneralArchiveFile", "dbo.TblScanner")
        ' Each table name comes from this fixed list, so concatenating it into the SQL is limited
        ' to these three names.
        For Each d In {"TblArchiveIndexJob", "TblArchiveFileMetadata", "TblArchiveAudio"}
            Using existing = VelratoArchiveSql.ArchiveCommand(c, tx, "SELECT OBJECT_ID(@name,'U')", "@name", "dbo." & d)
                ' OBJECT_ID returns NULL for a missing table, which ExecuteScalar gives back as
                ' DBNull, so tables not yet created are skipped.
                If Convert.IsDBNull(existing.ExecuteScalar()) Then Continue For
            End Using
            ' Deleting TblArchiveIndexJob rows also removes their TblArchiveSearchPart rows
            ' through the ON DELETE CASCADE key. Example: storage 1, doc 5, kind 3, file 0 clears
            ' rows with StorageKind 1 for every general archive file having DocumentID 5 and
            ' DocumentType 3.
            Using cmd = VelratoArchiveSql.ArchiveCommand(c, tx, "DELETE d FROM dbo." & d & " d JOIN " & table & " f ON f.IDNumber=d.FileID WHERE d.StorageKind=@storage AND f.DocumentID=@doc AND f.DocumentType=@kind AND (@file=0 OR f.IDNumber=@file)", "@storage", storage, "@doc", doc, "@kind", kind, "@file", [file]) : cmd.ExecuteNonQuery() : End Using
        Next
        ' TblArchiveSourceLink has no StorageKind column, so its rows are joined only to scanner
        ' files and are cleared only for storage 0.
        If storage = 0 Then
            Using existing = VelratoArchiveSql.ArchiveCommand(c, tx, "SELECT OBJECT_ID('dbo.TblArchiveSourceLink','U')")
                If Not Convert.IsDBNull(existing.ExecuteScalar()) Then
                    Using cmd = VelratoArchiveSql.ArchiveCommand(c, tx, "DELETE l FROM dbo.TblArchiveSourceLink l JOIN dbo.TblScanner f ON f.IDNumber=l.FileID WHERE f.DocumentID=@doc AND f.DocumentType=@kind AND (@file=0 OR f.IDNumber=@file)", "@doc", doc, "@kind", kind, "@file", [file]) : cmd.ExecuteNonQuery() : End Using
                End If
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Opens its own connection. Committing the transaction also releases the transaction-owned app
    ''' lock that the script takes.
    ''' </summary>
    Public Shared Sub Ensure(connectionString As String)
        Using c As New SqlClient.SqlConnection(connectionString)
            c.Open()
            Using tx = c.BeginTransaction()
                Using cmd As New SqlClient.SqlCommand(SchemaSql, c, tx)
                    ' If the script throws, Commit is skipped and disposing the transaction rolls
                    ' it back.
                    cmd.ExecuteNonQuery() : tx.Commit()
                End Using
            End Using
        End Using
    End Sub

    Public Shared ReadOnly Property SchemaSql As String
        Get
            ' Every CREATE is guarded by OBJECT_ID, so running the script again is harmless.
            ' XACT_ABORT makes any error abort the whole batch. The exclusive app lock makes
            ' concurrent callers wait up to 15000 ms, and a negative result throws error 51000.
            ' The TblSecurity column is added only when that table exists and lacks it, and WITH
            ' VALUES fills existing rows with 0.
            Return <sql><![CDATA[
SET XACT_ABORT ON;
DECLARE @lock int;
EXEC @lock=sys.sp_getapplock @Resource=N'Sila:ArchiveCenter:Schema',@LockMode='Exclusive',@LockOwner='Transaction',@LockTimeout=15000;
IF @lock<0 THROW 51000,N'الأرشيف مشغول بالتجهيز',1;
IF OBJECT_ID('dbo.TblGeneralArchiveFolder','U') IS NULL BEGIN
 CREATE TABLE dbo.TblGeneralArchiveFolder(FolderID bigint IDENTITY PRIMARY KEY,ParentID bigint NULL REFERENCES dbo.TblGeneralArchiveFolder(FolderID),Name nvarchar(255) NOT NULL,InheritPermissions bit NOT NULL DEFAULT 1,SaveUser bigint NOT NULL,CreatedAt datetime2 NOT NULL DEFAULT SYSUTCDATETIME(),Version rowversion);
 CREATE UNIQUE INDEX UX_GeneralArchiveFolder_Name ON dbo.TblGeneralArchiveFolder(ParentID,Name);
END;
IF OBJECT_ID('dbo.TblGeneralArchiveAcl','U') IS NULL
 CREATE TABLE dbo.TblGeneralArchiveAcl(FolderID bigint NOT NULL REFERENCES dbo.TblGeneralArchiveFolder(FolderID),GroupNo bigint NOT NULL,Rights int NOT NULL,PRIMARY KEY(FolderID,GroupNo),CONSTRAINT CK_GeneralArchiveRights CHECK(Rights BETWEEN 0 AND 63));
IF OBJECT_ID('dbo.TblGeneralArchiveFile','U') IS NULL BEGIN
 CREATE TABLE dbo.TblGeneralArchiveFile(IDNumber bigint IDENTITY PRIMARY KEY,DocumentID bigint NOT NULL REFERENCES dbo.TblGeneralArchiveFolder(FolderID),DocumentType bigint NOT NULL DEFAULT -2147483000,FileName nvarchar(255) NULL,FileType nvarchar(32) NULL,FileGroup nvarchar(255) NULL,FileData varbinary(max) NULL,DocumentImage varbinary(max) NULL,QRCodeID nvarchar(255) NULL,SaveUser bigint NOT NULL,SaveDate date NULL,SaveTime time NULL,Del bit NOT NULL DEFAULT 0,DelNote nvarchar(max) NULL,DeleteUser bigint NULL,DeleteDate date NULL,DeleteTime time NULL);
 CREATE INDEX IX_GeneralArchiveFile_Folder ON dbo.TblGeneralArchiveFile(DocumentID,Del,IDNumber DESC);
END;
IF OBJECT_ID('dbo.TblArchiveFileMetadata','U') IS NULL
 CREATE TABLE dbo.TblArchiveFileMetadata(StorageKind int NOT NULL,FileID bigint NOT NULL,Title nvarchar(255) NOT NULL,Description nvarchar(2000) NOT NULL,NormalizedText nvarchar(2500) NOT NULL,EditUser bigint NOT NULL,EditedAt datetime2 NOT NULL DEFAULT SYSUTCDATETIME(),Version rowversion,PRIMARY KEY(StorageKind,FileID));
IF OBJECT_ID('dbo.TblArchiveSourceLink','U') IS NULL
 CREATE TABLE dbo.TblArchiveSourceLink(FileID bigint NOT NULL PRIMARY KEY,SourceKey nvarchar(80) NOT NULL,SaveUser bigint NOT NULL,CreatedAt datetime2 NOT NULL DEFAULT SYSUTCDATETIME());
IF OBJECT_ID('dbo.TblArchiveGeneralEvent','U') IS NULL
 CREATE TABLE dbo.TblArchiveGeneralEvent(ID bigint IDENTITY PRIMARY KEY,FolderID bigint NOT NULL,FileID bigint NULL,Action nvarchar(80) NOT NULL,Description nvarchar(2000) NOT NULL,SaveUser bigint NOT NULL,CreatedAt datetime2 NOT NULL DEFAULT SYSUTCDATETIME());
IF OBJECT_ID('dbo.TblArchiveIndexJob','U') IS NULL BEGIN
 CREATE TABLE dbo.TblArchiveIndexJob(JobID uniqueidentifier NOT NULL PRIMARY KEY,StorageKind int NOT NULL,FileID bigint NOT NULL,RevisionID uniqueidentifier NOT NULL,RequestedBy bigint NOT NULL,RequestedAt datetime2 NOT NULL DEFAULT SYSUTCDATETIME(),Priority int NOT NULL DEFAULT 0,State nvarchar(20) NOT NULL DEFAULT N'Queued',NextPart int NOT NULL DEFAULT 0,ContentHash binary(32) NULL,EngineVersion nvarchar(80) NOT NULL DEFAULT N'1',Error nvarchar(1000) NOT NULL DEFAULT N'',OwnerToken uniqueidentifier NULL,LeaseUntil datetime2 NULL,UpdatedAt datetime2 NOT NULL DEFAULT SYSUTCDATETIME(),CONSTRAINT UX_ArchiveJob UNIQUE(StorageKind,FileID,RevisionID));
 CREATE INDEX IX_ArchiveIndexJob_Queue ON dbo.TblArchiveIndexJob(State,Priority DESC,RequestedAt);
END;
IF OBJECT_ID('dbo.TblArchiveSearchPart','U') IS NULL BEGIN
 CREATE TABLE dbo.TblArchiveSearchPart(PartID bigint IDENTITY NOT NULL CONSTRAINT PK_ArchiveSearchPart PRIMARY KEY,JobID uniqueidentifier NOT NULL REFERENCES dbo.TblArchiveIndexJob(JobID) ON DELETE CASCADE,Position int NOT NULL,Location nvarchar(255) NOT NULL,OriginalText nvarchar(max) NOT NULL,SearchText nvarchar(max) NOT NULL,IsOcr bit NOT NULL,Confidence real NOT NULL,CONSTRAINT UX_ArchiveSearchPart UNIQUE(JobID,Position));
END;
IF OBJECT_ID('dbo.TblSecurity','U') IS NOT NULL AND COL_LENGTH('dbo.TblSecurity','ChArchiveGeneralManage') IS NULL
 EXEC(N'ALTER TABLE dbo.TblSecurity ADD ChArchiveGeneralManage bit NOT NULL DEFAULT 0 WITH VALUES');
]]></sql>.Value
        End Get
    End Property

    ''' <summary>
    ''' Uses the caller's open connection and returns true only if full-text is installed, language
    ''' 1025 is present, and an enabled full-text index covers SearchText. Only SqlExceptions
    ''' accepted by IsFullTextFailure become False; all other errors propagate.
    ''' </summary>
    Public Shared Function FullTextAvailable(c As SqlClient.SqlConnection) As Boolean
        Try
            ' ISNULL turns a NULL service property into 0, so the check fails cleanly.
            Using cmd As New SqlClient.SqlCommand("SELECT ISNULL(FULLTEXTSERVICEPROPERTY('IsFullTextInstalled'),0)", c)
                If Convert.ToInt32(cmd.ExecuteScalar()) <> 1 Then Return False
            End Using
            Using cmd As New SqlClient.SqlCommand("SELECT CASE WHEN EXISTS(SELECT 1 FROM sys.fulltext_languages WHERE lcid=1025) AND EXISTS(SELECT 1 FROM sys.fulltext_indexes i JOIN sys.fulltext_index_columns fc ON fc.object_id=i.object_id JOIN sys.columns col ON col.object_id=fc.object_id AND col.column_id=fc.column_id WHERE i.object_id=OBJECT_ID('dbo.TblArchiveSearchPart') AND i.is_enabled=1 AND col.name=N'SearchText') THEN 1 ELSE 0 END", c)
                Return Convert.ToInt32(cmd.ExecuteScalar()) = 1
            End Using
        Catch ex As SqlClient.SqlException When IsFullTextFailure(ex)
            Return False
        End Try
    End Function

    Friend Shared Function IsFullTextFailure(ex As SqlClient.SqlException) As Boolean
        ' True when any error in the exception carries one of these fixed numbers, even if other
        ' errors are also present.
        Return ex.Errors.Cast(Of SqlClient.SqlError)().Any(Function(errorItem) {7601, 7609, 7619, 7630, 30046, 30053}.Contains(errorItem.Number))
    End Function

    Public Shared Function EnsureFullText(connectionString As String) As Boolean
        Using c As New SqlClient.SqlConnection(connectionString)
            c.Open()
            ' Returns False before taking any lock when the service or language 1025 is missing.
            Using cmd As New SqlClient.SqlCommand("SELECT CASE WHEN FULLTEXTSERVICEPROPERTY('IsFullTextInstalled')=1 AND EXISTS(SELECT 1 FROM sys.fulltext_languages WHERE lcid=1025) THEN 1 ELSE 0 END", c)
                If Convert.ToInt32(cmd.ExecuteScalar()) <> 1 Then Return False
            End Using
            ' No transaction is opened here, so the lock is owned by the session and must be
            ' released explicitly below. If the lock is not granted within 15000 ms, error 51000
            ' is thrown and nothing is created.
            Using lock As New SqlClient.SqlCommand("DECLARE @r int; EXEC @r=sys.sp_getapplock @Resource=N'Sila:ArchiveCenter:FullText',@LockMode='Exclusive',@LockOwner='Session',@LockTimeout=15000; IF @r<0 THROW 51000,N'فهرس البحث مشغول',1;", c) : lock.ExecuteNonQuery() : End Using
            Try
                ' The catalog is created accent-insensitive, and only if absent, so an existing
                ' catalog keeps its settings.
                Using cmd As New SqlClient.SqlCommand("IF NOT EXISTS(SELECT 1 FROM sys.fulltext_catalogs WHERE name=N'SilaArchiveSearch') CREATE FULLTEXT CATALOG SilaArchiveSearch WITH ACCENT_SENSITIVITY=OFF;", c) : cmd.ExecuteNonQuery() : End Using
                ' Keyed on the primary key from SchemaSql, with automatic change tracking and no
                ' stoplist. The index is skipped if one already exists, even with different
                ' options.
                Using cmd As New SqlClient.SqlCommand("IF NOT EXISTS(SELECT 1 FROM sys.fulltext_indexes WHERE object_id=OBJECT_ID('dbo.TblArchiveSearchPart')) CREATE FULLTEXT INDEX ON dbo.TblArchiveSearchPart(SearchText LANGUAGE 1025) KEY INDEX PK_ArchiveSearchPart ON SilaArchiveSearch WITH CHANGE_TRACKING AUTO,STOPLIST=OFF;", c) : cmd.ExecuteNonQuery() : End Using
                ' Re-probing reports the real index state rather than assuming the creates
                ' succeeded.
                Return FullTextAvailable(c)
            Finally
                ' Finally releases the session lock even when a create statement fails.
                Using cmd As New SqlClient.SqlCommand("EXEC sys.sp_releaseapplock @Resource=N'Sila:ArchiveCenter:FullText',@LockOwner='Session'", c) : cmd.ExecuteNonQuery() : End Using
            End Try
        End Using
    End Function
End Class
