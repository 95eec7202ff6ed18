''' <summary>
''' Builds one device's session administration and the coordinator that serializes administration
''' work per database and device pair. The factory binds the device fingerprint and authenticated
''' user into closures over the center repository, and it wraps the queue repository in worker,
''' deletion and recovery fences. The coordinator's AcquireAsync takes directory authority from its
''' own key store and opens or creates a hash-named authority file in the protected directory. It
''' checks that file's handle before and after applying security, then returns one lease that owns
''' both the file and the directory authority. Sharing violations are retried every 25 ms for up to
''' 30 seconds, and other failures become protected-storage exceptions.
''' </summary>
Friend NotInheritable Class VelratoWhatsAppSessionAdministrationFactory
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Builds the session administration for the current device.
    ''' </summary>
    Friend Shared Function Create(authenticatedUser As Long, databaseIdentity As String, deviceFingerprint As String, authorization As SilaWhatsAppAuthenticatedAuthorizationPolicy, provider As ISilaWhatsAppProvider, keyStore As VelratoWhatsAppSessionKeyStore, centerRepository As VelratoWhatsAppCenterRepository, queueRepository As SilaWhatsAppQueueRepository, quiescence As ISilaWhatsAppWorkerQuiescenceController, Optional resourceAuthorization As VelratoWhatsAppResourceAuthorization = Nothing) As VelratoWhatsAppSessionAdministration
        ' Every lambda captures deviceFingerprint and authenticatedUser, so each repository call
        ' made later by the administration is scoped to this device and attributed to this user.
        ' The coordinator receives keyStore.ProtectedDirectoryPath, which places its authority
        ' file in the same directory as the session keys.
        Dim administration = New VelratoWhatsAppSessionAdministration(authenticatedUser,
                                                                    authorization,
                                                                    provider,
                                                                    keyStore,
                                                                    Function() centerRepository.ReadDevice(deviceFingerprint),
                                                                    Sub(details, expectedRowVersion) centerRepository.UpdateSessionMetadata(deviceFingerprint, details.SessionId, expectedRowVersion, details.PhoneNumber, details.Status, authenticatedUser),
                                                                    New VelratoWhatsAppAdministrationOperationCoordinator(keyStore.ProtectedDirectoryPath, New VelratoWhatsAppRestrictiveFileSecurityPolicy(), databaseIdentity, deviceFingerprint),
                                                                    quiescence,
                                                                    New SilaWhatsAppRepositoryWorkerFence(queueRepository),
                                                                    New SilaWhatsAppPreparedDeletionStore(queueRepository, deviceFingerprint),
                                                                    New SilaWhatsAppRepositoryRecoveryFence(queueRepository),
                                                                    resourceAuthorization) With {
                                                                        .SessionLinker = Function(expectedSessionId, details, expectedRowVersion) centerRepository.LinkSession(deviceFingerprint, expectedSessionId, details, expectedRowVersion, True, authenticatedUser),
                                                                        .OtherBindingCounter = Function(sessionId) centerRepository.CountOtherDevicesBoundTo(deviceFingerprint, sessionId),
                                                                        .QueuedToMoveCounter = Function(currentSessionId) centerRepository.CountQueuedToMove(deviceFingerprint, currentSessionId)
                                                                    }
        Return administration
    End Function
End Class

''' <summary>
''' Concrete local coordination only: process gate plus surviving database/PC authority lease.
''' </summary>
Friend NotInheritable Class VelratoWhatsAppAdministrationOperationCoordinator
    Implements ISilaWhatsAppAdministrationOperationCoordinator

    Private ReadOnly _directoryPath As String
    ''' <summary>
    ''' Fixed in the constructor from the hashed identities, so every acquisition reopens the same
    ''' file and one file stands for one database and device pair.
    ''' </summary>
    Private ReadOnly _authorityPath As String
    Private ReadOnly _security As ISilaWhatsAppFileSecurityPolicy
    Private ReadOnly _pathGuard As ISilaWhatsAppProtectedPathGuard
    Private ReadOnly _handleValidator As ISilaWhatsAppProtectedHandleValidator
    ''' <summary>
    ''' This store is separate from the keyStore given to the factory. It is used only to take
    ''' directory authority in AcquireAsync.
    ''' </summary>
    Private ReadOnly _directoryAuthorityStore As VelratoWhatsAppSessionKeyStore

    Friend Sub New(directoryPath As String, security As ISilaWhatsAppFileSecurityPolicy, databaseIdentity As String, deviceFingerprint As String, Optional pathGuard As ISilaWhatsAppProtectedPathGuard = Nothing, Optional handleValidator As ISilaWhatsAppProtectedHandleValidator = Nothing)
        If String.IsNullOrWhiteSpace(directoryPath) Then Throw New ArgumentException("Protected administration directory is required.", NameOf(directoryPath))
        If security Is Nothing Then Throw New ArgumentNullException(NameOf(security))
        ' Both identities feed the authority file name, so a blank value would give unrelated
        ' databases or devices a shared lease.
        If String.IsNullOrWhiteSpace(databaseIdentity) OrElse String.IsNullOrWhiteSpace(deviceFingerprint) Then Throw New ArgumentException("Stable database and device identities are required.")
        Try
            ' The path is normalized once here so that GuardPath compares canonical forms. A
            ' malformed path surfaces as the protected-storage exception, not a path-format error.
            _directoryPath = IO.Path.GetFullPath(directoryPath)
        Catch
            Throw New SilaWhatsAppProtectedStorageException()
        End Try
        _security = security
        _pathGuard = If(pathGuard, New SilaWhatsAppProtectedPathGuard())
        ' Defaults are used only when the caller injects nothing.
        _handleValidator = If(handleValidator, New SilaWhatsAppWindowsProtectedHandleValidator())
        ' One store instance owns durable directory validation, security,
        ' creation, and surviving lease semantics; never reproduce that authority
        ' inside each publication/deletion operation.
        _directoryAuthorityStore = New VelratoWhatsAppSessionKeyStore(_directoryPath, New VelratoWhatsAppDpapiSecretProtector(), databaseIdentity, deviceFingerprint, security, _pathGuard, _handleValidator)
        Try
            ' The name is "administration-" followed by 64 lowercase hex characters and
            ' ".authority". Because StableHash trims and upper-cases its input, identities that
            ' differ only in letter case map to the same file.
            _authorityPath = IO.Path.Combine(_directoryPath, "administration-" & StableHash(databaseIdentity & "|" & deviceFingerprint) & ".authority")
        Catch
            Throw New SilaWhatsAppProtectedStorageException()
        End Try
    End Sub

    Private Sub GuardPath(pathValue As String)
        Try
            Dim normalized = IO.Path.GetFullPath(pathValue)
            Dim root = _directoryPath.TrimEnd(IO.Path.DirectorySeparatorChar, IO.Path.AltDirectorySeparatorChar)
            ' The separator is removed and then appended before StartsWith, so a sibling such as
            ' root "C:\k" with path "C:\k2\x" is rejected. The comparison ignores case.
            If Not String.Equals(normalized, root, StringComparison.OrdinalIgnoreCase) AndAlso Not normalized.StartsWith(root & IO.Path.DirectorySeparatorChar, StringComparison.OrdinalIgnoreCase) Then Throw New UnauthorizedAccessException()
            _pathGuard.AssertSafe(normalized)
            ' When a custom guard was injected, the built-in guard also runs, so a substitute
            ' cannot skip its checks.
            If Not TypeOf _pathGuard Is SilaWhatsAppProtectedPathGuard Then Call New SilaWhatsAppProtectedPathGuard().AssertSafe(normalized)
        Catch e As SilaWhatsAppProtectedStorageException
            ' Known exceptions pass through unchanged, so AcquireAsync can still tell a sharing
            ' violation, which it retries, from a storage failure.
            Throw
        Catch ex As SilaWhatsAppSharingViolationException
            Throw
        Catch
            Throw New SilaWhatsAppProtectedStorageException()
        End Try
    End Sub

    ''' <summary>
    ''' Deterministic non-secret database+PC key for the single
    ''' administration authority file.
    ''' </summary>
    Private Shared Function StableHash(value As String) As String
        Using sha = Security.Cryptography.SHA256.Create()
            ' SHA-256 yields 32 bytes. BitConverter renders them as "AB-CD-…" (95 characters), and
            ' removing the dashes and lowering the case leaves 64 characters.
            Return BitConverter.ToString(sha.ComputeHash(Text.Encoding.UTF8.GetBytes(value.Trim().ToUpperInvariant()))).Replace("-", String.Empty).ToLowerInvariant()
        End Using
    End Function

    ''' <summary>
    ''' Structural handle proof. Security application below may change ACLs,
    ''' but never reopen; the descriptor requested at creation is preserved even
    ''' when the operation later uses a narrower synchronize-only access mask.
    ''' </summary>
    Private Sub ValidateOpenedHandle(stream As IO.FileStream, intendedPath As String)
        Try
            ' The validator receives the fully qualified intended path and the directory root, so
            ' it can check the open handle against both.
            _handleValidator.Validate(stream.SafeFileHandle, IO.Path.GetFullPath(intendedPath), _directoryPath)
        Catch ex As SilaWhatsAppProtectedStorageException
            Throw
        Catch
            Throw New SilaWhatsAppProtectedStorageException()
        End Try
    End Sub

    ''' <summary>
    ''' Handle-first security. A stream-aware policy secures the exact opened
    ''' handle; other policies are applied and verified through the intended path.
    ''' </summary>
    Private Sub ApplyAndVerifyOpenedSecurity(stream As IO.FileStream)
        Try
            Dim handleSecurity = TryCast(_security, ISilaWhatsAppHandleFileSecurityPolicy)
            If handleSecurity IsNot Nothing Then
                handleSecurity.Apply(stream)
                handleSecurity.Verify(stream)
            Else
                ' Pre-descriptor-contract policy: security is still specified
                ' through the intended path.
                _security.Apply(_authorityPath)
                ' Here security is applied and verified by path rather than through the handle, so
                ' it acts on whatever file the path names at that moment.
                _security.Verify(_authorityPath)
            End If
        Catch
            ' Any failure from either branch is reported as the same storage exception, so callers
            ' do not retry it.
            Throw New SilaWhatsAppProtectedStorageException()
        End Try
    End Sub

    ''' <summary>
    ''' Acquires the single survivor for the current database+PC identity.
    ''' Contention is retried briefly, but never unlinks,
    ''' recreates, or broadens the authority object.
    ''' </summary>
    Public Async Function AcquireAsync(cancellationToken As Threading.CancellationToken) As Task(Of IDisposable) Implements ISilaWhatsAppAdministrationOperationCoordinator.AcquireAsync
        ' The stopwatch spans all attempts, so the 30-second limit is a total and not a
        ' per-attempt limit.
        Dim started = Stopwatch.StartNew()
        Do
            cancellationToken.ThrowIfCancellationRequested()
            Dim directoryAuthority As SilaWhatsAppDirectoryHandleChain = Nothing
            Try
                ' Directory authority is acquired again on each attempt, and every failure branch
                ' disposes it, so a retry never keeps an earlier chain.
                directoryAuthority = _directoryAuthorityStore.AcquireDirectoryAuthority(True, 1UI, True)
                GuardPath(_authorityPath)
                Dim handleSecurity = TryCast(_security, ISilaWhatsAppHandleDirectorySecurityPolicy)
                ' The descriptor stays Nothing unless the policy can build one for the
                ' handle-based create.
                Dim descriptor = If(handleSecurity Is Nothing, Nothing, handleSecurity.CreateFileSecurityDescriptor())
                Dim created As Boolean
                Dim stream = SilaWhatsAppWindowsProtectedHandleValidator.OpenAuthority(_authorityPath, 0UI, descriptor, created)
                Try
                    ' The test hook runs only when this call created the file, and the
                    ' null-conditional makes it a no-op when unset.
                    If created Then VelratoWhatsAppSessionKeyStore.TestCreationBoundary?.Invoke("administration-authority", _authorityPath)
                    ValidateOpenedHandle(stream, _authorityPath)
                    ApplyAndVerifyOpenedSecurity(stream)
                    ' The handle is checked a second time because applying security changes the
                    ' file's ACLs on the same handle. This confirms it still matches the intended
                    ' path inside the directory.
                    ValidateOpenedHandle(stream, _authorityPath)
                    directoryAuthority.PromoteFinalForChildMutation(New SilaWhatsAppWindowsProtectedHandleValidator(), IO.Path.GetPathRoot(_directoryPath), False)
                    ' Promotion comes first, and then the chain is revalidated from the volume
                    ' root before the lease is handed out.
                    directoryAuthority.Revalidate(New SilaWhatsAppWindowsProtectedHandleValidator(), IO.Path.GetPathRoot(_directoryPath))
                    ' On success, the lease takes ownership of both the stream and the directory
                    ' chain, so disposing the lease releases both.
                    Return New SilaWhatsAppProtectedLease(New SilaWhatsAppCompositeLease(stream, directoryAuthority))
                Catch
                    Try
                        ' Errors from Dispose are swallowed so that the original exception is the
                        ' one rethrown. The outer handlers then release the directory authority.
                        stream.Dispose()
                    Catch
                    End Try
                    Throw
                End Try
            Catch e As SilaWhatsAppProtectedStorageException
                If directoryAuthority IsNot Nothing Then directoryAuthority.Dispose()
                Throw
            Catch ex As SilaWhatsAppSharingViolationException
                If directoryAuthority IsNot Nothing Then directoryAuthority.Dispose()
                ' A sharing violation is the only retried case. Once 30 seconds have passed it
                ' becomes a TimeoutException with this code; before that, control falls through to
                ' the delay.
                If started.Elapsed >= TimeSpan.FromSeconds(30) Then Throw New TimeoutException("WA_ADMINISTRATION_LEASE_TIMEOUT")
            Catch ex As UnauthorizedAccessException
                If directoryAuthority IsNot Nothing Then directoryAuthority.Dispose()
                ' Access denial is never retried because it would not clear on its own.
                Throw New SilaWhatsAppProtectedStorageException()
            Catch
                If directoryAuthority IsNot Nothing Then directoryAuthority.Dispose()
                Throw New SilaWhatsAppProtectedStorageException()
            End Try
            ' The delay observes the token, so cancelling during the wait ends the loop with a
            ' cancellation exception instead of starting another attempt.
            Await Task.Delay(25, cancellationToken).ConfigureAwait(False)
        Loop
    End Function
End Class
