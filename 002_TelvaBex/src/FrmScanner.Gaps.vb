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
End Class
