''' <summary>
''' Trims surrounding whitespace from a string and cuts it to at most the given length, passing null
''' through.
''' </summary>
Friend NotInheritable Class VelratoReportText

    Private Sub New()
    End Sub

    Public Shared Function TrimTo(value As String, length As Integer) As String
        If value Is Nothing Then Return Nothing
        value = value.Trim()
        If value.Length <= length Then Return value
        Return value.Substring(0, length)
    End Function

End Class
