' Stores one encrypted API key per session as a .key file inside a single protected directory, and
' tracks key rotation with a .key.rotation marker file beside it. Each public operation first
' takes a per-key lease: an .authority file plus an open, validated chain of directory handles
' from the drive root down. It then runs a Core method that guards every path, checks handles and
' security, and writes through a protected temporary file promoted by a handle-based rename.
' Payloads are JSON envelopes passed through the injected protector with entropy bound to the
' identities. Rotation moves through Prepared, RemoteSucceededPendingCommit and
' CommittedPendingClear before the marker is deleted.
Imports System.Diagnostics
Imports System.IO
Imports System.Security.AccessControl
Imports System.Security.Cryptography
Imports System.Security.Principal
Imports System.Text
Imports System.Threading
Imports Newtonsoft.Json

''' <summary>
''' Instances keep only read-only configuration. Coordination between calls and instances happens
''' through files in the key directory, chiefly the per-key .authority file taken by
''' AcquirePathAuthority. Shared state is limited to the test hooks and the service-mode flags.
''' </summary>
Public NotInheritable Class VelratoWhatsAppSessionKeyStore
    ''' <summary>
    ''' Suffix of each primary key file. For session abc the directory holds abc.key, its rotation
    ''' marker abc.key.rotation and its lease file abc.key.authority. Temporaries add a 32-digit
    ''' GUID plus .tmp or .bak to the name.
    ''' </summary>
    Private Const FileExtension As String = ".key"
    Private ReadOnly _directoryPath As String
    Private ReadOnly _protector As ISilaWhatsAppSecretProtector
    Private ReadOnly _databaseIdentity As String
    Private ReadOnly _deviceFingerprint As String
    ''' <summary>
    ''' Built once in the constructor from the normalized identities and passed to every Protect and
    ''' Unprotect call, so key and marker payloads are tied to this pair of database identity and
    ''' device fingerprint.
    ''' </summary>
    Private ReadOnly _entropy As Byte()
    Private ReadOnly _fileSecurityPolicy As ISilaWhatsAppFileSecurityPolicy
    ''' <summary>
    ''' The path guard runs on every resolved path in GuardPath. The handle validator confirms, in
    ''' ValidateOpenedHandle, that an open handle refers to the intended file inside the key
    ''' directory.
    ''' </summary>
    Private ReadOnly _pathGuard As ISilaWhatsAppProtectedPathGuard
    Private ReadOnly _handleValidator As ISilaWhatsAppProtectedHandleValidator

    ''' <summary>
    ''' Shared hooks called at named checkpoints so tests can observe a step or throw there. Because
    ''' they are Shared, a hook set for one test applies to every instance in the process until it
    ''' is cleared.
    ''' </summary>
    Friend Shared Property TestBoundaryFault As Action(Of String)
    Friend Shared Property TestDirectoryBoundary As Action(Of String)
    Friend Shared Property TestFileOperationBoundary As Action(Of String, String, String)
    Friend Shared Property TestCreationBoundary As Action(Of String, String)

    ''' <summary>
    ''' The hook is read into a local first, so a concurrent reset to Nothing between the check and
    ''' the call cannot raise a NullReferenceException.
    ''' </summary>
    Private Shared Sub InjectBoundary(name As String)
        Dim boundary = TestBoundaryFault
        If boundary IsNot Nothing Then boundary(name)
    End Sub

    ''' <summary>
    ''' Public entry point. It fills in the standard path guard and Windows handle validator, and it
    ''' passes a Nothing security policy through for the main constructor to replace with the
    ''' restrictive default.
    ''' </summary>
    Public Sub New(
        directoryPath As String,
        protector As ISilaWhatsAppSecretProtector,
        companyDatabaseIdentity As String,
        deviceFingerprint As String,
        Optional fileSecurityPolicy As ISilaWhatsAppFileSecurityPolicy = Nothing)
        Me.New(directoryPath, protector, companyDatabaseIdentity, deviceFingerprint, fileSecurityPolicy, New SilaWhatsAppProtectedPathGuard(), New SilaWhatsAppWindowsProtectedHandleValidator())
    End Sub

    ''' <summary>
    ''' Lets callers inside the assembly substitute the path guard while keeping the standard handle
    ''' validator.
    ''' </summary>
    Friend Sub New(
        directoryPath As String,
        protector As ISilaWhatsAppSecretProtector,
        companyDatabaseIdentity As String,
        deviceFingerprint As String,
        fileSecurityPolicy As ISilaWhatsAppFileSecurityPolicy,
        pathGuard As ISilaWhatsAppProtectedPathGuard)
        Me.New(directoryPath, protector, companyDatabaseIdentity, deviceFingerprint, fileSecurityPolicy, pathGuard, New SilaWhatsAppWindowsProtectedHandleValidator())
    End Sub

    ''' <summary>
    ''' Arguments are validated in order, so a blank directory is reported before a missing
    ''' protector. Identities are normalized before the path is resolved. A path that GetFullPath
    ''' rejects surfaces only as a storage exception, without its original exception type.
    ''' </summary>
    Friend Sub New(
        directoryPath As String,
        protector As ISilaWhatsAppSecretProtector,
        companyDatabaseIdentity As String,
        deviceFingerprint As String,
        fileSecurityPolicy As ISilaWhatsAppFileSecurityPolicy,
        pathGuard As ISilaWhatsAppProtectedPathGuard,
        handleValidator As ISilaWhatsAppProtectedHandleValidator)
        If String.IsNullOrWhiteSpace(directoryPath) Then
            Throw New ArgumentException("Session key directory is required.", "directoryPath")
        End If
        If protector Is Nothing Then
            Throw New ArgumentNullException("protector")
        End If
        If pathGuard Is Nothing Then
            Throw New ArgumentNullException("pathGuard")
        End If
        If handleValidator Is Nothing Then
            Throw New ArgumentNullException("handleValidator")
        End If
        _databaseIdentity = NormalizeIdentity(companyDatabaseIdentity, "companyDatabaseIdentity")
        _deviceFingerprint = NormalizeIdentity(deviceFingerprint, "deviceFingerprint")
        Try
            _directoryPath = Path.GetFullPath(directoryPath)
        Catch
            Throw New SilaWhatsAppProtectedStorageException()
        End Try
        _protector = protector
        ' A Nothing policy selects the restrictive default, so _fileSecurityPolicy is never
        ' Nothing after construction and later Apply and Verify calls need no null check.
        _fileSecurityPolicy = If(fileSecurityPolicy, New VelratoWhatsAppRestrictiveFileSecurityPolicy())
        _pathGuard = pathGuard
        _handleValidator = handleValidator
        ' Example: identities " db1 " and "fp" normalize to DB1 and FP, giving the UTF-8 bytes of
        ' the fixed prefix followed by |DB1|FP. Changing the prefix or either identity changes the
        ' entropy for every file already written.
        _entropy = Encoding.UTF8.GetBytes("VelratoWhatsApp.SessionKey.v1|" & _databaseIdentity & "|" & _deviceFingerprint)
    End Sub

    ''' <summary>
    ''' Writes or overwrites a session's key while holding that key's lease. The blank-key check
    ''' runs before GetPath, so a blank key is reported even when the session id is also invalid.
    ''' Key and session id are stored trimmed.
    ''' </summary>
    Public Sub Save(sessionId As String, apiKey As String)
        If String.IsNullOrWhiteSpace(apiKey) Then
            Throw New ArgumentException("WhatsApp session key is required.", "apiKey")
        End If
        Dim target = GetPath(sessionId)
        Using authority = AcquirePathAuthority(target)
            SaveCore(target, sessionId, apiKey)
        End Using
    End Sub

    ''' <summary>
    ''' The caller must already hold the path lease. GuardPath runs both before and after the
    ''' directory chain is reopened, and the directory is verified last, so encryption and writing
    ''' start only after all of these checks pass.
    ''' </summary>
    Private Sub SaveCore(target As String, sessionId As String, apiKey As String)
        GuardPath(target)
        PrepareDirectorySafe()
        GuardPath(target)
        VerifyDirectorySafe()
        ' Version 1 is the only version LoadCore accepts. The identity fields are compared with
        ' this instance on read, so a file carried over from another database or device is
        ' rejected.
        Dim envelope As New VelratoWhatsAppSessionKeyEnvelope() With {
            .Version = 1,
            .DatabaseIdentity = _databaseIdentity,
            .DeviceFingerprint = _deviceFingerprint,
            .SessionId = sessionId.Trim(),
            .ApiKey = apiKey.Trim()
        }
        Dim protectedPayload As Byte()
        ' Any protector failure becomes a storage exception, which hides its original type and
        ' message from callers.
        Try
            protectedPayload = _protector.Protect(Encoding.UTF8.GetBytes(JsonConvert.SerializeObject(envelope)), _entropy)
        Catch
            Throw New SilaWhatsAppProtectedStorageException()
        End Try
        ' Each name gets its own GUID, so a temporary or backup left behind by an earlier failed
        ' write does not collide with this write. The .bak file is created only by ReplaceSafe,
        ' when a target already exists.
        Dim temp = target & "." & Guid.NewGuid().ToString("N") & ".tmp"
        Dim backup = target & "." & Guid.NewGuid().ToString("N") & ".bak"
        ' Captured before promotion so that rollback knows whether to restore an old file from the
        ' backup or to delete a file that did not exist before.
        Dim hadTarget = FileExistsSafe(target)
        Dim promotionAttempted = False
        Try
            ' The payload is written to the temporary only after its security has been applied and
            ' verified, so the encrypted key is never written into a file whose permissions are
            ' unchecked.
            CreateEmptyProtectedTemporary(temp, protectedPayload)
            ' An existing target gets its security re-applied and verified before it is replaced.
            ' A missing target takes the rename-without-replace path instead.
            If hadTarget Then
                ApplySafe(target)
                VerifySafe(target)
                ReplaceSafe(temp, target, backup)
            Else
                MoveSafe(temp, target)
            End If
            ' From here on the new file occupies the target name, so any later failure must roll
            ' the target back rather than just discard the temporary.
            promotionAttempted = True
            ApplySafe(target)
            VerifySafe(target)
            ' The backup is removed only after the promoted file has passed security verification.
            DeleteSafe(backup)
        Catch
            ' Rollback runs only after promotion; a failure before that leaves the target
            ' untouched, and only the temporary needs removing. The original exception is rethrown
            ' unless the rollback itself throws.
            If promotionAttempted Then
                RestoreAfterPromotionFailureSafe(target, backup, hadTarget)
            End If
            Throw
        Finally
            ' Runs on every path. After a successful rename the temporary name is already gone,
            ' while after an early failure the temporary may still hold the encrypted payload.
            DeleteSafe(temp)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the stored key, or Nothing when no key file exists. An unreadable, tampered or
    ''' mismatched file raises a storage exception instead of returning Nothing.
    ''' </summary>
    Public Function Load(sessionId As String) As String
        Dim target = GetPath(sessionId)
        Using authority = AcquirePathAuthority(target)
            Return LoadCore(target, sessionId)
        End Using
    End Function

    Private Function LoadCore(target As String, sessionId As String) As String
        GuardPath(target)
        ' A missing file is the only case that returns Nothing. The directory and file checks
        ' below run only when there is something to read.
        If Not FileExistsSafe(target) Then Return Nothing
        VerifyDirectorySafe()
        VerifySafe(target)
        Try
            Dim protectedPayload = _protector.Unprotect(ReadAllBytesSafe(target), _entropy)
            Dim envelope = JsonConvert.DeserializeObject(Of VelratoWhatsAppSessionKeyEnvelope)(Encoding.UTF8.GetString(protectedPayload))
            ' Every envelope field must match: version 1, this instance's normalized identities,
            ' and the trimmed session id compared ordinally, so a file renamed to another
            ' session's name is rejected. The InvalidDataException is caught just below and
            ' reaches callers as a storage exception.
            If envelope Is Nothing OrElse envelope.Version <> 1 OrElse
               Not String.Equals(envelope.DatabaseIdentity, _databaseIdentity, StringComparison.Ordinal) OrElse
               Not String.Equals(envelope.DeviceFingerprint, _deviceFingerprint, StringComparison.Ordinal) OrElse
               Not String.Equals(envelope.SessionId, sessionId.Trim(), StringComparison.Ordinal) OrElse
               String.IsNullOrWhiteSpace(envelope.ApiKey) Then
                Throw New InvalidDataException("Protected WhatsApp session key is invalid for this device or database.")
            End If
            Return envelope.ApiKey
        Catch ex As SilaWhatsAppProtectedStorageException
            Throw
        Catch ex As Exception When TypeOf ex Is System.Security.Cryptography.CryptographicException OrElse
                                   TypeOf ex Is JsonException OrElse
                                   TypeOf ex Is DecoderFallbackException OrElse
                                   TypeOf ex Is IOException OrElse
                                   TypeOf ex Is UnauthorizedAccessException OrElse
                                   TypeOf ex Is InvalidDataException OrElse
                                   TypeOf ex Is System.Security.SecurityException
            Throw New SilaWhatsAppProtectedStorageException()
        End Try
    End Function

    ''' <summary>
    ''' Works like Load, but throws the recovery-required exception instead of returning a key while
    ''' a marker in any state exists for the session.
    ''' </summary>
    Public Function LoadForDispatch(sessionId As String) As String
        Dim target = GetPath(sessionId)
        Using authority = AcquirePathAuthority(target)
            If FileExistsSafe(GetRotationPath(target)) Then
                Throw New VelratoWhatsAppSessionRecoveryRequiredException()
            End If
            Return LoadCore(target, sessionId)
        End Using
    End Function

    ''' <summary>
    ''' A compare-and-swap under one lease. It returns False without writing when the stored key
    ''' differs from the trimmed expected key, including when no key is stored. After writing, it
    ''' reads the key back and rewrites the previous key on a mismatch or a read failure.
    ''' </summary>
    Public Function Replace(sessionId As String, expectedOldKey As String, newKey As String) As Boolean
        If String.IsNullOrWhiteSpace(expectedOldKey) OrElse String.IsNullOrWhiteSpace(newKey) Then
            Throw New ArgumentException("Both expected and replacement session keys are required.")
        End If
        Dim target = GetPath(sessionId)
        Using authority = AcquirePathAuthority(target)
            Dim currentKey = LoadCore(target, sessionId)
            If Not String.Equals(currentKey, expectedOldKey.Trim(), StringComparison.Ordinal) Then
                Return False
            End If
            ' SaveCore trims newKey, which is why the read-back compares against newKey.Trim().
            SaveCore(target, sessionId, newKey)
            Dim verifiedKey As String
            Try
                verifiedKey = LoadCore(target, sessionId)
                If Not String.Equals(verifiedKey, newKey.Trim(), StringComparison.Ordinal) Then
                    Throw New SilaWhatsAppProtectedStorageException()
                End If
            Catch ex As Exception
                Try
                    SaveCore(target, sessionId, currentKey)
                Catch
                    Throw New SilaWhatsAppProtectedStorageException()
                End Try
                Throw New SilaWhatsAppProtectedStorageException()
            End Try
            Return True
        End Using
    End Function

    ''' <summary>
    ''' Starts a rotation by writing a Prepared marker that records the current key as
    ''' ExpectedOldKey, with a fresh operation id. When any marker already exists, it returns
    ''' Acquired False without touching anything, so one session has at most one rotation in flight.
    ''' </summary>
    Public Function TryBeginRotation(sessionId As String) As SilaWhatsAppRotationReservation
        Dim target = GetPath(sessionId)
        Using authority = AcquirePathAuthority(target)
            Dim rotation = GetRotationPath(target)
            If FileExistsSafe(rotation) Then
                Return New SilaWhatsAppRotationReservation() With {.Acquired = False}
            End If
            Dim currentKey = LoadCore(target, sessionId)
            ' LoadCore returns Nothing for a missing key file, so a session with no stored key
            ' cannot start a rotation.
            If String.IsNullOrWhiteSpace(currentKey) Then
                Throw New InvalidOperationException("WA_SESSION_CREDENTIAL_UNAVAILABLE")
            End If
            Dim operationId = Guid.NewGuid()
            Dim envelope As New VelratoWhatsAppRotationEnvelope() With {
                .Version = 1,
                .OperationId = operationId,
                .DatabaseIdentity = _databaseIdentity,
                .DeviceFingerprint = _deviceFingerprint,
                .SessionId = sessionId.Trim(),
                .State = VelratoWhatsAppSessionRecoveryState.Prepared,
                .ExpectedOldKey = currentKey
            }
            WriteRotationCore(rotation, envelope)
            ' The checkpoint sits after the marker is written but before the caller receives the
            ' operation id, so tests can simulate a stop that leaves a Prepared marker nobody
            ' holds an id for.
            InjectBoundary("prepared-written")
            Return New SilaWhatsAppRotationReservation() With {
                .Acquired = True,
                .OperationId = operationId
            }
        End Using
    End Function

    ''' <summary>
    ''' Reopens an existing Prepared rotation for this session and returns its operation id. Any
    ''' other state, or no marker, yields Acquired False; an invalid marker throws from
    ''' ReadRotationCore instead.
    ''' </summary>
    Friend Function TryOpenPreparedRotation(sessionId As String) As SilaWhatsAppRotationReservation
        Dim target = GetPath(sessionId)
        Using authority = AcquirePathAuthority(target)
            Dim envelope = ReadRotationCore(GetRotationPath(target), sessionId)
            If envelope Is Nothing OrElse envelope.State <> VelratoWhatsAppSessionRecoveryState.Prepared Then
                Return New SilaWhatsAppRotationReservation() With {.Acquired = False}
            End If
            Return New SilaWhatsAppRotationReservation() With {
                .Acquired = True,
                .OperationId = envelope.OperationId
            }
        End Using
    End Function

    ''' <summary>
    ''' Records the new key returned by the remote side against a Prepared rotation and advances the
    ''' marker to RemoteSucceededPendingCommit; the primary key file is not touched here. Returns
    ''' False for an empty id, a blank candidate, an unknown operation or a marker already past
    ''' Prepared.
    ''' </summary>
    Public Function RecordRemoteSuccess(operationId As Guid, candidate As String) As Boolean
        If operationId = Guid.Empty OrElse String.IsNullOrWhiteSpace(candidate) Then Return False
        ' The scan takes and releases a lease for each marker it reads, and this session's lease
        ' is taken afresh below. The marker is therefore reread, and its id and state rechecked,
        ' under that lease.
        Dim sessionId = FindRotationSession(operationId)
        If String.IsNullOrWhiteSpace(sessionId) Then Return False
        Dim target = GetPath(sessionId)
        Using authority = AcquirePathAuthority(target)
            Dim rotation = GetRotationPath(target)
            Dim envelope = ReadRotationCore(rotation, sessionId)
            If envelope Is Nothing OrElse envelope.OperationId <> operationId OrElse
               envelope.State <> VelratoWhatsAppSessionRecoveryState.Prepared Then
                Return False
            End If
            envelope.CandidateKey = candidate.Trim()
            envelope.State = VelratoWhatsAppSessionRecoveryState.RemoteSucceededPendingCommit
            WriteRotationCore(rotation, envelope)
            InjectBoundary("candidate-written")
            Return True
        End Using
    End Function

    ''' <summary>
    ''' Promotes the recorded candidate into the primary key file and then clears the marker. Every
    ''' refusal returns Committed False with RecoveryPending True rather than throwing; storage
    ''' failures during the write or verification do throw.
    ''' </summary>
    Public Function CommitCandidate(operationId As Guid) As SilaWhatsAppRotationCommitResult
        Dim sessionId = FindRotationSession(operationId)
        ' An operation id that no marker carries is reported as pending recovery, not as an error.
        If String.IsNullOrWhiteSpace(sessionId) Then
            Return New SilaWhatsAppRotationCommitResult() With {.Committed = False, .RecoveryPending = True, .DiagnosticCode = "WA_SESSION_KEY_RECOVERY_REQUIRED"}
        End If
        Dim target = GetPath(sessionId)
        Using authority = AcquirePathAuthority(target)
            Dim rotation = GetRotationPath(target)
            Dim envelope = ReadRotationCore(rotation, sessionId)
            If envelope Is Nothing OrElse envelope.OperationId <> operationId OrElse
               envelope.State <> VelratoWhatsAppSessionRecoveryState.RemoteSucceededPendingCommit OrElse
               String.IsNullOrWhiteSpace(envelope.CandidateKey) Then
                Return New SilaWhatsAppRotationCommitResult() With {.Committed = False, .RecoveryPending = True, .DiagnosticCode = "WA_SESSION_KEY_RECOVERY_REQUIRED"}
            End If
            Dim currentKey = LoadCore(target, sessionId)
            Dim wroteCandidate As Boolean = False
            ' There are three cases. If the primary still holds the old key, the candidate is
            ' written. If it already holds the candidate from an earlier interrupted commit, no
            ' write is needed. Anything else means the key changed outside this rotation, and the
            ' marker is left for recovery.
            If String.Equals(currentKey, envelope.ExpectedOldKey, StringComparison.Ordinal) Then
                SaveCore(target, sessionId, envelope.CandidateKey)
                wroteCandidate = True
            ElseIf Not String.Equals(currentKey, envelope.CandidateKey, StringComparison.Ordinal) Then
                Return New SilaWhatsAppRotationCommitResult() With {.Committed = False, .RecoveryPending = True, .DiagnosticCode = "WA_SESSION_KEY_RECOVERY_REQUIRED"}
            End If
            ' Verification runs in both write cases. The old key is restored only when this call
            ' wrote the candidate, so a candidate that was already in place before the call is
            ' never overwritten with the old key.
            Try
                Dim verifiedKey = LoadCore(target, sessionId)
                If Not String.Equals(verifiedKey, envelope.CandidateKey, StringComparison.Ordinal) Then
                    Throw New SilaWhatsAppProtectedStorageException()
                End If
            Catch ex As Exception
                If wroteCandidate Then
                    Try
                        SaveCore(target, sessionId, envelope.ExpectedOldKey)
                    Catch
                        Throw New SilaWhatsAppProtectedStorageException()
                    End Try
                End If
                Throw New SilaWhatsAppProtectedStorageException()
            End Try
            ' The marker first moves to CommittedPendingClear and only then is deleted. If the
            ' process stops between these steps, RecoverLocal finds CommittedPendingClear with the
            ' candidate in place and completes the commit by deleting the marker.
            InjectBoundary("primary-verified")
            envelope.State = VelratoWhatsAppSessionRecoveryState.CommittedPendingClear
            WriteRotationCore(rotation, envelope)
            InjectBoundary("committed-written")
            DeleteSafe(rotation)
            InjectBoundary("marker-deleted")
            Return New SilaWhatsAppRotationCommitResult() With {.Committed = True, .RecoveryPending = False, .DiagnosticCode = String.Empty}
        End Using
    End Function

    ''' <summary>
    ''' Reports the marker state for one session, or the None state when no marker exists. An
    ''' invalid marker throws instead of being reported.
    ''' </summary>
    Public Function GetRecoveryStatus(sessionId As String) As SilaWhatsAppSessionRecoveryStatus
        Dim target = GetPath(sessionId)
        Using authority = AcquirePathAuthority(target)
            Dim envelope = ReadRotationCore(GetRotationPath(target), sessionId)
            If envelope Is Nothing Then Return SafeRecoveryStatus(VelratoWhatsAppSessionRecoveryState.None)
            Return SafeRecoveryStatus(envelope.State)
        End Using
    End Function

    ''' <summary>
    ''' Advances a rotation locally as far as the marker allows. Prepared cannot be completed
    ''' because no candidate is known yet. For RemoteSucceededPendingCommit, the candidate is
    ''' written if the primary still holds the old key, and the marker is advanced.
    ''' CommittedPendingClear deletes the marker once the primary holds the candidate. A state it
    ''' cannot advance is returned unchanged.
    ''' </summary>
    Public Function RecoverLocal(sessionId As String) As SilaWhatsAppSessionRecoveryStatus
        Dim target = GetPath(sessionId)
        Using authority = AcquirePathAuthority(target)
            Dim rotation = GetRotationPath(target)
            Dim envelope = ReadRotationCore(rotation, sessionId)
            If envelope Is Nothing Then Return SafeRecoveryStatus(VelratoWhatsAppSessionRecoveryState.None)
            If envelope.State = VelratoWhatsAppSessionRecoveryState.Prepared Then Return SafeRecoveryStatus(envelope.State)
            ' Without a candidate there is nothing to write or confirm, so a non-Prepared marker
            ' that lacks one is left as it is.
            If String.IsNullOrWhiteSpace(envelope.CandidateKey) Then Return SafeRecoveryStatus(envelope.State)
            Dim currentKey = LoadCore(target, sessionId)
            If envelope.State = VelratoWhatsAppSessionRecoveryState.RemoteSucceededPendingCommit Then
                If String.Equals(currentKey, envelope.ExpectedOldKey, StringComparison.Ordinal) Then
                    SaveCore(target, sessionId, envelope.CandidateKey)
                End If
                ' The key is reloaded even when nothing was written, so a primary holding some
                ' third key leaves the marker in RemoteSucceededPendingCommit.
                currentKey = LoadCore(target, sessionId)
                If Not String.Equals(currentKey, envelope.CandidateKey, StringComparison.Ordinal) Then Return SafeRecoveryStatus(envelope.State)
                envelope.State = VelratoWhatsAppSessionRecoveryState.CommittedPendingClear
                WriteRotationCore(rotation, envelope)
            End If
            ' Reached either straight from the advance above or with a marker that was already in
            ' CommittedPendingClear. The primary is read once more before the marker is deleted.
            If envelope.State = VelratoWhatsAppSessionRecoveryState.CommittedPendingClear AndAlso String.Equals(LoadCore(target, sessionId), envelope.CandidateKey, StringComparison.Ordinal) Then
                DeleteSafe(rotation)
                Return SafeRecoveryStatus(VelratoWhatsAppSessionRecoveryState.None)
            End If
            Return SafeRecoveryStatus(envelope.State)
        End Using
    End Function

    ''' <summary>
    ''' Deletes only the primary key file; any rotation marker for the session stays in place.
    ''' </summary>
    Public Sub Clear(sessionId As String)
        Dim target = GetPath(sessionId)
        Using authority = AcquirePathAuthority(target)
            GuardPath(target)
            DeleteSafe(target)
        End Using
    End Sub

    Friend ReadOnly Property ProtectedDirectoryPath As String
        Get
            Return _directoryPath
        End Get
    End Property

    ''' <summary>
    ''' Counts marker files after GetFilesSafe's open-and-validate step but without decrypting them,
    ''' so a marker that ReadRotationCore would reject still counts.
    ''' </summary>
    Friend Function HasAnyRecovery() As Boolean
        Return GetFilesSafe("*.key.rotation").Length > 0
    End Function

    ''' <summary>
    ''' Returns the status of the only session that has a valid marker, or None when there is none.
    ''' FindSinglePendingRecoverySession throws when markers for two sessions exist.
    ''' </summary>
    Friend Function GetAnyRecoveryStatus() As SilaWhatsAppSessionRecoveryStatus
        Dim sessionId = FindSinglePendingRecoverySession()
        If String.IsNullOrWhiteSpace(sessionId) Then Return SafeRecoveryStatus(VelratoWhatsAppSessionRecoveryState.None)
        Return GetRecoveryStatus(sessionId)
    End Function

    Friend Function PendingRecoverySessionForAdministration() As String
        Return FindSinglePendingRecoverySession()
    End Function

    ''' <summary>
    ''' Reports existence only; the file is neither decrypted nor security-verified.
    ''' </summary>
    Friend Function HasPrimaryKey(sessionId As String) As Boolean
        Dim target = GetPath(sessionId)
        Using authority = AcquirePathAuthority(target)
            Return FileExistsSafe(target)
        End Using
    End Function

    ''' <summary>
    ''' Meant for use after the key has been removed elsewhere. It refuses while the primary file
    ''' still exists and returns when there is no marker. It deletes the marker only after the
    ''' marker decrypts and validates for this session; an invalid marker throws and stays.
    ''' </summary>
    Friend Sub ClearRotationAfterConfirmedDeletion(sessionId As String)
        Dim target = GetPath(sessionId)
        Using authority = AcquirePathAuthority(target)
            If FileExistsSafe(target) Then Throw New InvalidOperationException("WA_SESSION_LOCAL_CLEANUP_REQUIRED")
            Dim rotation = GetRotationPath(target)
            If Not FileExistsSafe(rotation) Then Return
            If ReadRotationCore(rotation, sessionId) Is Nothing Then Return
            DeleteSafe(rotation)
        End Using
    End Sub

    ''' <summary>
    ''' Maps a session id to &lt;directory&gt;\&lt;trimmed id&gt;.key, so " abc " becomes abc.key.
    ''' Rejecting every invalid file-name character, both separators included, keeps the result a
    ''' direct child of the directory.
    ''' </summary>
    Private Function GetPath(sessionId As String) As String
        If String.IsNullOrWhiteSpace(sessionId) Then
            Throw New ArgumentException("Session id is required.", "sessionId")
        End If
        Dim normalized = sessionId.Trim()
        For Each invalid In Path.GetInvalidFileNameChars()
            If normalized.Contains(invalid) Then
                Throw New ArgumentException("Session id is not valid for local key storage.", "sessionId")
            End If
        Next
        Return Path.Combine(_directoryPath, normalized & FileExtension)
    End Function

    ''' <summary>
    ''' Identities are compared ordinally elsewhere, so trimming and upper-casing here make " Db1 "
    ''' and "DB1" the same identity. The invariant culture keeps the result the same on every
    ''' machine locale.
    ''' </summary>
    Private Shared Function NormalizeIdentity(value As String, parameterName As String) As String
        If String.IsNullOrWhiteSpace(value) Then
            Throw New ArgumentException("A stable identity is required.", parameterName)
        End If
        Return value.Trim().ToUpperInvariant()
    End Function

    ''' <summary>
    ''' Creates a new file through the handle validator, using the policy's file descriptor when the
    ''' policy supplies one. It validates the handle, applies and verifies security, validates
    ''' again, and only then writes and flushes the payload. It creates both write temporaries and
    ''' the .bak copy.
    ''' </summary>
    Private Sub CreateEmptyProtectedTemporary(pathValue As String, payload As Byte())
        GuardPath(pathValue)
        Try
            Dim directorySecurityPolicy = TryCast(_fileSecurityPolicy, ISilaWhatsAppHandleDirectorySecurityPolicy)
            Dim descriptor = If(directorySecurityPolicy Is Nothing, Nothing, directorySecurityPolicy.CreateFileSecurityDescriptor())
            Using stream = SilaWhatsAppWindowsProtectedHandleValidator.CreateProtectedFile(pathValue, descriptor)
                Dim creationBoundary = TestCreationBoundary
                If creationBoundary IsNot Nothing Then creationBoundary("temporary", pathValue)
                ' Validating before and after the security change confirms that the handle still
                ' refers to the intended path inside the directory across the ACL update.
                ValidateOpenedHandle(stream, pathValue)
                ApplyOpenedSecurity(stream, pathValue)
                VerifyOpenedSecurity(stream, pathValue)
                ValidateOpenedHandle(stream, pathValue)
                stream.Write(payload, 0, payload.Length)
                ' Flush(True) pushes the bytes past OS buffers, so a later rename publishes a file
                ' whose content is already on disk.
                stream.Flush(True)
            End Using
        Catch ex As SilaWhatsAppProtectedStorageException
            Throw
        Catch
            Throw New SilaWhatsAppProtectedStorageException()
        End Try
    End Sub

    ''' <summary>
    ''' Derives a kernel object name in the session-local namespace from the normalized full path.
    ''' The uppercased path is hashed with SHA-256 and written as 64 uppercase hex digits, so
    ''' c:\keys\a.key and C:\KEYS\A.KEY give the same name. Any failure, such as an invalid path,
    ''' becomes a storage exception.
    ''' </summary>
    Public Shared Function GetMutexNameForPath(pathValue As String) As String
        Try
            Dim normalized = Path.GetFullPath(pathValue).Trim().ToUpperInvariant()
            Using sha = SHA256.Create()
                Dim hash = sha.ComputeHash(Encoding.UTF8.GetBytes(normalized))
                Return "Local\VelratoWhatsAppSessionKey." & BitConverter.ToString(hash).Replace("-", String.Empty)
            End Using
        Catch
            Throw New SilaWhatsAppProtectedStorageException()
        End Try
    End Function

    ''' <summary>
    ''' While ServiceMayNotCreateDirectory is true, missing directories are not created, directory
    ''' security is not enforced, the access-denied repair is skipped, and generation selection
    ''' never advances.
    ''' </summary>
    Friend Shared Property ServiceMode As Boolean
    Friend Shared Property ServiceModeForTests As Boolean?

    ''' <summary>
    ''' A non-Nothing test override takes precedence over ServiceMode.
    ''' </summary>
    Friend Shared Function ServiceMayNotCreateDirectory() As Boolean
        Dim forcedValue = ServiceModeForTests
        If forcedValue.HasValue Then Return forcedValue.Value
        Return ServiceMode
    End Function

    ''' <summary>
    ''' Removes a directory only when it exists, is not a reparse point, grants Allow access solely
    ''' to LocalSystem or Administrators (inherited rules included), and holds nothing but plain
    ''' .authority files. Any exception returns False; a failure partway through deletion can leave
    ''' some entries already removed.
    ''' </summary>
    Friend Shared Function ReleaseServiceOnlyDirectory(directoryPath As String) As Boolean
        Try
            Dim directory As New DirectoryInfo(directoryPath)
            If Not directory.Exists OrElse (directory.Attributes And FileAttributes.ReparsePoint) <> 0 Then Return False
            Dim localSystem As New SecurityIdentifier(WellKnownSidType.LocalSystemSid, Nothing)
            Dim administrators As New SecurityIdentifier(WellKnownSidType.BuiltinAdministratorsSid, Nothing)
            For Each rule As FileSystemAccessRule In directory.GetAccessControl(AccessControlSections.Access).GetAccessRules(True, True, GetType(SecurityIdentifier))
                Dim identity = TryCast(rule.IdentityReference, SecurityIdentifier)
                If rule.AccessControlType = AccessControlType.Allow AndAlso
                   (identity Is Nothing OrElse (Not identity.Equals(localSystem) AndAlso
                    Not identity.Equals(administrators))) Then Return False
            Next
            ' Every entry is checked before any is deleted, so a directory holding a key, a marker
            ' or a subdirectory is left untouched.
            Dim entries = directory.GetFileSystemInfos()
            For Each entry In entries
                If (entry.Attributes And (FileAttributes.Directory Or FileAttributes.ReparsePoint)) <> 0 OrElse
                   Not entry.Name.EndsWith(".authority", StringComparison.OrdinalIgnoreCase) Then Return False
            Next
            For Each entry In entries
                entry.Delete()
            Next
            directory.Delete()
            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Path of a key's lease file: the full path of the key plus .authority, for example
    ''' &lt;dir&gt;\abc.key.authority.
    ''' </summary>
    Friend Shared Function GetAuthorityPathForTests(pathValue As String) As String
        Return Path.GetFullPath(pathValue) & ".authority"
    End Function

    ''' <summary>
    ''' Takes the per-key lease. It opens the protected directory chain, creating it if allowed,
    ''' then opens or creates the .authority file, secures and validates it, and calls
    ''' PromoteFinalForChildMutation and Revalidate on the chain. The returned lease owns both the
    ''' authority stream and the chain, so disposing it releases both.
    ''' </summary>
    Private Function AcquirePathAuthority(pathValue As String) As IDisposable
        Dim directoryChain As SilaWhatsAppDirectoryHandleChain = Nothing
        Try
            ' The first chain open and path check sit outside the retry loop, so a bad path or an
            ' unusable directory fails at once instead of being retried for 30 seconds.
            directoryChain = AcquireProtectedDirectoryChain()
            GuardPath(pathValue)
        Catch
            If directoryChain IsNot Nothing Then directoryChain.Dispose()
            Throw
        End Try
        Dim authorityPath = GetAuthorityPathForTests(pathValue)
        Dim timeout = Stopwatch.StartNew()
        Do
            Try
                ' After a sharing violation the chain has been released, so it is reopened here
                ' before the next attempt.
                If directoryChain Is Nothing Then directoryChain = AcquireProtectedDirectoryChain()
                GuardPath(authorityPath)
                Dim directorySecurityPolicy = TryCast(_fileSecurityPolicy, ISilaWhatsAppHandleDirectorySecurityPolicy)
                Dim descriptor = If(directorySecurityPolicy Is Nothing, Nothing, directorySecurityPolicy.CreateFileSecurityDescriptor())
                Dim created As Boolean
                ' created tells whether this call made the file, so the creation hook fires only
                ' for a new authority file.
                Dim stream = SilaWhatsAppWindowsProtectedHandleValidator.OpenAuthority(authorityPath, 0UI, descriptor, created)
                Try
                    If created Then
                        Dim creationBoundary = TestCreationBoundary
                        If creationBoundary IsNot Nothing Then creationBoundary("authority", authorityPath)
                    End If
                    ValidateOpenedHandle(stream, authorityPath)
                    ApplyOpenedSecurity(stream, authorityPath)
                    VerifyOpenedSecurity(stream, authorityPath)
                    ValidateOpenedHandle(stream, authorityPath)
                    directoryChain.PromoteFinalForChildMutation(New SilaWhatsAppWindowsProtectedHandleValidator(), Path.GetPathRoot(_directoryPath), False)
                    directoryChain.Revalidate(New SilaWhatsAppWindowsProtectedHandleValidator(), Path.GetPathRoot(_directoryPath))
                    Return New SilaWhatsAppProtectedLease(New SilaWhatsAppCompositeLease(stream, directoryChain))
                Catch
                    Try : stream.Dispose() : Catch : End Try
                    Throw
                End Try
            Catch ex As SilaWhatsAppProtectedStorageException
                If directoryChain IsNot Nothing Then directoryChain.Dispose()
                Throw
            Catch ex As SilaWhatsAppSharingViolationException
                ' A sharing violation is retried. The chain is released each time, attempts repeat
                ' every 20 ms, and once 30 seconds have elapsed a TimeoutException is raised
                ' instead.
                If directoryChain IsNot Nothing Then directoryChain.Dispose()
                directoryChain = Nothing
                If timeout.Elapsed >= TimeSpan.FromSeconds(30) Then
                    Throw New TimeoutException("WA_PROTECTED_STORAGE_AUTHORITY_TIMEOUT")
                End If
                Thread.Sleep(20)
            Catch ex As UnauthorizedAccessException
                If directoryChain IsNot Nothing Then directoryChain.Dispose()
                Throw New SilaWhatsAppProtectedStorageException()
            Catch ex As Exception
                ' All other failures, access denied included, release the chain and surface as a
                ' storage exception without a retry.
                If directoryChain IsNot Nothing Then directoryChain.Dispose()
                Throw New SilaWhatsAppProtectedStorageException()
            End Try
        Loop
    End Function

    ''' <summary>
    ''' Opens each directory from the drive root down to the key directory without following reparse
    ''' points, validating every handle. The handles are returned as a chain that stays open for the
    ''' caller. Missing components are created when allowed, after which the final directory's
    ''' security is applied and verified. Returns Nothing only when a component is missing and
    ''' creation is off.
    ''' </summary>
    Private Function AcquireProtectedDirectoryChain(
        Optional createFinalDirectory As Boolean = True,
        Optional finalShareMode As UInteger = 1UI,
        Optional enforceDirectorySecurity As Boolean = True) As SilaWhatsAppDirectoryHandleChain
        ' ServiceMayNotCreateDirectory turns off both creation and security enforcement, whatever
        ' the caller asked for.
        If createFinalDirectory AndAlso ServiceMayNotCreateDirectory() Then createFinalDirectory = False
        If ServiceMayNotCreateDirectory() Then enforceDirectorySecurity = False
        Dim [handles] As New List(Of Microsoft.Win32.SafeHandles.SafeFileHandle)()
        Dim paths As New List(Of String)()
        Dim directoryValidator As New SilaWhatsAppWindowsProtectedHandleValidator()
        ' Records how far the walk got, so a failure maps to ROOT, PARENT, FINAL or SECURITY in
        ' DescribeFolderFailure.
        Dim failureStage = "ROOT"
        Try
            Dim fullDirectory = Path.GetFullPath(_directoryPath).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar)
            Dim root = Path.GetPathRoot(fullDirectory)
            If String.IsNullOrWhiteSpace(root) Then Throw New UnauthorizedAccessException()
            Dim driveInfo As New DriveInfo(root)
            ' Only fixed NTFS drives are accepted; network, removable or other file systems fail
            ' as unsafe at the ROOT stage.
            If driveInfo.DriveType <> DriveType.Fixed OrElse Not String.Equals(driveInfo.DriveFormat, "NTFS", StringComparison.OrdinalIgnoreCase) Then
                Throw New UnauthorizedAccessException()
            End If
            ' Example: for C:\Data\Keys the root is C:\ and the split entries are Data and Keys,
            ' opened in that order; only Keys counts as the final directory.
            Dim currentPath = root.TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) & Path.DirectorySeparatorChar
            Dim rootHandle = SilaWhatsAppWindowsProtectedHandleValidator.OpenDirectoryNoFollow(currentPath, False, 1UI)
            [handles].Add(rootHandle)
            paths.Add(currentPath)
            directoryValidator.ValidateDirectory(rootHandle, currentPath, root)
            Dim entries = fullDirectory.Substring(root.Length).Split(New Char() {Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar}, StringSplitOptions.RemoveEmptyEntries)
            For Each entry In entries
                currentPath = Path.Combine(currentPath, entry)
                ' The final directory is recognized by comparing full paths case-insensitively,
                ' not by its position. Only that directory gets the caller's share mode and the
                ' security flag; parents open with share value 1.
                Dim isFinalDirectory = String.Equals(Path.GetFullPath(currentPath).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar), fullDirectory, StringComparison.OrdinalIgnoreCase)
                failureStage = If(isFinalDirectory, "FINAL", "PARENT")
                Dim handle As Microsoft.Win32.SafeHandles.SafeFileHandle = Nothing
                Try
                    handle = SilaWhatsAppWindowsProtectedHandleValidator.OpenDirectoryNoFollow(
                        currentPath,
                        isFinalDirectory AndAlso enforceDirectorySecurity AndAlso TypeOf _fileSecurityPolicy Is ISilaWhatsAppHandleDirectorySecurityPolicy,
                        If(isFinalDirectory, finalShareMode, 1UI))
                Catch ex As ComponentModel.Win32Exception When ex.NativeErrorCode = 2 OrElse ex.NativeErrorCode = 3
                    ' On file-not-found (2) or path-not-found (3) without permission to create,
                    ' every handle opened so far is closed in reverse order and Nothing is
                    ' returned instead of an exception.
                    If Not createFinalDirectory Then
                        For i = [handles].Count - 1 To 0 Step -1
                            Try : [handles](i).Dispose() : Catch : End Try
                        Next
                        Return Nothing
                    End If
                    ' A missing parent can be created only under a handle-based directory policy,
                    ' which supplies a shared descriptor for parents and its directory descriptor
                    ' for the final directory. Under a path-only policy, a missing final directory
                    ' is created with a Nothing descriptor.
                    Dim directoryPolicy = TryCast(_fileSecurityPolicy, ISilaWhatsAppHandleDirectorySecurityPolicy)
                    If directoryPolicy Is Nothing AndAlso Not isFinalDirectory Then Throw New UnauthorizedAccessException()
                    Dim descriptor = If(directoryPolicy Is Nothing, Nothing, If(isFinalDirectory, directoryPolicy.CreateDirectorySecurityDescriptor(), directoryPolicy.CreateSharedDirectorySecurityDescriptor()))
                    Dim created As Boolean = True
                    Try
                        SilaWhatsAppWindowsProtectedHandleValidator.CreateProtectedDirectory(currentPath, descriptor)
                    Catch existsEx As ComponentModel.Win32Exception When existsEx.NativeErrorCode = 183
                        ' Already-exists (183) means another creator won the race, so the
                        ' directory is opened normally and the creation hook is skipped.
                        created = False
                    End Try
                    If created Then
                        Dim creationBoundary = TestCreationBoundary
                        If creationBoundary IsNot Nothing Then creationBoundary(If(isFinalDirectory, "directory", "shared-directory"), currentPath)
                    End If
                    ' Fires after any creation attempt, for parent and final directories alike,
                    ' before the reopen.
                    Dim directoryBoundary = TestDirectoryBoundary
                    If directoryBoundary IsNot Nothing Then directoryBoundary("final-directory-created-before-open")
                    handle = SilaWhatsAppWindowsProtectedHandleValidator.OpenDirectoryNoFollow(
                        currentPath,
                        isFinalDirectory AndAlso enforceDirectorySecurity AndAlso TypeOf _fileSecurityPolicy Is ISilaWhatsAppHandleDirectorySecurityPolicy,
                        If(isFinalDirectory, finalShareMode, 1UI))
                Catch ex As ComponentModel.Win32Exception When ex.NativeErrorCode = 5 AndAlso
                                                               isFinalDirectory AndAlso
                                                               enforceDirectorySecurity AndAlso
                                                               Not ServiceMayNotCreateDirectory() AndAlso
                                                               TypeOf _fileSecurityPolicy Is ISilaWhatsAppHandleDirectorySecurityPolicy
                    ' Access denied (5) on the final directory, outside service mode, with
                    ' enforcement on and a handle directory policy, leads to a repair attempt. The
                    ' repair succeeds only when the current user owns the directory; otherwise the
                    ' original access-denied error is rethrown.
                    Dim repaired As Boolean
                    Try
                        repaired = TryRepairServiceLockedDirectory(currentPath)
                    Catch
                        repaired = False
                    End Try
                    If Not repaired Then Throw
                    handle = SilaWhatsAppWindowsProtectedHandleValidator.OpenDirectoryNoFollow(
                        currentPath,
                        isFinalDirectory AndAlso enforceDirectorySecurity AndAlso TypeOf _fileSecurityPolicy Is ISilaWhatsAppHandleDirectorySecurityPolicy,
                        If(isFinalDirectory, finalShareMode, 1UI))
                    ' Once the directory ACL is repaired, the files inside are repaired too on a
                    ' best-effort basis, and their failures are ignored.
                    SweepServiceLockedDirectoryFiles()
                End Try
                [handles].Add(handle)
                paths.Add(currentPath)
                ' Each handle is added to the list before it is validated, so a validation failure
                ' still closes it in the outer handlers.
                directoryValidator.ValidateDirectory(handle, currentPath, root)
            Next
            ' From here the chain owns the handles, and a failure in the security stage disposes
            ' it before rethrowing.
            Dim chain As New SilaWhatsAppDirectoryHandleChain([handles], paths)
            failureStage = "SECURITY"
            Try
                Dim securityPolicy = If(enforceDirectorySecurity, TryCast(_fileSecurityPolicy, ISilaWhatsAppHandleDirectorySecurityPolicy), Nothing)
                If securityPolicy IsNot Nothing Then
                    securityPolicy.Apply(chain.FinalHandle)
                End If
                directoryValidator.ValidateDirectory(chain.FinalHandle, _directoryPath, root)
                ' With a handle-based policy, the final handle is secured and verified directly.
                ' Otherwise only path-based verification runs, with no apply step. The validations
                ' on either side confirm that the handle still matches the directory path.
                If enforceDirectorySecurity Then
                    If securityPolicy IsNot Nothing Then securityPolicy.Verify(chain.FinalHandle) Else _fileSecurityPolicy.VerifyDirectory(_directoryPath)
                End If
                directoryValidator.ValidateDirectory(chain.FinalHandle, _directoryPath, root)
                Return chain
            Catch
                chain.Dispose()
                Throw
            End Try
        Catch ex As SilaWhatsAppProtectedStorageException
            For i = [handles].Count - 1 To 0 Step -1
                Try : [handles](i).Dispose() : Catch : End Try
            Next
            Throw
        Catch ex As Exception
            For i = [handles].Count - 1 To 0 Step -1
                Try : [handles](i).Dispose() : Catch : End Try
            Next
            ' Storage exceptions keep their own message. Any other failure is wrapped with the
            ' stage code; for example, access denied while opening the final directory becomes
            ' WA_KEY_FOLDER_FINAL_WIN32_5.
            Throw New SilaWhatsAppProtectedStorageException(DescribeFolderFailure(failureStage, ex))
        End Try
    End Function

    ''' <summary>
    ''' Builds a diagnostic code from the stage and the failure type. Win32 errors keep their native
    ''' code, sharing violations become SHARING, UnauthorizedAccessException becomes UNSAFE, and
    ''' anything else becomes OTHER. A Nothing or empty stage becomes UNKNOWN, as in
    ''' WA_KEY_FOLDER_UNKNOWN_OTHER.
    ''' </summary>
    Friend Shared Function DescribeFolderFailure(stage As String, failure As Exception) As String
        Dim classification As String
        Dim win32Failure = TryCast(failure, ComponentModel.Win32Exception)
        If win32Failure IsNot Nothing Then
            classification = "WIN32_" & win32Failure.NativeErrorCode.ToString(Globalization.CultureInfo.InvariantCulture)
        ElseIf TypeOf failure Is SilaWhatsAppSharingViolationException Then
            classification = "SHARING"
        ElseIf TypeOf failure Is UnauthorizedAccessException Then
            classification = "UNSAFE"
        Else
            classification = "OTHER"
        End If
        Return "WA_KEY_FOLDER_" & If(String.IsNullOrEmpty(stage), "UNKNOWN", stage) & "_" & classification
    End Function

    ''' <summary>
    ''' Highest suffix the directory resolvers will choose; generation 1 is the unsuffixed base
    ''' path.
    ''' </summary>
    Friend Const MaxDirectoryGenerations As Integer = 9

    ''' <summary>
    ''' Example: base C:\Data\Keys\ with generation 3 gives C:\Data\Keys-3, while generation 1, 0 or
    ''' any negative value gives C:\Data\Keys.
    ''' </summary>
    Friend Shared Function DirectoryGenerationPath(baseDirectory As String, generation As Integer) As String
        Dim directory = Path.GetFullPath(baseDirectory).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar)
        If generation <= 1 Then Return directory
        Return directory & "-" & generation.ToString(Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Picks the generation directory to use. The parent path is resolved first in the same way,
    ''' and then the highest existing generation from 2 to 9 is chosen, or 1 if none exists. Any
    ''' exception falls back to the first generation of the resolved parent, or to the caller's path
    ''' when parent resolution itself failed.
    ''' </summary>
    Friend Shared Function ResolveUsableDirectory(baseDirectory As String) As String
        Dim legacyPath = baseDirectory
        Try
            baseDirectory = ResolveUsableParentDirectory(baseDirectory)
            legacyPath = DirectoryGenerationPath(baseDirectory, 1)
            Dim selected = 1
            ' Gaps are allowed: with Keys-2 and Keys-5 present, selected ends at 5, because the
            ' loop keeps the highest generation that exists.
            For generation = 2 To MaxDirectoryGenerations
                If DirectoryEntryExists(DirectoryGenerationPath(baseDirectory, generation)) Then selected = generation
            Next
            Dim selectedDirectory = DirectoryGenerationPath(baseDirectory, selected)
            If ServiceMayNotCreateDirectory() Then Return selectedDirectory
            ' Example: if Keys-5 exists but the user cannot use it, Keys-6 is returned even if it
            ' does not exist yet. A selection that does not exist is returned unchanged so it can
            ' be created later, and generation 9 is never passed.
            If Not DirectoryEntryExists(selectedDirectory) OrElse CurrentUserCanUseDirectory(selectedDirectory) OrElse
               selected >= MaxDirectoryGenerations Then Return selectedDirectory
            Return DirectoryGenerationPath(baseDirectory, selected + 1)
        Catch
            Return legacyPath
        End Try
    End Function

    ''' <summary>
    ''' Applies the generation scheme one level up. For C:\Data\Keys it checks C:\Data and C:\Data-2
    ''' through C:\Data-9, then returns Keys under the chosen parent. A path with no parent or no
    ''' name, such as a drive root, is returned unchanged.
    ''' </summary>
    Private Shared Function ResolveUsableParentDirectory(leafDirectory As String) As String
        Dim leaf = Path.GetFullPath(leafDirectory).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar)
        Dim parent = Path.GetDirectoryName(leaf)
        Dim name = Path.GetFileName(leaf)
        If String.IsNullOrEmpty(parent) OrElse String.IsNullOrEmpty(name) Then Return leafDirectory
        Dim selected = 1
        For generation = 2 To MaxDirectoryGenerations
            If DirectoryEntryExists(DirectoryGenerationPath(parent, generation)) Then selected = generation
        Next
        Dim selectedDirectory = DirectoryGenerationPath(parent, selected)
        If ServiceMayNotCreateDirectory() Then Return Path.Combine(selectedDirectory, name)
        ' Advances only when the chosen parent exists and cannot be entered, using the weaker
        ' CurrentUserCanEnterDirectory test rather than the owner-aware one.
        If DirectoryEntryExists(selectedDirectory) AndAlso Not CurrentUserCanEnterDirectory(selectedDirectory) AndAlso selected < MaxDirectoryGenerations Then
            Return Path.Combine(DirectoryGenerationPath(parent, selected + 1), name)
        End If
        Return Path.Combine(selectedDirectory, name)
    End Function

    ''' <summary>
    ''' A reparse point (attribute &amp;H400) counts as not enterable, while a path whose attributes
    ''' cannot be read goes on to the open. Only access denied counts as not enterable; every other
    ''' open error counts as enterable.
    ''' </summary>
    Private Shared Function CurrentUserCanEnterDirectory(pathValue As String) As Boolean
        Dim attributes = GetFileAttributesNative(pathValue)
        If attributes <> UInteger.MaxValue AndAlso (attributes And &H400UI) <> 0UI Then Return False
        Try
            Using handle = SilaWhatsAppWindowsProtectedHandleValidator.OpenDirectoryNoFollow(pathValue, False, 7UI)
            End Using
            Return True
        Catch ex As ComponentModel.Win32Exception When ex.NativeErrorCode = 5
            Return False
        Catch
            Return True
        End Try
    End Function

    ''' <summary>
    ''' GetFileAttributesW returns UInteger.MaxValue on failure, so any failure, not only not-found,
    ''' counts as absent.
    ''' </summary>
    Private Shared Function DirectoryEntryExists(pathValue As String) As Boolean
        Return GetFileAttributesNative(pathValue) <> UInteger.MaxValue
    End Function

    ''' <summary>
    ''' Like CurrentUserCanEnterDirectory, but opens with the second argument True. On access denied
    ''' the directory still counts as usable when the current user or the token owner SID owns it,
    ''' because an owner can change the ACL. Errors other than access denied count as usable.
    ''' </summary>
    Friend Shared Function CurrentUserCanUseDirectory(pathValue As String) As Boolean
        Dim attributes = GetFileAttributesNative(pathValue)
        If attributes <> UInteger.MaxValue AndAlso (attributes And &H400UI) <> 0UI Then
            Return False
        End If
        Try
            Using handle = SilaWhatsAppWindowsProtectedHandleValidator.OpenDirectoryNoFollow(pathValue, True, 7UI)
            End Using
            Return True
        Catch ex As ComponentModel.Win32Exception When ex.NativeErrorCode = 5
            Try
                Using identity = WindowsIdentity.GetCurrent()
                    Return IsCurrentOwner(TryCast(New DirectoryInfo(pathValue).GetAccessControl(AccessControlSections.Owner).GetOwner(GetType(SecurityIdentifier)), SecurityIdentifier), identity)
                End Using
            Catch
                Return False
            End Try
        Catch
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Matches the owner against the user SID and then the token owner SID; a missing owner,
    ''' identity or user SID gives False.
    ''' </summary>
    Private Shared Function IsCurrentOwner(owner As SecurityIdentifier, identity As WindowsIdentity) As Boolean
        If owner Is Nothing OrElse identity Is Nothing OrElse identity.User Is Nothing Then Return False
        If owner.Equals(identity.User) Then Return True
        Dim accountOwner = identity.Owner
        Return accountOwner IsNot Nothing AndAlso owner.Equals(accountOwner)
    End Function

    Friend Function AcquireDirectoryAuthority(
        Optional createFinalDirectory As Boolean = True,
        Optional finalShareMode As UInteger = 1UI,
        Optional enforceDirectorySecurity As Boolean = True) As SilaWhatsAppDirectoryHandleChain
        Return AcquireProtectedDirectoryChain(createFinalDirectory, finalShareMode, enforceDirectorySecurity)
    End Function

    ''' <summary>
    ''' Restores access to a final directory that the current user owns but cannot open. It returns
    ''' False unless the user is the owner and holds no explicit full-control rule. It then writes
    ''' the restrictive directory ACL, and succeeds only if the owner is unchanged and the user now
    ''' has explicit full control.
    ''' </summary>
    Private Function TryRepairServiceLockedDirectory(directoryPath As String) As Boolean
        GuardPath(directoryPath)
        Using identity = WindowsIdentity.GetCurrent()
            If identity Is Nothing OrElse identity.User Is Nothing Then Return False
            Dim directory As New DirectoryInfo(directoryPath)
            Dim security = directory.GetAccessControl(AccessControlSections.Access Or AccessControlSections.Owner)
            Dim owner = TryCast(security.GetOwner(GetType(SecurityIdentifier)), SecurityIdentifier)
            If Not IsCurrentOwner(owner, identity) Then Return False
            If SecurityGrantsUserFullControl(security, identity.User) Then Return False
            directory.SetAccessControl(VelratoWhatsAppRestrictiveFileSecurityPolicy.BuildDirectorySecurity())
            Dim repairedSecurity = directory.GetAccessControl(AccessControlSections.Access Or AccessControlSections.Owner)
            Dim repairedOwner = TryCast(repairedSecurity.GetOwner(GetType(SecurityIdentifier)), SecurityIdentifier)
            If repairedOwner Is Nothing OrElse Not repairedOwner.Equals(owner) Then Return False
            Return SecurityGrantsUserFullControl(repairedSecurity, identity.User)
        End Using
    End Function

    ''' <summary>
    ''' Best effort: re-applies the file policy by path to each key, marker and authority file owned
    ''' by the current user. Every failure, enumeration included, is swallowed, so the directory
    ''' open that called this can still succeed.
    ''' </summary>
    Private Sub SweepServiceLockedDirectoryFiles()
        Try
            GuardPath(_directoryPath)
            Using identity = WindowsIdentity.GetCurrent()
                If identity Is Nothing OrElse identity.User Is Nothing Then Return
                For Each pattern In New String() {"*.key", "*.key.rotation", "*.authority"}
                    For Each filePath In EnumerateFileSystemEntriesNoFollow(pattern)
                        TryRepairServiceLockedFile(filePath, identity.User)
                    Next
                Next
            End Using
        Catch
            Return
        End Try
    End Sub

    ''' <summary>
    ''' Files owned by anyone else, or already granting the user explicit full control, are skipped,
    ''' so only user-owned files without that grant are changed.
    ''' </summary>
    Private Sub TryRepairServiceLockedFile(filePath As String, user As SecurityIdentifier)
        Try
            GuardPath(filePath)
            Dim file As New FileInfo(filePath)
            Dim security = file.GetAccessControl(AccessControlSections.Access Or AccessControlSections.Owner)
            Dim owner = TryCast(security.GetOwner(GetType(SecurityIdentifier)), SecurityIdentifier)
            If owner Is Nothing OrElse Not owner.Equals(user) Then Return
            If SecurityGrantsUserFullControl(security, user) Then Return
            _fileSecurityPolicy.Apply(filePath)
        Catch
            Return
        End Try
    End Sub

    ''' <summary>
    ''' Only explicit rules count, and FileSystemRights must equal FullControl exactly, so full
    ''' control spread across several rules or gained by inheritance returns False.
    ''' </summary>
    Private Shared Function SecurityGrantsUserFullControl(security As FileSystemSecurity, user As SecurityIdentifier) As Boolean
        For Each rule As FileSystemAccessRule In security.GetAccessRules(True, False, GetType(SecurityIdentifier))
            If rule.AccessControlType = AccessControlType.Allow AndAlso
               rule.IdentityReference.Equals(user) AndAlso
               rule.FileSystemRights = FileSystemRights.FullControl Then
                Return True
            End If
        Next
        Return False
    End Function

    <Runtime.InteropServices.DllImport("kernel32.dll", CharSet:=Runtime.InteropServices.CharSet.Unicode, SetLastError:=True, EntryPoint:="GetFileAttributesW")>
    Private Shared Function GetFileAttributesNative(pathValue As String) As UInteger
    End Function

    ''' <summary>
    ''' Example: &lt;dir&gt;\abc.key becomes &lt;dir&gt;\abc.key.rotation.
    ''' </summary>
    Private Shared Function GetRotationPath(target As String) As String
        Return target & ".rotation"
    End Function

    ''' <summary>
    ''' Writes a marker the same way SaveCore writes a key: protected temporary, replace or move,
    ''' security check, then backup removal. Before the write counts as done, the promoted marker is
    ''' read back and its operation id and state must match.
    ''' </summary>
    Private Sub WriteRotationCore(rotationPath As String, envelope As VelratoWhatsAppRotationEnvelope)
        GuardPath(rotationPath)
        Dim protectedPayload As Byte()
        Try
            protectedPayload = _protector.Protect(Encoding.UTF8.GetBytes(JsonConvert.SerializeObject(envelope)), _entropy)
        Catch
            Throw New SilaWhatsAppProtectedStorageException()
        End Try
        Dim temp = rotationPath & "." & Guid.NewGuid().ToString("N") & ".tmp"
        Dim backup = rotationPath & "." & Guid.NewGuid().ToString("N") & ".bak"
        Dim hadTarget = FileExistsSafe(rotationPath)
        Dim promotionAttempted As Boolean
        Try
            CreateEmptyProtectedTemporary(temp, protectedPayload)
            If hadTarget Then
                ApplySafe(rotationPath)
                VerifySafe(rotationPath)
                ReplaceSafe(temp, rotationPath, backup)
            Else
                MoveSafe(temp, rotationPath)
            End If
            promotionAttempted = True
            ApplySafe(rotationPath)
            VerifySafe(rotationPath)
            ' A mismatch here throws inside the Try, so the catch restores the previous marker or
            ' removes a newly created one.
            Dim promoted = ReadRotationCore(rotationPath, envelope.SessionId)
            If promoted Is Nothing OrElse promoted.OperationId <> envelope.OperationId OrElse promoted.State <> envelope.State Then
                Throw New SilaWhatsAppProtectedStorageException()
            End If
            DeleteSafe(backup)
        Catch
            If promotionAttempted Then RestoreAfterPromotionFailureSafe(rotationPath, backup, hadTarget)
            Throw
        Finally
            DeleteSafe(temp)
        End Try
    End Sub

    ''' <summary>
    ''' Returns Nothing when no marker exists. Otherwise the marker must decrypt and carry version
    ''' 1, a non-empty operation id, this instance's identities, the trimmed session id, a
    ''' non-default state and an ExpectedOldKey. CandidateKey is not required, since it stays empty
    ''' until RecordRemoteSuccess. Any failure becomes a storage exception.
    ''' </summary>
    Private Function ReadRotationCore(rotationPath As String, sessionId As String) As VelratoWhatsAppRotationEnvelope
        GuardPath(rotationPath)
        If Not FileExistsSafe(rotationPath) Then Return Nothing
        VerifySafe(rotationPath)
        Try
            Dim protectedPayload = _protector.Unprotect(ReadAllBytesSafe(rotationPath), _entropy)
            Dim envelope = JsonConvert.DeserializeObject(Of VelratoWhatsAppRotationEnvelope)(Encoding.UTF8.GetString(protectedPayload))
            If envelope Is Nothing OrElse envelope.Version <> 1 OrElse
               envelope.OperationId = Guid.Empty OrElse
               Not String.Equals(envelope.DatabaseIdentity, _databaseIdentity, StringComparison.Ordinal) OrElse
               Not String.Equals(envelope.DeviceFingerprint, _deviceFingerprint, StringComparison.Ordinal) OrElse
               Not String.Equals(envelope.SessionId, sessionId.Trim(), StringComparison.Ordinal) OrElse
               envelope.State = Nothing OrElse
               String.IsNullOrWhiteSpace(envelope.ExpectedOldKey) Then
                Throw New InvalidDataException("Protected WhatsApp rotation envelope is invalid.")
            End If
            Return envelope
        Catch ex As SilaWhatsAppProtectedStorageException
            Throw
        Catch
            Throw New SilaWhatsAppProtectedStorageException()
        End Try
    End Function

    ''' <summary>
    ''' Scans every marker file and returns the session whose marker carries the operation id, or
    ''' Nothing. Each marker is read under its own lease, and a marker that fails validation throws,
    ''' which ends the scan.
    ''' </summary>
    Private Function FindRotationSession(operationId As Guid) As String
        Dim rotationFiles = GetFilesSafe("*.key.rotation")
        For Each rotationPath In rotationFiles
            Dim fileName = Path.GetFileName(rotationPath)
            ' Example: removing the 13 characters of .key.rotation from abc.key.rotation leaves
            ' session id abc.
            Dim sessionId = fileName.Substring(0, fileName.Length - ".key.rotation".Length)
            Dim target = GetPath(sessionId)
            Using authority = AcquirePathAuthority(target)
                Dim envelope = ReadRotationCore(rotationPath, sessionId)
                If envelope IsNot Nothing AndAlso envelope.OperationId = operationId Then Return sessionId
            End Using
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the single session that has a valid marker, or Nothing when no marker files exist.
    ''' It throws when markers for two different sessions are found, so callers never act on an
    ''' ambiguous recovery.
    ''' </summary>
    Private Function FindSinglePendingRecoverySession() As String
        ' The cheap listing comes first, so a store with no markers skips directory verification.
        If GetFilesSafe("*.key.rotation").Length = 0 Then Return Nothing
        VerifyDirectorySafe()
        Dim sessionId As String = Nothing
        For Each rotationPath In GetFilesSafe("*.key.rotation")
            Dim fileName = Path.GetFileName(rotationPath)
            Dim candidate = fileName.Substring(0, fileName.Length - ".key.rotation".Length)
            Dim target = GetPath(candidate)
            Using authority = AcquirePathAuthority(target)
                If ReadRotationCore(rotationPath, candidate) IsNot Nothing Then
                    If sessionId IsNot Nothing AndAlso Not String.Equals(sessionId, candidate, StringComparison.Ordinal) Then
                        Throw New SilaWhatsAppProtectedStorageException()
                    End If
                    sessionId = candidate
                End If
            End Using
        Next
        Return sessionId
    End Function

    ''' <summary>
    ''' Pending is true exactly when the state differs from the enum's default value. Pending
    ''' statuses carry the recovery diagnostic code and a fixed user message in Arabic; other
    ''' statuses carry empty strings.
    ''' </summary>
    Private Shared Function SafeRecoveryStatus(state As VelratoWhatsAppSessionRecoveryState) As SilaWhatsAppSessionRecoveryStatus
        Dim pending = state <> Nothing
        Return New SilaWhatsAppSessionRecoveryStatus() With {
            .Pending = pending,
            .State = state,
            .DiagnosticCode = If(pending, "WA_SESSION_KEY_RECOVERY_REQUIRED", String.Empty),
            .UserMessageArabic = If(pending, "يلزم إكمال استعادة مفتاح جلسة واتساب قبل الإرسال.", String.Empty)
        }
    End Function

    ''' <summary>
    ''' Confines a path to the key directory: it must resolve to the directory itself or to a path
    ''' under it, compared case-insensitively. With C:\Keys, C:\Keys\a.key passes but
    ''' C:\KeysOld\a.key fails, because the separator is part of the prefix.
    ''' </summary>
    Private Sub GuardPath(pathValue As String)
        Try
            Dim resolvedPath = Path.GetFullPath(pathValue)
            Dim directoryPrefix = _directoryPath.TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar)
            If Not String.Equals(resolvedPath, directoryPrefix, StringComparison.OrdinalIgnoreCase) AndAlso
               Not resolvedPath.StartsWith(directoryPrefix & Path.DirectorySeparatorChar, StringComparison.OrdinalIgnoreCase) Then
                Throw New UnauthorizedAccessException()
            End If
            _pathGuard.AssertSafe(resolvedPath)
            ' A substituted guard can add checks but cannot remove the default ones, because the
            ' standard guard also runs whenever the injected one is of another type.
            If Not TypeOf _pathGuard Is SilaWhatsAppProtectedPathGuard Then
                Call New SilaWhatsAppProtectedPathGuard().AssertSafe(resolvedPath)
            End If
        Catch ex As SilaWhatsAppProtectedStorageException
            Throw
        Catch ex As SilaWhatsAppSharingViolationException
            ' Sharing violations pass through unwrapped so that AcquirePathAuthority can retry
            ' them; everything else that is not already a storage exception gets wrapped.
            Throw
        Catch
            Throw New SilaWhatsAppProtectedStorageException()
        End Try
    End Sub

    ''' <summary>
    ''' Reopens the existing chain without creating anything and revalidates it; a missing directory
    ''' becomes a storage exception. VerifyDirectorySafe below performs the same steps.
    ''' </summary>
    Private Sub PrepareDirectorySafe()
        Try
            Using directoryChain = AcquireProtectedDirectoryChain(False)
                If directoryChain Is Nothing Then Throw New UnauthorizedAccessException()
                directoryChain.Revalidate(New SilaWhatsAppWindowsProtectedHandleValidator(), Path.GetPathRoot(_directoryPath))
            End Using
        Catch
            Throw New SilaWhatsAppProtectedStorageException()
        End Try
    End Sub

    Private Sub VerifyDirectorySafe()
        Try
            Using directoryChain = AcquireProtectedDirectoryChain(False)
                If directoryChain Is Nothing Then Throw New UnauthorizedAccessException()
                directoryChain.Revalidate(New SilaWhatsAppWindowsProtectedHandleValidator(), Path.GetPathRoot(_directoryPath))
            End Using
        Catch
            Throw New SilaWhatsAppProtectedStorageException()
        End Try
    End Sub

    ''' <summary>
    ''' Re-applies the file policy through a no-follow mutation handle, validating the handle before
    ''' and after. A file that cannot be opened fails the call rather than being skipped.
    ''' </summary>
    Private Sub ApplySafe(pathValue As String)
        GuardPath(pathValue)
        Try
            Using stream = SilaWhatsAppWindowsProtectedHandleValidator.OpenForMutationNoFollow(pathValue)
                If stream Is Nothing Then Throw New UnauthorizedAccessException()
                ValidateOpenedHandle(stream, pathValue)
                ApplyOpenedSecurity(stream, pathValue)
                ValidateOpenedHandle(stream, pathValue)
            End Using
        Catch
            Throw New SilaWhatsAppProtectedStorageException()
        End Try
    End Sub

    ''' <summary>
    ''' Checks file security through a no-follow handle, with validation on both sides. It runs
    ''' before a file is read or replaced and again after promotion.
    ''' </summary>
    Private Sub VerifySafe(pathValue As String)
        GuardPath(pathValue)
        Try
            Using stream = SilaWhatsAppWindowsProtectedHandleValidator.OpenForMutationNoFollow(pathValue)
                If stream Is Nothing Then Throw New UnauthorizedAccessException()
                ValidateOpenedHandle(stream, pathValue)
                VerifyOpenedSecurity(stream, pathValue)
                ValidateOpenedHandle(stream, pathValue)
            End Using
        Catch
            Throw New SilaWhatsAppProtectedStorageException()
        End Try
    End Sub

    ''' <summary>
    ''' An existence check that does not follow links. Nothing from the no-follow open means absent,
    ''' and an opened handle must still pass validation for the file to count as present.
    ''' </summary>
    Private Function FileExistsSafe(pathValue As String) As Boolean
        GuardPath(pathValue)
        Try
            Using stream = SilaWhatsAppWindowsProtectedHandleValidator.OpenExistingNoFollow(pathValue)
                If stream Is Nothing Then Return False
                ValidateOpenedHandle(stream, pathValue)
                Return True
            End Using
        Catch ex As SilaWhatsAppProtectedStorageException
            Throw
        Catch
            Throw New SilaWhatsAppProtectedStorageException()
        End Try
    End Function

    ''' <summary>
    ''' Deletes by handle. The directory chain is opened with final share value 3 and no security
    ''' enforcement, and the file is opened without following links and validated. It is then marked
    ''' for deletion through the FileDispositionInfo class (4), so Windows removes it when that
    ''' handle closes. A missing directory or an unopenable file returns quietly.
    ''' </summary>
    Private Sub DeleteSafe(pathValue As String)
        GuardPath(pathValue)
        Try
            Using directoryChain = AcquireProtectedDirectoryChain(False, 3UI, False)
                If directoryChain Is Nothing Then Return
                directoryChain.Revalidate(New SilaWhatsAppWindowsProtectedHandleValidator(), Path.GetPathRoot(_directoryPath))
                Using stream = SilaWhatsAppWindowsProtectedHandleValidator.OpenForMutationNoFollow(pathValue)
                    If stream Is Nothing Then Return
                    ValidateOpenedHandle(stream, pathValue)
                    Dim disposition As New FileDispositionInformation() With {.DeleteFile = True}
                    If Not SetFileInformationByHandle(stream.SafeFileHandle, 4, disposition, Runtime.InteropServices.Marshal.SizeOf(GetType(FileDispositionInformation))) Then
                        Throw New ComponentModel.Win32Exception(Runtime.InteropServices.Marshal.GetLastWin32Error())
                    End If
                End Using
                directoryChain.Revalidate(New SilaWhatsAppWindowsProtectedHandleValidator(), Path.GetPathRoot(_directoryPath))
            End Using
        Catch
            Throw New SilaWhatsAppProtectedStorageException()
        End Try
    End Sub

    ''' <summary>
    ''' Publishes a file by renaming source to destination without replacing. If the rename
    ''' succeeded but a later check failed, the destination is deleted so that no partly validated
    ''' file remains. The final existence check sits outside the Try, so its failure deletes
    ''' nothing.
    ''' </summary>
    Private Sub MoveSafe(sourcePath As String, destinationPath As String)
        GuardPath(sourcePath)
        GuardPath(destinationPath)
        Dim published = False
        Try
            Dim boundary = TestFileOperationBoundary
            If boundary IsNot Nothing Then boundary("move", sourcePath, destinationPath)
            If Not FileExistsSafe(sourcePath) Then Throw New SilaWhatsAppProtectedStorageException()
            RenameOpenedFileWithContentionRetry(sourcePath, destinationPath, False, published)
        Catch
            If published Then DeleteSafe(destinationPath)
            Throw New SilaWhatsAppProtectedStorageException()
        End Try
        GuardPath(destinationPath)
        If Not FileExistsSafe(destinationPath) Then Throw New SilaWhatsAppProtectedStorageException()
    End Sub

    ''' <summary>
    ''' Replaces destination with source. A rename failure after publication restores the
    ''' destination from the backup, while one before publication just removes the backup. Every
    ''' failure reaches the caller as a storage exception, and on success the backup is left for the
    ''' caller to delete.
    ''' </summary>
    Private Sub ReplaceSafe(sourcePath As String, destinationPath As String, backupPath As String)
        GuardPath(sourcePath)
        GuardPath(destinationPath)
        GuardPath(backupPath)
        Dim published = False
        Try
            Dim boundary = TestFileOperationBoundary
            If boundary IsNot Nothing Then boundary("replace", sourcePath, destinationPath)
            If Not FileExistsSafe(sourcePath) OrElse Not FileExistsSafe(destinationPath) Then Throw New SilaWhatsAppProtectedStorageException()
            ' The backup is a fresh, protected byte copy rather than a rename, so the destination
            ' stays in place until the source rename replaces it.
            CreateEmptyProtectedTemporary(backupPath, ReadAllBytesSafe(destinationPath))
            Try
                RenameOpenedFileWithContentionRetry(sourcePath, destinationPath, True, published)
            Catch
                If published Then
                    RestoreAfterPromotionFailureSafe(destinationPath, backupPath, True)
                Else
                    DeleteSafe(backupPath)
                End If
                Throw
            End Try
        Catch
            Throw New SilaWhatsAppProtectedStorageException()
        End Try
        GuardPath(destinationPath)
        GuardPath(backupPath)
    End Sub

    ''' <summary>
    ''' Renames by handle. The source is opened without following links, its file identity is
    ''' recorded, and a FILE_RENAME_INFO buffer naming the destination's full path is passed to
    ''' SetFileInformationByHandle with class 3 (FileRenameInfo). The destination is then reopened
    ''' and must report the same identity, proving that the renamed file is the one now at that
    ''' name.
    ''' </summary>
    Private Sub RenameOpenedFileRelativeToRoot(sourcePath As String, destinationPath As String, replaceExisting As Boolean, ByRef published As Boolean)
        Dim validator As New SilaWhatsAppWindowsProtectedHandleValidator()
        Using directoryChain = AcquireProtectedDirectoryChain(False, 3UI, False)
            If directoryChain Is Nothing Then Throw New UnauthorizedAccessException()
            directoryChain.Revalidate(validator, Path.GetPathRoot(_directoryPath))
            Using stream = SilaWhatsAppWindowsProtectedHandleValidator.OpenForMutationNoFollow(sourcePath)
                If stream Is Nothing Then Throw New UnauthorizedAccessException()
                ValidateOpenedHandle(stream, sourcePath)
                Dim identity = validator.CaptureIdentity(stream.SafeFileHandle)
                Dim destinationFullPath = Path.GetFullPath(destinationPath)
                Dim fileName = Path.GetFileName(destinationFullPath)
                ' The destination must be a direct child of the key directory; a name in a
                ' subdirectory or anywhere else is refused before any buffer is built.
                If String.IsNullOrWhiteSpace(fileName) OrElse
                   Not String.Equals(Path.Combine(_directoryPath, fileName), destinationFullPath, StringComparison.OrdinalIgnoreCase) Then
                    Throw New UnauthorizedAccessException()
                End If
                Dim name = Encoding.Unicode.GetBytes(destinationFullPath)
                ' FILE_RENAME_INFO layout on 64-bit, with 32-bit in brackets: the replace flag at
                ' 0, RootDirectory at 8 (4), FileNameLength at 16 (8) and FileName at 20 (12),
                ' with a fixed size of 24 (16). Example: C:\K\a.key is 10 UTF-16 characters, or 20
                ' bytes, so the 64-bit buffer is 24 + 20 + 2 = 46 bytes; the extra 2 bytes hold a
                ' zero terminator.
                Dim payloadOffset = If(IntPtr.Size = 8, 20, 12)
                Dim length = If(IntPtr.Size = 8, 24, 16) + name.Length + 2
                Dim info = Runtime.InteropServices.Marshal.AllocHGlobal(length)
                Try
                    ' Zero-filling covers the padding and the terminator, which AllocHGlobal
                    ' leaves uninitialized.
                    For i = 0 To length - 1
                        Runtime.InteropServices.Marshal.WriteByte(info, i, 0)
                    Next
                    Runtime.InteropServices.Marshal.WriteInt32(info, 0, If(replaceExisting, 1, 0))
                    ' A zero RootDirectory makes the system read FileName as a full path.
                    Runtime.InteropServices.Marshal.WriteIntPtr(info, If(IntPtr.Size = 8, 8, 4), IntPtr.Zero)
                    Runtime.InteropServices.Marshal.WriteInt32(info, If(IntPtr.Size = 8, 16, 8), name.Length)
                    Runtime.InteropServices.Marshal.Copy(name, 0, IntPtr.Add(info, payloadOffset), name.Length)
                    directoryChain.Revalidate(validator, Path.GetPathRoot(_directoryPath))
                    Dim beforeSet = TestFileOperationBoundary
                    If beforeSet IsNot Nothing Then beforeSet("native-rename-before-set", sourcePath, destinationPath)
                    ' Revalidation on both sides of the test hook catches a directory change made
                    ' at that checkpoint before the rename happens.
                    directoryChain.Revalidate(validator, Path.GetPathRoot(_directoryPath))
                    ValidateOpenedHandle(stream, sourcePath)
                    If Not SetFileInformationByHandleBuffer(stream.SafeFileHandle, 3, info, CUInt(length)) Then
                        Throw New ComponentModel.Win32Exception(Runtime.InteropServices.Marshal.GetLastWin32Error())
                    End If
                    ' Set right after the system call succeeds, so callers know the destination
                    ' name now holds this file even if the checks below throw.
                    published = True
                    Dim afterSet = TestFileOperationBoundary
                    If afterSet IsNot Nothing Then afterSet("native-rename-after-set", sourcePath, destinationPath)
                    directoryChain.Revalidate(validator, Path.GetPathRoot(_directoryPath))
                    ' The same handle is now validated against the destination path, which
                    ' confirms the rename landed where intended.
                    ValidateOpenedHandle(stream, destinationFullPath)
                    Dim descriptorPolicy = TryCast(_fileSecurityPolicy, ISilaWhatsAppHandleFileSecurityPolicy)
                    If descriptorPolicy IsNot Nothing Then
                        descriptorPolicy.Apply(stream)
                        descriptorPolicy.Verify(stream)
                    End If
                    ValidateOpenedHandle(stream, destinationFullPath)
                    Using destinationHandle = SilaWhatsAppWindowsProtectedHandleValidator.OpenExistingNoFollow(destinationFullPath)
                        If destinationHandle Is Nothing Then Throw New UnauthorizedAccessException()
                        ValidateOpenedHandle(destinationHandle, destinationFullPath)
                        If Not String.Equals(identity, validator.CaptureIdentity(destinationHandle.SafeFileHandle), StringComparison.Ordinal) Then Throw New UnauthorizedAccessException()
                    End Using
                Finally
                    Runtime.InteropServices.Marshal.FreeHGlobal(info)
                End Try
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Retries the rename on sharing (32) or lock (33) violations every 10 ms for up to 2 seconds.
    ''' It never retries once published is True, because the file has already moved by then. Any
    ''' other error propagates at once.
    ''' </summary>
    Private Sub RenameOpenedFileWithContentionRetry(sourcePath As String, destinationPath As String, replaceExisting As Boolean, ByRef published As Boolean)
        Dim timeout = Stopwatch.StartNew()
        Do
            published = False
            Try
                RenameOpenedFileRelativeToRoot(sourcePath, destinationPath, replaceExisting, published)
                Return
            Catch ex As ComponentModel.Win32Exception When ex.NativeErrorCode = 32 OrElse ex.NativeErrorCode = 33
                If published Then Throw
                If timeout.Elapsed >= TimeSpan.FromSeconds(2) Then Throw
                Threading.Thread.Sleep(10)
            Catch
                Throw
            End Try
        Loop
    End Sub

    ''' <summary>
    ''' Reads a whole file through an exclusive FileStream, validating the handle before and after.
    ''' A file of 2 GiB or more overflows CInt and ends as a storage exception, and an empty file
    ''' returns an empty array. A file that shrinks mid-read throws EndOfStreamException, which is
    ''' also wrapped.
    ''' </summary>
    Private Function ReadAllBytesSafe(pathValue As String) As Byte()
        GuardPath(pathValue)
        Try
            Using stream As New FileStream(pathValue, FileMode.Open, FileAccess.Read, FileShare.None)
                ValidateOpenedHandle(stream, pathValue)
                Dim length = CInt(stream.Length)
                If length = 0 Then Return Array.Empty(Of Byte)()
                Dim bytes = New Byte(length - 1) {}
                Dim offset = 0
                Do While offset < bytes.Length
                    Dim read = stream.Read(bytes, offset, bytes.Length - offset)
                    If read = 0 Then Throw New EndOfStreamException()
                    offset += read
                Loop
                ValidateOpenedHandle(stream, pathValue)
                Return bytes
            End Using
        Catch ex As SilaWhatsAppProtectedStorageException
            Throw
        Catch
            Throw New SilaWhatsAppProtectedStorageException()
        End Try
    End Function

    ''' <summary>
    ''' Lists matching entries in the key directory, and each entry must open without following
    ''' links and pass handle validation. An entry that cannot be opened fails the whole call rather
    ''' than being dropped, and a missing directory gives an empty array. The chain is revalidated
    ''' around the enumeration and before each entry.
    ''' </summary>
    Private Function GetFilesSafe(pattern As String) As String()
        GuardPath(_directoryPath)
        Try
            Using directoryChain = AcquireProtectedDirectoryChain(False)
                If directoryChain Is Nothing Then Return Array.Empty(Of String)()
                Dim directoryValidator As New SilaWhatsAppWindowsProtectedHandleValidator()
                directoryChain.Revalidate(directoryValidator, Path.GetPathRoot(_directoryPath))
                Dim candidates = EnumerateFileSystemEntriesNoFollow(pattern)
                directoryChain.Revalidate(directoryValidator, Path.GetPathRoot(_directoryPath))
                For Each candidate In candidates
                    Dim boundary = TestFileOperationBoundary
                    If boundary IsNot Nothing Then boundary("enumerate-entry-before-open", candidate, _directoryPath)
                    directoryChain.Revalidate(directoryValidator, Path.GetPathRoot(_directoryPath))
                    GuardPath(candidate)
                    Using stream = SilaWhatsAppWindowsProtectedHandleValidator.OpenExistingNoFollow(candidate)
                        If stream Is Nothing Then Throw New SilaWhatsAppProtectedStorageException()
                        ValidateOpenedHandle(stream, candidate)
                    End Using
                Next
                directoryChain.Revalidate(directoryValidator, Path.GetPathRoot(_directoryPath))
                Return candidates
            End Using
        Catch ex As SilaWhatsAppProtectedStorageException
            Throw
        Catch
            Throw New SilaWhatsAppProtectedStorageException()
        End Try
    End Function

    ''' <summary>
    ''' Enumerates with FindFirstFileW and FindNextFileW, returning full paths and skipping the .
    ''' and .. entries.
    ''' </summary>
    Private Function EnumerateFileSystemEntriesNoFollow(pattern As String) As String()
        Dim names As New List(Of String)()
        Dim data As New Win32FindData()
        Dim handle = FindFirstFile(Path.Combine(_directoryPath, pattern), data)
        ' IntPtr(-1) is INVALID_HANDLE_VALUE. File-not-found (2) or no-more-files (18) at this
        ' point means there are no matches, so an empty array is returned.
        If handle = New System.IntPtr(-1) Then
            Dim lastError = Runtime.InteropServices.Marshal.GetLastWin32Error()
            If lastError = 2 OrElse lastError = 18 Then Return names.ToArray()
            Throw New ComponentModel.Win32Exception(lastError)
        End If
        Try
            Do
                If Not String.Equals(data.FileName, ".", StringComparison.Ordinal) AndAlso
                   Not String.Equals(data.FileName, "..", StringComparison.Ordinal) Then
                    names.Add(Path.Combine(_directoryPath, data.FileName))
                End If
                ' The structure is reset before each FindNextFile call, so no field from the
                ' previous entry carries over.
                data = Nothing
            Loop While FindNextFile(handle, data)
            Dim lastNext = Runtime.InteropServices.Marshal.GetLastWin32Error()
            ' FindNextFile returning False is normal only with no-more-files (18); any other code
            ' means the listing stopped early, and it is raised.
            If lastNext <> 18 Then Throw New ComponentModel.Win32Exception(lastNext)
            Return names.ToArray()
        Finally
            FindClose(handle)
        End Try
    End Function

    ''' <summary>
    ''' Undoes a promotion. When a previous file existed and its backup is present, the backup is
    ''' renamed back over the target. When there was no previous file, the newly published target is
    ''' deleted. When there was a previous file but no backup, nothing changes.
    ''' </summary>
    Private Sub RestoreAfterPromotionFailureSafe(target As String, backup As String, hadTarget As Boolean)
        Dim published = False
        If hadTarget AndAlso FileExistsSafe(backup) Then
            GuardPath(backup)
            GuardPath(target)
            Try
                RenameOpenedFileWithContentionRetry(backup, target, True, published)
            Catch
                Throw New SilaWhatsAppProtectedStorageException()
            End Try
            GuardPath(target)
        ElseIf Not hadTarget AndAlso FileExistsSafe(target) Then
            DeleteSafe(target)
        End If
    End Sub

    ''' <summary>
    ''' Takes the low 16 bits of the HResult: 0x80070020 gives 0x20, which is 32, a sharing
    ''' violation, and 33 is a lock violation.
    ''' </summary>
    Private Shared Function IsSharingViolation(failure As IOException) As Boolean
        Dim code = failure.HResult And &HFFFF
        Return code = 32 OrElse code = 33
    End Function

    ''' <summary>
    ''' Grants data, attribute and extended-attribute access, reading and changing permissions, and
    ''' Synchronize; Delete, TakeOwnership and execute rights are not included.
    ''' </summary>
    Private Shared Function ProtectedFileRights() As FileSystemRights
        Return FileSystemRights.ReadData Or
               FileSystemRights.WriteData Or
               FileSystemRights.AppendData Or
               FileSystemRights.ReadExtendedAttributes Or
               FileSystemRights.WriteExtendedAttributes Or
               FileSystemRights.ReadAttributes Or
               FileSystemRights.WriteAttributes Or
               FileSystemRights.ReadPermissions Or
               FileSystemRights.ChangePermissions Or
               FileSystemRights.Synchronize
    End Function

    ''' <summary>
    ''' Every handle check goes through the injected validator with the full intended path and the
    ''' key directory, and any failure that is not a storage exception gets wrapped.
    ''' </summary>
    Private Sub ValidateOpenedHandle(stream As FileStream, intendedPath As String)
        Try
            _handleValidator.Validate(stream.SafeFileHandle, Path.GetFullPath(intendedPath), _directoryPath)
        Catch ex As SilaWhatsAppProtectedStorageException
            Throw
        Catch
            Throw New SilaWhatsAppProtectedStorageException()
        End Try
    End Sub

    ''' <summary>
    ''' A handle-based file policy acts on the open handle; otherwise the path-based Apply runs on
    ''' the intended path. VerifyOpenedSecurity below follows the same choice for verification.
    ''' </summary>
    Private Sub ApplyOpenedSecurity(stream As FileStream, intendedPath As String)
        Try
            Dim handleFilePolicy = TryCast(_fileSecurityPolicy, ISilaWhatsAppHandleFileSecurityPolicy)
            If handleFilePolicy IsNot Nothing Then
                handleFilePolicy.Apply(stream)
            Else
                _fileSecurityPolicy.Apply(intendedPath)
            End If
        Catch
            Throw New SilaWhatsAppProtectedStorageException()
        End Try
    End Sub

    Private Sub VerifyOpenedSecurity(stream As FileStream, intendedPath As String)
        Try
            Dim handleFilePolicy = TryCast(_fileSecurityPolicy, ISilaWhatsAppHandleFileSecurityPolicy)
            If handleFilePolicy IsNot Nothing Then
                handleFilePolicy.Verify(stream)
            Else
                _fileSecurityPolicy.Verify(intendedPath)
            End If
        Catch
            Throw New SilaWhatsAppProtectedStorageException()
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors FILE_DISPOSITION_INFO, whose only member is a one-byte BOOLEAN, so Marshal.SizeOf
    ''' reports 1 byte.
    ''' </summary>
    <Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential)>
    Private Structure FileDispositionInformation
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U1)>
        Public DeleteFile As Boolean
    End Structure

    ''' <summary>
    ''' Two declarations of the same export: this one passes the disposition structure by reference,
    ''' while the Buffer variant passes a raw pointer for the variable-length rename buffer.
    ''' </summary>
    <Runtime.InteropServices.DllImport("kernel32.dll", EntryPoint:="SetFileInformationByHandle", SetLastError:=True)>
    Private Shared Function SetFileInformationByHandle(handle As Microsoft.Win32.SafeHandles.SafeFileHandle, informationClass As Integer, ByRef information As FileDispositionInformation, bufferSize As Integer) As Boolean
    End Function

    <Runtime.InteropServices.DllImport("kernel32.dll", EntryPoint:="SetFileInformationByHandle", SetLastError:=True)>
    Private Shared Function SetFileInformationByHandleBuffer(handle As Microsoft.Win32.SafeHandles.SafeFileHandle, informationClass As Integer, information As IntPtr, bufferSize As UInteger) As Boolean
    End Function

    ''' <summary>
    ''' Matches WIN32_FIND_DATAW: each FILETIME is split into low and high words, FileName holds up
    ''' to MAX_PATH (260) characters, and AlternateFileName holds the 14-character short name.
    ''' </summary>
    <Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, CharSet:=Runtime.InteropServices.CharSet.Unicode)>
    Private Structure Win32FindData
        Public FileAttributes As UInteger
        Public CreationTimeLow As UInteger
        Public CreationTimeHigh As UInteger
        Public LastAccessTimeLow As UInteger
        Public LastAccessTimeHigh As UInteger
        Public LastWriteTimeLow As UInteger
        Public LastWriteTimeHigh As UInteger
        Public FileSizeHigh As UInteger
        Public FileSizeLow As UInteger
        Public Reserved0 As UInteger
        Public Reserved1 As UInteger
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValTStr, SizeConst:=260)>
        Public FileName As String
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValTStr, SizeConst:=14)>
        Public AlternateFileName As String
    End Structure

    <Runtime.InteropServices.DllImport("kernel32.dll", EntryPoint:="FindFirstFileW", CharSet:=Runtime.InteropServices.CharSet.Unicode, SetLastError:=True)>
    Private Shared Function FindFirstFile(fileName As String, ByRef findData As Win32FindData) As IntPtr
    End Function

    <Runtime.InteropServices.DllImport("kernel32.dll", EntryPoint:="FindNextFileW", CharSet:=Runtime.InteropServices.CharSet.Unicode, SetLastError:=True)>
    Private Shared Function FindNextFile(findHandle As IntPtr, ByRef findData As Win32FindData) As Boolean
    End Function

    <Runtime.InteropServices.DllImport("kernel32.dll", EntryPoint:="FindClose", SetLastError:=True)>
    Private Shared Function FindClose(findHandle As IntPtr) As Boolean
    End Function
End Class
