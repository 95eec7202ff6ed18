Partial Public NotInheritable Class VelratoArchiveGroups
    ''' <summary>
    ''' A name is a real group only when it is not one of the "no group" forms that Normalize
    ''' turns into "".
    ''' </summary>
    Public Shared Function IsNameValid(value As String) As Boolean
        Return Normalize(value).Length > 0
    End Function
End Class
