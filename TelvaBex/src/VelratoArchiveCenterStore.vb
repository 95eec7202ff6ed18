' Mediates reading, writing, searching and sharing of archived files. Files live either against
' business records (storage kind 0, rows of TblScanner) or in a general folder tree (storage kind
' 1). Most entry points open a connection, build a principal and call PrepareQuery to load the
' caller's visible general folders into a temp table. They then filter the UNION ALL population
' that AuthorizedSql builds, and ReadFile and AuthorizeScope add per-action checks on top.
' PrepareQuery must run on the same connection before any SQL that embeds AuthorizedSql. The
' session guard runs when a connection opens, when a principal is built, and again before several
' results are returned.
Imports System.Data.SqlClient
Imports System.IO

''' <summary>The sole server-authorized archive access boundary.</summary>
Partial Public Class VelratoArchiveCenterStore
    Public ReadOnly ConnectionString As String
    ''' <summary>
    ''' Zero is treated throughout as an unrestricted user: ScopePredicate adds nothing,
    ''' EffectiveFolderRights returns All, and ReadUnresolvedSources admits only it.
    ''' </summary>
    Public ReadOnly UserID As Long
    ''' <summary>
    ''' Passed unchanged into each SilaArchivePrincipal this store builds, and into the store that
    ''' CreateIndexScope creates.
    ''' </summary>
    Private ReadOnly licensing As Func(Of String, Boolean)
    ''' <summary>
    ''' Invoked before connections open, before each principal is built and before several results
    ''' are returned; an exception it throws propagates and aborts the operation in progress.
    ''' </summary>
    Private ReadOnly sessionGuard As Action
    ''' <summary>
    ''' Writes the bytes of one authorized file to a fresh staging path and returns that path.
    ''' Access is checked through ReadFile with View, or with Export when export is True, both
    ''' before and after writing. The content source is chosen in order: a requested revision
    ''' through the review store, a medical service attachment, or the raw value from
    ''' TblGeneralArchiveFile or TblScanner.
    ''' </summary>
    Public Function Materialize(reference As VelratoArchiveFileRef, staging As SilaArchiveStaging, Optional export As Boolean = False) As String
        Dim archiveFile = ReadFile(reference, If(export, SilaArchiveFolderRights.Export, SilaArchiveFolderRights.View))
        ' The staging path is first named after the current file name; a revision replaces it with
        ' the revision's own name below.
        Dim path = staging.NewPath(archiveFile.FileName)
        If reference.RevisionID <> Guid.Empty Then
            ' The review store receives AuthorizeScope as its callback, bound to the verified
            ' file, so any check it makes for an action runs against the stored record identity.
            Dim reviews = New SilaArchiveReviewStore(ConnectionString, archiveFile.DocumentID, archiveFile.DocumentType, UserID, archiveFile.ServiceID, Sub(c, tx, action) AuthorizeScope(c, tx, archiveFile, action), CInt(archiveFile.Storage))
            Using connection = OpenConnection()
                ' The revision name is looked up with the file's storage kind and ID, so a
                ' revision ID that belongs to another file yields no row.
                Using command = VelratoArchiveSql.ArchiveCommand(connection, Nothing, "SELECT FileName FROM dbo.TblArchiveRevision WHERE StorageKind=@storage AND FileID=@file AND RevisionID=@revision", "@storage", CInt(archiveFile.Storage), "@file", archiveFile.FileID, "@revision", reference.RevisionID)
                    Dim revisedName = Convert.ToString(command.ExecuteScalar())
                    ' ExecuteScalar gives Nothing when no row matches, and Convert.ToString turns
                    ' that, or a database null, into an empty string, so a missing revision ends
                    ' here with an IOException.
                    If revisedName.Length = 0 Then Throw New IOException("الإصدار غير متاح.")
                    path = staging.NewPath(revisedName)
                End Using
            End Using
            ' Runs after the lookup connection is closed; the review store writes the revision
            ' content to the renamed path.
            reviews.MaterializeRevision(archiveFile.FileID, reference.RevisionID, path)
        ElseIf archiveFile.ServiceID <> Guid.Empty Then
            ' Service files are read through the medical service layer with this user's execution
            ' context, not from the archive tables directly.
            File.WriteAllBytes(path, MedicalServiceExecutionService.ReadAttachment(MedicalServiceExecutionService.LoadContext(ConnectionString, archiveFile.ServiceID, UserID), archiveFile.FileID, UserID))
        Else
            Using connection = OpenConnection()
                ' Storage kind General reads the general archive table; every other kind reads
                ' TblScanner.
                Dim table = If(archiveFile.Storage = SilaArchiveStorageKind.General, "dbo.TblGeneralArchiveFile", "dbo.TblScanner")
                ' The CASE picks the image column for rows without a file name and the binary data
                ' column otherwise; ID, document and type must all match the verified reference,
                ' and rows flagged deleted are excluded.
                Using command = VelratoArchiveSql.ArchiveCommand(connection, Nothing, "SELECT CASE WHEN FileName IS NULL THEN CONVERT(varbinary(max),DocumentImage) ELSE FileData END FROM " & table & " WHERE IDNumber=@file AND DocumentID=@doc AND DocumentType=@kind AND ISNULL(Del,0)=0", "@file", archiveFile.FileID, "@doc", archiveFile.DocumentID, "@kind", archiveFile.DocumentType)
                    ' SequentialAccess streams the single column in chunks instead of loading the
                    ' whole value, which is why it is read only through GetBytes with a growing
                    ' offset.
                    Using reader = command.ExecuteReader(CommandBehavior.SequentialAccess)
                        ' No row, or a null content column, is reported as an unavailable file
                        ' before any file is created.
                        If Not reader.Read() OrElse reader.IsDBNull(0) Then Throw New IOException("الملف غير متاح.")
                        ' CreateNew makes the open fail rather than overwrite when a file already
                        ' exists at the path.
                        Using target = File.Open(path, FileMode.CreateNew, FileAccess.Write, FileShare.None)
                            ' A VB array bound of 65535 gives a 65536-byte buffer; the first chunk
                            ' is read before the loop, so an empty value writes an empty file.
                            Dim buffer(65535) As Byte, offset As Long = 0, count = reader.GetBytes(0, offset, buffer, 0, buffer.Length)
                            Do While count <> 0
                                ' Example: a 150000-byte value arrives as 65536, 65536 and 18928
                                ' bytes; GetBytes at offset 150000 then returns 0 and the loop
                                ' ends.
                                target.Write(buffer, 0, CInt(count)) : offset += count : count = reader.GetBytes(0, offset, buffer, 0, buffer.Length)
                            Loop
                        End Using
                    End Using
                End Using
            End Using
        End If
        ' The result of this second ReadFile is discarded. It re-runs the same access check after
        ' the content is written, so access lost during the copy raises an exception instead of
        ' returning a path.
        ReadFile(reference, If(export, SilaArchiveFolderRights.Export, SilaArchiveFolderRights.View)) : Return path
    End Function
    ''' <summary>General-archive moves carry revision, note and review history with the identity.</summary>
    Public Sub MoveGeneralFiles(files As IEnumerable(Of VelratoArchiveFileRef), targetFolder As Long)
        ' The input is materialized once so the storage check and the move loop see the same
        ' files.
        Dim selectedFiles = files.ToList()
        ' A single record-attached file rejects the whole batch before a connection is opened.
        If selectedFiles.Any(Function([file]) [file].Storage <> SilaArchiveStorageKind.General) Then Throw New InvalidOperationException("لا يسمح بنقل المرفق بين مستندين أو بين المستندات والأرشيف العام.")
        ' Serializable isolation with a single Commit at the end means either every file and its
        ' history rows move, or none do.
        Using connection = OpenConnection(), transaction = connection.BeginTransaction(IsolationLevel.Serializable)
            Dim owner = Principal(connection, transaction)
            ' The target needs View and Add once; each source folder is checked inside the loop
            ' because files may come from different folders.
            SilaArchiveGeneralAccess.Demand(connection, transaction, owner, targetFolder, SilaArchiveFolderRights.View Or SilaArchiveFolderRights.Add)
            For Each [file] In selectedFiles
                ' Moving out of a folder requires View, Edit and Delete on that file's source
                ' folder.
                SilaArchiveGeneralAccess.Demand(connection, transaction, owner, [file].DocumentID, SilaArchiveFolderRights.View Or SilaArchiveFolderRights.Edit Or SilaArchiveFolderRights.Delete)
                ' The caller's source folder stays in the WHERE clause, so a file already moved,
                ' deleted or never in that folder changes zero rows.
                Using command = VelratoArchiveSql.ArchiveCommand(connection, transaction, "UPDATE dbo.TblGeneralArchiveFile SET DocumentID=@target WHERE IDNumber=@file AND DocumentID=@source AND ISNULL(Del,0)=0", "@target", targetFolder, "@source", [file].DocumentID, "@file", [file].FileID)
                    ' Anything other than exactly one row throws; Commit is then never reached,
                    ' and disposing the transaction rolls back moves already made in this batch.
                    If command.ExecuteNonQuery() <> 1 Then Throw New DBConcurrencyException("تغير المجلد أو الملف؛ حدّث القائمة.")
                End Using
                ' Revisions, notes and review events are keyed by DocumentID too, so they move
                ' with the file; StorageKind=1 limits this to general-archive rows. Zero affected
                ' rows is accepted here.
                For Each table In {"TblArchiveRevision", "TblArchiveNote", "TblArchiveReviewEvent"}
                    Using moved = VelratoArchiveSql.ArchiveCommand(connection, transaction, "UPDATE dbo." & table & " SET DocumentID=@target WHERE StorageKind=1 AND FileID=@file AND DocumentID=@source", "@target", targetFolder, "@file", [file].FileID, "@source", [file].DocumentID)
                        moved.ExecuteNonQuery()
                    End Using
                Next
                ' The audit row is written under the target folder and records the source folder
                ' ID in its description.
                GeneralEvent(connection, transaction, targetFolder, [file].FileID, "نقل ملف", "من مجلد " & [file].DocumentID.ToString())
            Next
            transaction.Commit()
        End Using
    End Sub
    ''' <summary>Administrative rights coverage with explicit “no right” visibility; the server stays the trust boundary.</summary>
    Public Function ReadFolderAccess(folder As Long) As DataTable
        Using connection = OpenConnection()
            Dim owner = Principal(connection, Nothing)
            SilaArchiveGeneralAccess.Demand(connection, Nothing, owner, folder, SilaArchiveFolderRights.Manage)
            Dim catalog = Columns(connection, Nothing)
            ' When TblSecurity lacks GroupName, the group number converted to text is shown as the
            ' name.
            Dim groupName = If(Has(catalog, "TblSecurity", "GroupName"), "s.GroupName", "CONVERT(nvarchar(40),s.GroupNo)")
            Return VelratoArchiveSql.ArchiveTable(connection, Nothing, "SELECT s.GroupNo," & groupName & " AS GroupName,ISNULL(a.Rights,0) AS Rights FROM dbo.TblSecurity s LEFT JOIN dbo.TblGeneralArchiveAcl a ON a.GroupNo=s.GroupNo AND a.FolderID=@folder ORDER BY s.GroupNo", "@folder", folder)
        End Using
    End Function
    ''' <summary>Effective rights of the caller's group; broken inheritance is read from the folder itself or its nearest explicit ancestor.</summary>
    Public Function EffectiveFolderRights(folder As Long) As SilaArchiveFolderRights
        Using connection = OpenConnection()
            Dim owner = Principal(connection, Nothing)
            ' User zero receives every right without querying the folder tree.
            If owner.UserID = 0 Then Return SilaArchiveFolderRights.All
            ' The CTE walks upward from every folder and follows ParentID only while the current
            ' row still inherits, stopping after 99 steps. The final filter keeps, for the
            ' requested folder, the ancestor that breaks inheritance, or the root, and reads that
            ' folder's ACL for the caller's group. Example: folder 7 inherits from 4, which has
            ' InheritPermissions=0, so the rights come from folder 4's ACL row.
            Using command = VelratoArchiveSql.ArchiveCommand(connection, Nothing, "WITH chain AS (SELECT FolderID,FolderID AS AncestorID,ParentID,InheritPermissions,0 AS Depth FROM dbo.TblGeneralArchiveFolder UNION ALL SELECT x.FolderID,p.FolderID,p.ParentID,p.InheritPermissions,x.Depth+1 FROM chain x JOIN dbo.TblGeneralArchiveFolder p ON p.FolderID=x.ParentID WHERE x.InheritPermissions=1 AND x.Depth<99) SELECT a.Rights FROM chain x JOIN dbo.TblGeneralArchiveAcl a ON a.FolderID=x.AncestorID AND a.GroupNo=@group WHERE x.FolderID=@folder AND (x.InheritPermissions=0 OR x.ParentID IS NULL)", "@group", owner.GroupID, "@folder", folder)
                Dim rights As Integer
                Using reader = command.ExecuteReader()
                    ' Several rows are combined with Or; with no matching ACL row the result stays
                    ' 0, the empty flag set.
                    Do While reader.Read() : rights = rights Or reader.GetInt32(0) : Loop
                End Using
                Return CType(rights, SilaArchiveFolderRights)
            End Using
        End Using
    End Function
    ''' <summary>Creation right includes seeing the selected parent; both remain server-authoritative.</summary>
    Public Function HasFolderRight(folder As Long, right As SilaArchiveFolderRights) As Boolean
        Using connection = OpenConnection()
            ' View is always added to the requested right, so the folder must appear among the
            ' folders where the caller holds both.
            Return SilaArchiveGeneralAccess.AllowedFolders(connection, Nothing, Principal(connection, Nothing), right Or SilaArchiveFolderRights.View).AsEnumerable().Any(Function(row) CType(row("FolderID"), Long) = folder)
        End Using
    End Function
    ''' <summary>New root folders remain a narrow administrative acquisition path.</summary>
    Public Function CanCreateRoot() As Boolean
        Using connection = OpenConnection()
            ' The same permission that CreateFolder demands when the parent is 0.
            Return Principal(connection, Nothing).Permission("ChArchiveGeneralManage")
        End Using
    End Function
    ''' <summary>Queues content extraction only for files the caller may edit at their current revision.</summary>
    Public Function RequestIndex(files As IEnumerable(Of VelratoArchiveFileRef), Optional priority As Integer = 0) As Integer
        Using check = OpenConnection()
            ' Full-text availability is checked once, on a short-lived connection, before any file
            ' is handled; when it is missing, nothing is queued.
            If Not SilaArchiveCenterSchema.FullTextAvailable(check) Then Throw New InvalidOperationException("بحث المحتوى غير متاح؛ يلزم تجهيز مكوّن Full-Text في قاعدة الشركة. الملفات المحفوظة والبحث بالبيانات متاحان.")
        End Using
        Dim queued = 0
        For Each requested In files
            ' Each file must be visible and editable. A failure throws and stops the loop, but
            ' jobs already committed for earlier files stay queued.
            Dim reference = ReadFile(requested, SilaArchiveFolderRights.Edit)
            ' Files that the audio player reports as supported are skipped and not counted.
            If VelratoArchiveAudioPlayer.Supports(reference.FileName) Then Continue For
            Using connection = OpenConnection(), transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                ' Scope is checked again inside the per-file transaction, on top of the ReadFile
                ' check made on a separate connection.
                AuthorizeScope(connection, transaction, reference, "Edit")
                ' UPDLOCK and HOLDLOCK keep the existence check and the insert atomic against
                ' concurrent requests for the same storage kind, file and revision. An existing
                ' job is reset to Queued only from Failed, Cancelled, Paused or Unsupported; jobs
                ' in any other state are left untouched.
                Using command = VelratoArchiveSql.ArchiveCommand(connection, transaction, "IF NOT EXISTS(SELECT 1 FROM dbo.TblArchiveIndexJob WITH(UPDLOCK,HOLDLOCK) WHERE StorageKind=@storage AND FileID=@file AND RevisionID=@revision) INSERT dbo.TblArchiveIndexJob(JobID,StorageKind,FileID,RevisionID,RequestedBy,Priority) VALUES(NEWID(),@storage,@file,@revision,@user,@priority); " & "ELSE UPDATE dbo.TblArchiveIndexJob SET State=N'Queued',Error=N'',RequestedBy=@user,RequestedAt=SYSUTCDATETIME(),Priority=@priority WHERE StorageKind=@storage AND FileID=@file AND RevisionID=@revision AND State IN(N'Failed',N'Cancelled',N'Paused',N'Unsupported');", "@storage", CInt(reference.Storage), "@file", reference.FileID, "@revision", requested.RevisionID, "@user", UserID, "@priority", priority)
                    ' ExecuteNonQuery reports 1 for an insert or a reset and 0 when an existing
                    ' job was left alone. Math.Max keeps a negative report from lowering the
                    ' total, so the result counts only jobs actually queued or requeued.
                    queued += Math.Max(0, command.ExecuteNonQuery())
                End Using
                transaction.Commit()
            End Using
        Next
        Return queued
    End Function
    ''' <summary>
    ''' Lists the caller's own index requests, newest first. They are joined against the authorized
    ''' population, so jobs for files the caller can no longer see drop out of the list.
    ''' </summary>
    Public Function ReadIndexJobs() As DataTable
        Using connection = OpenConnection()
            Dim user = Principal(connection, Nothing)
            PrepareQuery(connection, user)
            Using command = QueryCommand(connection, user, "SELECT j.JobID,x.FileName,j.State,j.NextPart,j.Error,j.UpdatedAt FROM dbo.TblArchiveIndexJob j JOIN (" & AuthorizedSql(connection, user) & ") x ON x.StorageKind=j.StorageKind AND x.FileID=j.FileID WHERE j.RequestedBy=@user ORDER BY j.RequestedAt DESC"), adapter = New SqlDataAdapter(command)
                ' The session guard runs after the data is loaded and just before it is returned.
                Dim table As New DataTable : adapter.Fill(table) : sessionGuard.Invoke() : Return table
            End Using
        End Using
    End Function
    ''' <summary>Lets the requester pause, resume, reprioritize-by-queueing, or cancel an extraction job.</summary>
    Public Sub SetIndexState(job As Guid, state As String)
        ' Only these three target states are accepted, and the comparison is case-sensitive.
        If Not {"Paused", "Queued", "Cancelled"}.Contains(state) Then Throw New ArgumentException("حالة غير صالحة.")
        Using connection = OpenConnection()
            Dim user = Principal(connection, Nothing)
            PrepareQuery(connection, user)
            ' Clearing OwnerToken and LeaseUntil drops any claim held on the job. The update also
            ' requires that the job belongs to the caller, refers to a file still visible to them,
            ' and is not Ready or Partial.
            Using command = QueryCommand(connection, user, "UPDATE j SET State=@state,OwnerToken=NULL,LeaseUntil=NULL,UpdatedAt=SYSUTCDATETIME() FROM dbo.TblArchiveIndexJob j JOIN (" & AuthorizedSql(connection, user) & ") x ON x.StorageKind=j.StorageKind AND x.FileID=j.FileID WHERE j.JobID=@job AND j.RequestedBy=@user AND j.State NOT IN(N'Ready',N'Partial')")
                command.Parameters.AddWithValue("@job", job) : command.Parameters.AddWithValue("@state", state)
                ' Zero rows, whether from a wrong owner, lost visibility, a finished job or an
                ' unknown ID, all end in the same exception.
                If command.ExecuteNonQuery() <> 1 Then Throw New InvalidOperationException("الطلب لم يعد قابلًا لهذا الإجراء.")
            End Using
        End Using
    End Sub
    ''' <summary>
    ''' Builds a SQL expression that replaces null with an empty string and lowercases the value
    ''' under a binary collation. It then maps each character of source to the character at the same
    ''' position in target and removes the mark characters. modern selects TRANSLATE, which requires
    ''' source and target of equal length; otherwise a chain of nested REPLACE calls produces the
    ''' same mapping.
    ''' </summary>
    Private Shared Function NormalizedSql(expression As String, Optional modern As Boolean = True) As String
        ' Every mark maps to the filler character, padded to the number of marks, so source and
        ' target keep equal lengths and the filler can then be removed in one REPLACE.
        Dim marks = "ًٌٍَُِّْٰ", source = "أإآٱى٠١٢٣٤٥٦٧٨٩۰۱۲۳۴۵۶۷۸۹" & marks, target = "ااااي01234567890123456789" & "ـ".PadRight(marks.Length, "ـ"c)
        Dim value = "LOWER(ISNULL(" & expression & ",N'') COLLATE Latin1_General_100_BIN2)"
        If modern Then Return "REPLACE(TRANSLATE(" & value & ",N'" & source & "',N'" & target & "'),N'ـ',N'')"
        ' The legacy path nests one REPLACE per character, so the generated SQL grows with the
        ' length of source.
        For i = 0 To source.Length - 1 : value = "REPLACE(" & value & ",N'" & source(i) & "',N'" & target(i) & "')" : Next
        ' Removes the filler character and each mark; the loop above already mapped the marks to
        ' the filler, so this clears whatever remains.
        For Each mark In "ـًٌٍَُِّْٰ" : value = "REPLACE(" & value & ",N'" & mark & "',N'')" : Next
        Return value
    End Function
    ''' <summary>General and complete-record search over the server-authorized visible population.</summary>
    Public Function Search(request As VelratoArchiveSearchRequest) As VelratoArchiveSearchPage
        ' When the first attempt fails with an error that the schema helper classifies as a
        ' full-text failure, the whole search is rebuilt without content matching; other SQL
        ' errors propagate.
        Try : Return SearchCore(request, True) : Catch ex As SqlException When SilaArchiveCenterSchema.IsFullTextFailure(ex) : Return SearchCore(request, False) : End Try
    End Function
    ''' <summary>
    ''' Builds one multi-statement batch that materializes the visible population into temp tables,
    ''' optionally gathers full-text hits, and ranks matches into #ArchiveMatches. It returns a
    ''' total count followed by a 50-row page. Every temp table lives on this connection, after
    ''' PrepareQuery has filled #ArchiveAllowedFolder.
    ''' </summary>
    Private Function SearchCore(request As VelratoArchiveSearchRequest, allowContent As Boolean) As VelratoArchiveSearchPage
        ' A null request or a negative page is rejected before any connection is opened.
        If request Is Nothing OrElse request.Page < 0 Then Throw New ArgumentException("طلب بحث غير صالح.")
        Dim terms = VelratoArchiveSearchText.Terms(request.Text)
        Using connection = OpenConnection()
            Dim user = Principal(connection, Nothing) : PrepareQuery(connection, user)
            ' Content search is offered only when the caller allows it and the database currently
            ' reports full-text as available.
            Dim page As New VelratoArchiveSearchPage With {.ContentSearchAvailable = allowContent AndAlso SilaArchiveCenterSchema.FullTextAvailable(connection)}
            ' query decides whether any content SQL is generated; an empty full-text query turns
            ' it off.
            Dim fullQuery = VelratoArchiveSearchText.FullTextQuery(request.Text), query = page.ContentSearchAvailable AndAlso fullQuery.Length > 0
            ' Characters that are neither letters, digits nor whitespace become spaces, and the
            ' trimmed term is wrapped in double quotes for CONTAINS.
            Dim quoteTerm = Function(term As String) """" & Text.RegularExpressions.Regex.Replace(term, "[^\p{L}\p{N}\s]", " ").Trim() & """"
            ' A term made only of punctuation quotes to an empty phrase. That disables content
            ' search for the whole request, so an empty phrase never reaches CONTAINS.
            Dim searchTerms = terms.Select(quoteTerm).ToArray() : If searchTerms.Any(Function(t) t = """""") Then query = False
            ' Copying the authorized union into #VisibleArchive once lets every later statement
            ' join a small indexed table instead of re-evaluating the union.
            Dim sql As New Text.StringBuilder("SELECT x.* INTO #VisibleArchive FROM (" & AuthorizedSql(connection, user) & ") x;")
            sql.Append("CREATE UNIQUE CLUSTERED INDEX IX_VisibleArchive ON #VisibleArchive(StorageKind,FileID);")
            ' VersionNumber counts revisions from 1 in Sequence order and Recency counts from the
            ' newest, so Recency=1 picks the latest revision. A revision is kept only when its
            ' document, type and service match the visible file.
            sql.Append("SELECT r.StorageKind,r.FileID,r.RevisionID,ROW_NUMBER() OVER(PARTITION BY r.StorageKind,r.FileID ORDER BY r.Sequence) AS VersionNumber,ROW_NUMBER() OVER(PARTITION BY r.StorageKind,r.FileID ORDER BY r.Sequence DESC) AS Recency INTO #VisibleRevisions " & "FROM dbo.TblArchiveRevision r JOIN #VisibleArchive a ON a.StorageKind=r.StorageKind AND a.FileID=r.FileID AND a.DocumentID=r.DocumentID AND a.DocumentType=r.DocumentType AND ISNULL(a.ServiceID,CAST(0x0 AS uniqueidentifier))=r.ServiceID;" & "CREATE UNIQUE CLUSTERED INDEX IX_VisibleRevisions ON #VisibleRevisions(StorageKind,FileID,Recency);")
            If query Then
                ' #ContentHits keeps every part that matches any term, for index jobs in Ready or
                ' Partial state. HitOrder 1 is the first non-OCR part by position when one exists,
                ' because IsOcr sorts false first.
                sql.Append("SELECT job.JobID,part.PartID,part.Location,part.IsOcr,ROW_NUMBER() OVER(PARTITION BY job.JobID ORDER BY part.IsOcr,part.Position) AS HitOrder INTO #ContentHits FROM dbo.TblArchiveIndexJob job JOIN #VisibleArchive allowed ON allowed.StorageKind=job.StorageKind AND allowed.FileID=job.FileID JOIN dbo.TblArchiveSearchPart part ON part.JobID=job.JobID WHERE job.State IN(N'Ready',N'Partial') AND CONTAINS(part.SearchText,@ftAny);" & "CREATE INDEX IX_ContentHits ON #ContentHits(JobID,HitOrder);")
                If terms.Length > 1 Then
                    sql.Append("CREATE TABLE #ContentTermHits(JobID uniqueidentifier NOT NULL,TermIndex int NOT NULL,PRIMARY KEY(JobID,TermIndex));")
                    ' One INSERT per term records which jobs match that term, limited to jobs that
                    ' already have an any-term hit; the WHERE clause below uses this to demand
                    ' every term.
                    For t = 0 To terms.Length - 1 : sql.Append("INSERT #ContentTermHits SELECT DISTINCT part.JobID," & t.ToString() & " FROM dbo.TblArchiveSearchPart part JOIN #ContentHits hits ON hits.JobID=part.JobID AND hits.HitOrder=1 WHERE CONTAINS(part.SearchText,@ftTerm" & t.ToString() & ");") : Next
                End If
            End If
            ' Example: a ServerVersion of 14.00.1000 gives major version 14, which selects the
            ' TRANSLATE form; 13 or below uses nested REPLACE.
            Dim modern = Integer.Parse(connection.ServerVersion.Split("."c)(0)) >= 14
            ' The title falls back to the file name when the metadata title is null or empty. The
            ' combined key concatenates file name, metadata, group, sheet, source, record title
            ' and document ID, and CONCAT treats nulls as empty.
            Dim titleKey = NormalizedSql("COALESCE(NULLIF(m.Title,N''),x.FileName)", modern), nameKey = NormalizedSql("x.FileName", modern), descriptionKey = NormalizedSql("m.Description", modern), allKey = NormalizedSql("CONCAT(x.FileName,N' ',m.Title,N' ',m.Description,N' ',x.GroupName,N' ',x.SheetName,N' ',x.SourceName,N' ',x.RecordTitle,N' ',x.DocumentID)", modern)
            ' Normalized keys are computed once per visible file into #ArchiveMetadata; the LEFT
            ' JOIN keeps files that have no metadata row.
            sql.Append("SELECT x.StorageKind,x.FileID,m.Title,m.Description," & titleKey & " AS SearchTitle," & nameKey & " AS SearchName," & allKey & " AS SearchMetadata INTO #ArchiveMetadata FROM #VisibleArchive x LEFT JOIN dbo.TblArchiveFileMetadata m ON m.StorageKind=x.StorageKind AND m.FileID=x.FileID;" & "CREATE UNIQUE CLUSTERED INDEX IX_ArchiveMetadata ON #ArchiveMetadata(StorageKind,FileID);")
            ' From here on the key names refer to the precomputed columns of #ArchiveMetadata
            ' instead of the normalization expressions, so later predicates do not repeat the
            ' work.
            titleKey = "m.SearchTitle" : nameKey = "m.SearchName" : allKey = "m.SearchMetadata"
            sql.Append("SELECT x.*,COALESCE(NULLIF(m.Title,N''),x.FileName) AS Title,ISNULL(m.Description,N'') AS Description,ISNULL(r.RevisionID,CAST(0x0 AS uniqueidentifier)) AS RevisionID,ISNULL(r.VersionNumber,0) AS VersionNumber,ISNULL(j.State,N'NotRequested') AS SearchState,")
            ' Without content search, the content columns are filled with typed constants so that
            ' both shapes of #ArchiveMatches have the same columns.
            sql.Append(If(query, "ISNULL(p.Location,N'') AS Location,p.PartID AS MatchedPartID,N'' AS Snippet,ISNULL(p.IsOcr,0) AS IsOcr,", "N'' AS Location,CAST(NULL AS bigint) AS MatchedPartID,N'' AS Snippet,CAST(0 AS bit) AS IsOcr,"))
            ' Each term must appear in the combined metadata key; with no terms the condition is
            ' always true.
            Dim contextTerms = If(terms.Length = 0, "1=1", String.Join(" AND ", terms.Select(Function(t, i) "CHARINDEX(@term" & i & "," & allKey & ")>0")))
            ' Rank 0 is an exact normalized match of title or file name, rank 1 means every term
            ' occurs in the title, and rank 2 means every term occurs in the combined metadata.
            ' Example: terms A and B both in the description but not in the title give rank 2.
            sql.Append("CASE WHEN " & titleKey & "=@query OR " & nameKey & "=@query THEN 0 WHEN " & String.Join(" AND ", If(terms.Length = 0, {"1=1"}, terms.Select(Function(t, i) "CHARINDEX(@term" & i & "," & titleKey & ")>0").ToArray())) & " THEN 1 WHEN " & contextTerms)
            ' With content search, remaining rows rank 3 when the first content hit is non-OCR and
            ' 4 otherwise; without content search they fall to 5.
            sql.Append(If(query, " THEN 2 WHEN p.IsOcr=0 THEN 3 ELSE 4", " THEN 2 ELSE 5") & " END AS MatchRank ")
            sql.Append("INTO #ArchiveMatches FROM #VisibleArchive x JOIN #ArchiveMetadata m ON m.StorageKind=x.StorageKind AND m.FileID=x.FileID ")
            Dim history = "SELECT RevisionID,VersionNumber FROM #VisibleRevisions WHERE StorageKind=x.StorageKind AND FileID=x.FileID"
            ' With history requested, each file yields a base row with version 0 plus one row per
            ' visible revision. Otherwise only the latest revision is joined, and a file without
            ' revisions keeps version 0 through ISNULL.
            If request.IncludeHistory Then sql.Append("CROSS APPLY(SELECT CAST(0x0 AS uniqueidentifier) AS RevisionID,CAST(0 AS bigint) AS VersionNumber UNION ALL SELECT RevisionID,VersionNumber FROM (" & history & ") allr) r ") Else sql.Append("LEFT JOIN #VisibleRevisions r ON r.StorageKind=x.StorageKind AND r.FileID=x.FileID AND r.Recency=1 ")
            ' Index jobs are matched to the exact revision of each row, so SearchState describes
            ' that revision's job.
            sql.Append("LEFT JOIN dbo.TblArchiveIndexJob j ON j.StorageKind=x.StorageKind AND j.FileID=x.FileID AND j.RevisionID=ISNULL(r.RevisionID,CAST(0x0 AS uniqueidentifier)) ")
            ' Only the first-ranked part of that job is joined, so each match row stays single.
            If query Then sql.Append("LEFT JOIN #ContentHits p ON p.JobID=j.JobID AND p.HitOrder=1 ")
            ' By default a row qualifies when every term is in its metadata or its job had any
            ' content hit.
            Dim searchWhere = contextTerms & If(query, " OR p.Location IS NOT NULL", "")
            ' With several terms and content search, each term must be found on its own, in
            ' metadata or in that job's content, so two terms may be satisfied from different
            ' places.
            If query AndAlso terms.Length > 1 Then searchWhere = String.Join(" AND ", terms.Select(Function(t, i) "(CHARINDEX(@term" & i & ",m.SearchMetadata)>0 OR EXISTS(SELECT 1 FROM #ContentTermHits hit WHERE hit.JobID=j.JobID AND hit.TermIndex=" & i.ToString() & "))"))
            sql.Append("WHERE (" & searchWhere & ")")
            ' Each filter is appended only when set, but every parameter is bound later
            ' regardless; the server ignores parameters that the batch never references.
            If request.Source.Length > 0 Then sql.Append(" AND x.SourceKey=@source")
            If request.SheetID > 0 Then sql.Append(" AND x.DocumentType=@sheet")
            If request.DocumentID > 0 Then sql.Append(" AND x.DocumentID=@doc")
            ' A folder filter implies the general archive, because only storage kind 1 uses
            ' DocumentID as a folder.
            If request.FolderID > 0 Then sql.Append(" AND x.StorageKind=1 AND x.DocumentID=@folder")
            If request.GroupName IsNot Nothing Then sql.Append(" AND x.GroupName=@groupName")
            If request.Extension.Length > 0 Then sql.Append(" AND x.FileType=@extension")
            If request.FromDate IsNot Nothing Then sql.Append(" AND x.SavedAt>=@from")
            ' The end date is inclusive: rows saved before one day after @to pass, so a ToDate at
            ' midnight of a day admits saves up to the end of that day.
            If request.ToDate IsNot Nothing Then sql.Append(" AND x.SavedAt<DATEADD(day,1,@to)")
            ' The first result set is the total and the second is the page. Trailing sort keys
            ' break ties between equal rank and date, and the matched part text is joined only for
            ' the 50 rows returned.
            sql.Append("; SELECT COUNT_BIG(*) FROM #ArchiveMatches; SELECT page.*,part.OriginalText AS MatchedText FROM (SELECT * FROM #ArchiveMatches ORDER BY MatchRank,SavedAt DESC,StorageKind,FileID DESC,VersionNumber DESC OFFSET @offset ROWS FETCH NEXT 50 ROWS ONLY) page LEFT JOIN dbo.TblArchiveSearchPart part ON part.PartID=page.MatchedPartID ORDER BY page.MatchRank,page.SavedAt DESC,page.StorageKind,page.FileID DESC,page.VersionNumber DESC;")
            Using command = QueryCommand(connection, user, sql.ToString())
                ' Quotes are trimmed from the normalized request text, so a quoted search is
                ' compared against the stored title and name keys without its quotes.
                command.Parameters.AddWithValue("@query", VelratoArchiveSearchText.Normalize(request.Text).Trim(""""c)) : command.Parameters.AddWithValue("@ft", fullQuery)
                ' @ftAny joins the quoted terms with OR, matching parts that contain any one of
                ' them.
                command.Parameters.AddWithValue("@ftAny", String.Join(" OR ", searchTerms))
                For t = 0 To searchTerms.Length - 1 : command.Parameters.AddWithValue("@ftTerm" & t, searchTerms(t)) : Next
                For i = 0 To terms.Length - 1 : command.Parameters.AddWithValue("@term" & i, terms(i)) : Next
                command.Parameters.AddWithValue("@source", request.Source) : command.Parameters.AddWithValue("@sheet", request.SheetID) : command.Parameters.AddWithValue("@doc", request.DocumentID) : command.Parameters.AddWithValue("@folder", request.FolderID) : command.Parameters.AddWithValue("@groupName", If(request.GroupName, "")) : command.Parameters.AddWithValue("@extension", request.Extension)
                ' Null dates are replaced by fixed far-past and far-future values, so these typed
                ' parameters always carry a value even when their filters are absent.
                command.Parameters.Add("@from", SqlDbType.DateTime2).Value = If(request.FromDate, New Date(1900, 1, 1)) : command.Parameters.Add("@to", SqlDbType.DateTime2).Value = If(request.ToDate, New Date(9998, 12, 31))
                ' Pages hold 50 rows; page 3 starts at offset 150.
                command.Parameters.AddWithValue("@offset", request.Page * 50L)
                Dim data As New DataSet
                Using adapter As New SqlDataAdapter(command) : adapter.Fill(data) : End Using
                ' The count set always has one row, because COUNT_BIG returns a row even when
                ' nothing matches.
                page.Total = CLng(data.Tables(0).Rows(0)(0))
                For Each row As DataRow In data.Tables(1).Rows
                    ' MatchReason is empty when there were no terms. Ranks 0 and 1 share one
                    ' caption and rank 2 another, and higher ranks get a content caption chosen by
                    ' IsOcr.
                    Dim reference = FromRow(row) : reference.MatchReason = If(terms.Length = 0, "", If(VelratoArchiveSql.ArchiveNumber(row, "MatchRank", 0) <= 1, "العنوان أو الاسم", If(VelratoArchiveSql.ArchiveNumber(row, "MatchRank", 0) = 2, "الوصف أو بيانات السجل", If(CBool(row("IsOcr")), "نص مستخرج آليًا", "المحتوى"))))
                    ' The snippet is built by the search text helper from the matched part text
                    ' and the request, and the raw job state is replaced by its display caption.
                    reference.Snippet = VelratoArchiveSearchText.Snippet(VelratoArchiveSql.ArchiveString(row, "MatchedText"), request.Text) : reference.SearchState = SearchStateCaption(reference.SearchState) : page.Files.Add(reference)
                Next
            End Using
            ' The session guard runs after all rows are read and before the page is returned.
            sessionGuard.Invoke() : Return page
        End Using
    End Function
    ''' <summary>
    ''' Maps stored job states to display captions; NotRequested, an empty value and any unknown
    ''' state share the default caption.
    ''' </summary>
    Public Shared Function SearchStateCaption(value As String) As String
        Select Case value
            Case "Queued" : Return "بانتظار التجهيز"
            Case "Running" : Return "جارٍ"
            Case "Ready" : Return "جاهز"
            Case "Partial" : Return "جزئي"
            Case "Unsupported" : Return "غير مدعوم"
            Case "Failed" : Return "فشل"
            Case "Paused" : Return "متوقف مؤقتًا"
            Case "Cancelled" : Return "ملغى"
            Case Else : Return "غير مطلوب"
        End Select
    End Function
    ''' <summary>Progressive folders and stable intermediate branches; all counts come from the current visible population.</summary>
    Public Function ReadBranches(Optional scope As VelratoArchiveSearchRequest = Nothing) As DataTable
        ' A missing scope is replaced by a new request object, so the remaining code never sees
        ' Nothing.
        scope = If(scope, New VelratoArchiveSearchRequest())
        Using connection = OpenConnection()
            Dim user = Principal(connection, Nothing) : PrepareQuery(connection, user)
            ' Depth grows with each level that is filled in order: no source gives 0, source only
            ' 1, source and sheet 2, all three 3. Example: Source set and SheetID 0 gives depth 1,
            ' which groups that source's files by sheet.
            Dim depth = If(scope.Source.Length = 0, 0, If(scope.SheetID = 0, 1, If(scope.DocumentID = 0, 2, 3)))
            Dim keyColumns = "StorageKind,SourceKey,SourceName" & If(depth >= 1, ",DocumentType,SheetName", "") & If(depth >= 2, ",DocumentID,RecordTitle", "") & If(depth >= 3, ",GroupName", "")
            ' Levels below the current depth are returned as typed placeholders, so every depth
            ' yields the same column list.
            Dim exposed = "StorageKind,SourceKey,SourceName," & If(depth >= 1, "DocumentType,SheetName,", "CAST(0 AS bigint) AS DocumentType,N'' AS SheetName,") & If(depth >= 2, "DocumentID,RecordTitle,", "CAST(0 AS bigint) AS DocumentID,N'' AS RecordTitle,") & If(depth >= 3, "GroupName", "N'' AS GroupName")
            ' Only record-attached files are counted; general-archive folders are not part of this
            ' tree.
            Dim where = " WHERE StorageKind=0" & If(depth >= 1, " AND SourceKey=@source", "") & If(depth >= 2, " AND DocumentType=@sheet", "") & If(depth >= 3, " AND DocumentID=@doc", "")
            Dim order = If(depth >= 3, "GroupName", If(depth >= 2, "DocumentID DESC", If(depth = 1, "SheetName,DocumentType", "SourceName,SourceKey")))
            ' Counts come from the authorized population, so files the caller cannot see never
            ' contribute. Each page advances by 100 rows but fetches 101; the extra row is the
            ' first row of the next page, so its presence shows that more branches follow.
            Using command = QueryCommand(connection, user, "SELECT " & exposed & ",COUNT_BIG(*) AS FileCount FROM (" & AuthorizedSql(connection, user) & ") a" & where & " GROUP BY " & keyColumns & " ORDER BY " & order & " OFFSET @offset ROWS FETCH NEXT 101 ROWS ONLY"), adapter = New SqlDataAdapter(command)
                command.Parameters.AddWithValue("@source", scope.Source) : command.Parameters.AddWithValue("@sheet", scope.SheetID) : command.Parameters.AddWithValue("@doc", scope.DocumentID) : command.Parameters.AddWithValue("@offset", scope.Page * 100L)
                Dim data As New DataTable : adapter.Fill(data) : Return data
            End Using
        End Using
    End Function
    ''' <summary>Diagnostic table from real scanner rows that fail the uniform center contract; it is intentionally manager-only because it exposes old locators.</summary>
    Public Function ReadUnresolvedSources() As DataTable
        Using connection = OpenConnection()
            Dim user = Principal(connection, Nothing)
            ' Only user zero may run this. For that user ScopePredicate adds nothing, so files
            ' missing from the population are left out by structure and links rather than by
            ' personal scope.
            If user.UserID <> 0 Then Throw New UnauthorizedAccessException("تشخيص الروابط متاح لمدير النظام فقط.")
            PrepareQuery(connection, user)
            ' Lists up to 200 document type and ID groups of live scanner rows that have no
            ' storage kind 0 row in the authorized population, each with a reason chosen by the
            ' CASE.
            Using command = QueryCommand(connection, user, "SELECT TOP(200) a.DocumentType,a.DocumentID,COUNT_BIG(*) AS FileCount,CASE WHEN a.DocumentID=0 THEN N'رقم صفر قديم؛ لم يحوّل إلى أرشيف عام' WHEN a.DocumentType=88888888 THEN N'مصدر قديم مشترك؛ يحتاج إثبات الربط' ELSE N'مصدر غير مثبت أو سجل غير متاح؛ لم يُعرض في المركز' END AS Reason FROM dbo.TblScanner a WHERE ISNULL(a.Del,0)=0 AND NOT EXISTS(SELECT 1 FROM (" & AuthorizedSql(connection, user) & ") allowed WHERE allowed.StorageKind=0 AND allowed.FileID=a.IDNumber) GROUP BY a.DocumentType,a.DocumentID ORDER BY a.DocumentType,a.DocumentID"), adapter = New SqlDataAdapter(command)
                Dim table As New DataTable : adapter.Fill(table) : Return table
            End Using
        End Using
    End Function
    ''' <summary>
    ''' Only the two callbacks are validated; the connection string and user number are stored as
    ''' given.
    ''' </summary>
    Public Sub New(cs As String, user As Long, license As Func(Of String, Boolean), session As Action)
        If license Is Nothing OrElse session Is Nothing Then Throw New ArgumentNullException("Archive authorization callbacks")
        ConnectionString = cs : UserID = user : licensing = license : sessionGuard = session
    End Sub
    Public Function Principal(c As SqlConnection, Optional tx As SqlTransaction = Nothing) As SilaArchivePrincipal
        ' A new principal is built on each call, after the session guard, on the given connection
        ' and transaction.
        sessionGuard.Invoke() : Return New SilaArchivePrincipal(c, tx, UserID, licensing)
    End Function
    Public Function OpenConnection() As SqlConnection
        ' The connection is returned open and belongs to the caller, who disposes it.
        sessionGuard.Invoke() : Dim connection As New SqlConnection(ConnectionString) : connection.Open() : Return connection
    End Function
    ''' <summary>Binds a background classification session for unattended indexing when document classification is engaged.</summary>
    Friend Function CreateIndexScope() As IndexIdentityScope
        sessionGuard.Invoke()
        ' When classification is not engaged, the scope wraps this same store and holds no
        ' session, so disposing it does nothing.
        If Not SilaDocumentClassificationEngine.IsEngaged(ConnectionString) Then Return New IndexIdentityScope(Me, Nothing)
        ' The archive runs unattended; evaluation of the document context
        ' permission prior cannot ask, so it is pre-computed natively as a
        ' generation here and carried by the exact background session.
        Dim generation = SilaPermissionPriorPolicyStore.CurrentNativeGeneration(ConnectionString, UserID)
        SilaPermissionEvaluator.Invalidate()
        Dim level As SilaDocumentClassificationLevel
        Using probe = OpenConnection()
            Dim probeUser = Principal(probe, Nothing)
            ' The top-secret flag takes precedence over the confidential flag; a user with neither
            ' runs at Normal.
            level = If(probeUser.Flag("BarTopSecretDocuments"), SilaDocumentClassificationLevel.TopSecret, If(probeUser.Flag("BarConfidentialDocuments"), SilaDocumentClassificationLevel.Confidential, SilaDocumentClassificationLevel.Normal))
        End Using
        sessionGuard.Invoke()
        ' The returned value serves both as the connection string of the background store and as
        ' the handle later passed to Revoke.
        Dim background = SilaDocumentClassificationSession.BindBackground(ConnectionString, UserID, level, generation)
        Try
            ' If building the store or the scope throws, including from the session guard, the
            ' bound session is revoked before the exception propagates.
            sessionGuard.Invoke() : Return New IndexIdentityScope(New VelratoArchiveCenterStore(background, UserID, licensing, sessionGuard), background)
        Catch
            SilaDocumentClassificationSession.Revoke(background) : Throw
        End Try
    End Function
    ''' <summary>Revokes the bound background session once, on disposal.</summary>
    Friend NotInheritable Class IndexIdentityScope : Implements IDisposable
        ''' <summary>
        ''' The store that indexing work should use; when a session is bound, it connects through
        ''' that session.
        ''' </summary>
        Friend ReadOnly Store As VelratoArchiveCenterStore
        ''' <summary>
        ''' Holds the session to revoke, or Nothing once it has been revoked or when no session was
        ''' bound.
        ''' </summary>
        Private bound As String
        Friend Sub New(archiveStore As VelratoArchiveCenterStore, connection As String)
            Me.Store = archiveStore : bound = connection
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            ' The field is cleared before revoking, so a second Dispose call finds Nothing and
            ' returns.
            Dim bound = Me.bound : Me.bound = Nothing
            If bound Is Nothing Then Return
            ' A failed revoke is handed to the diagnostics capture instead of being thrown from
            ' Dispose.
            Try : SilaDocumentClassificationSession.Revoke(bound) : Catch ex As Exception : VelratoFailureDiagnostics.Capture(ex, "DocumentPrivacy.ArchiveJobEnd", "", Nothing) : End Try
        End Sub
    End Class
    ''' <summary>
    ''' Creates or updates the archive schema, then the review store schema; the review store's
    ''' callback only builds a principal, which runs the session guard. Full-text setup is attempted
    ''' last, and any failure there is ignored, leaving search to run without content matching.
    ''' </summary>
    Public Sub EnsureSchema()
        sessionGuard.Invoke() : SilaArchiveCenterSchema.Ensure(ConnectionString)
        Dim reviews = New SilaArchiveReviewStore(ConnectionString, 0, 0, UserID, Guid.Empty, Sub(c, tx, action) Principal(c, tx))
        reviews.EnsureSchema()
        Try : SilaArchiveCenterSchema.EnsureFullText(ConnectionString) : Catch : End Try
    End Sub
    ''' <summary>
    ''' Reads every dbo column into a table-to-column map, compared case-insensitively at both
    ''' levels. AuthorizedSql, ScopePredicate and ReadFolderAccess use it to leave out SQL for
    ''' tables or columns this database lacks.
    ''' </summary>
    Private Shared Function Columns(c As SqlConnection, Optional tx As SqlTransaction = Nothing) As Dictionary(Of String, HashSet(Of String))
        Dim map As New Dictionary(Of String, HashSet(Of String))(StringComparer.OrdinalIgnoreCase), data = VelratoArchiveSql.ArchiveTable(c, tx, "SELECT OBJECT_NAME(object_id) AS TableName,name FROM sys.columns WHERE OBJECT_SCHEMA_NAME(object_id)=N'dbo'")
        For Each row As DataRow In data.Rows
            Dim table = CStr(row("TableName"))
            If Not map.ContainsKey(table) Then map(table) = New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            map(table).Add(CStr(row("name")))
        Next
        Return map
    End Function
    ''' <summary>
    ''' True when the table exists and holds every listed column; with no columns listed, it only
    ''' tests for the table.
    ''' </summary>
    Private Shared Function Has(catalog As Dictionary(Of String, HashSet(Of String)), table As String, ParamArray columns As String()) As Boolean
        Return catalog.ContainsKey(table) AndAlso columns.All(Function(name) catalog(table).Contains(name))
    End Function
    ''' <summary>
    ''' Returns extra SQL conditions on the source row aliased n, for one source and user; an empty
    ''' string means no extra limit, and " AND 1=0" hides the whole source. Most rules follow one
    ''' pattern: when the user lacks the flag that lifts a restriction, the table must have the
    ''' column to filter on, or nothing from that source is shown.
    ''' </summary>
    Private Shared Function ScopePredicate(definition As SilaArchiveSourceDefinition, user As SilaArchivePrincipal, catalog As Dictionary(Of String, HashSet(Of String))) As String
        ' User zero is never restricted here.
        If user.UserID = 0 Then Return ""
        Dim p As New Text.StringBuilder()
        If definition.Key = "cost" AndAlso Not user.Flag("ShowHideTreeCost") Then If Not Has(catalog, definition.Table, "HideTreeCost") Then Return " AND 1=0" Else p.Append(" AND ISNULL(n.HideTreeCost,0)=0")
        If definition.Key = "project" AndAlso Not user.Flag("ShowHideProject") Then If Not Has(catalog, definition.Table, "HideProject") Then Return " AND 1=0" Else p.Append(" AND ISNULL(n.HideProject,0)=0")
        ' Room sources always require the IsRoom marker, whatever flags the user has.
        If definition.Key = "room" Then If Not Has(catalog, definition.Table, "IsRoom") Then Return " AND 1=0" Else p.Append(" AND n.IsRoom=1")
        ' Sheet-based and work-order sources without the show-all flag are limited to rows saved
        ' by this user.
        If definition.UsesSheets OrElse definition.Key = "workorder" Then If Not user.Flag("ShowAllDocument") Then If Not Has(catalog, definition.Table, "SaveUser") Then Return " AND 1=0" Else p.Append(" AND n.SaveUser=@user")
        If definition.Key = "account" AndAlso Not user.Flag("ShowHideTree") Then If Not Has(catalog, definition.Table, "HideTree") Then Return " AND 1=0" Else p.Append(" AND ISNULL(n.HideTree,0)=0")
        ' A positive cost center on the user ties rows to it: journals through their TblQaid
        ' entry, other tables through their own TreeCostID. A sheet-based table without that
        ' column hides the source, and any other such table stays unrestricted.
        If user.Number("TreeCostID") > 0 Then
            If definition.Key = "journal" Then
                If Not Has(catalog, "TblQaid", "QaidID", "TreeCostID", "Del") Then Return " AND 1=0" Else p.Append(" AND EXISTS(SELECT 1 FROM dbo.TblQaid q WHERE q.QaidID=n.QaidID AND ISNULL(q.Del,0)=0 AND q.TreeCostID=@cost)")
            ElseIf Has(catalog, definition.Table, "TreeCostID") Then
                ' Accounts that may show in all cost centers stay visible when the table has that
                ' column.
                p.Append(If(definition.Key = "account" AndAlso Has(catalog, definition.Table, "ChShowInAllTreeCost"), " AND (n.TreeCostID=@cost OR n.ChShowInAllTreeCost=1)", " AND n.TreeCostID=@cost"))
            ElseIf definition.UsesSheets Then
                Return " AND 1=0"
            End If
        End If
        ' A user bound to a store without the change-store flag sees invoice sources of that store
        ' only; the rule matches keys starting with "invoice.".
        If user.Number("StoreID") > 0 AndAlso Not user.Flag("ChangeStore") AndAlso definition.Key.StartsWith("invoice.", StringComparison.Ordinal) Then If Not Has(catalog, definition.Table, "StoreID") Then Return " AND 1=0" Else p.Append(" AND n.StoreID=@store")
        Return p.ToString()
    End Function
    ''' <summary>Authorized, deduplicated union population; permissions are the registry and both halves of the personnel join.</summary>
    Friend Function AuthorizedSql(c As SqlConnection, user As SilaArchivePrincipal, Optional tx As SqlTransaction = Nothing) As String
        ' Builds a UNION ALL of SELECTs with identical columns. It holds one branch per registry
        ' source the user may use, medical invoice and medical service branches when schema and
        ' permissions allow, and the general-archive branch last. The text uses @user, @group,
        ' @cost and @store, which QueryCommand binds, and joins #ArchiveAllowedFolder, which
        ' PrepareQuery creates.
        Dim catalog = Columns(c, tx), union As New List(Of String)
        ' When TblScanner has a service column, the registry and invoice branches require it to be
        ' null, so service files come only through the medical service branch.
        Dim service = If(Has(catalog, "TblScanner", "MedicalServiceID"), "a.MedicalServiceID", "CAST(NULL AS uniqueidentifier)")
        For Each definition In SilaArchiveSourceRegistry.Definitions()
            ' A source is skipped when it is custom, its permission is missing, it is financial
            ' without ShowSarPay, or its table lacks the ID or Del column.
            If definition.Custom OrElse Not user.Permission(definition.Permission) OrElse (definition.Financial AndAlso Not user.Flag("ShowSarPay")) OrElse Not Has(catalog, definition.Table, definition.IDColumn, "Del") Then Continue For
            ' Sheet-based sources also need DocumentType on their own table and the TblSheet
            ' columns used in the join.
            If (definition.UsesSheets AndAlso (Not Has(catalog, definition.Table, "DocumentType") OrElse Not Has(catalog, "TblSheet", "SheetID", "DocumentType", "SheetName"))) Then Continue For
            Dim join = " JOIN dbo.[" & definition.Table & "] n ON n.[" & definition.IDColumn & "]=a.DocumentID"
            ' Rows with DocumentID 0 or below never appear through a registry source.
            Dim predicate = " AND ISNULL(n.Del,0)<>1 AND a.DocumentID>0", sheetName = "N''"
            Dim nameExpression = If(Has(catalog, definition.Table, definition.NameColumn), "CONVERT(nvarchar(255),n.[" & definition.NameColumn & "])", "CONVERT(nvarchar(255),a.DocumentID)")
            If definition.UsesSheets Then
                join &= " AND n.DocumentType=a.DocumentType JOIN dbo.TblSheet s ON s.SheetID=a.DocumentType"
                ' The file's sheet must be of the source's base document type and, for users other
                ' than zero, linked to the user's group.
                predicate &= " AND s.DocumentType=" & definition.BaseType.ToString(Globalization.CultureInfo.InvariantCulture)
                If user.UserID <> 0 Then predicate &= " AND EXISTS(SELECT 1 FROM dbo.TblGroupAndSheet gs WHERE gs.GroupNo=@group AND gs.SheetID=a.DocumentType)"
                sheetName = "s.SheetName"
            Else
                ' Fixed-type sources match on the file's DocumentType alone.
                predicate &= " AND a.DocumentType=" & definition.FixedType.ToString(Globalization.CultureInfo.InvariantCulture)
            End If
            ' Sources marked ambiguous need an explicit TblArchiveSourceLink row that names this
            ' source for the file.
            If definition.Ambiguous Then predicate &= " AND EXISTS(SELECT 1 FROM dbo.TblArchiveSourceLink sl WHERE sl.FileID=a.IDNumber AND sl.SourceKey=N'" & definition.Key & "')"
            predicate &= ScopePredicate(definition, user, catalog)
            ' File name and type get defaults when null, and SavedAt is cast so that every branch
            ' returns datetime2.
            union.Add("SELECT 0 AS StorageKind,a.IDNumber AS FileID,a.DocumentID,a.DocumentType,CAST(NULL AS uniqueidentifier) AS ServiceID,N'" & definition.Key & "' AS SourceKey,N'" & definition.Caption & "' AS SourceName," & sheetName & " AS SheetName," & nameExpression & " AS RecordTitle,COALESCE(a.FileName,N'مستند '+CONVERT(nvarchar(30),a.IDNumber)+N'.png') AS FileName,COALESCE(a.FileType,N'.png') AS FileType,ISNULL(a.FileGroup,N'') AS GroupName,CAST(a.SaveDate AS datetime2) AS SavedAt FROM dbo.TblScanner a" & join & " WHERE ISNULL(a.Del,0)=0 AND " & service & " IS NULL" & predicate)
        Next
        ' Non-zero users need the doctor, clinic and encounter tables before any hospital branch
        ' is built, because the doctor predicates read them.
        Dim hospitalGraphReady = Has(catalog, "TblUser", "DocNo") AndAlso Has(catalog, "TblDocEiada", "DocNo", "EiadaNo", "Del") AndAlso Has(catalog, "TblDoctor", "DocNo", "Del") AndAlso Has(catalog, "TblEiada", "EiadaNo", "Del") AndAlso Has(catalog, "TblDoctorEncounter", "IDNumber", "SickNo", "DocNo", "Del")
        Dim hasVisit = user.Permission("BarHospitalKhedma") OrElse user.Permission("BarHospitalDoctorCard") OrElse user.Permission("BarHospitalLabResult")
        If hasVisit AndAlso (user.UserID = 0 OrElse hospitalGraphReady) AndAlso Has(catalog, "TblKhedma", "FatoraID", "QaidID", "SickNo", "EiadaNo", "DocNo", "Del") AndAlso Has(catalog, "TblQaid", "QaidID", "DocumentID", "DocumentType", "SickNo", "Del") AndAlso Has(catalog, "TblSheet", "SheetID", "DocumentType", "SheetName", "Del") Then
            ' A user with no doctor number is not limited. Otherwise the visit's doctor must be
            ' the user's, or the user's doctor must be linked, through live doctor and clinic
            ' rows, to the visit's clinic.
            Dim doctorPredicate = If(user.UserID = 0, "", " AND EXISTS(SELECT 1 FROM dbo.TblUser u WHERE u.UserNo=@user AND (ISNULL(u.DocNo,0)=0 OR k.DocNo=u.DocNo OR EXISTS(SELECT 1 FROM dbo.TblDocEiada dc JOIN dbo.TblDoctor d ON d.DocNo=dc.DocNo AND ISNULL(d.Del,0)<>1 JOIN dbo.TblEiada cl ON cl.EiadaNo=dc.EiadaNo AND ISNULL(cl.Del,0)<>1 WHERE dc.DocNo=u.DocNo AND dc.EiadaNo=k.EiadaNo AND ISNULL(dc.Del,0)<>1)))")
            ' Document data follows the exact invoice-sheet scope as well; a
            ' connected user cannot open the document through an unrelated BAR.
            If user.UserID <> 0 AndAlso Not user.Permission("BarHospitalDoctorCard") AndAlso Not user.Permission("BarHospitalLabResult") Then doctorPredicate &= " AND EXISTS(SELECT 1 FROM dbo.TblGroupAndSheet gs WHERE gs.GroupNo=@group AND gs.SheetID=a.DocumentType)"
            ' The EXISTS with MIN and HAVING is true only when the bill's live journal entries on
            ' base-type sheets use exactly one sheet, equal to the file's DocumentType. An
            ' aggregate without GROUP BY returns one row, which HAVING may remove. DISTINCT
            ' collapses rows repeated by several TblKhedma lines of one bill.
            union.Add("SELECT DISTINCT 0 AS StorageKind,a.IDNumber AS FileID,a.DocumentID,a.DocumentType,CAST(NULL AS uniqueidentifier) AS ServiceID,N'medical.invoice' AS SourceKey,N'الفواتير الطبية' AS SourceName,s.SheetName,CONVERT(nvarchar(255),a.DocumentID) AS RecordTitle,COALESCE(a.FileName,N'مستند.png') AS FileName,COALESCE(a.FileType,N'.png') AS FileType,ISNULL(a.FileGroup,N'') AS GroupName,CAST(a.SaveDate AS datetime2) AS SavedAt FROM dbo.TblScanner a JOIN dbo.TblKhedma k ON k.FatoraID=a.DocumentID AND k.FatoraID>0 AND k.QaidID>0 JOIN dbo.TblSheet s ON s.SheetID=a.DocumentType AND s.DocumentType=22 AND ISNULL(s.Del,0)<>1 WHERE ISNULL(a.Del,0)=0 AND ISNULL(k.Del,0)<>1 AND " & service & " IS NULL AND EXISTS(SELECT MIN(q.DocumentType) FROM dbo.TblKhedma bill JOIN dbo.TblQaid q ON q.QaidID=bill.QaidID AND q.DocumentID=bill.FatoraID AND q.SickNo=bill.SickNo AND ISNULL(q.Del,0)<>1 JOIN dbo.TblSheet sh ON sh.SheetID=q.DocumentType AND sh.DocumentType=22 AND ISNULL(sh.Del,0)<>1 WHERE bill.FatoraID=k.FatoraID AND bill.SickNo=k.SickNo AND ISNULL(bill.Del,0)<>1 HAVING COUNT(DISTINCT q.DocumentType)=1 AND MIN(q.DocumentType)=a.DocumentType)" & doctorPredicate)
        End If
        ' A service file is recognized only through its execution row whose
        ' invoice row is still alive; a service whose invoice is being
        ' published is hidden.
        If Has(catalog, "TblMedicalServiceExecution", "MedicalServiceID", "FatoraID", "DocumentType", "SickNo", "EiadaNo", "ItemName", "SourceEncounterID") AndAlso Has(catalog, "TblScanner", "MedicalServiceID") AndAlso Has(catalog, "TblKhedma", "FatoraID", "SickNo", "Del") AndAlso Has(catalog, "TblMedicalServiceInvoiceState", "FatoraID", "DocumentType", "IsPublishing") AndAlso (user.Permission("BarHospitalKhedma") OrElse user.Permission("BarHospitalDoctorCard") OrElse user.Permission("BarHospitalLabResult")) AndAlso (user.UserID = 0 OrElse hospitalGraphReady) Then
            Dim serviceDoctorPredicate = ""
            ' Service files add a third route for doctors: the execution's source encounter
            ' belongs to this patient and to the user's doctor.
            If user.UserID <> 0 Then serviceDoctorPredicate = " AND EXISTS(SELECT 1 FROM dbo.TblUser u WHERE u.UserNo=@user AND (ISNULL(u.DocNo,0)=0 OR EXISTS(SELECT 1 FROM dbo.TblDocEiada m JOIN dbo.TblDoctor d ON d.DocNo=m.DocNo JOIN dbo.TblEiada cl ON cl.EiadaNo=m.EiadaNo WHERE m.DocNo=u.DocNo AND m.EiadaNo=e.EiadaNo AND ISNULL(m.Del,0)=0 AND ISNULL(d.Del,0)=0 AND ISNULL(cl.Del,0)=0) OR EXISTS(SELECT 1 FROM dbo.TblDoctorEncounter er WHERE er.IDNumber=e.SourceEncounterID AND er.SickNo=e.SickNo AND er.DocNo=u.DocNo AND ISNULL(er.Del,0)=0)))"
            ' Files of a service whose invoice state row is marked publishing, or that has no
            ' state row at all, are left out by the inner join on IsPublishing=0.
            union.Add("SELECT DISTINCT 0 AS StorageKind,a.IDNumber AS FileID,a.DocumentID,a.DocumentType,a.MedicalServiceID AS ServiceID,N'medical.service' AS SourceKey,N'الخدمات الطبية' AS SourceName,e.ItemName AS SheetName,CONVERT(nvarchar(255),a.DocumentID) AS RecordTitle,COALESCE(a.FileName,N'مستند.png') AS FileName,COALESCE(a.FileType,N'.png') AS FileType,ISNULL(a.FileGroup,N'') AS GroupName,CAST(a.SaveDate AS datetime2) AS SavedAt FROM dbo.TblScanner a JOIN dbo.TblMedicalServiceExecution e ON e.MedicalServiceID=a.MedicalServiceID AND e.FatoraID=a.DocumentID AND e.DocumentType=a.DocumentType JOIN dbo.TblKhedma k ON k.FatoraID=e.FatoraID AND k.SickNo=e.SickNo JOIN dbo.TblMedicalServiceInvoiceState ps ON ps.FatoraID=e.FatoraID AND ps.DocumentType=e.DocumentType AND ps.IsPublishing=0 WHERE ISNULL(a.Del,0)=0 AND ISNULL(k.Del,0)=0" & serviceDoctorPredicate)
        End If
        ' General-archive files appear only in folders listed in #ArchiveAllowedFolder; this
        ' branch is what makes PrepareQuery a precondition.
        union.Add("SELECT 1 AS StorageKind,a.IDNumber AS FileID,a.DocumentID,a.DocumentType,CAST(NULL AS uniqueidentifier) AS ServiceID,N'general' AS SourceKey,N'الأرشيف العام' AS SourceName,f.Name AS SheetName,N'' AS RecordTitle,COALESCE(a.FileName,N'مستند.png') AS FileName,COALESCE(a.FileType,N'.png') AS FileType,ISNULL(a.FileGroup,N'') AS GroupName,CAST(a.SaveDate AS datetime2) AS SavedAt FROM dbo.TblGeneralArchiveFile a JOIN dbo.TblGeneralArchiveFolder f ON f.FolderID=a.DocumentID JOIN #ArchiveAllowedFolder allowed ON allowed.FolderID=f.FolderID WHERE ISNULL(a.Del,0)=0")
        Return String.Join(" UNION ALL ", union)
    End Function
    ''' <summary>
    ''' Recreates #ArchiveAllowedFolder on the connection and bulk-copies into it the folders where
    ''' the user has View. Local temp tables belong to the session, so every later query using
    ''' AuthorizedSql must run on this same connection, and calling again refreshes the list.
    ''' Without column mappings, the bulk copy matches columns by position.
    ''' </summary>
    Friend Sub PrepareQuery(c As SqlConnection, user As SilaArchivePrincipal, Optional tx As SqlTransaction = Nothing)
        Using command As New SqlCommand("IF OBJECT_ID('tempdb..#ArchiveAllowedFolder') IS NOT NULL DROP TABLE #ArchiveAllowedFolder; CREATE TABLE #ArchiveAllowedFolder(FolderID bigint PRIMARY KEY)", c, tx) : command.ExecuteNonQuery() : End Using
        Dim roots = SilaArchiveGeneralAccess.AllowedFolders(c, tx, user, SilaArchiveFolderRights.View)
        Using bulk As New SqlBulkCopy(c, SqlBulkCopyOptions.Default, tx) : bulk.DestinationTableName = "#ArchiveAllowedFolder" : bulk.WriteToServer(roots) : End Using
    End Sub
    ''' <summary>
    ''' Binds the four identity parameters that any AuthorizedSql branch may reference. The command
    ''' gets no transaction, so callers working inside one assign it themselves, as several methods
    ''' here do.
    ''' </summary>
    Friend Function QueryCommand(c As SqlConnection, user As SilaArchivePrincipal, sql As String) As SqlCommand
        Return VelratoArchiveSql.ArchiveCommand(c, Nothing, sql, "@user", UserID, "@group", user.GroupID, "@cost", user.Number("TreeCostID"), "@store", user.Number("StoreID"))
    End Function
    ''' <summary>Verifies visibility and enforces read/write/delete rights.</summary>
    Public Sub AuthorizeScope(c As SqlConnection, tx As SqlTransaction, reference As VelratoArchiveFileRef, action As String)
        Dim user = Principal(c, tx)
        ' The caller's own resource grants are an additional constraint,
        ' never a replacement for the data-scope checks that follow.
        If UserID = VelratoWorkspaceAuthorizationService.CurrentUserNumber() Then
            Dim operation As String = If(action = "Add", "create", If(action = "Delete", "delete", If(action = "Edit", "edit", String.Empty)))
            If operation <> String.Empty AndAlso Not SilaPermissionEvaluator.CanExecuteResource("archive.file", operation, True) Then
                Throw New UnauthorizedAccessException("لا تملك صلاحية هذا الإجراء في الأرشيف.")
            End If
        End If
        ' Unrecognized action names fall through to Edit.
        Dim needed = If(action = "Read", SilaArchiveFolderRights.View, If(action = "Add", SilaArchiveFolderRights.Add, If(action = "Delete", SilaArchiveFolderRights.Delete, If(action = "Export", SilaArchiveFolderRights.Export, SilaArchiveFolderRights.Edit))))
        ' General files are decided by folder rights alone, with View always included.
        If reference.Storage = SilaArchiveStorageKind.General Then SilaArchiveGeneralAccess.Demand(c, tx, user, reference.DocumentID, needed Or SilaArchiveFolderRights.View) : Return
        PrepareQuery(c, user, tx)
        ' Exactly one population row must match document, type, file and source key; no row, or
        ' the same file returned by two branches, denies access.
        Using command = QueryCommand(c, user, "SELECT COUNT(*) FROM (" & AuthorizedSql(c, user, tx) & ") x WHERE StorageKind=0 AND DocumentID=@document AND DocumentType=@type AND FileID=@file AND SourceKey=@source")
            command.Transaction = tx : command.Parameters.AddWithValue("@document", reference.DocumentID) : command.Parameters.AddWithValue("@type", reference.DocumentType) : command.Parameters.AddWithValue("@file", reference.FileID) : command.Parameters.AddWithValue("@source", reference.SourceKey)
            If Convert.ToInt32(command.ExecuteScalar()) <> 1 Then Throw New UnauthorizedAccessException("السجل لم يعد متاحًا في صلاحياتك.")
        End Using
        ' Read and Export stop after visibility. Delete also needs the delete flag, and
        ' non-service files must pass DemandDocumentWrite; Single throws when the source key
        ' matches no registry entry or more than one.
        If action <> "Read" AndAlso action <> "Export" Then
            If action = "Delete" AndAlso Not user.Flag("ChDeleteHaraka") Then Throw New UnauthorizedAccessException("لا تملك صلاحية الحذف.")
            If reference.ServiceID = Guid.Empty Then DemandDocumentWrite(c, tx, user, SilaArchiveSourceRegistry.Definitions().Single(Function(d) d.Key = reference.SourceKey), reference.DocumentID)
        End If
    End Sub
    ''' <summary>
    ''' Returns the IDs of one record's files that the caller can see, matched on storage kind,
    ''' document, type and source key; GetInt64 expects FileID to be bigint.
    ''' </summary>
    Public Function AllowedRecordFiles(reference As VelratoArchiveFileRef) As HashSet(Of Long)
        Using connection = OpenConnection()
            Dim user = Principal(connection)
            PrepareQuery(connection, user)
            Using command = QueryCommand(connection, user, "SELECT FileID FROM (" & AuthorizedSql(connection, user) & ") x WHERE StorageKind=@storage AND DocumentID=@document AND DocumentType=@type AND SourceKey=@source")
                command.Parameters.AddWithValue("@storage", CInt(reference.Storage)) : command.Parameters.AddWithValue("@document", reference.DocumentID) : command.Parameters.AddWithValue("@type", reference.DocumentType) : command.Parameters.AddWithValue("@source", reference.SourceKey)
                Dim files As New HashSet(Of Long)
                Using reader = command.ExecuteReader() : Do While reader.Read() : files.Add(reader.GetInt64(0)) : Loop : End Using
                Return files
            End Using
        End Using
    End Function
    ''' <summary>
    ''' Resolves a file against the authorized population by storage kind and ID alone, and returns
    ''' its stored identity with only the caller's RevisionID carried over. Document, type and
    ''' source fields supplied by the caller are therefore replaced by stored values before later
    ''' checks use them.
    ''' </summary>
    Public Function ReadFile(reference As VelratoArchiveFileRef, Optional action As SilaArchiveFolderRights = SilaArchiveFolderRights.View) As VelratoArchiveFileRef
        Using connection = OpenConnection()
            Dim user = Principal(connection)
            PrepareQuery(connection, user)
            Using command = QueryCommand(connection, user, "SELECT * FROM (" & AuthorizedSql(connection, user) & ") x WHERE StorageKind=@storage AND FileID=@file")
                command.Parameters.AddWithValue("@storage", CInt(reference.Storage)) : command.Parameters.AddWithValue("@file", reference.FileID)
                Dim table As New DataTable : Using adapter As New SqlDataAdapter(command) : adapter.Fill(table) : End Using
                ' Zero rows and several rows are both reported as outside the caller's scope.
                If table.Rows.Count <> 1 Then Throw New UnauthorizedAccessException("الملف غير متاح في نطاق صلاحياتك.")
                Dim result = FromRow(table.Rows(0)) : result.RevisionID = reference.RevisionID
                If result.Storage = SilaArchiveStorageKind.General Then
                    ' General files need the requested right on their folder; unlike
                    ' AuthorizeScope, View is not added here.
                    SilaArchiveGeneralAccess.Demand(connection, Nothing, user, result.DocumentID, action)
                ElseIf action <> SilaArchiveFolderRights.View Then
                    If action = SilaArchiveFolderRights.Delete AndAlso Not user.Flag("ChDeleteHaraka") Then Throw New UnauthorizedAccessException("لا تملك صلاحية الحذف.")
                    If result.ServiceID <> Guid.Empty Then
                        ' Every mutating action on a service file must meet
                        ' the current editor gate of its execution.
                        Dim execution = MedicalServiceExecutionService.LoadContext(ConnectionString, result.ServiceID, UserID)
                        ' Export stays allowed on a read-only execution, and every other action is
                        ' refused.
                        If action <> SilaArchiveFolderRights.Export AndAlso execution.IsReadOnly Then Throw New UnauthorizedAccessException("الخدمة للقراءة فقط.")
                    ElseIf action <> SilaArchiveFolderRights.Export Then
                        Dim definition = SilaArchiveSourceRegistry.Definitions().Single(Function(x) x.Key = result.SourceKey)
                        Columns(connection, Nothing)
                        DemandDocumentWrite(connection, Nothing, user, definition, result.DocumentID)
                    End If
                End If
                ' The session guard runs once more before the verified reference is returned.
                sessionGuard.Invoke()
                Return result
            End Using
        End Using
    End Function
    ''' <summary>Server-decides resharing of the file behind a disclaimer;
    ''' the sender's own permission picture is taken back in.</summary>
    Public Sub AuthorizeSharing(c As SqlConnection, tx As SqlTransaction, sourceIdentity As String)
        ' The identity must have four colon-separated parts: the literal center, storage kind 0 or
        ' 1, a positive file ID and a GUID revision, such as center:1:42: followed by a GUID. Any
        ' other shape is rejected before the database is touched.
        Dim parts = If(sourceIdentity, "").Split(":"c)
        Dim storage As Integer, file As Long, revision As Guid
        If parts.Length <> 4 OrElse parts(0) <> "center" OrElse
           Not Integer.TryParse(parts(1), storage) OrElse storage < 0 OrElse storage > 1 OrElse
           Not Long.TryParse(parts(2), file) OrElse file <= 0 OrElse
           Not Guid.TryParse(parts(3), revision) Then Throw New UnauthorizedAccessException("هوية مرفق الأرشيف غير صالحة.")
        SilaPermissionEvaluator.Invalidate()
        Dim sender = Principal(c, tx) : PrepareQuery(c, sender, tx)
        Dim reference As VelratoArchiveFileRef
        ' The file is looked up by storage kind and ID within the sender's current population,
        ' inside the caller's transaction.
        Using command = QueryCommand(c, sender, "SELECT * FROM (" & AuthorizedSql(c, sender, tx) & ") files WHERE StorageKind=@storage AND FileID=@file")
            command.Transaction = tx : command.Parameters.AddWithValue("@storage", storage) : command.Parameters.AddWithValue("@file", file)
            Dim table As New DataTable : Using adapter As New SqlDataAdapter(command) : adapter.Fill(table) : End Using
            If table.Rows.Count <> 1 Then Throw New UnauthorizedAccessException("لم تعد مشاركة الملف مسموحة.")
            reference = FromRow(table.Rows(0))
        End Using
        ' The sender remains limited to the archive regions physically present
        ' in their own current scope; a grant can never widen this picture.
        AuthorizeScope(c, tx, reference, "Export")
        ' Classification is checked against the file's stored document and type, not against
        ' values taken from the identity string.
        DemandSharingClassification(c, tx, sender, reference)
        ' An empty revision shares the current file; any other revision must belong to the same
        ' file, document and type.
        If revision <> Guid.Empty Then
            Using command = VelratoArchiveSql.ArchiveCommand(c, tx, "SELECT COUNT(*) FROM dbo.TblArchiveRevision WHERE StorageKind=@storage AND FileID=@file AND RevisionID=@revision AND DocumentID=@doc AND DocumentType=@kind", "@storage", storage, "@file", file, "@revision", revision, "@doc", reference.DocumentID, "@kind", reference.DocumentType)
                If Convert.ToInt32(command.ExecuteScalar()) <> 1 Then Throw New UnauthorizedAccessException("الإصدار المجهز للإرسال لم يعد متاحًا.")
            End Using
        End If
    End Sub
    ''' <summary>The sender's current classification level must still cover the
    ''' underlying voucher; the receiver's own level is checked at resolution.</summary>
    Friend Shared Sub DemandSharingClassification(c As SqlConnection, tx As SqlTransaction, user As SilaArchivePrincipal, reference As VelratoArchiveFileRef)
        ' The column is tested with COL_LENGTH and queried through sp_executesql, because a batch
        ' that names a missing column of an existing table fails to compile. When the column is
        ' absent, or no global setting row enables it, no level check is made.
        Using command = VelratoArchiveSql.ArchiveCommand(c, tx, "IF COL_LENGTH(N'dbo.TblProgSetting',N'DocumentClassificationEnabled') IS NULL SELECT 0 ELSE EXEC sys.sp_executesql N'SELECT COUNT(*) FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 AND DocumentClassificationEnabled=1'")
            If Convert.ToInt32(command.ExecuteScalar()) = 0 Then Return
        End Using
        ' Example: a user with only the confidential flag gets level 1, so a document whose level
        ' function returns 2 is refused; a null level is refused as well.
        Dim userLevel = If(user.Flag("BarTopSecretDocuments"), 2, If(user.Flag("BarConfidentialDocuments"), 1, 0))
        Using command = VelratoArchiveSql.ArchiveCommand(c, tx, "SELECT dbo.fnSilaDocumentReferenceLevel(@document,@sheet)", "@document", reference.DocumentID, "@sheet", reference.DocumentType)
            Dim value = command.ExecuteScalar()
            If value Is Nothing OrElse value Is DBNull.Value OrElse Convert.ToInt32(value) > userLevel Then Throw New UnauthorizedAccessException("لم تعد مشاركة الملف مسموحة.")
        End Using
    End Sub
    ''' <summary>
    ''' Refuses writes for users without ChEditHaraka and for sources whose table has no rule here.
    ''' For the three tables with a condition, a record that meets it makes its archive read-only;
    ''' the listed master tables need only the flag.
    ''' </summary>
    Private Shared Sub DemandDocumentWrite(c As SqlConnection, tx As SqlTransaction, user As SilaArchivePrincipal, definition As SilaArchiveSourceDefinition, id As Long)
        If Not user.Flag("ChEditHaraka") Then Throw New UnauthorizedAccessException("لا تملك صلاحية تعديل المستند.")
        Dim condition As String
        Select Case definition.Table
            Case "TblFatora" : condition = "n.DocumentWait=0 AND (n.Del=2 OR n.RealCheckOutDate IS NOT NULL OR EXISTS(SELECT 1 FROM dbo.TblQaidNo q WHERE q.QaidID=n.QaidID AND q.QaidDon=1))"
            Case "TblQaidNo" : condition = "n.QaidDon=1"
            Case "TblEsal" : condition = "EXISTS(SELECT 1 FROM dbo.TblQaidNo q WHERE q.QaidID=n.QaidID AND q.QaidDon=1)"
            Case "TblTree", "TblItem", "TblCurrency", "TblTreeCost", "TblWelvezoDriver", "TblGarmetraAmal", "TblProject", "TblParty", "TblSick" : Return
            Case Else : Throw New UnauthorizedAccessException("افتح المستند الأصلي لإجراء التعديل وفق قواعده.")
        End Select
        ' Counts the record under that condition: any nonzero count refuses the write, while a
        ' missing record counts zero and passes.
        Using command = VelratoArchiveSql.ArchiveCommand(c, tx, "SELECT COUNT(*) FROM dbo.[" & definition.Table & "] n WHERE n.[" & definition.IDColumn & "]=@id AND (" & condition & ")", "@id", id)
            If Convert.ToInt32(command.ExecuteScalar()) <> 0 Then Throw New UnauthorizedAccessException("المستند معتمد؛ الأرشيف للقراءة فقط.")
        End Using
    End Sub
    ''' <summary>
    ''' Maps one population or search row to a file reference. A null ServiceID maps to Guid.Empty
    ''' and a null SavedAt to Date.MinValue; RevisionID tests for the column itself because
    ''' population rows have none, while search rows do.
    ''' </summary>
    Friend Shared Function FromRow(row As DataRow) As VelratoArchiveFileRef
        Return New VelratoArchiveFileRef With {.Storage = CType(VelratoArchiveSql.ArchiveNumber(row, "StorageKind", 0), SilaArchiveStorageKind), .FileID = VelratoArchiveSql.ArchiveNumber(row, "FileID", 0), .DocumentID = VelratoArchiveSql.ArchiveNumber(row, "DocumentID", 0), .DocumentType = VelratoArchiveSql.ArchiveNumber(row, "DocumentType", 0), .ServiceID = If(row.IsNull("ServiceID"), Guid.Empty, CType(row("ServiceID"), Guid)), .SourceKey = VelratoArchiveSql.ArchiveString(row, "SourceKey"), .SourceName = VelratoArchiveSql.ArchiveString(row, "SourceName"), .SheetName = VelratoArchiveSql.ArchiveString(row, "SheetName"), .RecordTitle = VelratoArchiveSql.ArchiveString(row, "RecordTitle"), .FileName = VelratoArchiveSql.ArchiveString(row, "FileName"), .FileType = VelratoArchiveSql.ArchiveString(row, "FileType"), .GroupName = VelratoArchiveSql.ArchiveString(row, "GroupName"), .SavedAt = If(row.IsNull("SavedAt"), Date.MinValue, CDate(row("SavedAt"))), .Title = VelratoArchiveSql.ArchiveString(row, "Title"), .Description = VelratoArchiveSql.ArchiveString(row, "Description"), .VersionNumber = VelratoArchiveSql.ArchiveNumber(row, "VersionNumber", 0), .RevisionID = If(Not row.Table.Columns.Contains("RevisionID") OrElse row.IsNull("RevisionID"), Guid.Empty, CType(row("RevisionID"), Guid)), .SearchState = VelratoArchiveSql.ArchiveString(row, "SearchState"), .Location = VelratoArchiveSql.ArchiveString(row, "Location"), .MatchReason = VelratoArchiveSql.ArchiveString(row, "MatchReason"), .Snippet = VelratoArchiveSql.ArchiveString(row, "Snippet")}
    End Function
    ''' <summary>
    ''' Returns every folder row on which the caller has View, sorted by name, whether root or
    ''' nested.
    ''' </summary>
    Public Function ReadFolders() As DataTable
        Using connection = OpenConnection()
            Dim user = Principal(connection)
            PrepareQuery(connection, user)
            Dim roots = VelratoArchiveSql.ArchiveTable(connection, Nothing, "SELECT f.* FROM dbo.TblGeneralArchiveFolder f JOIN #ArchiveAllowedFolder a ON a.FolderID=f.FolderID ORDER BY f.Name")
            sessionGuard.Invoke() : Return roots
        End Using
    End Function
    Public Function CreateFolder(parent As Long, name As String) As Long
        ' The name is trimmed first, with Nothing treated as empty, and must then hold 1 to 255
        ' characters.
        name = (name & "").Trim() : If name.Length = 0 OrElse name.Length > 255 Then Throw New ArgumentException("أدخل اسم مجلد لا يتجاوز 255 حرفًا.")
        Using connection = OpenConnection()
            Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                Dim user = Principal(connection, transaction)
                ' Parent 0 means a root folder, which needs the general-manage permission; a child
                ' needs Manage on its parent.
                If parent = 0 Then
                    If Not user.Permission("ChArchiveGeneralManage") Then Throw New UnauthorizedAccessException("لا تملك صلاحية إنشاء مجلد عام رئيسي.")
                Else
                    SilaArchiveGeneralAccess.Demand(connection, transaction, user, parent, SilaArchiveFolderRights.Manage)
                End If
                Dim id As Long
                ' Children inherit permissions from creation; roots do not, and they store a null
                ' ParentID.
                Using command = VelratoArchiveSql.ArchiveCommand(connection, transaction, "INSERT dbo.TblGeneralArchiveFolder(ParentID,Name,InheritPermissions,SaveUser) OUTPUT INSERTED.FolderID VALUES(@parent,@name,@inherit,@user)", "@parent", If(parent = 0, DBNull.Value, CType(parent, Object)), "@name", name, "@inherit", parent <> 0, "@user", UserID) : id = Convert.ToInt64(command.ExecuteScalar()) : End Using
                ' A root created by a non-zero user would otherwise have no ACL row; the creator's
                ' group receives Rights 63, the largest value SaveFolder accepts.
                If parent = 0 AndAlso UserID <> 0 Then
                    Using command = VelratoArchiveSql.ArchiveCommand(connection, transaction, "INSERT dbo.TblGeneralArchiveAcl(FolderID,GroupNo,Rights) VALUES(@id,@group,63)", "@id", id, "@group", user.GroupID) : command.ExecuteNonQuery() : End Using
                End If
                ' The audit row uses file 0 for a folder event and is committed together with the
                ' folder.
                GeneralEvent(connection, transaction, id, 0, "إنشاء مجلد", name) : transaction.Commit() : Return id
            End Using
        End Using
    End Function
    ''' <summary>
    ''' Writes an audit row inside the caller's transaction, so it is rolled back together with the
    ''' change it records.
    ''' </summary>
    Friend Sub GeneralEvent(c As SqlConnection, tx As SqlTransaction, folder As Long, file As Long, action As String, description As String)
        Using command = VelratoArchiveSql.ArchiveCommand(c, tx, "INSERT dbo.TblArchiveGeneralEvent(FolderID,FileID,Action,Description,SaveUser) VALUES(@folder,@file,@action,@description,@user)", "@folder", folder, "@file", file, "@action", action, "@description", description, "@user", UserID) : command.ExecuteNonQuery() : End Using
    End Sub
    Public Sub SaveFolder(folder As Long, name As String, inherit As Boolean, rights As IDictionary(Of Long, Integer))
        ' A null or blank name fails, and the length is checked after trimming.
        If String.IsNullOrWhiteSpace(name) OrElse name.Trim().Length > 255 Then Throw New ArgumentException("اسم المجلد غير صالح.")
        Using connection = OpenConnection()
            Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                Dim user = Principal(connection, transaction)
                SilaArchiveGeneralAccess.Demand(connection, transaction, user, folder, SilaArchiveFolderRights.Manage)
                ' Each group's rights must lie between 0 and 63; this check runs after the Manage
                ' check.
                If rights.Any(Function(pair) pair.Value < 0 OrElse pair.Value > 63) Then Throw New ArgumentException("صلاحيات المجلد غير صالحة.")
                ' Root folders keep InheritPermissions 0 whatever is passed. All existing ACL rows
                ' of the folder are deleted first, so the dictionary replaces rights rather than
                ' merging them, and an empty dictionary leaves the folder with none.
                Using command = VelratoArchiveSql.ArchiveCommand(connection, transaction, "UPDATE dbo.TblGeneralArchiveFolder SET Name=@name,InheritPermissions=CASE WHEN ParentID IS NULL THEN 0 ELSE @inherit END WHERE FolderID=@folder; DELETE dbo.TblGeneralArchiveAcl WHERE FolderID=@folder", "@name", name.Trim(), "@inherit", inherit, "@folder", folder) : command.ExecuteNonQuery() : End Using
                For Each item In rights
                    ' Selecting from TblSecurity means an unknown group inserts nothing; the count
                    ' check turns that into an error that rolls back the whole save.
                    Using command = VelratoArchiveSql.ArchiveCommand(connection, transaction, "INSERT dbo.TblGeneralArchiveAcl(FolderID,GroupNo,Rights) SELECT @folder,GroupNo,@rights FROM dbo.TblSecurity WHERE GroupNo=@group", "@folder", folder, "@group", item.Key, "@rights", item.Value)
                        If command.ExecuteNonQuery() <> 1 Then Throw New ArgumentException("مجموعة المستخدمين لم تعد متاحة.")
                    End Using
                Next
                GeneralEvent(connection, transaction, folder, 0L, "تعديل مجلد وصلاحياته", name.Trim()) : transaction.Commit()
            End Using
        End Using
    End Sub
    Public Sub DeleteFolder(folder As Long)
        Using connection = OpenConnection()
            Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                SilaArchiveGeneralAccess.Demand(connection, transaction, Principal(connection, transaction), folder, SilaArchiveFolderRights.Manage)
                ' THROW aborts the batch when the folder has child folders or any file row
                ' pointing at it, deleted-flagged rows included. Only an empty folder loses its
                ' ACL rows and then its own row.
                Using command = VelratoArchiveSql.ArchiveCommand(connection, transaction, "IF EXISTS(SELECT 1 FROM dbo.TblGeneralArchiveFolder WHERE ParentID=@folder) OR EXISTS(SELECT 1 FROM dbo.TblGeneralArchiveFile WHERE DocumentID=@folder) THROW 51000,N'انقل الملفات واحذف الفروع أولًا؛ المجلد غير فارغ.',1; DELETE dbo.TblGeneralArchiveAcl WHERE FolderID=@folder; DELETE dbo.TblGeneralArchiveFolder WHERE FolderID=@folder", "@folder", folder) : command.ExecuteNonQuery() : End Using
                GeneralEvent(connection, transaction, folder, 0L, "حذف مجلد فارغ", "") : transaction.Commit()
            End Using
        End Using
    End Sub
    Public Sub SaveMetadata(reference As VelratoArchiveFileRef, title As String, description As String)
        ' The title must be non-blank and at most 255 characters before trimming; a null
        ' description counts as empty and may hold up to 2000 characters.
        If String.IsNullOrWhiteSpace(title) OrElse title.Length > 255 OrElse (description & "").Length > 2000 Then Throw New ArgumentException("العنوان مطلوب بحد 255 حرفًا والوصف بحد 2000 حرف.")
        ' ReadFile supplies the stored identity, which is checked again for Edit inside the
        ' transaction.
        Dim verified = ReadFile(reference, SilaArchiveFolderRights.Edit)
        Using connection = OpenConnection()
            Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                Principal(connection, transaction) : AuthorizeScope(connection, transaction, verified, "Edit")
                ' Update-then-insert under a serializable transaction keeps one metadata row per
                ' storage kind and file; the normalized text combines title and description for
                ' search.
                Using command = VelratoArchiveSql.ArchiveCommand(connection, transaction, "UPDATE dbo.TblArchiveFileMetadata SET Title=@title,Description=@description,NormalizedText=@normalized,EditUser=@user,EditedAt=SYSUTCDATETIME() WHERE StorageKind=@storage AND FileID=@file; IF @@ROWCOUNT=0 INSERT dbo.TblArchiveFileMetadata(StorageKind,FileID,Title,Description,NormalizedText,EditUser) VALUES(@storage,@file,@title,@description,@normalized,@user)", "@storage", CInt(verified.Storage), "@file", verified.FileID, "@title", title.Trim(), "@description", If(description, ""), "@normalized", VelratoArchiveSearchText.Normalize(title & " " & description), "@user", UserID) : command.ExecuteNonQuery() : End Using
                ' Record-attached files log folder 0, and general files log their own folder.
                GeneralEvent(connection, transaction, If(verified.Storage = SilaArchiveStorageKind.General, verified.DocumentID, 0L), verified.FileID, "تعديل بيانات الملف", verified.Identity & " " & title.Trim()) : transaction.Commit()
            End Using
        End Using
    End Sub
    ''' <summary>Reception-time write authorization; open records require rights, while bootstrap attaches only to an explicitly authorized source row.</summary>
    Public Sub AuthorizeRecording(c As SqlConnection, tx As SqlTransaction, reference As VelratoArchiveFileRef)
        ' General folders and existing files use the normal Add check; only a new record-attached
        ' file, with FileID 0 or less, goes through the search below.
        If reference.Storage = SilaArchiveStorageKind.General OrElse reference.FileID > 0 Then AuthorizeScope(c, tx, reference, "Add") : Return
        Dim user = Principal(c, tx), catalog = Columns(c, tx)
        For Each definition In SilaArchiveSourceRegistry.Definitions()
            ' An ambiguous source is tried only when it is the source the caller named; the other
            ' skip rules mirror AuthorizedSql.
            If definition.Custom OrElse (definition.Ambiguous AndAlso definition.Key <> reference.SourceKey) OrElse Not user.Permission(definition.Permission) OrElse (definition.Financial AndAlso Not user.Flag("ShowSarPay")) OrElse Not Has(catalog, definition.Table, definition.IDColumn, "Del") Then Continue For
            Dim join = "", filter = ""
            If definition.UsesSheets Then
                If Not Has(catalog, definition.Table, "DocumentType") OrElse Not Has(catalog, "TblSheet", "SheetID", "DocumentType") Then Continue For
                join = " JOIN dbo.TblSheet s ON s.SheetID=n.DocumentType"
                filter = " AND n.DocumentType=@kind AND s.DocumentType=" & definition.BaseType.ToString(Globalization.CultureInfo.InvariantCulture)
                If user.UserID <> 0 Then filter &= " AND EXISTS(SELECT 1 FROM dbo.TblGroupAndSheet gs WHERE gs.GroupNo=@group AND gs.SheetID=n.DocumentType)"
            Else
                ' Fixed-type sources apply only when their type equals the requested DocumentType.
                If definition.FixedType <> reference.DocumentType Then Continue For
            End If
            ' The record must exist, be live, and fit the sheet filters and the user's
            ' ScopePredicate; the first definition with exactly one matching row decides.
            Using command = QueryCommand(c, user, "SELECT COUNT(*) FROM dbo.[" & definition.Table & "] n" & join & " WHERE n.[" & definition.IDColumn & "]=@doc AND ISNULL(n.Del,0)<>1" & filter & ScopePredicate(definition, user, catalog))
                command.Transaction = tx : command.Parameters.AddWithValue("@doc", reference.DocumentID) : command.Parameters.AddWithValue("@kind", reference.DocumentType)
                If CInt(command.ExecuteScalar()) <> 1 Then Continue For
            End Using
            ' That definition's write rule then decides, and the method returns without trying
            ' later definitions.
            DemandDocumentWrite(c, tx, user, definition, reference.DocumentID) : Return
        Next
        ' Reached when no definition matched the record.
        Throw New UnauthorizedAccessException("لم يثبت حق إضافة تسجيل إلى هذا المصدر؛ افتح سجلًا مصرحًا به.")
    End Sub
End Class
