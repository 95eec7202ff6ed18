''' <summary>
''' The remote-access password the support workflow hands to the remote-desktop client. The
''' program saves no such password (neither its settings, the support core nor the client keep
''' one), so none is stored and none is given: an empty password leaves the client to its own
''' prompt.
''' </summary>
Public NotInheritable Class VelratoRemoteAccessSettings
    Private Sub New()
    End Sub

    Public Shared Function LoadPassword() As String
        Return String.Empty
    End Function
End Class
