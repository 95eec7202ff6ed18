''' <summary>
''' Data holder with no logic that ties one API key to a session, a database identity and a device
''' fingerprint.
''' </summary>
Friend NotInheritable Class VelratoWhatsAppSessionKeyEnvelope
    Public Property Version As Integer

    Public Property DatabaseIdentity As String

    Public Property DeviceFingerprint As String

    Public Property SessionId As String

    Public Property ApiKey As String
End Class
