''' <summary>
''' Builds an account label, putting the trimmed account number before the name when there is one.
''' </summary>
Friend NotInheritable Class SilaAccountDisplay

    Private Sub New()
    End Sub

    Friend Shared Function NumberAndName(ByVal number As String, ByVal name As String) As String
        Dim code As String = (If(number, String.Empty)).Trim()
        ' A null or blank number returns the name alone; " 40 " with "Cash" gives "40 - Cash".
        Return If(code.Length <= 0, name, code & " - " & name)
    End Function

End Class
