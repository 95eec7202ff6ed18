''' <summary>
''' The licence server's side of releasing an activation. No licence server is reachable from this
''' build, so every release is refused.
''' </summary>
Friend Module RemoteLicenseText
    Friend Function DeleteCurrentActivation(appName As String, activationCode As String, deviceFingerprint As String) As Boolean
        Return False
    End Function
End Module
