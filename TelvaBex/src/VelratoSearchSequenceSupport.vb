''' <summary>
''' Returns one-based sequence numbers for visible rows of search results.
''' </summary>
Public NotInheritable Class VelratoSearchSequenceSupport
    Private Sub New()
    End Sub

    Public Shared Function GetDisplayText(visibleRowHandle As Integer) As String
        ' Negative handles get no number. Handle 0 displays as "1".
        If visibleRowHandle < 0 Then Return ""
        Return (visibleRowHandle + 1).ToString(System.Globalization.CultureInfo.CurrentCulture)
    End Function
End Class
