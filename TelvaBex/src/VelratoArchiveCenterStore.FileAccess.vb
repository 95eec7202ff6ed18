Imports System.IO

Partial Public Class VelratoArchiveCenterStore
    ''' <summary>
    ''' Saves the request's pending entries into the target's archive. Add is demanded once before
    ''' the first file and again inside each insert's transaction. A file that fails keeps its
    ''' error and stays pending while the others are saved. Returns how many were saved.
    ''' </summary>
    Public Function Import(request As VelratoArchiveImportRequest) As Integer
        If request Is Nothing OrElse request.Target Is Nothing OrElse request.Staging Is Nothing Then Throw New ArgumentNullException(NameOf(request))
        Dim target = request.Target
        ' Service attachments keep their own archive, size limit and editor gate.
        If target.ServiceID <> Guid.Empty Then Throw New InvalidOperationException("أضف مرفقات الخدمة الطبية من أرشيف الخدمة.")
        Dim archive As New SilaArchiveStore(ConnectionString, target.DocumentID, target.DocumentType, UserID, CInt(target.Storage),
            Sub(c, tx, action) AuthorizeScope(c, tx, target, action)) With {.SourceKey = request.SourceKey, .RestrictSource = True}
        Using connection = OpenConnection()
            AuthorizeScope(connection, Nothing, target, "Add")
        End Using
        Dim saved = 0
        For Each entry In request.Entries.Where(Function(item) item.IDNumber = 0).ToList()
            Try
                entry.ErrorText = ""
                ' A save whose outcome was never seen is read back first, so a retry never inserts
                ' the file twice.
                If Not archive.Recover(entry, request.Staging) Then entry.IDNumber = archive.Insert(entry)
                saved += 1
            Catch ex As Exception
                entry.ErrorText = ex.Message
            End Try
        Next
        Return saved
    End Function

    ''' <summary>
    ''' The file a centre row's Identity names (storage:file:revision), materialized into the
    ''' staging after the read check and opened read-only; the copy is deleted when the stream
    ''' closes.
    ''' </summary>
    Public Function OpenSealedStream(identity As String, staging As SilaArchiveStaging) As Stream
        Dim parts = If(identity, "").Split(":"c)
        Dim storage As Integer, fileID As Long, revision As Guid
        If parts.Length <> 3 OrElse Not Integer.TryParse(parts(0), storage) OrElse storage < 0 OrElse storage > 1 OrElse
           Not Long.TryParse(parts(1), fileID) OrElse fileID <= 0 OrElse
           Not Guid.TryParseExact(parts(2), "N", revision) Then Throw New UnauthorizedAccessException("هوية مرفق الأرشيف غير صالحة.")
        Dim path = Materialize(New VelratoArchiveFileRef With {.Storage = CType(storage, SilaArchiveStorageKind), .FileID = fileID, .RevisionID = revision}, staging)
        Return New FileStream(path, FileMode.Open, FileAccess.Read, FileShare.Read, 81920, FileOptions.DeleteOnClose)
    End Function

    ''' <summary>
    ''' Files dropped on a general folder. A move keeps each file with its history
    ''' (MoveGeneralFiles, general files only). A copy adds a new file to the folder from each
    ''' file's content (the named revision where there is one), which needs Export on the file and
    ''' Add on the folder.
    ''' </summary>
    Public Sub CopyOrMove(files As IEnumerable(Of VelratoArchiveFileRef), targetFolder As Long, move As Boolean)
        If move Then MoveGeneralFiles(files, targetFolder) : Return
        Dim selectedFiles = files.ToList()
        Dim target As New VelratoArchiveFileRef With {.Storage = SilaArchiveStorageKind.General, .SourceKey = "general", .DocumentID = targetFolder, .DocumentType = VelratoArchiveFileRef.GeneralDocumentType}
        Dim folder As New SilaArchiveStore(ConnectionString, targetFolder, target.DocumentType, UserID, 1, Sub(c, tx, action) AuthorizeScope(c, tx, target, action))
        Using connection = OpenConnection()
            AuthorizeScope(connection, Nothing, target, "Add")
        End Using
        Using staging As New SilaArchiveStaging()
            For Each source In selectedFiles
                Dim copy = Materialize(source, staging, True)
                folder.Insert(New SilaArchiveEntry With {.FileName = Path.GetFileName(copy), .FileType = Path.GetExtension(copy).ToLowerInvariant(), .FileGroup = "", .LocalPath = copy, .SavedAt = Date.Now})
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Read access to what the reference names, as a read-only stream: a file's bytes (its named
    ''' revision where there is one) after the read check. A general folder or a record named
    ''' without a file gives an empty stream once the server allows it there: View on the folder,
    ''' or for a record the proof a first attachment needs (AuthorizeRecording).
    ''' </summary>
    Public Function ReadStream(reference As VelratoArchiveFileRef) As Stream
        If reference Is Nothing Then Throw New ArgumentNullException(NameOf(reference))
        If reference.FileID <= 0 Then
            Using connection = OpenConnection()
                If reference.Storage = SilaArchiveStorageKind.General Then
                    SilaArchiveGeneralAccess.Demand(connection, Nothing, Principal(connection), reference.DocumentID, SilaArchiveFolderRights.View)
                Else
                    AuthorizeRecording(connection, Nothing, reference)
                End If
            End Using
            Return Stream.Null
        End If
        Using staging As New SilaArchiveStaging()
            Return New MemoryStream(File.ReadAllBytes(Materialize(reference, staging)), False)
        End Using
    End Function
End Class
