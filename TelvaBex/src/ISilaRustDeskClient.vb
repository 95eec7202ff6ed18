''' <summary>
''' Tries to get an id as a string within a TimeSpan timeout.
''' </summary>
Public Interface ISilaRustDeskClient
    Function TryGetId(ByVal timeout As TimeSpan) As String
End Interface
