''' <summary>
''' Exposes a route and executes an action and kind for an optional user number.
''' </summary>
Public Interface ISilaWebSeatTransport
    ReadOnly Property Route As VelratoWebSeatRoute
    Function Execute(ByVal action As String, ByVal kind As String, ByVal userNo As Integer?) As VelratoWebSeatResult
End Interface
