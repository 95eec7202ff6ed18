''' <summary>
''' Plain data holder for a flag, a count and a string list.
''' </summary>
Public NotInheritable Class VelratoBranchSessions
    Public Property CanTell As Boolean
    Public Property Count As Integer
    ''' <summary>
    ''' Each instance gets its own list; callers can change its items but not replace it.
    ''' </summary>
    Public ReadOnly Property Hosts As New List(Of String)
End Class
