' Builds the WhatsApp runtime for the current database and signed-in user. It first applies the
' gates in order: branch mode, then the license and user access check, then the credential check.
' It then picks a provider (the caller's own, the shared cloud broker, or the token-based partner
' provider), ensures the schema, derives the database identity and device fingerprint, and wires
' the session key store and queue repository with their guards. Entitlement closures re-check the
' captured license selection and user under LicensePermissionGate each time they run, so a stale
' context is denied later. Exceptions are never rethrown: they become a diagnostic code, are
' reported to FailureObserver, and are paired with an Arabic message.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Net.Http
Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Builds the WhatsApp runtime for the current database and signed-in user.
''' </summary>
Public NotInheritable Class VelratoWhatsAppRuntimeComposition
    ''' <summary>
    ''' One HttpClient is reused by every broker and partner provider this class creates.
    ''' </summary>
    Private Shared ReadOnly SharedHttpClient As New HttpClient()

    Private Sub New()
    End Sub

    Public Shared Function TryCreate(Optional tokenSource As ISilaWhatsAppAccountTokenSource = Nothing,
                                     Optional provider As ISilaWhatsAppProvider = Nothing) As SilaWhatsAppRuntimeCreateResult
        ' Starts at -1 so a failure before the user is read gets the non-administrator message,
        ' because only 0 reaches the detailed text.
        Dim authenticatedUser As Long = -1
        Try
            ' Branch databases get a result with no Runtime and no further checks.
            If SilaBranchMode.IsBranchDatabase Then
                Return New SilaWhatsAppRuntimeCreateResult With {
                    .DiagnosticCode = "WA_BRANCH_SERVER",
                    .UserMessageArabic = "هذا الإجراء يعمل مع الاتصال بالشركة."
                }
            End If
            Dim selectedLicense As SilaLicenseWork = SilaActivationRuntime.CaptureLicenseWork()
            Dim connectionString = CurrentConnectionString()
            authenticatedUser = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
            Dim ownerEntitled = CreateOwnerEntitlement(selectedLicense, authenticatedUser)
            Dim currentBarPermission As Func(Of Boolean) = Function() VelratoWhatsAppAccessPolicy.HasCurrentBarPermission(authenticatedUser)
            ' The entitlement and bar permission are evaluated once here for the access gate, but
            ' the ownerEntitled closure itself is passed on and re-evaluated on later operations.
            Dim access = SilaWhatsAppCenterPresenter.EvaluateAccess(
                authenticatedUser,
                ownerEntitled(),
                currentBarPermission())
            If Not access.Allowed Then
                Return New SilaWhatsAppRuntimeCreateResult With {.DiagnosticCode = access.DiagnosticCode, .UserMessageArabic = access.UserMessageArabic}
            End If
            Dim resolvedTokenSource As ISilaWhatsAppAccountTokenSource = If(tokenSource, New VelratoWhatsAppBuiltInAccountTokenSource())
            ' Broker mode applies only when both arguments are Nothing. For example, a
            ' caller-supplied provider with no token source is not broker mode, so
            ' credentialConfigured comes from the built-in token source and no throw occurs,
            ' because a provider exists.
            Dim sharedBrokerWithoutLocalNumber As Boolean =
                provider Is Nothing AndAlso tokenSource Is Nothing
            Dim credentialConfigured = If(sharedBrokerWithoutLocalNumber,
                SilaCloudBrokerRelayTransport.IsConfigured(),
                IsPartnerCredentialConfigured(resolvedTokenSource))
            If provider Is Nothing AndAlso Not sharedBrokerWithoutLocalNumber AndAlso
               Not credentialConfigured Then
                ' The message text is the marker that ResolveDiagnosticCode matches by exact
                ' ordinal comparison anywhere in the exception chain.
                Throw New InvalidOperationException("WA_ACCOUNT_CREDENTIAL_UNAVAILABLE")
            End If
            SilaWhatsAppMigrationService.EnsureSchema(connectionString)
            Dim databaseIdentity = BuildDatabaseIdentity(connectionString)
            Dim deviceFingerprint = BuildDeviceFingerprint(databaseIdentity)
            ' Session data goes in a per-database folder under the common application data root,
            ' named by the hash of the database identity.
            Dim sessionDirectory = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData),
                                               "TelvaBex", "WhatsApp", ShortHash(databaseIdentity))
            sessionDirectory = VelratoWhatsAppSessionKeyStore.ResolveUsableDirectory(sessionDirectory)
            If VelratoWhatsAppSessionKeyStore.ServiceMode Then
                VelratoWhatsAppSessionKeyStore.ReleaseServiceOnlyDirectory(sessionDirectory)
            End If
            Dim sessionKeyStore As New VelratoWhatsAppSessionKeyStore(sessionDirectory,
                                                                   New VelratoWhatsAppDpapiSecretProtector(),
                                                                   databaseIdentity,
                                                                   deviceFingerprint,
                                                                   Nothing)
            ' The queue policy re-reads the current user number on each call, while the bar
            ' permission check keeps using the user captured at creation.
            Dim queueAuthorization As New SilaWhatsAppAuthenticatedAuthorizationPolicy(
                Function() VelratoWorkspaceAuthorizationService.CurrentUserNumber(),
                ownerEntitled,
                Function() VelratoWhatsAppAccessPolicy.HasCurrentBarPermission(authenticatedUser))
            Dim queueRepository = New SilaWhatsAppQueueRepository(connectionString, queueAuthorization) With {
                .AccountPhoneSaveAllowed = Function(userId) VelratoWhatsAppAccessPolicy.HasCurrentAccountEditPermission(userId)
            }
            queueRepository.AiSourceDispatchGuard = AddressOf SilaAiDocumentSender.CanDispatchSource
            ' The enqueue guard throws if customer-relations form access is missing, before the
            ' CRM service applies its own checks.
            queueRepository.SourceEnqueueGuard = Sub(c, t, request)
                                                     If Not GlobalVariables.FormAccess("علاقات العملاء", False) Then
                                                         Throw New UnauthorizedAccessException("ترخيص علاقات العملاء غير متاح")
                                                     End If
                                                     SilaCrmService.GuardWhatsAppEnqueue(c, t, request)
                                                 End Sub
            ' The dispatch guard returns False instead of throwing, and it skips the CRM call when
            ' form access is missing.
            queueRepository.SourceDispatchGuard = Function(c, requestId) GlobalVariables.FormAccess("علاقات العملاء", False) AndAlso
                                                SilaCrmService.AllowWhatsAppDispatch(c, requestId)
            ' A new archive store is built for each sharing check, and it carries the creator
            ' passed in.
            queueRepository.ArchiveSharingGuard = Sub(c, tx, identity, creator)
                                                      Dim center As New VelratoArchiveCenterStore(
                                                          connectionString, creator,
                                                          Function(name) VelratoModuleAccessService.PermissionAvailable(name) AndAlso
                                                                         VelratoModuleAccessService.PermissionLicenseAllowed(name, False),
                                                          Sub()
                                                              If Not GlobalVariables.FormAccess("الأرشيف الالكتروني", False) Then
                                                                  Throw New UnauthorizedAccessException("الأرشيف غير متاح.")
                                                              End If
                                                          End Sub)
                                                      center.AuthorizeSharing(c, tx, identity)
                                                  End Sub
            Dim selectedProvider As ISilaWhatsAppProvider
            Dim resourceAuthorization As VelratoWhatsAppResourceAuthorization
            ' A caller-supplied provider wins; otherwise broker mode uses the relay transport, and
            ' the remaining case wraps the partner provider around the token source.
            If provider IsNot Nothing Then
                selectedProvider = provider
            ElseIf sharedBrokerWithoutLocalNumber Then
                Dim centerRepository As New VelratoWhatsAppCenterRepository(connectionString)
                selectedProvider = SilaCloudBrokerRelayTransport.CreateProvider(
                    SharedHttpClient,
                    Function(sessionId) ConnectedNumberFor(centerRepository, deviceFingerprint, sessionId),
                    sessionKeyStore,
                    BrokerCooldownPath(deviceFingerprint))
            Else
                Dim wasender As ISilaWhatsAppProvider = New SilaWasenderWhatsAppProvider(SharedHttpClient,
                                                                resolvedTokenSource,
                                                                Nothing)
                selectedProvider = New SilaCalbeRoProvider(resolvedTokenSource, wasender)
            End If
            ' Returns Nothing on the legacy license route.
            resourceAuthorization = CreateResourceAuthorization(selectedProvider, selectedLicense, ownerEntitled)
            Dim runtime = New SilaWhatsAppCenterRuntime(connectionString,
                                                        authenticatedUser, databaseIdentity,
                                                        deviceFingerprint, selectedProvider,
                                                        sessionKeyStore,
                                                        queueRepository, queueAuthorization,
                                                        Nothing, Nothing, resourceAuthorization)
            ' Only user 0 attempts session key recovery and starts the background pending-deletion
            ' repair. A recovery failure is ignored, but a failure to start the repair still goes
            ' to the catch.
            If authenticatedUser = 0 Then
                Try
                    runtime.RecoverSessionKeyIfPossible()
                Catch
                    ' Startup must not be cancelled by session key recovery.
                End Try
                runtime.BeginBackgroundPendingDeletionRepair()
            End If
            ' PartnerCredentialConfigured reports the broker configuration in broker mode, and the
            ' token check otherwise.
            Return New SilaWhatsAppRuntimeCreateResult With {.Runtime = runtime, .DiagnosticCode = String.Empty, .UserMessageArabic = String.Empty, .PartnerCredentialConfigured = credentialConfigured}
        Catch ex As Exception
            Dim code = SafeDiagnosticCode(ex)
            ' The message depends on both the code and whether the user is the administrator.
            Return New SilaWhatsAppRuntimeCreateResult With {.DiagnosticCode = code, .UserMessageArabic = RuntimeInitializationMessage(code, authenticatedUser)}
        End Try
    End Function

    Friend Shared Function CreateOwnerEntitlement(selection As SilaLicenseWork,
                                                  authenticatedUser As Long) As Func(Of Boolean)
        ' All three conditions are checked under the permission gate on each call: the selection
        ' is still current, the same user is signed in, and WhatsApp form access is held.
        Return Function()
                   SyncLock SilaActivationRuntime.LicensePermissionGate
                       Return SilaActivationRuntime.IsLicenseSelectionCurrent(selection) AndAlso
                              VelratoWorkspaceAuthorizationService.CurrentUserNumber() = authenticatedUser AndAlso
                              GlobalVariables.FormAccess("الواتساب", False)
                   End SyncLock
               End Function
    End Function

    Friend Shared Function CreateResourceAuthorization(provider As ISilaWhatsAppProvider,
                                                       selection As SilaLicenseWork,
                                                       entitlement As Func(Of Boolean)) As VelratoWhatsAppResourceAuthorization
        If selection.Route = SilaLicenseRoute.Legacy Then Return Nothing
        ' The outer authorization denies every phone and carries a factory that builds the real,
        ' seat-bound authorization on demand.
        Return New VelratoWhatsAppResourceAuthorization(
            provider,
            Function(phone) False,
            Function(phone) False,
            Function() As VelratoWhatsAppResourceAuthorization
                ' The factory throws WA_RESOURCE_SEAT_REQUIRED when the selection or entitlement
                ' is stale; otherwise it captures fresh license work for all later checks.
                Dim acquireWork As SilaLicenseWork
                SyncLock SilaActivationRuntime.LicensePermissionGate
                    If Not SilaActivationRuntime.IsLicenseSelectionCurrent(selection) OrElse
                       Not entitlement() Then
                        Throw New InvalidOperationException("WA_RESOURCE_SEAT_REQUIRED")
                    End If
                    ' Capture inside the permission gate so a stale selection
                    ' can never acquire a resource seat.
                    acquireWork = SilaActivationRuntime.CaptureLicenseWork()
                End SyncLock
                ' Valid only while the entitlement holds and the captured license work stays
                ' current; both are checked under the gate.
                Dim resourceEntitled As Func(Of Boolean) =
                    Function() As Boolean
                        SyncLock SilaActivationRuntime.LicensePermissionGate
                            Return entitlement() AndAlso SilaActivationRuntime.IsLicenseWorkCurrent(acquireWork)
                        End SyncLock
                    End Function
                Return New VelratoWhatsAppResourceAuthorization(
                    provider,
                    Function(phone As String) As String
                        ' Returning Nothing means allowed; a stale context is rejected before any
                        ' license acquisition is attempted.
                        If Not resourceEntitled() Then Return "STALE_CONTEXT"
                        Dim acquired = SilaActivationRuntime.AcquireResourceLicense(acquireWork, "WhatsApp", phone)
                        If acquired IsNot Nothing AndAlso acquired.Allowed Then Return Nothing
                        Return CenterDenialCode(acquired)
                    End Function,
                    Function(phone As String) As String
                        If Not resourceEntitled() Then Return "STALE_CONTEXT"
                        Dim evaluated = SilaActivationRuntime.EvaluateResourceLicense(acquireWork, "WhatsApp", phone)
                        If evaluated IsNot Nothing AndAlso evaluated.Allowed Then Return Nothing
                        Return CenterDenialCode(evaluated)
                    End Function,
                    Nothing,
                    resourceEntitled)
            End Function,
            Nothing)
    End Function

    Private Shared Function CenterDenialCode(result As VelratoGroupedStateResult) As String
        ' A Nothing result or an empty or whitespace status both become FEATURE_NOT_ALLOWED; any
        ' other status is returned trimmed.
        Dim code As String = If(result Is Nothing, Nothing, If(result.Status, String.Empty).Trim())
        Return If(String.IsNullOrEmpty(code), "FEATURE_NOT_ALLOWED", code)
    End Function

    ''' <summary>Cooldown file path for shared broker failures, keyed by the
    ''' device fingerprint. Nothing when the path cannot be resolved.</summary>
    Friend Shared Function BrokerCooldownPath(deviceFingerprint As String) As String
        Try
            ' The file name uses the first 16 of the 64 hex characters of the fingerprint hash,
            ' and a Nothing fingerprint is hashed as empty text.
            Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData),
                                "TelvaBex", "WhatsApp",
                                "broker-heal-" & ShortHash(If(deviceFingerprint, String.Empty)).Substring(0, 16) & ".json")
        Catch
            Return Nothing
        End Try
    End Function

    Friend Shared Function ConnectedNumberFor(repository As VelratoWhatsAppCenterRepository,
                                              deviceFingerprint As String,
                                              sessionId As String) As String
        ' A Nothing repository or a blank session id yields an empty number without reading the
        ' database.
        If repository Is Nothing OrElse String.IsNullOrWhiteSpace(sessionId) Then Return String.Empty

        Dim snapshot = repository.ReadDevice(deviceFingerprint)
        ' The number is returned only when the stored device row exists and its trimmed session id
        ' matches ordinally; otherwise the result is empty, so a number from another session is
        ' never used.
        If snapshot Is Nothing OrElse Not snapshot.Exists OrElse
           Not String.Equals(If(snapshot.SessionId, String.Empty).Trim(),
                             sessionId.Trim(), StringComparison.Ordinal) Then
            Return String.Empty
        End If
        Return If(snapshot.ConnectedNumber, String.Empty)
    End Function

    ''' <summary>True only when the token source returns a non-empty account
    ''' token.</summary>
    Friend Shared Function IsPartnerCredentialConfigured(tokenSource As ISilaWhatsAppAccountTokenSource) As Boolean
        If tokenSource Is Nothing Then Return False

        Try
            ' Any exception from the token source counts as not configured, not as a failure.
            Return Not String.IsNullOrWhiteSpace(tokenSource.GetAccountToken())
        Catch
            Return False
        End Try
    End Function

    Private Shared Function CurrentConnectionString() As String
        If OBJ Is Nothing OrElse OBJ.SQLconn Is Nothing OrElse
           String.IsNullOrWhiteSpace(OBJ.SQLconn.ConnectionString) Then
            ' The marker message falls through ResolveDiagnosticCode to the generic initialization
            ' code.
            Throw New InvalidOperationException("WA_DATABASE_CONNECTION_UNAVAILABLE")
        End If

        Return OBJ.SQLconn.ConnectionString.Trim()
    End Function

    ''' <summary>
    ''' Uses the same derivation as TryCreate, so both produce the same fingerprint for the same
    ''' connection and machine.
    ''' </summary>
    Friend Shared Function CurrentDeviceFingerprint() As String
        Return BuildDeviceFingerprint(BuildDatabaseIdentity(CurrentConnectionString()))
    End Function

    Private Shared Function BuildDatabaseIdentity(connectionString As String) As String
        Dim builder As New SqlConnectionStringBuilder(connectionString)
        If String.IsNullOrWhiteSpace(builder.DataSource) OrElse
           String.IsNullOrWhiteSpace(builder.InitialCatalog) Then
            Throw New InvalidOperationException("WA_DATABASE_IDENTITY_UNAVAILABLE")
        End If

        ' Trimming and upper-casing mean different spellings of one server and database map to the
        ' same identity; for example, data source " srv\sql " with catalog "Sales" gives
        ' "SRV\SQL|SALES".
        Return builder.DataSource.Trim().ToUpperInvariant() &
               "|" & builder.InitialCatalog.Trim().ToUpperInvariant()
    End Function

    Private Shared Function BuildDeviceFingerprint(databaseIdentity As String) As String
        Return SilaWhatsAppDeviceIdentity.BuildFingerprint(databaseIdentity, GlobalVariables.MachineSerial)
    End Function

    Private Shared Function ShortHash(value As String) As String
        Using sha As SHA256 = SHA256.Create()
            ' Produces 64 lowercase hex characters from the UTF-8 bytes of the value.
            Return BitConverter.ToString(sha.ComputeHash(Encoding.UTF8.GetBytes(value))).Replace("-", String.Empty).ToLowerInvariant()
        End Using
    End Function

    Public Shared Property FailureObserver As Action(Of Exception, String)

    ''' <summary>
    ''' Reports a failure through the same observer with its errors swallowed, for callers outside
    ''' TryCreate.
    ''' </summary>
    Friend Shared Sub RecordFailure(ex As Exception, code As String)
        Dim observer = FailureObserver
        If observer IsNot Nothing Then
            Try
                observer(ex, code)
            Catch
                ' Startup diagnostics must never replace the sanitized result.
            End Try
        End If
    End Sub

    Private Shared Function SafeDiagnosticCode(ex As Exception) As String
        Dim code = ResolveDiagnosticCode(ex)
        Dim observer = FailureObserver
        If observer IsNot Nothing Then
            Try
                observer(ex, code)
            Catch
                ' Local diagnostics must never replace the sanitized result.
            End Try
        End If
        Return code
    End Function

    Private Shared Function ResolveDiagnosticCode(ex As Exception) As String
        Dim current = ex
        ' First pass: the credential marker wins wherever it appears in the chain, even below
        ' other exception types.
        While current IsNot Nothing
            If String.Equals(current.Message, "WA_ACCOUNT_CREDENTIAL_UNAVAILABLE", StringComparison.Ordinal) Then Return "WA_ACCOUNT_CREDENTIAL_UNAVAILABLE"
            current = current.InnerException
        End While

        current = ex
        ' Second pass: checks each level from the outermost down, and the first match wins. For
        ' example, a TypeInitializationException wrapping a SqlException yields the native
        ' prerequisite code, not the database code.
        While current IsNot Nothing
            If TypeOf current Is BadImageFormatException Then Return "WA_VENDOR_RUNTIME_ARCHITECTURE"
            If TypeOf current Is DllNotFoundException OrElse TypeOf current Is TypeInitializationException Then Return "WA_VENDOR_NATIVE_PREREQUISITE_MISSING"
            If TypeOf current Is SqlException Then Return "WA_SCHEMA_OR_DATABASE_ERROR"
            If TypeOf current Is SilaWhatsAppProtectedStorageException OrElse
               TypeOf current Is UnauthorizedAccessException OrElse
               TypeOf current Is CryptographicException OrElse
               TypeOf current Is IOException Then Return "WA_PROTECTED_STORAGE_ERROR"
            current = current.InnerException
        End While

        Return "WA_RUNTIME_INITIALIZATION_FAILED"
    End Function

    ''' <summary>
    ''' Only the credential, architecture and native-prerequisite codes get specific text; every
    ''' other code gets the generic message.
    ''' </summary>
    Private Shared Function RuntimeInitializationMessage(diagnosticCode As String, authenticatedUser As Long) As String
        If String.Equals(diagnosticCode, "WA_ACCOUNT_CREDENTIAL_UNAVAILABLE", StringComparison.Ordinal) Then
            ' An ordinary signed-in user must not learn anything about licensing,
            ' owner permissions or credential locations. Only administrator 0
            ' reaches the detailed diagnostic text.
            If authenticatedUser <> 0 Then Return "خدمة واتساب غير مهيأة. راجع مسؤول النظام."
            Return VelratoWhatsAppPartnerCredential.UserMessageArabic(diagnosticCode)
        End If
        If String.Equals(diagnosticCode, "WA_VENDOR_RUNTIME_ARCHITECTURE", StringComparison.Ordinal) Then
            Return "تعذر تحميل مكوّن واتساب لأن نسخة سيلا ليست x86. استخدم نسخة سيلا المعتمدة."
        End If
        If String.Equals(diagnosticCode, "WA_VENDOR_NATIVE_PREREQUISITE_MISSING", StringComparison.Ordinal) Then
            Return "مكوّن واتساب يحتاج Microsoft Visual C++ 2010 SP1 Redistributable (x86) على هذا الجهاز."
        End If
        Return "تعذر تهيئة خدمة واتساب. حاول مجددًا أو راجع مسؤول النظام."
    End Function
End Class
