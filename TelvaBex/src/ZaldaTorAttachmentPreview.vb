''' <summary>Removes the temporary folder an attachment preview was written to.</summary>
Friend NotInheritable Class ZaldaTorAttachmentPreview
    Private Sub New()
    End Sub

    ''' <summary>Deletes the folder and its files; a folder already gone or still in use is left alone.</summary>
    Public Shared Sub Cleanup(directoryPath As String)
        If String.IsNullOrWhiteSpace(directoryPath) Then Return
        Try
            If IO.Directory.Exists(directoryPath) Then IO.Directory.Delete(directoryPath, True)
        Catch ex As IO.IOException
        Catch ex As UnauthorizedAccessException
        End Try
    End Sub
End Class
