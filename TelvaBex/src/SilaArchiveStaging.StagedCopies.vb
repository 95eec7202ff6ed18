Partial Public NotInheritable Class SilaArchiveStaging
    Private ReadOnly staged As New List(Of String)

    ''' <summary>
    ''' Copies a file into this staging, as Capture does, and keeps the copy's path; the user's
    ''' original is left as it is.
    ''' </summary>
    Public Sub Add(source As String)
        If Not IO.File.Exists(source) Then Throw New IO.IOException("الملف غير موجود أو أنه مجلد.")
        Dim copy = NewPath(IO.Path.GetFileName(source))
        IO.File.Copy(source, copy, False)
        staged.Add(copy)
    End Sub

    ''' <summary>The copies made by Add so far, oldest first; they last until Dispose.</summary>
    Public ReadOnly Property Paths As String()
        Get
            Return staged.ToArray()
        End Get
    End Property
End Class
