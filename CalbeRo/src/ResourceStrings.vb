Namespace Global.Strings
    ''' <summary>
    ''' The texts behind these indexes are kept out of the source (hidden strings) and are not
    ''' recovered here: every index reads as "[unreadable]", as the other hidden strings of this
    ''' library do.
    ''' </summary>
    Friend NotInheritable Class ResourceStrings
        Private Sub New()
        End Sub

        Friend Shared Function zWdJfbgqVw(index As Integer) As String
            Return "[unreadable]"
        End Function
    End Class
End Namespace
