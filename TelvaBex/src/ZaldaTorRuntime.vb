' Opens the support ticket screen and builds the submission context shared by that screen and by
' the background reporter. The Open overloads and OpenDiagnostic differ only in their attachments,
' preset text and whether a remote-access window is launched. All of them go through
' OpenWithRemote, which checks product policy and hands a remote action, a screen factory and a
' trace logger to the launch coordinator. CreateSubmissionContext checks assembly compatibility
' and derives machine-wide storage folders from a key over the activation details. It then
' migrates older per-user data for registered installs and wires token stores, the outbox, an
' optional SQL transport and the remote-access client into one workflow.
Imports System.Diagnostics
Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Security.AccessControl
Imports System.Security.Cryptography
Imports System.Security.Principal
Imports System.Text
Imports System.Windows.Forms

Public NotInheritable Class ZaldaTorRuntime
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Single-attachment form. Its remote action builds a launcher from the application folder and
    ''' only writes a trace marker when the window cannot be opened.
    ''' </summary>
    Public Shared Function Open(owner As IWin32Window, entryPoint As ZaldaTorEntryPoint,
                                Optional localCompanyKey As String = Nothing,
                                Optional localCompanyName As String = Nothing,
                                Optional attachmentPath As String = Nothing) As Boolean
        Return OpenWithRemote(owner, entryPoint, localCompanyKey, localCompanyName,
                              Sub()
                                  Dim launcher As New VelratoRustDeskWindowLauncher(Application.StartupPath)

                                  If Not launcher.TryOpen() Then
                                      Trace.WriteLine("SUPPORT-REMOTE-UNAVAILABLE")
                                  End If
                              End Sub,
                              attachmentPath)
    End Function

    ''' <summary>
    ''' فتح شاشة البلاغ مع إرفاق لقطات متعددة (الإرفاق السريع المتعدد).
    ''' </summary>
    Public Shared Function Open(owner As IWin32Window, entryPoint As ZaldaTorEntryPoint,
                                attachmentPaths As IList(Of String),
                                Optional presetSubject As String = Nothing,
                                Optional presetDescription As String = Nothing) As Boolean
        ' Multi-attachment form with the same remote action. It passes no company key or name, so
        ' CreateSubmissionContext falls back to module values.
        Return OpenWithRemote(owner, entryPoint, Nothing, Nothing,
                              Sub()
                                  Dim launcher As New VelratoRustDeskWindowLauncher(Application.StartupPath)

                                  If Not launcher.TryOpen() Then
                                      Trace.WriteLine("SUPPORT-REMOTE-UNAVAILABLE")
                                  End If
                              End Sub,
                              Nothing, attachmentPaths, presetSubject, presetDescription)
    End Function

    ''' <summary>
    ''' فتح شاشة البلاغ بوضع مساعد شاشة الخطأ التشخيصي.
    ''' </summary>
    Public Shared Function OpenDiagnostic(owner As IWin32Window, entryPoint As ZaldaTorEntryPoint,
                                          attachmentPaths As IList(Of String),
                                          presetSubject As String,
                                          presetDescription As String) As Boolean
        ' The remote action is empty, so diagnostic mode opens only the ticket screen.
        Return OpenWithRemote(owner, entryPoint, Nothing, Nothing,
                              Sub()
                              End Sub,
                              Nothing, attachmentPaths, presetSubject, presetDescription)
    End Function

    ''' <summary>
    ''' Returns False without calling the coordinator when policy disables support; otherwise it
    ''' returns whatever the coordinator reports. The screen factory captures every argument and
    ''' passes it to OpenTicketScreen.
    ''' </summary>
    Friend Shared Function OpenWithRemote(owner As IWin32Window, entryPoint As ZaldaTorEntryPoint,
                                          localCompanyKey As String, localCompanyName As String,
                                          openRemote As Action, Optional attachmentPath As String = Nothing,
                                          Optional attachmentPaths As IList(Of String) = Nothing,
                                          Optional presetSubject As String = Nothing, Optional presetDescription As String = Nothing) As Boolean
        If Not ZaldaTorProductPolicy.IsEnabled(Convert.ToString(TelvaBexModule.SystemTypeName), Convert.ToString(TelvaBexModule.VelratoName)) Then
            Return False
        End If

        Return ZaldaTorLaunchCoordinator.Open(openRemote,
                                                Function()
                                                    Return OpenTicketScreen(owner, entryPoint, localCompanyKey, localCompanyName, attachmentPath, attachmentPaths, presetSubject, presetDescription)
                                                End Function,
                                                Sub(message) Trace.WriteLine(message))
    End Function

    ''' <summary>
    ''' The JIT never inlines this method, so it is compiled, and the types it references are
    ''' resolved, only when it is first called.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Private Shared Function OpenTicketScreen(owner As IWin32Window, entryPoint As ZaldaTorEntryPoint,
                                             localCompanyKey As String, localCompanyName As String,
                                             Optional attachmentPath As String = Nothing,
                                             Optional attachmentPaths As IList(Of String) = Nothing,
                                             Optional presetSubject As String = Nothing,
                                             Optional presetDescription As String = Nothing) As Boolean
        ' No context means the compatibility check failed, and in that case no form is created.
        Dim context = CreateSubmissionContext(localCompanyKey, localCompanyName)
        If context Is Nothing Then
            Return False
        End If
        ' The entry point is mapped by name, so every ZaldaTorEntryPoint member needs a
        ' same-named Core.SupportEntryPoint member, or Enum.Parse throws.
        Dim coreEntry = CType([Enum].Parse(GetType(ZaldaTor.Core.SupportEntryPoint), entryPoint.ToString()), ZaldaTor.Core.SupportEntryPoint)
        Dim screen As New FrmZaldaTorClient(context.Workflow, context.Transport,
                                               coreEntry, context.CompanyKey,
                                               context.CompanyName, context.Diagnostic,
                                               attachmentPath, attachmentPaths,
                                               presetSubject, presetDescription)

        ' The form is shown modeless. If Show throws, the form is disposed here and the exception
        ' passes to the caller; once shown, WinForms owns the form's lifetime.
        Try

            If owner Is Nothing Then
                screen.Show()
            Else
                screen.Show(owner)
            End If
        Catch
            screen.Dispose()
            Throw
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Returns Nothing only when the support assembly is incompatible, after tracing its diagnostic
    ''' code; otherwise a context is always returned, though its Transport may be Nothing. It
    ''' creates folders, may migrate data and replaces ZaldaTorOutboxStore.Current as side effects.
    ''' </summary>
    Friend Shared Function CreateSubmissionContext(localCompanyKey As String, localCompanyName As String) As ZaldaTorSubmissionContext
        Dim compatibility = SupportAssemblyCompatibilityGuard.CheckCurrent()

        If Not compatibility.IsCompatible Then
            Trace.WriteLine(compatibility.DiagnosticCode)
            Return Nothing
        End If

        Dim profile = ZaldaTorConnectionProfile.FromEnvironment(Convert.ToString(TelvaBexModule.ServerConnectionString))
        Dim activationConnection = Convert.ToString(TelvaBexModule.ServerConnectionString)
        ' A blank activation code marks the install as unregistered, which changes the storage
        ' key, the app code and the activation code used below.
        Dim isUnregistered = String.IsNullOrWhiteSpace(GlobalVariables.ActivationKeyCode)
        ' Prefers the accepted device identity; if that is blank, the machine serial from UserInfo
        ' is used.
        Dim deviceFingerprint = SilaDeviceIdentity.AcceptedOr(GlobalVariables.MachineSerial)

        If String.IsNullOrWhiteSpace(deviceFingerprint) Then
            deviceFingerprint = DorteNex.UserInfo.Machine_Serial.Value()
        End If

        ' Registered installs are keyed by activation code and raw machine serial. Unregistered
        ' ones use a fixed marker plus the fingerprint, so they share a folder per connection, app
        ' name and device.
        Dim contextRoot = BuildContextRoot(activationConnection, My.Settings.ApplicationName_,
                                           If(isUnregistered, "SUPPORT-UNREGISTERED-V1", GlobalVariables.ActivationKeyCode),
                                           If(isUnregistered, deviceFingerprint, GlobalVariables.MachineSerial))
        ' Always built from the raw activation values, but used only by the registered-only
        ' migration below.
        Dim legacyContextRoot = BuildLegacyContextRoot(activationConnection, My.Settings.ApplicationName_,
                                                       GlobalVariables.ActivationKeyCode, GlobalVariables.MachineSerial)

        ' The folder must exist before migration and the stores below write into it.
        EnsureMachineDirectory(contextRoot)
        ' Machine scope lets any account on this machine unprotect the data; current-user scope is
        ' limited to the same Windows account.
        Dim machineProtector = New ZaldaTorDpapiProtector(DataProtectionScope.LocalMachine, True)
        Dim currentUserProtector = New ZaldaTorDpapiProtector(DataProtectionScope.CurrentUser, False)

        If Not isUnregistered Then
            ' Runs only for registered installs and is given the legacy folder, the new folder and
            ' both protectors.
            ZaldaTorLegacyMigration.Migrate(legacyContextRoot, contextRoot, currentUserProtector, machineProtector)
        End If
        Dim tokenStore = New ZaldaTorDeviceTokenStore(Path.Combine(contextRoot, "support-device-token.bin"), machineProtector)
        ' Uses a fixed app code and the unregistered marker whatever the registration state, so
        ' this path depends only on the connection and the fingerprint.
        Dim systemPanelRoot = BuildContextRoot(activationConnection, "TelvaBex",
                                               "SUPPORT-UNREGISTERED-V1", deviceFingerprint)

        EnsureMachineDirectory(systemPanelRoot)
        ' توكن الجهاز غير المسجّل يُقرأ من مسار "شاشة سيلا" الثابت لتبقى هويته
        ' واحدة عبر كل اللوحات والقوالب (حتى بعد تثبيت حزمة UI للشركة).
        Dim unregisteredTokenStore = New ZaldaTorDeviceTokenStore(Path.Combine(systemPanelRoot, "support-device-token.bin"), machineProtector)
        Dim outbox = New ZaldaTorOutbox(Path.Combine(contextRoot, "Outbox"), machineProtector)
        ' Set globally, so each context creation replaces the outbox that other code reads.
        ZaldaTorOutboxStore.Current = outbox
        ' Unregistered devices report the fixed app code and an empty activation code; the company
        ' name falls back to the module value when none is given.
        Dim deviceIdentity = New ZaldaTorDeviceIdentity() With {
            .IsUnregistered = isUnregistered,
            .WindowsUser = Environment.UserName,
            .SilaUser = Convert.ToString(TelvaBexModule.UserCaption),
            .CompanyName = If(String.IsNullOrWhiteSpace(localCompanyName), Convert.ToString(TelvaBexModule.SysCompanyName), localCompanyName),
            .AppCode = If(isUnregistered, "TelvaBex", My.Settings.ApplicationName_),
            .ActivationCode = If(isUnregistered, String.Empty, GlobalVariables.ActivationKeyCode),
            .DeviceFingerprint = deviceFingerprint,
            .DeviceName = Environment.MachineName,
            .ClientVersion = Application.ProductVersion
        }

        Dim transport As ZaldaTorSqlTransport = Nothing

        ' Without a configured profile, the transport stays Nothing and is passed that way to both
        ' the workflow and the context.
        If profile.IsConfigured Then
            transport = New ZaldaTorSqlTransport(profile.ConnectionString, deviceIdentity, tokenStore, unregisteredTokenStore)
        End If

        Dim rustDesk = VelratoRustDeskClient.CreateApproved(Application.StartupPath, New ZaldaTorProcessRunner())
        Dim rustDeskPassword = VelratoRemoteAccessSettings.LoadPassword()
        Dim workflow = New ZaldaTorSubmissionWorkflow(transport, outbox, rustDesk, rustDeskPassword)
        Dim dataBaseName = Convert.ToString(TelvaBexModule.DataBaseName)
        ' Falls back in order: explicit key, then DataBaseName, then Company_db. For example, key
        ' Nothing, DataBaseName "" and Company_db "X" give "X".
        Dim companyKey = If(String.IsNullOrWhiteSpace(localCompanyKey),
                            If(String.IsNullOrWhiteSpace(dataBaseName), Convert.ToString(TelvaBexModule.Company_db), dataBaseName),
                            localCompanyKey)
        Dim companyName = If(String.IsNullOrWhiteSpace(localCompanyName), Convert.ToString(TelvaBexModule.SysCompanyName), localCompanyName)
        Return New ZaldaTorSubmissionContext() With {
            .Workflow = workflow,
            .Transport = transport,
            .CompanyKey = companyKey,
            .CompanyName = companyName,
            .Diagnostic = profile.Diagnostic
        }
    End Function

    ''' <summary>
    ''' Machine-wide folder under common application data, whose last segment is the key ComputeKey
    ''' derives from the four values.
    ''' </summary>
    Private Shared Function BuildContextRoot(activationConnection As String, appCode As String,
                                             activationCode As String, fingerprint As String) As String
        Dim key = ZaldaTorStorageScope.ComputeKey(activationConnection, appCode, activationCode, fingerprint)

        Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData),
                            "Velrato Technology", "TelvaBex", "Support", key)
    End Function

    Private Shared Function BuildLegacyContextRoot(activationConnection As String, appCode As String,
                                                   activationCode As String, fingerprint As String) As String
        ' Nulls become empty strings and the parts are joined with "|"; for example, ("c", "app",
        ' Nothing, "m") gives "c|app||m".
        Dim contextKey = (If(activationConnection, String.Empty) & "|" & If(appCode, String.Empty) & "|" &
                          If(activationCode, String.Empty) & "|" & If(fingerprint, String.Empty))

        Using hashProvider = SHA256.Create()
            ' BitConverter gives upper-case hex pairs separated by dashes. Removing the dashes
            ' leaves 64 characters, and the first 24 (12 bytes of the hash) name the folder.
            Dim hash = BitConverter.ToString(hashProvider.ComputeHash(Encoding.UTF8.GetBytes(contextKey))).Replace("-", String.Empty).Substring(0, 24)
            ' The legacy folder sits under the per-user local application data, unlike the
            ' machine-wide root.
            Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData),
                                "Velrato Technology", "TelvaBex", "Support", hash)
        End Using
    End Function

    ''' <summary>
    ''' Creates the folder (a no-op if it exists), then grants the built-in Users group rights that
    ''' apply to everything created inside it.
    ''' </summary>
    Private Shared Sub EnsureMachineDirectory(directoryPath As String)
        Directory.CreateDirectory(directoryPath)

        Try
            Dim security = Directory.GetAccessControl(directoryPath)
            Dim users As New SecurityIdentifier(WellKnownSidType.BuiltinUsersSid, Nothing)
            ' Covers reading, writing, appending, attributes, execute and delete, but not changing
            ' permissions or taking ownership.
            Dim modify = FileSystemRights.ReadData Or FileSystemRights.WriteData Or
                FileSystemRights.AppendData Or FileSystemRights.ReadExtendedAttributes Or
                FileSystemRights.WriteExtendedAttributes Or FileSystemRights.ExecuteFile Or
                FileSystemRights.ReadAttributes Or FileSystemRights.WriteAttributes Or
                FileSystemRights.Delete Or FileSystemRights.ReadPermissions Or
                FileSystemRights.Synchronize
            ' The inheritance flags carry the rule to subfolders and files created later, such as
            ' the outbox and token files.
            security.AddAccessRule(New FileSystemAccessRule(users, modify,
                                                           InheritanceFlags.ContainerInherit Or InheritanceFlags.ObjectInherit,
                                                           PropagationFlags.None, AccessControlType.Allow))
            ' Errors while reading or setting the ACL are swallowed, so the folder is still used
            ' with whatever permissions it inherited.
            Directory.SetAccessControl(directoryPath, security)
        Catch
        End Try
    End Sub

End Class
