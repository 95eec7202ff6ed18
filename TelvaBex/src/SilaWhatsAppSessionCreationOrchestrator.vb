' Runs after the remote session is created, in two phases: first write the recovery markers, then
' save the key and associate the session. A failure in the first phase deletes the remote session.
' A failure in the second deletes it remotely, clears the local key and completes both recoveries,
' with each cleanup step attempted independently. The exception code tells the caller whether
' compensation finished or recovery is still pending.
Option Strict On
Option Explicit On

''' <summary>
''' Persists the recovery markers and the local session key before exposing a provider session as usable.
''' The remote provider session is treated as external state; it is deleted when local ownership cannot be made durable.
''' </summary>
Public NotInheritable Class SilaWhatsAppSessionCreationOrchestrator
    Private Sub New()
    End Sub

    Public Shared Async Function PersistAsync(
        details As VelratoWhatsAppSessionDetails,
        persistRecoveryMarkers As Action,
        saveLocalKey As Action(Of String, String),
        associateAndClearMarkers As Action(Of VelratoWhatsAppSessionDetails),
        deleteRemote As Func(Of String, Task),
        completeRemoteRecovery As Action(Of String),
        clearLocalKey As Action(Of String),
        completeLocalRecovery As Action(Of String)
    ) As Task
        ' An empty response leaves nothing to persist or delete, so it fails before any callback
        ' runs.
        If details Is Nothing OrElse String.IsNullOrWhiteSpace(details.SessionId) Then
            Throw New InvalidOperationException("WA_SESSION_CREATE_RESPONSE_INVALID")
        End If

        Dim preparationError As Exception = Nothing
        Try
            persistRecoveryMarkers()
        Catch ex As Exception
            preparationError = ex
        End Try
        ' Only the remote session needs undoing here because nothing local was saved yet; if its
        ' deletion also fails, both errors are kept together.
        If preparationError IsNot Nothing Then
            Try
                Await deleteRemote(details.SessionId).ConfigureAwait(False)
            Catch cleanupError As Exception
                Throw New InvalidOperationException("WA_SESSION_CREATE_MARKER_FAILED_REMOTE_CLEANUP_UNCONFIRMED", New AggregateException(preparationError, cleanupError))
            End Try
            Throw New InvalidOperationException("WA_SESSION_CREATE_MARKER_FAILED_COMPENSATED", preparationError)
        End If

        Dim finalizationError As Exception = Nothing
        Try
            saveLocalKey(details.SessionId, details.ApiKey)
            associateAndClearMarkers(details)
        Catch ex As Exception
            finalizationError = ex
        End Try
        If finalizationError Is Nothing Then Return

        Dim remoteCleanupError As Exception = Nothing
        Dim markerCleanupError As Exception = Nothing
        ' Remote and local cleanup sit in separate Try blocks so that a failed remote delete does
        ' not stop the local key from being cleared; completeRemoteRecovery runs only when the
        ' delete succeeded.
        Try
            Await deleteRemote(details.SessionId).ConfigureAwait(False)
            completeRemoteRecovery(details.SessionId)
        Catch ex As Exception
            remoteCleanupError = ex
        End Try
        Try
            clearLocalKey(details.SessionId)
            completeLocalRecovery(details.SessionId)
        Catch ex As Exception
            markerCleanupError = ex
        End Try

        ' Example: saving the key fails, the remote delete succeeds and clearing the key fails,
        ' giving RECOVERY_PENDING with the save error followed by the clearing error.
        If remoteCleanupError Is Nothing AndAlso markerCleanupError Is Nothing Then
            Throw New InvalidOperationException("WA_SESSION_CREATE_COMPENSATED", finalizationError)
        End If
        Dim errors As New List(Of Exception) From {finalizationError}
        If remoteCleanupError IsNot Nothing Then errors.Add(remoteCleanupError)
        If markerCleanupError IsNot Nothing Then errors.Add(markerCleanupError)
        Throw New InvalidOperationException("WA_SESSION_CREATE_RECOVERY_PENDING", New AggregateException(errors))
    End Function
End Class
