' Deletes a session in a fixed order: remote delete, then recording remote completion, then
' clearing the local key and recording local completion. Each stage wraps its failure in its own
' code so that a caller can tell how far the deletion got.
Option Strict On
Option Explicit On

''' <summary>
''' Coordinates remote WhatsApp session deletion with local cleanup.
''' </summary>
Public NotInheritable Class SilaWhatsAppSessionDeletionOrchestrator
    Private Sub New()
    End Sub

    Public Shared Async Function ExecuteAsync(
        sessionId As String,
        pendingLocalSessionId As String,
        clearLocal As Action(Of String),
        completeLocal As Action(Of String),
        deleteRemote As Func(Of String, Task),
        completeRemote As Action(Of String)
    ) As Task
        ' When the id matches the pending local id, remote deletion is skipped and only the local
        ' cleanup runs; two Nothing values also compare equal and take this branch.
        If String.Equals(sessionId, pendingLocalSessionId, StringComparison.Ordinal) Then
            Try
                clearLocal(sessionId)
                completeLocal(sessionId)
            Catch ex As Exception
                Throw New InvalidOperationException("WA_SESSION_REMOTE_DELETED_LOCAL_KEY_RETRY_REQUIRED", ex)
            End Try
            Exit Function
        End If

        Try
            Await deleteRemote(sessionId).ConfigureAwait(False)
        Catch ex As Exception
            Throw New InvalidOperationException("WA_SESSION_REMOTE_DELETE_FAILED", ex)
        End Try

        Try
            completeRemote(sessionId)
        Catch ex As Exception
            Throw New InvalidOperationException("WA_SESSION_REMOTE_DELETED_RECOVERY_STATE_FAILED", ex)
        End Try

        Try
            clearLocal(sessionId)
            completeLocal(sessionId)
        Catch ex As Exception
            Throw New InvalidOperationException("WA_SESSION_REMOTE_DELETED_LOCAL_KEY_RETRY_REQUIRED", ex)
        End Try
    End Function
End Class
