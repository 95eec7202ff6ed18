Partial Public Class FrmScanner
    ''' <summary>
    ''' Saves a remembered note draft of file with the action and identities it was kept with.
    ''' </summary>
    Private Sub SaveNote(file As Long, draft As ArchiveNoteDraft)
        reviewStore.SaveNote(file, draft.Request, draft.Identity, draft.Reply, draft.Operation, draft.Body, draft.Sequence)
    End Sub

    ''' <summary>
    ''' A saved recording is a new archive file, so the archive list is read again.
    ''' </summary>
    Private Async Sub AudioPreview_RecordingSaved(sender As Object, e As EventArgs)
        Try
            Await RefreshArchiveAsync()
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' A group shows in the folder being browsed when it is a direct child of it: its parent is
    ''' the registered one, or else the path before its last " / " ("" for a top-level group,
    ''' which the root lists).
    ''' </summary>
    Private Function ArchiveMatch(group As String) As Boolean
        Dim parent As String = Nothing
        If Not groupParents.TryGetValue(group, parent) Then
            Dim cut = group.LastIndexOf(" / ", StringComparison.Ordinal)
            parent = If(cut < 0, "", group.Substring(0, cut))
        End If
        Return String.Equals(parent, If(browseFolder, ""), StringComparison.Ordinal)
    End Function

    ''' <summary>
    ''' A file shows in folder when its group, with the "no group" forms read as "", is that folder.
    ''' </summary>
    Private Function ArchiveMatch(entry As SilaArchiveEntry, folder As String) As Boolean
        Return VelratoArchiveGroups.Normalize(entry.FileGroup) = folder
    End Function

    ''' <summary>
    ''' The record's folders as Name and Parent ("" for a top-level folder), for the service when
    ''' the window archives one.
    ''' </summary>
    Private Function GetGroupInfoTable() As DataTable
        Dim groups = archiveStore.ReadGroups(If(serviceArchiveEnabled, scopedService.MedicalServiceID, Guid.Empty))
        Dim info As New DataTable()
        info.Columns.Add("Name", GetType(String))
        info.Columns.Add("Parent", GetType(String))
        For Each row As DataRow In groups.Rows
            info.Rows.Add(Convert.ToString(row("GroupName")), Convert.ToString(row("ParentGroupName")))
        Next
        Return info
    End Function

    ''' <summary>
    ''' The image at path scaled to fit width x height with its proportions kept; Nothing when the
    ''' file is not on this machine. The file is read into memory so it is not held open.
    ''' </summary>
    Private Shared Function ReadResizedArchiveImage(path As String, width As Integer, height As Integer) As Image
        If String.IsNullOrEmpty(path) OrElse Not IO.File.Exists(path) Then Return Nothing
        Using stream As New IO.MemoryStream(IO.File.ReadAllBytes(path)), source = Image.FromStream(stream)
            Dim scale = Math.Min(width / source.Width, height / source.Height)
            Dim result As New Bitmap(Math.Max(1, CInt(source.Width * scale)), Math.Max(1, CInt(source.Height * scale)))
            Using g = Graphics.FromImage(result)
                g.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                g.DrawImage(source, 0, 0, result.Width, result.Height)
            End Using
            Return result
        End Using
    End Function
End Class
