' Guards session creation: the remote create callback runs only after the device state exists, no
' session id is recorded, and no remote or local recovery is pending. Each failed check throws its
' own code before any remote call is made.
Option Strict On
Option Explicit On

Public NotInheritable Class SilaWhatsAppSessionCreatePreflight
    Private Sub New()
    End Sub

    Public Shared Async Function ExecuteAsync(
        deviceExists As Boolean,
        sessionId As String,
        pendingRemoteSessionId As String,
        pendingLocalSessionId As String,
        createRemote As Func(Of Task(Of VelratoWhatsAppSessionDetails))
    ) As Task(Of VelratoWhatsAppSessionDetails)
        If createRemote Is Nothing Then Throw New ArgumentNullException(NameOf(createRemote))
        If Not deviceExists Then Throw New InvalidOperationException("WA_DEVICE_STATE_MISSING")
        If Not String.IsNullOrWhiteSpace(sessionId) Then Throw New InvalidOperationException("WA_SESSION_ALREADY_EXISTS")
        ' A non-blank pending id on either side blocks creation until that recovery finishes.
        If Not String.IsNullOrWhiteSpace(pendingRemoteSessionId) OrElse Not String.IsNullOrWhiteSpace(pendingLocalSessionId) Then
            Throw New InvalidOperationException("WA_SESSION_RECOVERY_MUST_COMPLETE")
        End If
        Return Await createRemote().ConfigureAwait(False)
    End Function
End Class
