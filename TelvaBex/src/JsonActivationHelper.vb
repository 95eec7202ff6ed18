' Persists and reads an AES-encrypted, machine-protected JSON license record for the application.
' Saving checks device binding and online-authority evidence, then builds a LicenseJsonData model.
' It serializes and encrypts that model, wraps it in machine protection tied to the application
' code and serial, and writes it through a durable file store that hands the stored bytes back for
' a read-back check. Loading asks the same store to pick a copy using this module's trust,
' generation, legacy and recoverability callbacks. If none qualifies, it reads the primary,
' last-known-good or legacy files directly and keeps the highest generation. Operations that read
' or mutate the record run inside the store's lock and refuse to run while the reset store reports
' a pending reset.
Option Strict On
Option Explicit On

Imports System.IO
Imports Newtonsoft.Json
Imports System.Text

Public Module JsonActivationHelper
    ''' <summary>
    ''' When set, both the primary and legacy paths move under this root. Only the primary path
    ''' rejects a relative root; the legacy path combines it as given.
    ''' </summary>
    Friend StorageRootOverride As String

    ''' <summary>
    ''' Key used by every AES encrypt on save and every AES decrypt on load, so a record written
    ''' with one key value cannot be decoded under another.
    ''' </summary>
    Private ReadOnly JsonpasswordBytes As Byte() = Encoding.UTF8.GetBytes("<json-activation-password>")

    ''' <summary>
    ''' Without an override, the file lives under the machine-wide common application data folder.
    ''' One folder segment comes from EffectiveApplicationCode, so differently configured
    ''' applications keep separate records.
    ''' </summary>
    Public ReadOnly Property JsonActivationFilePath As String
        Get
            If Not String.IsNullOrEmpty(StorageRootOverride) Then
                If Not Path.IsPathRooted(StorageRootOverride) Then
                    Throw New InvalidOperationException("Absolute isolated activation root required.")
                End If
                Return Path.Combine(StorageRootOverride, "primary", "SilaJson.data")
            End If
            Return Path.Combine(
                Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData),
                "Contoso Software", "TelvaBex", "Licenses", EffectiveApplicationCode(), "SilaJson.data")
        End Get
    End Property

    ''' <summary>
    ''' The legacy location sits beside the executable, or under "legacy" when the override root is
    ''' set; it is read as a fallback and migration source.
    ''' </summary>
    Public ReadOnly Property LegacyJsonActivationFilePath As String
        Get
            If Not String.IsNullOrEmpty(StorageRootOverride) Then
                Return Path.Combine(StorageRootOverride, "legacy", "SilaJson.data")
            End If
            Return Path.Combine(Application.StartupPath, "SilaJson", "UserLic", "SilaJson.data")
        End Get
    End Property

    ''' <summary>
    ''' Checks only whether a file exists, not whether it decodes. It can therefore return True
    ''' while Load_Json_Activation_Info returns Nothing or throws.
    ''' </summary>
    Public Function HasStoredActivation() As Boolean
        Dim store = CreateDurableStore()
        Return File.Exists(JsonActivationFilePath) OrElse
               File.Exists(store.LastKnownGoodPath) OrElse
               File.Exists(LegacyJsonActivationFilePath)
    End Function

    ''' <summary>
    ''' With the approval flag set this throws; without it, the method returns without touching any
    ''' file. Removing local copies is therefore left to the runtime reset operation named in the
    ''' attribute.
    ''' </summary>
    <Obsolete("Use SilaActivationRuntime.SuspendCodeAndClearLocalActivation to purge all local copies before best-effort server suspension.")>
    Public Sub DeleteStoredActivation(Optional explicitUserApproved As Boolean = False)
        If explicitUserApproved Then
            Throw New InvalidOperationException(
                "Partial local deletion can leave a recoverable activation copy. Use the complete runtime reset operation.")
        End If
    End Sub


    ''' <summary>
    ''' Writes a new generation of the activation record. Without verifiedMachineEvidence, only a
    ''' rewrite of the same protected activation is accepted. Blank authority fields inherit stored
    ''' values, and billing fields are kept only for the same activation unless
    ''' billingMetadataSupplied is True. A stale authority snapshot aborts the write before anything
    ''' is stored.
    ''' </summary>
    Public Sub Save_Json_Activation_Info(ByVal System_ACTIVATION As String,
                                         ByVal System_Serial As String,
                                         ByVal System_onwer As String,
                                         ByVal ActivationType As String,
                                         ByVal System_ActivationDate As DateTime,
                                         ByVal System_TrailDays As Integer,
                                         ByVal System_Expiredate As DateTime,
                                         ByVal LicFlag As Boolean,
                                         ByVal lastonlinecheck As DateTime,
                                         ByVal nextonlinecheck As DateTime,
                                         Optional ByVal ActivationModule As String = "",
                                         Optional ByVal IsModernLicense As Boolean = False,
                                         Optional ByVal LicenseKind As String = "",
                                         Optional ByVal LicenseStatus As String = "",
                                         Optional ByVal ValidUntilUtc As DateTime? = Nothing,
                                         Optional ByVal LastVerifiedUtc As DateTime = Nothing,
                                         Optional ByVal LastServerUtc As DateTime = Nothing,
                                         Optional ByVal MaximumDevices As Integer = 1,
                                         Optional ByVal EntitlementsVersion As Integer = 0,
                                         Optional ByVal ExpiryWarningDays As Integer = 7,
                                         Optional ByVal OfflineWarningDays As Integer = 30,
                                         Optional ByVal OfflineBlockDays As Integer = 40,
                                         Optional ByVal AuthorityDecision As String = "",
                                         Optional ByVal AuthorityResultCode As String = "",
                                         Optional ByVal AuthorityStopScope As String = "",
                                         Optional ByVal AuthorityDecisionUtc As DateTime = Nothing,
                                         Optional ByVal allowModernLicenseReplacement As Boolean = False,
                                         Optional ByVal verifiedMachineEvidence As Boolean = False,
                                         Optional ByVal BillingStartsAtUtc As DateTime? = Nothing,
                                         Optional ByVal AllowEarlyActivation As Boolean = False,
                                         Optional ByVal DurationMonths As Integer? = Nothing,
                                         Optional ByVal billingMetadataSupplied As Boolean = False,
                                         Optional ByVal allowPendingResetReplacement As Boolean = False)
        ' Every failure except a stale snapshot is rewrapped in a plain Exception with an Arabic
        ' message, so callers must read InnerException to see the InvalidOperationException or
        ' IOException raised below.
        Try
            Dim currentFingerprint As String = SilaActivationRuntime.GetCurrentDeviceFingerprint()
            ' The serial must bind to this device even for unverified saves. Verified saves
            ' additionally need a non-blank fingerprint.
            If VelratoDeviceBindingPolicy.Evaluate(System_Serial, currentFingerprint, True) <> SilaDeviceBindingStatus.Matched OrElse
                    (verifiedMachineEvidence AndAlso String.IsNullOrWhiteSpace(currentFingerprint)) Then
                Throw New InvalidOperationException("Current device identity could not be verified.")
            End If

            ' Verified evidence is accepted only for an active, successful online decision that
            ' carries its time. Example: LicFlag True, decision "active", result "legacy_ok" and a
            ' set decision time pass, because the comparisons ignore case; result "DENIED" fails.
            If verifiedMachineEvidence Then
                If Not LicFlag OrElse
                        Not String.Equals(AuthorityDecision, "ACTIVE", StringComparison.OrdinalIgnoreCase) OrElse
                        ((Not String.Equals(AuthorityResultCode, "OK", StringComparison.OrdinalIgnoreCase) AndAlso
                          Not String.Equals(AuthorityResultCode, "LEGACY_OK", StringComparison.OrdinalIgnoreCase)) OrElse
                         AuthorityDecisionUtc = DateTime.MinValue) Then
                    Throw New InvalidOperationException("Machine evidence requires a successful authoritative online decision.")
                End If
            End If

            ' The store targets the primary path; its last-known-good copy and lock belong to that
            ' same path.
            Dim store = CreateDurableStore()

            ' Everything from the reset check to the read-back runs under one lock, so another
            ' save or RecordObservedUtc cannot write between reading the existing generation and
            ' writing the next one.
            store.ExecuteWithLock(
                Function() As Boolean
                    ' A pending reset blocks the save unless all three of
                    ' allowPendingResetReplacement, verifiedMachineEvidence and
                    ' allowModernLicenseReplacement are True.
                    If CreateResetStore().IsPending AndAlso
                            (Not allowPendingResetReplacement OrElse Not verifiedMachineEvidence OrElse
                             Not allowModernLicenseReplacement) Then
                        Throw New InvalidOperationException("Activation reset is pending.")
                    End If

                    Dim existingModel As LicenseJsonData = Nothing
                    ' LoadStoredActivationModel throws IOException when a primary file exists but
                    ' nothing decodes. That case is tolerated only for an explicit verified
                    ' replacement, and then existingModel stays Nothing, so the new record starts
                    ' at generation 1.
                    Try
                        existingModel = LoadStoredActivationModel(store)
                    Catch ioEx As IOException When verifiedMachineEvidence AndAlso allowModernLicenseReplacement
                        Trace.WriteLine("Replacing unreadable activation storage after explicit verified activation.")
                    End Try

                    ' True only when the stored record is machine-protected and has the same
                    ' activation code and trimmed serial, both compared without case. This gates
                    ' unverified saves and the carrying forward of billing fields.
                    Dim sameProtectedActivation =
                        existingModel IsNot Nothing AndAlso
                        existingModel.IsMachineProtected AndAlso
                        String.Equals(existingModel.System_ACTIVATION, System_ACTIVATION, StringComparison.OrdinalIgnoreCase) AndAlso
                        String.Equals(
                            existingModel.System_Serial.Trim(),
                            If(System_Serial, "").Trim(),
                            StringComparison.OrdinalIgnoreCase)

                    ' Without fresh online evidence, the new data may only refresh the record
                    ' already protected for this activation; it cannot introduce a different
                    ' activation.
                    If Not verifiedMachineEvidence AndAlso Not sameProtectedActivation Then
                        Throw New InvalidOperationException("Unverified activation cannot be persisted as trusted state.")
                    End If

                    ' A non-modern save meeting a protected modern record returns success without
                    ' writing anything unless replacement is explicitly allowed, so the caller
                    ' sees no error.
                    If existingModel IsNot Nothing AndAlso
                            existingModel.IsMachineProtected AndAlso
                            existingModel.IsModernLicense AndAlso
                            Not IsModernLicense AndAlso
                            Not allowModernLicenseReplacement Then
                        Return True
                    End If

                    ' Each blank proposed value falls back to the stored value, then to the
                    ' default. Example: proposed "" with stored " ACTIVE " gives "ACTIVE"; with
                    ' nothing stored it gives "UNKNOWN".
                    Dim resolvedDecision = ResolveAuthorityValue(AuthorityDecision, GetAuthorityDecision(existingModel), "UNKNOWN")
                    Dim resolvedResultCode = ResolveAuthorityValue(AuthorityResultCode, GetAuthorityResultCode(existingModel), "UNKNOWN")
                    Dim resolvedStopScope = ResolveAuthorityValue(AuthorityStopScope, GetAuthorityStopScope(existingModel), "NONE")
                    ' This may throw when the resolved decision is a stop that has no
                    ' server-backed time to use.
                    Dim effectiveAuthorityDecisionUtc = ResolveAuthorityDecisionUtc(AuthorityDecisionUtc, existingModel, resolvedDecision, resolvedResultCode)

                    ' LastObservedUtc takes LastServerUtc, or the decision time when that is
                    ' unset, for verified saves. Otherwise it copies the stored value, or
                    ' DateTime's default when nothing is stored. Billing fields come from the
                    ' parameters only when billingMetadataSupplied is True. Otherwise they are
                    ' copied from the same protected activation or cleared, so another
                    ' activation's billing values are never inherited.
                    Dim newModel As New LicenseJsonData() With {
                        .LastObservedUtc = If(verifiedMachineEvidence,
                            If(LastServerUtc = Nothing, AuthorityDecisionUtc, LastServerUtc),
                            If(existingModel Is Nothing, Nothing, existingModel.LastObservedUtc)),
                        .System_ACTIVATION = System_ACTIVATION,
                        .System_Serial = System_Serial,
                        .System_onwer = System_onwer,
                        .System_date = System_ActivationDate,
                        .lastonlinecheck = lastonlinecheck,
                        .nextonlineckeck = nextonlinecheck,
                        .lic_flg = LicFlag,
                        .ActivationType = ActivationType,
                        .System_Expiredate = System_Expiredate,
                        .System_TrailDays = System_TrailDays,
                        .ActivationModule = ActivationModule,
                        .IsModernLicense = IsModernLicense,
                        .LicenseKind = LicenseKind,
                        .LicenseStatus = LicenseStatus,
                        .ValidUntilUtc = ValidUntilUtc,
                        .BillingStartsAtUtc = If(billingMetadataSupplied,
                            BillingStartsAtUtc,
                            If(sameProtectedActivation,
                                existingModel.BillingStartsAtUtc,
                                Nothing)),
                        .AllowEarlyActivation = If(billingMetadataSupplied,
                            AllowEarlyActivation,
                            sameProtectedActivation AndAlso existingModel.AllowEarlyActivation),
                        .DurationMonths = If(billingMetadataSupplied,
                            DurationMonths,
                            If(sameProtectedActivation,
                                existingModel.DurationMonths,
                                Nothing)),
                        .LastVerifiedUtc = LastVerifiedUtc,
                        .LastServerUtc = LastServerUtc,
                        .MaximumDevices = MaximumDevices,
                        .EntitlementsVersion = EntitlementsVersion,
                        .ExpiryWarningDays = ExpiryWarningDays,
                        .OfflineWarningDays = OfflineWarningDays,
                        .OfflineBlockDays = OfflineBlockDays,
                        .Generation = NextGeneration(existingModel),
                        .AuthorityDecision = resolvedDecision,
                        .AuthorityResultCode = resolvedResultCode,
                        .AuthorityStopScope = resolvedStopScope,
                        .AuthorityDecisionUtc = effectiveAuthorityDecisionUtc
                    }

                    ' For unverified saves, the observed time only moves forward. Example: stored
                    ' 10:00, LastVerifiedUtc 09:00, LastServerUtc 11:00 gives 11:00.
                    If Not verifiedMachineEvidence Then
                        If newModel.LastObservedUtc < LastVerifiedUtc Then newModel.LastObservedUtc = LastVerifiedUtc
                        If newModel.LastObservedUtc < LastServerUtc Then newModel.LastObservedUtc = LastServerUtc
                    End If

                    ' Only an existing protected record is compared. The policy decides whether
                    ' the new authority snapshot is older than the stored one, and rejection
                    ' raises the stale exception that the outer handler rethrows unwrapped.
                    If existingModel IsNot Nothing AndAlso existingModel.IsMachineProtected AndAlso
                        SilaActivationSnapshotMonotonicPolicy.ShouldReject(
                            existingModel.System_ACTIVATION, existingModel.System_Serial,
                            existingModel.AuthorityDecision, existingModel.AuthorityResultCode,
                            existingModel.AuthorityDecisionUtc, existingModel.LastServerUtc,
                            newModel.System_ACTIVATION, newModel.System_Serial,
                            newModel.AuthorityDecision, newModel.AuthorityResultCode,
                            newModel.AuthorityDecisionUtc, newModel.LastServerUtc,
                            allowModernLicenseReplacement) Then
                        Throw New SilaActivationStaleAuthoritySnapshotException(
                            "تم تجاهل نتيجة تحقق أقدم لأن حالة تفعيل أحدث محفوظة بالفعل.")
                    End If

                    ' Indented JSON is used here while RecordObservedUtc writes compact JSON; both
                    ' decode the same way in DeserializePayload.
                    Dim json As String = JsonConvert.SerializeObject(newModel, Formatting.Indented)
                    ' The directory is created, and its permissions extended, before the store
                    ' writes into it.
                    EnsureMachineLicenseDirectory(Path.GetDirectoryName(JsonActivationFilePath))

                    ' AES is applied first and machine protection second; DeserializePayload
                    ' undoes them in reverse order, so this order must match it.
                    Dim activationBytes As Byte() = DorteNex.Encrypted_Decrypted.AES_Encrypt(
                        Encoding.UTF8.GetBytes(json), JsonpasswordBytes)
                    activationBytes = VelratoActivationMachineProtection.Protect(
                        activationBytes, EffectiveApplicationCode(), System_Serial)

                    ' The bytes returned by SaveAndVerify are decoded again, and the code and
                    ' serial are compared exactly along with the flag. A mismatch raises
                    ' IOException, which the outer handler wraps.
                    Dim storedModel = DeserializePayload(store.SaveAndVerify(activationBytes))
                    If storedModel Is Nothing OrElse
                        Not String.Equals(storedModel.System_ACTIVATION, System_ACTIVATION, StringComparison.Ordinal) OrElse
                        Not String.Equals(storedModel.System_Serial, System_Serial, StringComparison.Ordinal) OrElse
                        storedModel.lic_flg <> LicFlag Then
                        Throw New IOException("تعذر التحقق من بيانات التفعيل بعد حفظها.")
                    End If

                    Return True
                End Function)
        Catch staleEx As SilaActivationStaleAuthoritySnapshotException
            Trace.WriteLine("Stale activation authority snapshot was rejected before persistence.")
            Throw
        Catch ex As Exception
            Throw New Exception("خطأ أثناء حفظ بيانات التفعيل JSON", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns Nothing when no primary file exists and no legacy copy decodes. Throws IOException
    ''' when a primary exists but no copy can be read, and InvalidOperationException while a reset
    ''' is pending.
    ''' </summary>
    Public Function Load_Json_Activation_Info() As LicenseJsonData
        Dim store = CreateDurableStore()
        Return store.ExecuteWithLock(
            Function()
                If CreateResetStore().IsPending Then
                    Throw New InvalidOperationException("Activation reset is pending.")
                End If
                Return LoadStoredActivationModel(store)
            End Function)
    End Function

    ''' <summary>
    ''' Reads files directly, without the store lock, the pending-reset check or device binding. It
    ''' tries the primary, the primary with ".lkg" appended, then the legacy file, and returns the
    ''' first decodable activation code. Errors are traced by exception type name only, and an empty
    ''' string means nothing could be read.
    ''' </summary>
    Friend Function ReadCodeForReplacement() As String
        For Each path In New String() {JsonActivationFilePath, JsonActivationFilePath & ".lkg", LegacyJsonActivationFilePath}
            Try
                If File.Exists(path) Then
                    Dim model = DeserializePayload(File.ReadAllBytes(path))
                    If model IsNot Nothing Then Return model.System_ACTIVATION
                End If

            Catch ex As Exception
                Trace.WriteLine("Replacement identity read: " & ex.GetType().Name)
            End Try
        Next

        Return String.Empty
    End Function

    ''' <summary>
    ''' Same load as Load_Json_Activation_Info but without the pending-reset check, so a reset
    ''' already marked pending can still read the record it is clearing.
    ''' </summary>
    Friend Function LoadForConfirmedReset() As LicenseJsonData
        Return WithActivationStoreLock(Function() LoadStoredActivationModel(CreateDurableStore()))
    End Function

    ''' <summary>
    ''' Each call builds a fresh store on the primary path, so the lock taken is whatever
    ''' ExecuteWithLock provides for that path.
    ''' </summary>
    Friend Function WithActivationStoreLock(Of T)(operation As Func(Of T)) As T
        Return CreateDurableStore().ExecuteWithLock(operation)
    End Function

    ''' <summary>
    ''' The reset store is given both activation paths and a file named UserLic.dll beside the
    ''' executable.
    ''' </summary>
    Friend Function CreateResetStore() As VelratoActivationResetStore
        Return New VelratoActivationResetStore(
            JsonActivationFilePath,
            LegacyJsonActivationFilePath,
            Path.Combine(Application.StartupPath, "UserLic.dll"))
    End Function

    ''' <summary>
    ''' Advances LastObservedUtc and Generation only forward, and only for a protected record with
    ''' exactly this activation code that binds to the current device. Example: stored 12:00 with
    ''' observed 11:59 writes nothing; observed 12:05 writes 12:05 with generation plus one. A
    ''' mismatch returns False, which this Sub discards.
    ''' </summary>
    Friend Sub RecordObservedUtc(activationCode As String, observedUtc As DateTime)
        WithActivationStoreLock(
            Function() As Boolean
                If CreateResetStore().IsPending Then
                    Throw New InvalidOperationException("Activation reset is pending.")
                End If
                ' A second store instance is used inside the lock; it targets the same primary
                ' path as the one holding the lock.
                Dim current = LoadStoredActivationModel(CreateDurableStore())
                If current Is Nothing OrElse
                   Not current.IsMachineProtected OrElse
                   Not String.Equals(current.System_ACTIVATION, activationCode, StringComparison.Ordinal) OrElse
                   VelratoDeviceBindingPolicy.Evaluate(
                        current.System_Serial,
                        SilaActivationRuntime.GetCurrentDeviceFingerprint(),
                        True) <> SilaDeviceBindingStatus.Matched Then
                    Return False
                End If

                ' Equal times return without writing, so repeated reports of the same moment do
                ' not inflate the generation.
                If observedUtc <= current.LastObservedUtc Then Return True
                current.LastObservedUtc = observedUtc
                current.Generation += 1
                ' Uses the same two-layer encoding as the save path, bound to the serial already
                ' stored in the record.
                Dim encrypted = DorteNex.Encrypted_Decrypted.AES_Encrypt(
                    Encoding.UTF8.GetBytes(JsonConvert.SerializeObject(current)), JsonpasswordBytes)
                CreateDurableStore().SaveAndVerify(
                    VelratoActivationMachineProtection.Protect(encrypted, EffectiveApplicationCode(), current.System_Serial))
                Return True
            End Function)
    End Sub

    ''' <summary>
    ''' The one place the durable store is constructed for the primary path; every load and save
    ''' here goes through an instance from it.
    ''' </summary>
    Private Function CreateDurableStore() As SilaActivationDurableFileStore
        Return New SilaActivationDurableFileStore(JsonActivationFilePath, Nothing)
    End Function

    ''' <summary>
    ''' Null or empty input yields Nothing. Protected payloads are unwrapped first, which yields the
    ''' identity they were bound to. After decryption and parsing, the model's trimmed serial must
    ''' equal that identity ignoring case, or a CryptographicException is thrown. Unprotected legacy
    ''' payloads are only AES-decoded. IsMachineProtected is always set from the byte format,
    ''' overwriting anything in the JSON.
    ''' </summary>
    Private Function DeserializePayload(ByVal encryptedBytes As Byte()) As LicenseJsonData
        If encryptedBytes Is Nothing OrElse encryptedBytes.Length = 0 Then Return Nothing
        Dim isProtected = VelratoActivationMachineProtection.IsProtectedPayload(encryptedBytes)
        Dim protectedLicenseIdentity As String = Nothing
        If isProtected Then
            encryptedBytes = VelratoActivationMachineProtection.Unprotect(
                encryptedBytes, EffectiveApplicationCode(), protectedLicenseIdentity)
        End If
        Dim decryptedBytes As Byte() =
            DorteNex.Encrypted_Decrypted.AES_Decrypt(encryptedBytes, JsonpasswordBytes)
        Dim model As LicenseJsonData =
            JsonConvert.DeserializeObject(Of LicenseJsonData)(Encoding.UTF8.GetString(decryptedBytes))
        If isProtected Then
            If model Is Nothing OrElse
                Not String.Equals(If(model.System_Serial, "").Trim(), protectedLicenseIdentity,
                                  StringComparison.OrdinalIgnoreCase) Then
                Throw New System.Security.Cryptography.CryptographicException(
                    "Protected identity does not match activation payload.")
            End If
        End If
        If model IsNot Nothing Then model.IsMachineProtected = isProtected
        Return model
    End Function

    ''' <summary>
    ''' The store chooses bytes through the four callbacks and reports whether a primary file
    ''' exists.
    ''' </summary>
    Private Function LoadStoredActivationModel(ByVal store As SilaActivationDurableFileStore) As LicenseJsonData
        Dim existsPrimary = False
        Dim encryptedBytes As Byte() =
            store.LoadWithLegacyMigration(AddressOf IsTrustedDevicePayload, AddressOf GetPayloadGeneration,
                                          AddressOf IsLegacyPayload, AddressOf IsTrustedRecoverablePayload,
                                          existsPrimary)

        ' When the store returns nothing, the fallback depends on existsPrimary. If a primary
        ' exists, the primary and last-known-good files are decoded directly and the higher
        ' Generation wins. If not, only the legacy file is tried. Any decode failure is swallowed
        ' so the next candidate is still tried.
        If encryptedBytes Is Nothing Then
            Dim bestModel As LicenseJsonData = Nothing
            Dim candidates As String()
            If existsPrimary Then
                candidates = {JsonActivationFilePath, store.LastKnownGoodPath}
            Else
                candidates = {LegacyJsonActivationFilePath}
            End If
            For Each fallbackPath In candidates
                Try
                    If File.Exists(fallbackPath) Then
                        Dim fallbackModel = DeserializePayload(File.ReadAllBytes(fallbackPath))
                        If fallbackModel IsNot Nothing Then
                            If bestModel Is Nothing OrElse fallbackModel.Generation > bestModel.Generation Then
                                bestModel = fallbackModel
                            End If
                        End If
                    End If
                Catch
                End Try
            Next

            ' Defaults are filled in memory before the fallback record is returned, so callers
            ' always see non-blank authority fields and a generation of at least 1.
            If bestModel IsNot Nothing Then
                EnsureAuthorityMetadata(bestModel)
                Return bestModel
            End If

            ' A primary that exists but cannot be read is an error rather than "no activation".
            ' This keeps a damaged modern record from being treated as absent; the save path
            ' accepts it only for an explicit verified replacement.
            If existsPrimary Then
                Throw New IOException("بيانات التفعيل الحديثة موجودة لكنها غير قابلة للقراءة أو التحقق حاليًا.")
            End If
            Return Nothing
        End If

        ' This decode may throw on the store-chosen bytes. The defaults filled next exist only in
        ' memory and are not written back.
        Dim activationModel As LicenseJsonData = DeserializePayload(encryptedBytes)
        EnsureAuthorityMetadata(activationModel)
        Return activationModel
    End Function

    ''' <summary>
    ''' Store callback: a payload is trusted only if it is machine-protected, bound to this device
    ''' and semantically valid. Any exception becomes False so the store can move on to another
    ''' copy.
    ''' </summary>
    Private Function IsTrustedDevicePayload(bytes As Byte()) As Boolean
        Try
            Dim model = DeserializePayload(bytes)
            Return model IsNot Nothing AndAlso model.IsMachineProtected AndAlso
                VelratoDeviceBindingPolicy.Evaluate(model.System_Serial, SilaActivationRuntime.GetCurrentDeviceFingerprint(), True) =
                    SilaDeviceBindingStatus.Matched AndAlso IsSemanticallyValidModel(model)
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Store callback for copies that are protected and device-bound but may lack full authority
    ''' metadata; acceptance depends on IsRecoverablePayload.
    ''' </summary>
    Private Function IsTrustedRecoverablePayload(bytes As Byte()) As Boolean
        Try
            Dim model = DeserializePayload(bytes)
            Return model IsNot Nothing AndAlso model.IsMachineProtected AndAlso
                   VelratoDeviceBindingPolicy.Evaluate(
                       model.System_Serial,
                       SilaActivationRuntime.GetCurrentDeviceFingerprint(),
                       True) = SilaDeviceBindingStatus.Matched AndAlso
                   IsRecoverablePayload(bytes)
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Semantic validity over raw bytes, with any decode failure reported as False.
    ''' </summary>
    Private Function IsSemanticallyValidPayload(ByVal encryptedBytes As Byte()) As Boolean
        Try
            Return IsSemanticallyValidModel(DeserializePayload(encryptedBytes))
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Store callback: any decodable payload, protected or not, with a non-blank activation code,
    ''' serial and activation type.
    ''' </summary>
    Private Function IsLegacyPayload(ByVal encryptedBytes As Byte()) As Boolean
        Try
            Dim model = DeserializePayload(encryptedBytes)
            Return model IsNot Nothing AndAlso
                   Not String.IsNullOrWhiteSpace(model.System_ACTIVATION) AndAlso
                   Not String.IsNullOrWhiteSpace(model.System_Serial) AndAlso
                   Not String.IsNullOrWhiteSpace(model.ActivationType)
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The payload is decoded twice, once here and once inside IsLegacyPayload. Defaults are filled
    ''' before the check, so a non-stop record with no decision time gets the current time and is
    ''' then judged by its decision and scope.
    ''' </summary>
    Private Function IsRecoverablePayload(ByVal encryptedBytes As Byte()) As Boolean
        Try
            Dim model = DeserializePayload(encryptedBytes)
            If Not IsLegacyPayload(encryptedBytes) Then Return False
            EnsureAuthorityMetadata(model)
            Return IsRecoverableModel(model)
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Modern records also need a known license kind and a status. A stop-like decision with no
    ''' recorded time is recoverable, because defaults never invent a time for it. Otherwise, only
    ''' UNKNOWN or INCONCLUSIVE with scope NONE qualify. Example: an "ACTIVE" record is not
    ''' recoverable and must pass the full validity check instead.
    ''' </summary>
    Private Function IsRecoverableModel(ByVal model As LicenseJsonData) As Boolean
        If model Is Nothing OrElse
           String.IsNullOrWhiteSpace(model.System_ACTIVATION) OrElse
           String.IsNullOrWhiteSpace(model.System_Serial) OrElse
           String.IsNullOrWhiteSpace(model.ActivationType) Then Return False
        If model.IsModernLicense Then
            If VelratoClientLicenseState.ParseLicenseKind(model.LicenseKind) = LicenseKind.Unknown OrElse
               String.IsNullOrWhiteSpace(model.LicenseStatus) Then Return False
        End If

        Dim decision = If(model.AuthorityDecision, String.Empty).Trim().ToUpperInvariant()
        Dim resultCode = If(model.AuthorityResultCode, String.Empty).Trim().ToUpperInvariant()
        Dim stopScope = If(model.AuthorityStopScope, String.Empty).Trim().ToUpperInvariant()
        If model.AuthorityDecisionUtc = Nothing AndAlso IsPotentialAuthoritativeStop(decision, resultCode) Then Return True
        Return (decision = "UNKNOWN" OrElse decision = "INCONCLUSIVE") AndAlso stopScope = "NONE"
    End Function

    ''' <summary>
    ''' Store callback for ranking copies. Invalid or undecodable payloads return Long.MinValue so
    ''' they rank below any valid generation.
    ''' </summary>
    Private Function GetPayloadGeneration(ByVal encryptedBytes As Byte()) As Long
        Try
            Dim model = DeserializePayload(encryptedBytes)
            If Not IsSemanticallyValidModel(model) Then Return Long.MinValue
            Return model.Generation
        Catch
            Return Long.MinValue
        End Try
    End Function

    ''' <summary>
    ''' Requires every identity and authority field, a generation of at least 1 and a set decision
    ''' time. The decision then fixes what the flag and scope must be. ACTIVE needs lic_flg True,
    ''' scope NONE, and an Active classification or LEGACY_OK. AUTHORITATIVE_STOP needs lic_flg
    ''' False, and either a stop classification or LEGACY_DISABLED with scope LICENSE. INCONCLUSIVE
    ''' or UNKNOWN needs lic_flg True and scope NONE. Any other decision is invalid.
    ''' </summary>
    Private Function IsSemanticallyValidModel(ByVal model As LicenseJsonData) As Boolean
        If model Is Nothing OrElse
           String.IsNullOrWhiteSpace(model.System_ACTIVATION) OrElse
           String.IsNullOrWhiteSpace(model.System_Serial) OrElse
           String.IsNullOrWhiteSpace(model.ActivationType) OrElse
           model.Generation < 1L OrElse
           String.IsNullOrWhiteSpace(model.AuthorityDecision) OrElse
           String.IsNullOrWhiteSpace(model.AuthorityResultCode) OrElse
           String.IsNullOrWhiteSpace(model.AuthorityStopScope) OrElse
           model.AuthorityDecisionUtc = Nothing Then Return False
        If model.IsModernLicense Then
            If VelratoClientLicenseState.ParseLicenseKind(model.LicenseKind) = LicenseKind.Unknown OrElse
               String.IsNullOrWhiteSpace(model.LicenseStatus) Then Return False
        End If
        Dim decision = model.AuthorityDecision.Trim().ToUpperInvariant()
        Dim resultCode = model.AuthorityResultCode.Trim().ToUpperInvariant()
        Dim stopScope = model.AuthorityStopScope.Trim().ToUpperInvariant()
        Dim classification = SilaLicenseAuthorityPolicy.Classify(
            resultCode, decision, stopScope, model.AuthorityDecisionUtc)
        ' Modern active records must additionally pass the client state's trustworthiness check.
        ' That check receives LastServerUtc together with whether it is set.
        If model.IsModernLicense AndAlso decision = "ACTIVE" AndAlso
           Not VelratoClientLicenseState.IsTrustworthyActiveSnapshotFields(
                resultCode, decision, stopScope, model.LicenseKind, model.LicenseStatus,
                model.LastServerUtc, model.LastServerUtc <> Nothing, model.AuthorityDecisionUtc) Then
            Return False
        End If

        Select Case decision
            Case "ACTIVE"
                Return model.lic_flg AndAlso stopScope = "NONE" AndAlso
                    (classification.Kind = SilaLicenseAuthorityKind.Active OrElse resultCode = "LEGACY_OK")
            Case "AUTHORITATIVE_STOP"
                Return Not model.lic_flg AndAlso
                    (classification.Kind = SilaLicenseAuthorityKind.AuthoritativeStop OrElse
                     (resultCode = "LEGACY_DISABLED" AndAlso stopScope = "LICENSE"))
            Case "INCONCLUSIVE", "UNKNOWN"
                Return model.lic_flg AndAlso stopScope = "NONE"
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Fills blank authority fields with UNKNOWN, UNKNOWN and NONE and raises the generation to 1.
    ''' The decision time is left unset for stop-like records so no stop gets a made-up time; other
    ''' records get the current UTC. The return value reports whether anything changed, but the
    ''' callers shown here ignore it.
    ''' </summary>
    Private Function EnsureAuthorityMetadata(ByVal model As LicenseJsonData) As Boolean
        If model Is Nothing Then Return False
        Dim changed = False
        If model.Generation < 1L Then model.Generation = 1L : changed = True
        If String.IsNullOrWhiteSpace(model.AuthorityDecision) Then
            model.AuthorityDecision = "UNKNOWN" : changed = True
        End If
        If String.IsNullOrWhiteSpace(model.AuthorityResultCode) Then
            model.AuthorityResultCode = "UNKNOWN" : changed = True
        End If
        If String.IsNullOrWhiteSpace(model.AuthorityStopScope) Then
            model.AuthorityStopScope = "NONE" : changed = True
        End If
        If model.AuthorityDecisionUtc = Nothing AndAlso
           Not IsPotentialAuthoritativeStop(model.AuthorityDecision, model.AuthorityResultCode) Then
            model.AuthorityDecisionUtc = DateTime.UtcNow : changed = True
        End If
        Return changed
    End Function

    ''' <summary>
    ''' Numbering restarts at 1 when nothing is stored, when the stored copy is unprotected legacy
    ''' data, or when its generation is invalid. Example: protected generation 4 gives 5; legacy
    ''' generation 9 gives 1.
    ''' </summary>
    Private Function NextGeneration(ByVal existingModel As LicenseJsonData) As Long
        If existingModel Is Nothing OrElse Not existingModel.IsMachineProtected OrElse
           existingModel.Generation < 1L Then Return 1L
        Return existingModel.Generation + 1L
    End Function

    ''' <summary>
    ''' Proposed value wins over stored value, and stored over fallback; blank means null, empty or
    ''' whitespace, and non-blank values are returned trimmed.
    ''' </summary>
    Private Function ResolveAuthorityValue(ByVal proposedValue As String,
                                           ByVal existingValue As String,
                                           ByVal fallbackValue As String) As String
        If Not String.IsNullOrWhiteSpace(proposedValue) Then Return proposedValue.Trim()
        If Not String.IsNullOrWhiteSpace(existingValue) Then Return existingValue.Trim()
        Return fallbackValue
    End Function

    ''' <summary>
    ''' Returns an empty string for a missing model, which ResolveAuthorityValue treats as blank and
    ''' skips.
    ''' </summary>
    Private Function GetAuthorityDecision(ByVal model As LicenseJsonData) As String
        If model IsNot Nothing Then Return model.AuthorityDecision
        Return String.Empty
    End Function

    ''' <summary>
    ''' Same null-safe pattern for the stored result code.
    ''' </summary>
    Private Function GetAuthorityResultCode(ByVal model As LicenseJsonData) As String
        If model IsNot Nothing Then Return model.AuthorityResultCode
        Return String.Empty
    End Function

    ''' <summary>
    ''' Same null-safe pattern for the stored stop scope.
    ''' </summary>
    Private Function GetAuthorityStopScope(ByVal model As LicenseJsonData) As String
        If model IsNot Nothing Then Return model.AuthorityStopScope
        Return String.Empty
    End Function

    ''' <summary>
    ''' A supplied time wins and is converted to UTC. For a stop-like decision, the stored time is
    ''' reused only if the stored decision and result code match the resolved ones, trimmed and
    ''' ignoring case; otherwise the method throws. Example: resolving AUTHORITATIVE_STOP over a
    ''' stored ACTIVE record with no new time throws. Non-stop decisions keep the stored time, or
    ''' take the current UTC.
    ''' </summary>
    Private Function ResolveAuthorityDecisionUtc(ByVal proposedValue As DateTime,
                                                 ByVal existingModel As LicenseJsonData,
                                                 ByVal resolvedAuthorityDecision As String,
                                                 ByVal resolvedAuthorityResultCode As String) As DateTime
        If proposedValue <> Nothing Then Return proposedValue.ToUniversalTime()

        If IsPotentialAuthoritativeStop(resolvedAuthorityDecision, resolvedAuthorityResultCode) Then
            If existingModel IsNot Nothing AndAlso
               String.Equals(If(existingModel.AuthorityDecision, String.Empty).Trim(),
                             If(resolvedAuthorityDecision, String.Empty).Trim(),
                             StringComparison.OrdinalIgnoreCase) AndAlso
               String.Equals(If(existingModel.AuthorityResultCode, String.Empty).Trim(),
                             If(resolvedAuthorityResultCode, String.Empty).Trim(),
                             StringComparison.OrdinalIgnoreCase) AndAlso
               existingModel.AuthorityDecisionUtc <> Nothing Then
                Return existingModel.AuthorityDecisionUtc.ToUniversalTime()
            End If

            Throw New InvalidOperationException(
                    "لا يمكن حفظ قرار إيقاف الترخيص دون وقت قرار موثق من الخادم.")
        End If

        If existingModel IsNot Nothing AndAlso existingModel.AuthorityDecisionUtc <> Nothing Then
            Return existingModel.AuthorityDecisionUtc.ToUniversalTime()
        End If

        Return DateTime.UtcNow
    End Function

    ''' <summary>
    ''' Null inputs count as empty, and both values are trimmed and upper-cased. A stop is signalled
    ''' by the decision alone, by LEGACY_DISABLED, or by any code the authority policy names an
    ''' explicit stop.
    ''' </summary>
    Private Function IsPotentialAuthoritativeStop(ByVal authorityDecision As String,
                                                  ByVal authorityResultCode As String) As Boolean
        Dim decision = If(authorityDecision, String.Empty).Trim().ToUpperInvariant()
        Dim resultCode = If(authorityResultCode, String.Empty).Trim().ToUpperInvariant()
        Return decision = "AUTHORITATIVE_STOP" OrElse
               resultCode = "LEGACY_DISABLED" OrElse
               SilaLicenseAuthorityPolicy.IsExplicitStopCode(resultCode)
    End Function

    ''' <summary>
    ''' This value feeds both the primary file path and the machine-protection binding, so changing
    ''' the configured name changes where records are looked for and what they are bound to.
    ''' </summary>
    Private Function EffectiveApplicationCode() As String
        Dim configured = Convert.ToString(My.Settings.ApplicationName_).Trim()
        If configured.Length > 0 Then Return SafePathSegment(configured)
        If String.Equals(Convert.ToString(SystemTypeName), Convert.ToString(PelvatixName), StringComparison.OrdinalIgnoreCase) Then
            Return "PelvatixSystem"
        End If
        Return "TelvaBex"
    End Function

    ''' <summary>
    ''' Each invalid file-name character becomes an underscore; a result that is blank after
    ''' trimming becomes "TelvaBex". For example, "Sila:Pro" becomes "Sila_Pro".
    ''' </summary>
    Private Function SafePathSegment(ByVal value As String) As String
        Dim safe = If(value, String.Empty)
        For Each c In Path.GetInvalidFileNameChars()
            safe = safe.Replace(c, "_"c)
        Next
        Return If(safe.Trim().Length = 0, "TelvaBex", safe.Trim())
    End Function

    ''' <summary>
    ''' Directory creation errors propagate, but any failure to adjust permissions is ignored. The
    ''' rule lets the built-in Users group read, write, delete and change attributes, though not
    ''' change permissions or take ownership, on this machine-wide folder. It is inherited by
    ''' subfolders and files.
    ''' </summary>
    Private Sub EnsureMachineLicenseDirectory(ByVal directoryPath As String)
        Directory.CreateDirectory(directoryPath)

        Try
            Dim security = Directory.GetAccessControl(directoryPath)
            Dim usersIdentity As New System.Security.Principal.SecurityIdentifier(
                System.Security.Principal.WellKnownSidType.BuiltinUsersSid, Nothing)
            security.AddAccessRule(New System.Security.AccessControl.FileSystemAccessRule(
                usersIdentity,
                System.Security.AccessControl.FileSystemRights.ReadData Or
                    System.Security.AccessControl.FileSystemRights.WriteData Or
                    System.Security.AccessControl.FileSystemRights.AppendData Or
                    System.Security.AccessControl.FileSystemRights.ReadExtendedAttributes Or
                    System.Security.AccessControl.FileSystemRights.WriteExtendedAttributes Or
                    System.Security.AccessControl.FileSystemRights.ExecuteFile Or
                    System.Security.AccessControl.FileSystemRights.ReadAttributes Or
                    System.Security.AccessControl.FileSystemRights.WriteAttributes Or
                    System.Security.AccessControl.FileSystemRights.Delete Or
                    System.Security.AccessControl.FileSystemRights.ReadPermissions Or
                    System.Security.AccessControl.FileSystemRights.Synchronize,
                System.Security.AccessControl.InheritanceFlags.ContainerInherit Or
                    System.Security.AccessControl.InheritanceFlags.ObjectInherit,
                System.Security.AccessControl.PropagationFlags.None,
                System.Security.AccessControl.AccessControlType.Allow))
            Directory.SetAccessControl(directoryPath, security)
        Catch
        End Try
    End Sub

End Module
