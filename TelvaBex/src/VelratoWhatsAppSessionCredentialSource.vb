''' <summary>
''' Loader that treats the PC protected-store object as the primary
''' authority. When the local object is missing, unreadable, or rejected the
''' routing provider derives the current token, which replaces the local
''' object and is kept process-scoped only after validation.
''' </summary>
Friend NotInheritable Class VelratoWhatsAppSessionCredentialSource
    Private Sub New()
    End Sub

    ''' <summary>
    ''' The cache key is the directory path plus the trimmed session id, compared ordinally. The
    ''' same session under another directory is cached separately.
    ''' </summary>
    Private Shared ReadOnly HealedSync As New Object()
    Private Shared ReadOnly Healed As New Generic.Dictionary(Of String, String)(StringComparer.Ordinal)

    Friend Shared Function LoadForDispatch(store As VelratoWhatsAppSessionKeyStore, routing As ISilaWhatsAppRoutingCredentialProvider, sessionId As String) As String
        If store Is Nothing Then Throw New ArgumentNullException(NameOf(store))
        Dim protectedKey As String = Nothing
        Try
            ' Storage failures are swallowed only when a routing provider exists. Without one they
            ' propagate to the caller.
            protectedKey = store.LoadForDispatch(sessionId)
        Catch e As VelratoWhatsAppSessionRecoveryRequiredException
            ' Canonical terminal authority outranks any derived token; overlays
            ' must replay failed/original history, never resurrect routing.
            Throw
        Catch ex As SilaWhatsAppProtectedStorageException When routing IsNot Nothing
            ' Local Protected Storage is allowed to be absent or unavailable
            ' without revoking a still-bound session when the routing provider
            ' can derive the token.
            protectedKey = Nothing
        End Try
        ' A stored key the routing provider rejects is treated as missing and replaced by a
        ' derived token.
        If Not String.IsNullOrWhiteSpace(protectedKey) AndAlso routing IsNot Nothing AndAlso Not routing.AcceptsCredential(protectedKey) Then
            protectedKey = Nothing
        End If
        ' Without routing or a session id, the stored value is returned as is, which may be
        ' Nothing.
        If Not String.IsNullOrWhiteSpace(protectedKey) OrElse routing Is Nothing OrElse String.IsNullOrWhiteSpace(sessionId) Then Return Observed(routing, sessionId, protectedKey)

        Dim cacheKey = store.ProtectedDirectoryPath & "|" & sessionId.Trim()
        SyncLock HealedSync
            Dim healedToken As String = Nothing
            ' Cached tokens are rechecked on every load, so one the provider later rejects is
            ' derived again.
            If Healed.TryGetValue(cacheKey, healedToken) AndAlso routing.AcceptsCredential(healedToken) Then Return Observed(routing, sessionId, healedToken)
        End SyncLock

        ' The token is derived outside the lock. Concurrent loaders may each derive one, and the
        ' last cache write wins.
        Dim token = routing.TryCreateRoutingCredential(sessionId)
        ' A rejected or blank token returns Nothing and is neither saved nor cached.
        If String.IsNullOrWhiteSpace(token) OrElse Not routing.AcceptsCredential(token) Then Return Nothing
        ' Persisting the derived token is best effort; the process-scoped
        ' cache still holds it when the store write fails.
        Try
            store.Save(sessionId.Trim(), token)
        Catch
        End Try
        SyncLock HealedSync
            Healed(cacheKey) = token
        End SyncLock
        Return Observed(routing, sessionId, token)
    End Function

    ''' <summary>
    ''' Reports the loaded credential to an observing provider, so delayed
    ''' dispatch or sender units still holding an old in-memory copy can
    ''' reject it.
    ''' </summary>
    Private Shared Function Observed(routing As ISilaWhatsAppRoutingCredentialProvider, sessionId As String, key As String) As String
        Dim observer = TryCast(routing, ISilaWhatsAppSessionCredentialObserver)
        If observer IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(key) AndAlso Not String.IsNullOrWhiteSpace(sessionId) Then observer.CredentialLoaded(sessionId.Trim(), key)
        Return key
    End Function

    ''' <summary>Drops the in-process heal cache (disconnect) without
    ''' touching Protected Storage.</summary>
    Friend Shared Sub Forget(store As VelratoWhatsAppSessionKeyStore, sessionId As String)
        If store Is Nothing OrElse String.IsNullOrWhiteSpace(sessionId) Then Return
        SyncLock HealedSync
            Healed.Remove(store.ProtectedDirectoryPath & "|" & sessionId.Trim())
        End SyncLock
    End Sub

    ''' <summary>Credential write into the PC protected store and this
    ''' process's cache.</summary>
    Friend Shared Sub Replace(store As VelratoWhatsAppSessionKeyStore, sessionId As String, key As String)
        If store Is Nothing OrElse String.IsNullOrWhiteSpace(sessionId) OrElse String.IsNullOrWhiteSpace(key) Then Return
        Try
            ' When the store write fails, the older stored key is cleared so later loads use the
            ' process cache instead. A failed clear is ignored too.
            store.Save(sessionId.Trim(), key)
        Catch
            Try
                store.Clear(sessionId.Trim())
            Catch
            End Try
        End Try
        SyncLock HealedSync
            Healed(store.ProtectedDirectoryPath & "|" & sessionId.Trim()) = key.Trim()
        End SyncLock
    End Sub

    ''' <summary>Removes every secret cache at account death while leaving
    ''' canonical database membership as the observable owner.</summary>
    Friend Shared Sub Discard(store As VelratoWhatsAppSessionKeyStore, sessionId As String)
        If store Is Nothing OrElse String.IsNullOrWhiteSpace(sessionId) Then Return
        ' The cache is dropped first, so it is gone even when clearing the store fails.
        Forget(store, sessionId)
        Try
            ' Clear failures are swallowed. Discard never throws once its arguments pass the
            ' checks.
            store.Clear(sessionId.Trim())
        Catch
        End Try
    End Sub
End Class

''' <summary>
''' Bridges linker credential changes into the one store owner, which
''' replaces or clears the exact PC authority.
''' </summary>
Friend NotInheritable Class VelratoWhatsAppKeyStoreCredentialSink
    Implements ISilaWhatsAppSessionCredentialSink

    Private ReadOnly _store As VelratoWhatsAppSessionKeyStore
    Friend Sub New(store As VelratoWhatsAppSessionKeyStore)
        If store Is Nothing Then Throw New ArgumentNullException(NameOf(store))
        _store = store
    End Sub
    Public Sub Replace(sessionId As String, key As String) Implements ISilaWhatsAppSessionCredentialSink.Replace
        VelratoWhatsAppSessionCredentialSource.Replace(_store, sessionId, key)
    End Sub
    Public Sub Discard(sessionId As String) Implements ISilaWhatsAppSessionCredentialSink.Discard
        VelratoWhatsAppSessionCredentialSource.Discard(_store, sessionId)
    End Sub
End Class
