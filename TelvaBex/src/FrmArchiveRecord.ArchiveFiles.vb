Partial Public Class FrmArchiveRecord
    ''' <summary>
    ''' Saves the note being written on file with the form's current note action (add, reply,
    ''' correct or hide), its request and note identities and the sequence it was read at.
    ''' </summary>
    Private Sub SaveNote(file As Long, body As String)
        reviewStore.SaveNote(file, noteRequest, noteIdentity, noteReplyId, noteOperation, body, noteSequence)
    End Sub

    ''' <summary>
    ''' Saves a remembered note draft of file with the action and identities it was kept with.
    ''' </summary>
    Private Sub SaveNote(file As Long, draft As ArchiveNoteDraft)
        reviewStore.SaveNote(file, draft.Request, draft.Identity, draft.Reply, draft.Operation, draft.Body, draft.Sequence)
    End Sub

    ''' <summary>
    ''' The preview's open-outside button does what the open-outside menu item does for the
    ''' current file.
    ''' </summary>
    Private Sub OpenCurrentExternally(sender As Object, e As EventArgs)
        ExportClicked(MenuOpenExternal, e)
    End Sub

    ''' <summary>
    ''' The preview's export button does what the export menu item does for the current file.
    ''' </summary>
    Private Sub ExportCurrentFile(sender As Object, e As EventArgs)
        ExportClicked(MenuExport, e)
    End Sub

    ''' <summary>
    ''' A double click on the files grid opens the focused file outside, as the archive centre's
    ''' grid does and as the open-outside menu item does.
    ''' </summary>
    Private Sub OpenFocusedFile(sender As Object, e As EventArgs)
        ExportClicked(MenuOpenExternal, e)
    End Sub

    ''' <summary>
    ''' Every change to entries refreshes what depends on them: the save-scan item, the WhatsApp
    ''' item, the status text and the chips.
    ''' </summary>
    Private Sub EntriesChanged(sender As Object, e As System.ComponentModel.ListChangedEventArgs)
        ApplyAvailability()
    End Sub

    ''' <summary>
    ''' A saved recording is a new archive file, so the archive list is read again.
    ''' </summary>
    Private Async Sub RecordAudioSaved(sender As Object, e As EventArgs)
        Try
            Await RefreshArchiveAsync()
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    ''' <summary>How many times the first group read is tried before LoadGroupsAsync falls back.</summary>
    Private Const groupRetries As Integer = 3

    ''' <summary>
    ''' The record's folders (GroupID, GroupName, ParentGroupName, Version), for the service when
    ''' the window archives one.
    ''' </summary>
    Private Function LoadArchiveGroups() As DataTable
        Return archiveStore.ReadGroups(If(serviceArchiveEnabled, scopedService.MedicalServiceID, Guid.Empty))
    End Function

    ''' <summary>
    ''' Reads the folders, trying again after a database failure until attempts run out; the last
    ''' failure is thrown.
    ''' </summary>
    Private Function LoadArchiveGroupsWithRetry(attempts As Integer) As DataTable
        For attempt = 1 To attempts - 1
            Try
                Return LoadArchiveGroups()
            Catch ex As System.Data.SqlClient.SqlException
                Threading.Thread.Sleep(200 * attempt)
            End Try
        Next
        Return LoadArchiveGroups()
    End Function

    ''' <summary>The image at path scaled to fit the archive's thumbnail square with its proportions kept.</summary>
    Private Shared Function ThumbnailOf(path As String) As Image
        Using stream As New IO.MemoryStream(IO.File.ReadAllBytes(path)), source = Image.FromStream(stream)
            Dim scale = Math.Min(SilaArchiveThumbnails.ThumbnailSize / source.Width, SilaArchiveThumbnails.ThumbnailSize / source.Height)
            Return New Bitmap(source, Math.Max(1, CInt(source.Width * scale)), Math.Max(1, CInt(source.Height * scale)))
        End Using
    End Function

    ''' <summary>
    ''' Stages the files the archive centre hands over (a file list) as pending entries of this
    ''' record, in the folder being filtered, and names this record's archive as their target; the
    ''' centre's store saves them (Import). The list is read back once that import has run.
    ''' </summary>
    Public Function BuildRequest(data As IDataObject) As VelratoArchiveImportRequest
        EnsureContext(True)
        Dim group = VelratoArchiveGroups.Normalize(AddTargetFolder())
        Dim request As New VelratoArchiveImportRequest With {.Target = centerReference, .SourceKey = ArchiveSourceKey, .Staging = staging}
        If data IsNot Nothing AndAlso data.GetDataPresent(DataFormats.FileDrop) Then
            For Each source In CType(data.GetData(DataFormats.FileDrop), String())
                request.Entries.Add(staging.Capture(source, group))
            Next
        End If
        For Each entry In request.Entries : entries.Add(entry) : Next
        ApplyFilter()
        ' Posted to the message loop, so the refresh runs after the import that takes this request.
        If IsHandleCreated Then BeginInvoke(New Action(Sub() RefreshClicked(Nothing, EventArgs.Empty)))
        Return request
    End Function

    ''' <summary>
    ''' The program's own licence files (UserLic.dll, SilaJson.data or VelratoJson.data and their
    ''' reset-pending marks), should one have been archived: the archive centre never lists them, so
    ''' licence material is not previewed, exported or shared from there.
    ''' </summary>
    Private Shared Function IsLicenseDocument(entry As SilaArchiveEntry) As Boolean
        Dim name = If(entry.FileName, "")
        Return {"UserLic.dll", "SilaJson.data", "VelratoJson.data"}.Any(Function(prefix) name.StartsWith(prefix, StringComparison.OrdinalIgnoreCase))
    End Function

End Class
