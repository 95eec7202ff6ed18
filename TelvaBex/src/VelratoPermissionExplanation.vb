''' <summary>
''' Holds the outcome for one permission: its key and captions, whether it is allowed, with a status
''' and reason, two ordering integers and a search text. String properties start empty rather than
''' Nothing.
''' </summary>
Public NotInheritable Class VelratoPermissionExplanation
    Public Property PermissionKey As String = String.Empty
    Public Property AppCaption As String = String.Empty
    Public Property FullCaption As String = String.Empty
    Public Property LegacyFields As String = String.Empty
    Public Property Allowed As Boolean
    Public Property Status As String = String.Empty
    Public Property ReasonCode As String = String.Empty
    Public Property ReasonText As String = String.Empty
    Public Property AppOrder As Integer
    Public Property SortOrder As Integer
    Public Property SearchText As String = String.Empty

End Class
