''' <summary>
''' What a support submission goes through: the support server transport (Nothing when no profile
''' is configured), the local outbox for reports queued offline, and the remote-access client with
''' its saved password.
''' </summary>
Public NotInheritable Class ZaldaTorSubmissionWorkflow
    Public ReadOnly Property Transport As ZaldaTorSqlTransport
    Public ReadOnly Property Outbox As ZaldaTorOutbox
    Public ReadOnly Property RemoteAccess As ISilaRustDeskClient
    Public ReadOnly Property RemoteAccessPassword As String

    Public Sub New(transport As ZaldaTorSqlTransport, outbox As ZaldaTorOutbox, remoteAccess As ISilaRustDeskClient, remoteAccessPassword As String)
        Me.Transport = transport
        Me.Outbox = outbox
        Me.RemoteAccess = remoteAccess
        Me.RemoteAccessPassword = remoteAccessPassword
    End Sub
End Class
