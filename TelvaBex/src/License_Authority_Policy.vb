' Classifies license-server replies into Active, AuthoritativeStop, Inconclusive or Unavailable
' decisions, persists activation payloads on disk, and decides whether an incoming activation
' snapshot should replace the stored one. The file store keeps a primary file, a ".lkg" mirror
' beside it and an optional legacy file. Every save or load runs under an in-process lock per path
' plus a machine-wide named mutex. Loads try the primary and mirror first and migrate the legacy
' file only when neither exists, writing whatever they choose back through the same verified save
' path. The monotonic policy compares identity, authority, decision time and last server time in
' that order.
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports System.Threading

''' <summary>
''' Holds only shared functions; the private constructor prevents instances.
''' </summary>
Public NotInheritable Class SilaLicenseAuthorityPolicy
    Private Sub New()
    End Sub

    ''' <summary>
    ''' All three strings are trimmed and uppercased first, so " ok " counts as OK and a null counts
    ''' as empty. Active needs code OK with an empty or ACTIVE class and an empty or NONE scope, and
    ''' it keeps decisionUtc even when it is Nothing. For example, "revoked", "", "license" with a
    ''' real time gives AuthoritativeStop with License scope. "REVOKED" with scope "device" or "foo"
    ''' gives Inconclusive, because a non-empty scope must parse to the code's own scope.
    ''' </summary>
    Public Shared Function Classify(resultCode As String, decisionClass As String, stopScope As String, decisionUtc As Date?) As VelratoLicenseAuthorityDecision
        Dim normalizedCode = Normalize(resultCode)
        Dim normalizedDecision = Normalize(decisionClass)
        Dim normalizedScope = Normalize(stopScope)
        Dim explicitScope = ParseScope(stopScope)

        If normalizedCode = "OK" AndAlso
           (normalizedDecision.Length = 0 OrElse normalizedDecision = "ACTIVE") AndAlso
           (normalizedScope.Length = 0 OrElse normalizedScope = "NONE") Then
            Return CreateDecision(SilaLicenseAuthorityKind.Active, normalizedCode, SilaLicenseStopScope.None, decisionUtc)
        End If

        ' Only the five stop codes map to a scope; OK and any unknown code give None here and fall
        ' through to Inconclusive.
        Dim codeScope = ExplicitStopScope(normalizedCode)
        ' A stop needs a real timestamp, because Nothing or Date.MinValue cannot confirm it. It
        ' also needs an empty or AUTHORITATIVE_STOP class and a scope that is either blank or
        ' matches the code.
        If codeScope <> SilaLicenseStopScope.None AndAlso
           decisionUtc.HasValue AndAlso
           decisionUtc.Value <> Date.MinValue AndAlso
           (normalizedDecision.Length = 0 OrElse normalizedDecision = "AUTHORITATIVE_STOP") AndAlso
           (normalizedScope.Length = 0 OrElse explicitScope = codeScope) AndAlso
           (explicitScope = SilaLicenseStopScope.None OrElse explicitScope = codeScope) Then
            Return CreateDecision(SilaLicenseAuthorityKind.AuthoritativeStop, normalizedCode, codeScope, decisionUtc)
        End If

        ' Anything not proven active or stopped is Inconclusive and carries no confirmation time.
        Return CreateDecision(SilaLicenseAuthorityKind.Inconclusive, normalizedCode, SilaLicenseStopScope.None, Nothing)
    End Function

    ''' <summary>
    ''' Used when no reply was classified; the code is still normalized, and the default gives an
    ''' empty code.
    ''' </summary>
    Public Shared Function Unavailable(Optional resultCode As String = "") As VelratoLicenseAuthorityDecision
        Return CreateDecision(SilaLicenseAuthorityKind.Unavailable, Normalize(resultCode), SilaLicenseStopScope.None, Nothing)
    End Function

    Public Shared Function IsExplicitStopCode(resultCode As String) As Boolean
        Return ExplicitStopScope(Normalize(resultCode)) <> SilaLicenseStopScope.None
    End Function

    ''' <summary>
    ''' Expects input already passed through Normalize; callers here always do that first.
    ''' </summary>
    Private Shared Function ExplicitStopScope(normalizedCode As String) As SilaLicenseStopScope
        Select Case normalizedCode
            Case "SUSPENDED", "REVOKED", "EXPIRED"
                Return SilaLicenseStopScope.License
            Case "DEVICE_BLOCKED", "DEVICE_DEACTIVATED"
                Return SilaLicenseStopScope.Device
            Case Else
                Return SilaLicenseStopScope.None
        End Select
    End Function

    ''' <summary>
    ''' Normalizes its own input; "NONE", blank and any unrecognized text all map to None.
    ''' </summary>
    Private Shared Function ParseScope(value As String) As SilaLicenseStopScope
        Select Case Normalize(value)
            Case "LICENSE"
                Return SilaLicenseStopScope.License
            Case "DEVICE"
                Return SilaLicenseStopScope.Device
            Case Else
                Return SilaLicenseStopScope.None
        End Select
    End Function

    Private Shared Function CreateDecision(kind As SilaLicenseAuthorityKind, resultCode As String, stopScope As SilaLicenseStopScope, confirmedAtUtc As Date?) As VelratoLicenseAuthorityDecision
        Return New VelratoLicenseAuthorityDecision With {
            .Kind = kind,
            .ResultCode = resultCode,
            .StopScope = stopScope,
            .ConfirmedAtUtc = confirmedAtUtc
        }
    End Function

    ''' <summary>
    ''' Null becomes empty, so the callers above can test Length without a null check.
    ''' </summary>
    Private Shared Function Normalize(value As String) As String
        Return (If(value, String.Empty)).Trim().ToUpperInvariant()
    End Function
End Class

''' <summary>
''' Derives from InvalidOperationException, so handlers for that base type also catch it.
''' </summary>
Public NotInheritable Class SilaActivationStaleAuthoritySnapshotException
    Inherits InvalidOperationException

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub
End Class

Public NotInheritable Class SilaActivationDurableFileStore
    ''' <summary>
    ''' Guards PathLocks, which a plain Dictionary needs because it is not safe for concurrent
    ''' writers.
    ''' </summary>
    Private Shared ReadOnly PathLockGuard As New Object()
    ''' <summary>
    ''' One lock object per full primary path, matched case-insensitively, so two store instances on
    ''' the same file share a monitor.
    ''' </summary>
    Private Shared ReadOnly PathLocks As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

    Private ReadOnly _primaryPath As String
    Private ReadOnly _lastKnownGoodPath As String
    Private ReadOnly _legacyPath As String

    ''' <summary>
    ''' Paths are made absolute so that relative spellings of one file share the same lock and mutex
    ''' name. A blank legacy path becomes empty, which turns legacy migration off.
    ''' </summary>
    Public Sub New(primaryPath As String, legacyPath As String)
        If String.IsNullOrWhiteSpace(primaryPath) Then Throw New ArgumentException("Primary path is required.", NameOf(primaryPath))

        _primaryPath = Path.GetFullPath(primaryPath)
        _lastKnownGoodPath = _primaryPath & ".lkg"
        _legacyPath = If(String.IsNullOrWhiteSpace(legacyPath), String.Empty, Path.GetFullPath(legacyPath))
    End Sub

    Public ReadOnly Property LastKnownGoodPath As String
        Get
            Return _lastKnownGoodPath
        End Get
    End Property

    ''' <summary>
    ''' Takes the in-process monitor first, then a named mutex derived from the path, so threads and
    ''' other processes are serialized on the same file. The mutex is released only if this call
    ''' acquired it, even when the operation throws.
    ''' </summary>
    Public Function ExecuteWithLock(Of TResult)(operation As Func(Of TResult)) As TResult
        If operation Is Nothing Then Throw New ArgumentNullException(NameOf(operation))

        SyncLock GetPathLock(_primaryPath)
            Using mutex As New Mutex(False, GetMutexName())
                Dim owned As Boolean = False
                Try
                    Try
                        ' An AbandonedMutexException means the previous holder exited without
                        ' releasing, but ownership still passes to this thread, so owned is set to
                        ' let Finally release it.
                        owned = mutex.WaitOne()
                    Catch ex As AbandonedMutexException
                        owned = True
                    End Try

                    Return operation()
                Finally
                    If owned Then mutex.ReleaseMutex()
                End Try
            End Using
        End SyncLock
    End Function

    ''' <summary>
    ''' Returns the bytes read back from the primary file after the write, not the caller's array.
    ''' </summary>
    Public Function SaveAndVerify(payload As Byte()) As Byte()
        If payload Is Nothing OrElse payload.Length = 0 Then Throw New ArgumentException("Activation payload is empty.", NameOf(payload))

        Return ExecuteWithLock(Function() SaveAndVerifyCore(payload))
    End Function

    ''' <summary>
    ''' Lambdas cannot capture a ByRef parameter, so the flag is gathered in a local and copied out
    ''' after the locked call.
    ''' </summary>
    Public Function LoadWithLegacyMigration(Optional validator As Func(Of Byte(), Boolean) = Nothing,
                                            Optional generationSelector As Func(Of Byte(), Long) = Nothing,
                                            Optional legacyValidator As Func(Of Byte(), Boolean) = Nothing,
                                            Optional recoverableValidator As Func(Of Byte(), Boolean) = Nothing,
                                            Optional ByRef durableStateUnavailable As Boolean = False) As Byte()
        Dim stateUnavailable As Boolean = False
        Dim result = ExecuteWithLock(Function() LoadWithLegacyMigrationCore(validator, generationSelector, legacyValidator, recoverableValidator, stateUnavailable))
        durableStateUnavailable = stateUnavailable
        Return result
    End Function

    ''' <summary>
    ''' A primary failure propagates to the caller. A mirror failure is only traced, so a save can
    ''' succeed while the .lkg file keeps older content.
    ''' </summary>
    Private Function SaveAndVerifyCore(payload As Byte()) As Byte()
        Dim accepted = WriteAtomicallyAndVerify(_primaryPath, payload)
        Try
            WriteAtomicallyAndVerify(_lastKnownGoodPath, payload)
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine("Last-known-good activation mirror was not refreshed. ErrorType=" & ex.GetType().Name)
        End Try
        Return accepted
    End Function

    ''' <summary>
    ''' Tries candidates in tiers: both valid, then primary alone, then mirror alone; the same tiers
    ''' repeat under recoverableValidator. When both pass, the mirror wins only with a strictly
    ''' higher generation; for example, mirror 7 against primary 5 picks the mirror and rewrites it
    ''' to both files, while a tie keeps the primary.
    ''' </summary>
    Private Function LoadWithLegacyMigrationCore(validator As Func(Of Byte(), Boolean),
                                                 generationSelector As Func(Of Byte(), Long),
                                                 legacyValidator As Func(Of Byte(), Boolean),
                                                 recoverableValidator As Func(Of Byte(), Boolean),
                                                 ByRef durableStateUnavailable As Boolean) As Byte()
        Dim primaryCandidatePresent As Boolean = False
        Dim primaryReadFailed As Boolean = False
        Dim lastKnownGoodCandidatePresent As Boolean = False
        Dim lastKnownGoodReadFailed As Boolean = False
        Dim primaryPayload = ReadNonEmptySafely(_primaryPath, "PRIMARY", primaryCandidatePresent, primaryReadFailed)
        Dim lastKnownGoodPayload = ReadNonEmptySafely(_lastKnownGoodPath, "LAST_KNOWN_GOOD", lastKnownGoodCandidatePresent, lastKnownGoodReadFailed)
        Dim primaryAccepted = IsAccepted(primaryPayload, validator)
        Dim lastKnownGoodAccepted = IsAccepted(lastKnownGoodPayload, validator)

        If primaryAccepted AndAlso lastKnownGoodAccepted Then
            If ShouldUseLastKnownGood(primaryPayload, lastKnownGoodPayload, generationSelector) Then
                Return TryPromoteAndReturn(lastKnownGoodPayload)
            Else
                Return primaryPayload
            End If
        End If

        If primaryAccepted Then
            Return primaryPayload
        End If

        If lastKnownGoodAccepted Then
            Return TryPromoteAndReturn(lastKnownGoodPayload)
        End If

        ' With no recoverableValidator, this whole tier is skipped.
        Dim primaryRecoveryAccepted = recoverableValidator IsNot Nothing AndAlso IsAccepted(primaryPayload, recoverableValidator)
        Dim lastKnownGoodRecoveryAccepted = recoverableValidator IsNot Nothing AndAlso IsAccepted(lastKnownGoodPayload, recoverableValidator)
        If primaryRecoveryAccepted AndAlso lastKnownGoodRecoveryAccepted Then
            If ShouldUseLastKnownGood(primaryPayload, lastKnownGoodPayload, generationSelector) Then
                Return TryPromoteAndReturn(lastKnownGoodPayload)
            Else
                Return primaryPayload
            End If
        End If

        If primaryRecoveryAccepted Then
            Return primaryPayload
        End If

        If lastKnownGoodRecoveryAccepted Then
            Return TryPromoteAndReturn(lastKnownGoodPayload)
        End If

        ' An existing primary or mirror that nothing accepted blocks legacy migration, so
        ' unreadable or rejected current state is never overwritten by legacy data. An empty file
        ' counts as present here.
        If primaryCandidatePresent OrElse lastKnownGoodCandidatePresent Then
            durableStateUnavailable = True
            System.Diagnostics.Trace.WriteLine("Durable activation state was retained for retry. PrimaryReadFailed=" & primaryReadFailed.ToString() & "; LastKnownGoodReadFailed=" & lastKnownGoodReadFailed.ToString())
            Return Nothing
        End If

        ' Legacy is consulted only when neither the primary nor the mirror exists.
        If _legacyPath.Length = 0 Then Return Nothing

        Dim legacyRead As Boolean = False
        Dim legacyReadFailed As Boolean = False
        Dim legacyPayload = ReadNonEmptySafely(_legacyPath, "LEGACY", legacyRead, legacyReadFailed)
        ' Falls back to validator when no legacyValidator is given; with neither, any non-empty
        ' legacy file is accepted.
        If Not IsAccepted(legacyPayload, If(legacyValidator, validator)) Then Return Nothing

        ' Copies the legacy bytes into the primary and mirror; the legacy file itself is left in
        ' place.
        Return TryPromoteAndReturn(legacyPayload)
    End Function

    ''' <summary>
    ''' Calls the core save directly because the caller already holds the lock. If promotion fails,
    ''' the unverified payload is still returned, so recovery does not fail the load.
    ''' </summary>
    Private Function TryPromoteAndReturn(payload As Byte()) As Byte()
        Try
            Return SaveAndVerifyCore(payload)
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine("Activation recovery promotion was skipped. ErrorType=" & ex.GetType().Name)
            Return payload
        End Try
    End Function

    ''' <summary>
    ''' Exceptions from the selector, or a missing selector, return False, which keeps the primary.
    ''' </summary>
    Private Shared Function ShouldUseLastKnownGood(primary As Byte(), lastKnownGood As Byte(), generationSelector As Func(Of Byte(), Long)) As Boolean
        If generationSelector Is Nothing Then Return False
        Try
            Return generationSelector(lastKnownGood) > generationSelector(primary)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Empty or null payloads are never accepted, and a validator that throws counts as a
    ''' rejection.
    ''' </summary>
    Private Shared Function IsAccepted(payload As Byte(), validator As Func(Of Byte(), Boolean)) As Boolean
        If payload Is Nothing OrElse payload.Length = 0 Then Return False
        If validator Is Nothing Then Return True

        Try
            Return validator(payload)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The temp file sits in the destination's directory, so Replace or Move stays on one volume.
    ''' Replace is used when a target exists and Move when it does not. The result is read back and
    ''' compared byte for byte, and Finally removes any leftover temp file.
    ''' </summary>
    Private Shared Function WriteAtomicallyAndVerify(destinationPath As String, payload As Byte()) As Byte()
        Dim directoryName = Path.GetDirectoryName(destinationPath)
        Directory.CreateDirectory(directoryName)

        Dim tempPath = Path.Combine(directoryName, Path.GetFileName(destinationPath) & "." & Guid.NewGuid().ToString("N") & ".tmp")
        Try
            File.WriteAllBytes(tempPath, payload)
            If File.Exists(destinationPath) Then
                File.Replace(tempPath, destinationPath, Nothing, True)
            Else
                File.Move(tempPath, destinationPath)
            End If

            Dim verifiedPayload = File.ReadAllBytes(destinationPath)
            If Not ByteArraysEqual(payload, verifiedPayload) Then Throw New IOException("Activation payload verification failed.")
            Return verifiedPayload
        Finally
            If File.Exists(tempPath) Then
                Try
                    File.Delete(tempPath)
                Catch ex As Exception
                End Try
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns Nothing for a blank path, a missing file or a zero-length file.
    ''' </summary>
    Private Shared Function ReadNonEmpty(path As String) As Byte()
        If String.IsNullOrWhiteSpace(path) OrElse Not File.Exists(path) Then Return Nothing

        Dim payload = File.ReadAllBytes(path)
        Return If(payload.Length = 0, Nothing, payload)
    End Function

    ''' <summary>
    ''' Separates "absent" from "present but unusable" for the load tiers. A directory at the path,
    ''' or any read error, sets both flags. A zero-length file is present but returns Nothing
    ''' without readFailed.
    ''' </summary>
    Private Shared Function ReadNonEmptySafely(path As String,
                                               candidateName As String,
                                               ByRef candidatePresent As Boolean,
                                               ByRef readFailed As Boolean) As Byte()
        candidatePresent = False
        readFailed = False
        If String.IsNullOrWhiteSpace(path) Then Return Nothing

        Try
            Dim attributes = File.GetAttributes(path)
            candidatePresent = True
            If (attributes And FileAttributes.Directory) = FileAttributes.Directory Then
                Throw New IOException("Activation candidate path is a directory.")
            End If

            Dim payload = File.ReadAllBytes(path)
            Return If(payload.Length = 0, Nothing, payload)
        Catch ex As FileNotFoundException
            candidatePresent = False
            Return Nothing
        Catch ex As DirectoryNotFoundException
            candidatePresent = False
            Return Nothing
        Catch ex As Exception
            candidatePresent = True
            readFailed = True
            System.Diagnostics.Trace.WriteLine("Activation candidate read was skipped. Candidate=" & candidateName & "; ErrorType=" & ex.GetType().Name)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Creates the lock object on first request for a path and returns the same instance
    ''' afterwards.
    ''' </summary>
    Private Shared Function GetPathLock(path As String) As Object
        SyncLock PathLockGuard
            Dim lockObject As Object = Nothing
            If Not PathLocks.TryGetValue(path, lockObject) Then
                lockObject = New Object()
                PathLocks.Add(path, lockObject)
            End If
            Return lockObject
        End SyncLock
    End Function

    ''' <summary>
    ''' Uppercasing matches the case-insensitive lock dictionary. Hashing gives a fixed 64-character
    ''' hex name free of path separators. The Global\ prefix makes the mutex visible across
    ''' sessions.
    ''' </summary>
    Private Function GetMutexName() As String
        Dim canonicalBytes = Encoding.UTF8.GetBytes(_primaryPath.ToUpperInvariant())
        Using sha As SHA256 = SHA256.Create()
            Dim hash = sha.ComputeHash(canonicalBytes)
            Dim stableName = BitConverter.ToString(hash).Replace("-", String.Empty)
            Return "Global\SilaActivationDurableFileStore_" & stableName
        End Using
    End Function

    Private Shared Function ByteArraysEqual(left As Byte(), right As Byte()) As Boolean
        If left Is Nothing OrElse right Is Nothing OrElse left.Length <> right.Length Then Return False

        For i As Integer = 0 To left.Length - 1
            If left(i) <> right(i) Then Return False
        Next

        Return True
    End Function
End Class

Public NotInheritable Class SilaActivationSnapshotMonotonicPolicy
    Private Sub New()
    End Sub

    ''' <summary>
    ''' True means keep the existing snapshot. A different identity is rejected unless replacement
    ''' is allowed. Losing server authority is rejected, and a non-authoritative existing snapshot
    ''' accepts anything. After that, an earlier decision time is rejected and a later one accepted;
    ''' for example, existing 10:00 UTC against proposed 09:59 is rejected.
    ''' </summary>
    Public Shared Function ShouldReject(existingActivationCode As String,
                                        existingDeviceFingerprint As String,
                                        existingDecisionClass As String,
                                        existingResultCode As String,
                                        existingDecisionUtc As Date,
                                        existingLastServerUtc As Date,
                                        proposedActivationCode As String,
                                        proposedDeviceFingerprint As String,
                                        proposedDecisionClass As String,
                                        proposedResultCode As String,
                                        proposedDecisionUtc As Date,
                                        proposedLastServerUtc As Date,
                                        allowIdentityReplacement As Boolean) As Boolean
        If Not SameIdentity(existingActivationCode, existingDeviceFingerprint, proposedActivationCode, proposedDeviceFingerprint) Then
            Return Not allowIdentityReplacement
        End If

        Dim existingAuthority = IsServerAuthoritySnapshot(existingDecisionClass, existingResultCode, existingDecisionUtc)
        Dim proposedAuthority = IsServerAuthoritySnapshot(proposedDecisionClass, proposedResultCode, proposedDecisionUtc)
        If existingAuthority AndAlso Not proposedAuthority Then Return True
        If Not existingAuthority OrElse Not proposedAuthority Then Return False

        existingDecisionUtc = NormalizeUtc(existingDecisionUtc)
        proposedDecisionUtc = NormalizeUtc(proposedDecisionUtc)
        If existingDecisionUtc = Date.MinValue Then Return False
        If proposedDecisionUtc = Date.MinValue Then Return True
        If proposedDecisionUtc < existingDecisionUtc Then Return True
        If proposedDecisionUtc > existingDecisionUtc Then Return False

        ' Last server time breaks ties only when the existing snapshot has one; a proposal lacking
        ' it is then rejected.
        existingLastServerUtc = NormalizeUtc(existingLastServerUtc)
        proposedLastServerUtc = NormalizeUtc(proposedLastServerUtc)
        If existingLastServerUtc <> Date.MinValue Then
            If proposedLastServerUtc = Date.MinValue Then Return True
            If proposedLastServerUtc < existingLastServerUtc Then Return True
            If proposedLastServerUtc > existingLastServerUtc Then Return False
        End If

        ' With identical times, a changed class or result code is rejected, so only an exact
        ' repeat is accepted.
        Return Not String.Equals(Normalize(existingDecisionClass), Normalize(proposedDecisionClass), StringComparison.Ordinal) OrElse
               Not String.Equals(Normalize(existingResultCode), Normalize(proposedResultCode), StringComparison.Ordinal)
    End Function

    ''' <summary>
    ''' Null equals empty, and both parts compare trimmed and case-insensitively.
    ''' </summary>
    Private Shared Function SameIdentity(existingActivationCode As String,
                                         existingDeviceFingerprint As String,
                                         proposedActivationCode As String,
                                         proposedDeviceFingerprint As String) As Boolean
        Return String.Equals((If(existingActivationCode, String.Empty)).Trim(),
                             (If(proposedActivationCode, String.Empty)).Trim(),
                             StringComparison.OrdinalIgnoreCase) AndAlso
               String.Equals((If(existingDeviceFingerprint, String.Empty)).Trim(),
                             (If(proposedDeviceFingerprint, String.Empty)).Trim(),
                             StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Unlike Classify, this also accepts the LEGACY_OK and LEGACY_DISABLED codes, and it always
    ''' requires a non-MinValue time.
    ''' </summary>
    Private Shared Function IsServerAuthoritySnapshot(decisionClass As String, resultCode As String, decisionUtc As Date) As Boolean
        If NormalizeUtc(decisionUtc) = Date.MinValue Then Return False

        Dim normalizedDecisionClass As String = Normalize(decisionClass)
        Dim normalizedResultCode As String = Normalize(resultCode)
        If normalizedDecisionClass = "ACTIVE" Then
            Return normalizedResultCode = "OK" OrElse normalizedResultCode = "LEGACY_OK"
        End If

        If normalizedDecisionClass <> "AUTHORITATIVE_STOP" Then Return False

        Return normalizedResultCode = "SUSPENDED" OrElse
               normalizedResultCode = "REVOKED" OrElse
               normalizedResultCode = "EXPIRED" OrElse
               normalizedResultCode = "DEVICE_BLOCKED" OrElse
               normalizedResultCode = "DEVICE_DEACTIVATED" OrElse
               normalizedResultCode = "LEGACY_DISABLED"
    End Function

    Private Shared Function Normalize(value As String) As String
        Return (If(value, String.Empty)).Trim().ToUpperInvariant()
    End Function

    ''' <summary>
    ''' Local times are converted to UTC, while Unspecified times are relabelled as UTC without
    ''' shifting the clock value, so 08:00 Unspecified stays 08:00 UTC.
    ''' </summary>
    Private Shared Function NormalizeUtc(value As Date) As Date
        If value = Date.MinValue Then Return value
        If value.Kind = DateTimeKind.Utc Then Return value
        If value.Kind = DateTimeKind.Local Then Return value.ToUniversalTime()
        Return DateTime.SpecifyKind(value, DateTimeKind.Utc)
    End Function
End Class
