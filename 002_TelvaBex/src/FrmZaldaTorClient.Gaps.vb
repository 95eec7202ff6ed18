Partial Public Class FrmZaldaTorClient
    ''' <summary>True when both row versions hold the same bytes, or both are Nothing.</summary>
    Private Shared Function RowVersionsEqual(left As Byte(), right As Byte()) As Boolean
        If left Is Nothing OrElse right Is Nothing Then Return left Is right
        Return left.SequenceEqual(right)
    End Function

    ''' <summary>Deletes a recording file; an empty path, a missing file or a file still in use is left alone.</summary>
    Private Shared Sub DeleteVoiceFile(filePath As String)
        If String.IsNullOrWhiteSpace(filePath) Then Return
        Try
            If IO.File.Exists(filePath) Then IO.File.Delete(filePath)
        Catch ex As IO.IOException
        Catch ex As UnauthorizedAccessException
        End Try
    End Sub

    ''' <summary>Shows the staged-attachment count in the staged group's header button.</summary>
    Private Sub UpdateAttachmentToggles()
        If StagedAttachmentsToggle IsNot Nothing Then StagedAttachmentsToggle.Caption = "المرفقات (" & _stagedAttachments.Count & ")"
    End Sub
End Class
