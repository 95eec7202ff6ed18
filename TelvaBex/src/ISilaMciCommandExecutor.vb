''' <summary>
''' Sends command strings; Query returns a string reply, Send returns nothing.
''' </summary>
Public Interface ISilaMciCommandExecutor
    Sub Send(ByVal command As String)
    Function Query(ByVal command As String) As String
End Interface
