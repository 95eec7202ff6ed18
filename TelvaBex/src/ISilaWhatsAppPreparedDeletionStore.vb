''' <summary>
''' Three deletion steps: begin and complete remote deletion by session and user, and complete local
''' deletion by session only.
''' </summary>
Friend Interface ISilaWhatsAppPreparedDeletionStore
    Sub BeginConfirmedDeletion(ByVal sessionId As String, ByVal userId As Long)
    Sub CompleteRemoteDeletion(ByVal sessionId As String, ByVal userId As Long)
    Sub CompleteLocalDeletion(ByVal sessionId As String)
End Interface
