Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>Glue between the desktop and the standalone offline engine.</summary>
''' <remarks>The offline engine never reaches into the live company database
''' itself. Whatever it needs from the company session is read here, while the
''' live database still answers, and handed to the engine through the offline
''' store.</remarks>
Friend NotInheritable Class SilaOfflineDesk
    Private Sub New()
    End Sub

#Region "Route"

    ''' <summary>The offline company key of a company route.</summary>
    ''' <remarks>The key itself is derived by the offline store; a missing part
    ''' of the route counts as empty.</remarks>
    Public Shared Function CompanyKeyFor(server As String, database As String, companyId As String) As String
        Return VelratoOfflineStore.CompanyKey(If(server, String.Empty), If(database, String.Empty), If(companyId, String.Empty))
    End Function

    ''' <summary>The offline company key of the company routed right now.</summary>
    Public Shared Function CurrentCompanyKey() As String
        Return CompanyKeyFor(ServerName, DataBaseName, SysCompanyName)
    End Function

#End Region

#Region "Machine and the desktop's own toggle"

    ''' <summary>The machine hash for this device, or empty when it cannot be read.</summary>
    ''' <remarks>Hashing the hardware identity keeps the real identity of the
    ''' machine out of whatever the store keeps about it. Empty means this machine
    ''' cannot be named right now, which the caller reads as no machine at all.</remarks>
    Public Shared Function MachineHash() As String
        Try
            Dim identity = SilaDeviceIdentity.Current()
            If identity Is Nothing OrElse String.IsNullOrEmpty(identity.Hardware) Then Return String.Empty
            Return VelratoOfflineCrypto.ToHex(VelratoOfflineCrypto.Sha256Bytes(Encoding.UTF8.GetBytes(identity.Hardware)))
        Catch
            Return String.Empty
        End Try
    End Function

    ''' <summary>Whether the desktop's own offline toggle is switched on for this
    ''' company.</summary>
    ''' <remarks>A missing column, an empty value or an unreadable value all read
    ''' as off rather than erroring.</remarks>
    Public Shared Function DesktopOfflineSwitchOn(settingsRow As DataRow) As Boolean
        If settingsRow Is Nothing OrElse settingsRow.Table Is Nothing Then Return False
        If Not settingsRow.Table.Columns.Contains("UseDesktopOffline") Then Return False
        Try
            If Convert.IsDBNull(settingsRow("UseDesktopOffline")) Then Return False
            Return Convert.ToDecimal(settingsRow("UseDesktopOffline")) <> 0
        Catch
            Return False
        End Try
    End Function

    ''' <summary>Whether this machine already holds an offline store for the company.</summary>
    ''' <remarks>The device file in the company's folder under the default root is
    ''' the answer; a machine that cannot be named holds no store.</remarks>
    Public Shared Function HasProvisionedStore(companyKey As String) As Boolean
        If String.IsNullOrEmpty(companyKey) OrElse String.IsNullOrEmpty(MachineHash()) Then Return False
        Try
            Return IO.File.Exists(IO.Path.Combine(VelratoOfflineStore.DefaultRoot(), companyKey, "device.dat"))
        Catch
            Return False
        End Try
    End Function

    ''' <summary>Open the company's offline store on this machine.</summary>
    ''' <remarks>The store is opened under the default root and this machine's
    ''' hash. When it cannot be opened, or is not provisioned yet, nothing is
    ''' returned and <paramref name="reason"/> says why.</remarks>
    Public Shared Function TryOpenStore(companyKey As String, ByRef reason As String) As VelratoOfflineStore
        Return TryOpenStore(VelratoOfflineStore.DefaultRoot(), companyKey, reason)
    End Function

    Public Shared Function TryOpenStore(rootFolder As String, companyKey As String,
                                        ByRef reason As String) As VelratoOfflineStore
        reason = String.Empty
        If String.IsNullOrWhiteSpace(rootFolder) OrElse String.IsNullOrEmpty(companyKey) Then
            reason = "no-company" : Return Nothing
        End If
        Dim machine = MachineHash()
        If String.IsNullOrEmpty(machine) Then reason = "machine" : Return Nothing
        Dim opened = VelratoOfflineStore.Open(rootFolder, companyKey, machine,
            Function() DateTime.UtcNow, New SilaOfflineStoreOptions() With {.MutexWaitMs = 3000})
        If opened.Status <> VelratoOfflineOpenStatus.Ok Then reason = opened.Status.ToString() : Return Nothing
        If Not opened.Store.IsProvisioned Then opened.Store.Dispose() : reason = "not-provisioned" : Return Nothing
        Return opened.Store
    End Function

    ''' <summary>After a verified online login, refresh the offline licence card
    ''' and the user's offline password verifier.</summary>
    ''' <remarks>The licence card is captured on the calling thread while the live
    ''' database is reachable; the store write and the verifier refresh then run in
    ''' the background. Support logins, unknown users and users without a password
    ''' are skipped, and the administrator gets no verifier.</remarks>
    Public Shared Sub RefreshAfterOnlineLogin(userNo As Long, userName As String, password As String,
                                              supportLogin As Boolean)
        Try
            Dim isAdministrator = SilaOfflineActor.IsSilaAdministrator(userNo)
            If supportLogin OrElse Not SilaOfflineActor.IsKnownActor(userNo) OrElse
               (Not isAdministrator AndAlso String.IsNullOrEmpty(password)) Then Exit Sub
            Dim captured = CaptureLicenceCard()
            If captured Is Nothing Then Exit Sub
            Dim key = captured.CompanyKey
            Task.Run(Sub()
                         Try
                             Dim reason As String = String.Empty
                             Using open As VelratoOfflineStore = TryOpenStore(key, reason)
                                 If open Is Nothing Then Exit Sub
                                 WriteLicenceCard(open, captured)
                                 If Not isAdministrator AndAlso Not SilaOfflineUsers.IsExcluded(open, userNo) Then
                                     SilaOfflineLogin.RefreshVerifier(open, userNo, userName, password, String.Empty, DateTime.MinValue)
                                 End If
                             End Using
                         Catch ex As Exception
                             Trace.TraceWarning("SILA_DESKTOP_OFFLINE_VERIFIER_REFRESH_FAILED " & ex.GetType().Name)
                         End Try
                     End Sub)
        Catch ex As Exception
            Trace.TraceWarning("SILA_DESKTOP_OFFLINE_VERIFIER_HOOK_FAILED " & ex.GetType().Name)
        End Try
    End Sub

#End Region

#Region "Licence card"

    ''' <summary>Everything the offline licence card needs, gathered while the live
    ''' database is still reachable.</summary>
    Friend NotInheritable Class LicenceCardCapture
        Public CompanyKey As String = String.Empty
        Public DisplayName As String = String.Empty
        Public Server As String = String.Empty
        Public Database As String = String.Empty
        Public Licence As SilaOfflineLicenceFacts
        Public Grant As LicenceGrantCapture
        Public Machine As String = String.Empty
        ''' <summary>The licence answers resolved online, read while the live
        ''' database was still reachable.</summary>
        Public Answers As Dictionary(Of String, Boolean)
    End Class

    ''' <summary>What the licence card needs for the licence's clock, gathered while
    ''' the live entitlement or activation state is still reachable.</summary>
    Friend NotInheritable Class LicenceGrantCapture
        Public ConfirmedUtc As DateTime
        Public TimeSource As String = String.Empty
        ''' <summary>The grant's end in UTC, or nothing when the licence has no
        ''' end.</summary>
        Public LicenceUntilUtc As DateTime?
        Public WarningDays As Integer
        Public BlockDays As Integer
    End Class

    ''' <summary>Capture the licence card for the routed company while the live
    ''' database is still in reach.</summary>
    ''' <remarks>Nothing is written here; the caller writes the capture into the
    ''' store.</remarks>
    Friend Shared Function CaptureLicenceCard() As LicenceCardCapture
        ' Decide presence first, the cheap question: no store on this machine
        ' means there is nothing to refresh, and no live database read is paid
        ' for a card that will not be used. The card only ever refreshes a card
        ' already on disk.
        Dim companyKey = CurrentCompanyKey()
        If Not HasProvisionedStore(companyKey) Then Return Nothing
        Return CaptureLicenceCardFor(companyKey)
    End Function

    ''' <summary>Capture the licence card of one known company.</summary>
    ''' <remarks>Nothing is captured when the desktop's own offline toggle is
    ''' off.</remarks>
    Friend Shared Function CaptureLicenceCardFor(companyKey As String) As LicenceCardCapture
        Try
            If Not DesktopOfflineSwitchOn(ProgDr) Then Return Nothing

            Dim capture As New LicenceCardCapture() With {
                .CompanyKey = companyKey,
                .DisplayName = SysCompanyName,
                .Server = ServerName,
                .Database = DataBaseName,
                .Licence = CaptureLicenceFacts()
            }
            capture.Grant = CaptureLicenceGrant(capture.Licence)
            capture.Machine = MachineHash()
            capture.Answers = SilaReferenceReports.LicenceAnswersNow()
            Return capture
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Trace.TraceWarning("SILA_DESKTOP_OFFLINE_LICENCE_CAPTURE_FAILED " & ex.GetType().Name)
            Return Nothing
        End Try
    End Function

    ''' <summary>Write the licence card and what it carries into the store.</summary>
    ''' <remarks>When the capture carries no grant, the grant already in the store
    ''' is withdrawn.</remarks>
    Friend Shared Sub WriteLicenceCard(store As VelratoOfflineStore, capture As LicenceCardCapture)
        If store Is Nothing OrElse capture Is Nothing Then Exit Sub
        SilaOfflineLogin.RememberCompanyWithLicence(store, capture.DisplayName, capture.Server,
            capture.Database, capture.DisplayName, capture.Licence)
        If capture.Grant Is Nothing Then
            SilaOfflineLogin.WithdrawLicenceGrant(store)
        Else
            SilaOfflineLogin.RecordLicenceGrant(store, capture.Licence, capture.Grant.ConfirmedUtc,
                capture.Grant.TimeSource, capture.Grant.LicenceUntilUtc,
                capture.Grant.WarningDays, capture.Grant.BlockDays, capture.Machine)
        End If
        ' The licence answers used while this machine works offline.
        SilaOfflineLogin.RecordLicenceAnswers(store, capture.Answers)
    End Sub

    ''' <summary>Refresh the licence card over the live database in the background.</summary>
    ''' <remarks>The capture runs on the calling thread; the store write runs in the
    ''' background. Failures are only logged.</remarks>
    Public Shared Function RefreshLicenceCard() As Task
        Try
            ' A branch database is never taken offline.
            If SilaBranchMode.IsBranchDatabase Then Return Task.FromResult(0)
            Dim captured = CaptureLicenceCard()
            If captured Is Nothing Then Return Task.FromResult(0)
            Dim key = captured.CompanyKey
            Return Task.Run(Sub()
                                Try
                                    Dim reason As String = String.Empty
                                    Using open As VelratoOfflineStore = TryOpenStore(key, reason)
                                        If open Is Nothing Then Exit Sub
                                        WriteLicenceCard(open, captured)
                                    End Using
                                Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
                                    Trace.TraceWarning("SILA_DESKTOP_OFFLINE_LICENCE_CARD_REFRESH_FAILED " & ex.GetType().Name)
                                End Try
                            End Sub)
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Trace.TraceWarning("SILA_DESKTOP_OFFLINE_LICENCE_CARD_HOOK_FAILED " & ex.GetType().Name)
            Return Task.FromResult(0)
        End Try
    End Function

    ''' <summary>The licence facts of the routed company, captured while the live
    ''' database still answers.</summary>
    ''' <remarks>The facts are captured fresh each time they are needed rather than
    ''' cached.</remarks>
    Friend Shared Function CaptureLicenceFacts() As SilaOfflineLicenceFacts
        Try
            Dim product = Convert.ToString(SystemTypeName)
            If String.IsNullOrWhiteSpace(product) Then Return Nothing
            If SilaCloudRuntime.UsesManagedEntitlement Then
                Dim cloud = SilaCloudRuntime.SelectedCloudCompany
                Return New SilaOfflineLicenceFacts() With {
                    .Route = "cloud",
                    .Product = product,
                    .BusinessId = If(cloud Is Nothing, Guid.Empty, cloud.BusinessId)
                }
            End If
            Dim capture = SilaActivationRuntime.CaptureLicenseWork()
            If capture Is Nothing Then Return Nothing
            If capture.Route = SilaLicenseRoute.Legacy Then
                Return New SilaOfflineLicenceFacts() With {.Route = "legacy", .Product = product}
            End If
            If capture.Route = SilaLicenseRoute.Grouped AndAlso capture.Context IsNot Nothing Then
                Return New SilaOfflineLicenceFacts() With {
                    .Route = "grouped",
                    .BusinessId = capture.Context.BusinessId,
                    .AssociationId = capture.Context.AssociationId,
                    .Product = product
                }
            End If
            Return Nothing
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>The licence grant for the offline card: the trusted time confirmed
    ''' now and, where the licence has one, its end.</summary>
    ''' <remarks>A grant is captured only when the route's clock answers now and the
    ''' licence is currently allowed: the cloud's trusted time on the cloud route,
    ''' the licence clock on the legacy route. A perpetual licence carries no end.
    ''' Any other route, or a clock that cannot be read, gives no grant.</remarks>
    Friend Shared Function CaptureLicenceGrant(facts As SilaOfflineLicenceFacts) As LicenceGrantCapture
        Try
            If facts Is Nothing OrElse Not facts.IsComplete() Then Return Nothing
            Dim capture As New LicenceGrantCapture() With {
                .WarningDays = TelvaBex.GlobalVariables.LicenseOfflineWarningDays,
                .BlockDays = TelvaBex.GlobalVariables.LicenseOfflineBlockDays
            }
            Select Case facts.Route
                Case "cloud"
                    If Not SilaCloudRuntime.UsesManagedEntitlement OrElse
                       Not SilaCloudRuntime.CloudEntitlementAllowed Then Return Nothing
                    Dim cloud = SilaCloudRuntime.SelectedCloudCompany
                    If cloud Is Nothing OrElse cloud.BusinessId <> facts.BusinessId Then Return Nothing
                    Dim confirmed = SilaCloudRuntime.TrustedCloudUtc
                    If confirmed = DateTime.MaxValue OrElse confirmed = DateTime.MinValue Then Return Nothing
                    capture.ConfirmedUtc = confirmed
                    capture.TimeSource = "server"
                    If String.Equals(cloud.Lifecycle, "TrialActive", StringComparison.Ordinal) Then
                        If Not cloud.TrialExpiresUtc.HasValue Then Return Nothing
                        capture.LicenceUntilUtc = cloud.TrialExpiresUtc.Value.ToUniversalTime()
                    ElseIf String.Equals(cloud.Lifecycle, "Paid", StringComparison.Ordinal) Then
                        If String.Equals(cloud.LicenseKind, "Subscription", StringComparison.Ordinal) Then
                            If Not cloud.LicenseExpiresUtc.HasValue Then Return Nothing
                            capture.LicenceUntilUtc = cloud.LicenseExpiresUtc.Value.ToUniversalTime()
                        End If
                    Else
                        Return Nothing
                    End If
                Case "legacy"
                    Dim capture2 = SilaActivationRuntime.CaptureLicenseWork()
                    If capture2 Is Nothing OrElse capture2.Route <> SilaLicenseRoute.Legacy Then Return Nothing
                    Dim ruling = SilaActivationRuntime.EvaluateLocalLicense(Nothing)
                    If ruling Is Nothing OrElse Not ruling.IsAllowed Then Return Nothing
                    Dim confirmed = SilaActivationRuntime.EffectiveLicenseUtc()
                    If confirmed = DateTime.MinValue OrElse confirmed = DateTime.MaxValue Then Return Nothing
                    capture.ConfirmedUtc = confirmed
                    capture.TimeSource = "licence-clock"
                    Select Case VelratoClientLicenseState.ParseLicenseKind(
                            If(GlobalVariables.IsModernLicense, GlobalVariables.ModernLicenseKind,
                               GlobalVariables.ActivateionType))
                        Case LicenseKind.Perpetual
                        Case LicenseKind.Subscription, LicenseKind.Trial
                            If GlobalVariables.ActivationExpireDate <= DateTime.MinValue.AddDays(1) Then Return Nothing
                            capture.LicenceUntilUtc = GlobalVariables.ActivationExpireDate.ToUniversalTime()
                        Case Else
                            Return Nothing
                    End Select
                Case Else
                    Return Nothing
            End Select
            Return capture
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

#End Region

#Region "Licence decision seams"

    ''' <summary>The desktop's answers to the environment questions.</summary>
    Friend Shared Function LicenceEnvironment() As SilaOfflineLicenceEnvironment
        Return New SilaOfflineLicenceEnvironment() With {
            .LicenceRoot = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "SilaLic"),
            .AppCode = Convert.ToString(My.Settings.ApplicationName_).Trim(),
            .DeviceFingerprintProvider = Function() TelvaBex.SilaActivationRuntime.GetCurrentDeviceFingerprint(),
            .MachineHashProvider = Function() MachineHash(),
            .SilaProductName = Convert.ToString(VelratoName),
            .SavedStatePrecedesCloneMark =
                Function(savedState) SilaDeviceIdentity.SavedStatePrecedesCloneMark(SilaDeviceIdentity.CloneDetectedAtUtc, savedState)
        }
    End Function

    ''' <summary>Check the licence carried in an offline company card, with the
    ''' desktop's environment supplied as delegates. A refusal is logged and
    ''' returned with its display line.</summary>
    Public Shared Function CheckLicence(card As SilaOfflineCompanyCard) As SilaOfflineLicenceDecision
        Dim decision As SilaOfflineLicenceDecision
        Try
            decision = SilaOfflineLicence.Evaluate(card, LicenceEnvironment())
        Catch ex As Exception
            decision = SilaOfflineLicence.Refuse(SilaOfflineLicenceOutcome.NotVerifiable, "exception", Nothing)
        End Try
        If decision.Allowed Then Return decision
        LogLicenceRefusal(decision)
        Return SilaOfflineLicence.Refuse(decision.Outcome, decision.Reason,
            SilaOfflineLicence.RefusalLine(decision, card))
    End Function

    ''' <summary>Record a licence refusal in <see cref="VelratoActivationLog"/>, with a
    ''' code built from the refusal's reason.</summary>
    Friend Shared Sub LogLicenceRefusal(decision As SilaOfflineLicenceDecision)
        Try
            If decision Is Nothing OrElse decision.Allowed Then Exit Sub
            Dim code = "OFFLINE_" & Regex.Replace(If(decision.Reason, "unknown"), "[^A-Za-z0-9]", "_").ToUpperInvariant()
            VelratoActivationLog.Note("Offline", "SignIn", code, Nothing)
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Trace.TraceWarning("SILA_DESKTOP_OFFLINE_LICENCE_LOG_FAILED " & ex.GetType().Name)
        End Try
    End Sub

    ''' <summary>Where a licence refusal is shown when a move into the offline desk
    ''' is refused.</summary>
    Public Shared LicenceRefusalNotice As Action(Of String) = AddressOf ShowLicenceRefusal

    Private Shared Sub ShowLicenceRefusal(line As String)
        TelvaBex.VelratoOfflineDialogs.NoticeOne(Nothing, "العمل دون اتصال", line,
            TelvaBex.VelratoOfflineDialogs.DialogIcon.Information)
    End Sub

    ''' <summary>Send a signed-in user into the offline desk.</summary>
    ''' <remarks>The licence in the card is checked before the desk is opened; when
    ''' it is refused, the refusal is shown and the desk is not entered.</remarks>
    Public Shared Sub OpenDesk(session As SilaOfflineSession)
        If session Is Nothing Then Exit Sub
        If Not session.LicenceChecked Then
            Dim check = CheckLicence(session.Company)
            If Not check.Allowed Then
                Dim notice = LicenceRefusalNotice
                If notice IsNot Nothing Then notice.Invoke(check.Message)
                Exit Sub
            End If
            session.LicenceDaysLeft = check.DaysLeft
            session.LicenceChecked = True
        End If
        ' The offline desk's forms are not part of this edition; only a notice
        ' is shown.
        TelvaBex.VelratoOfflineDialogs.NoticeOne(Nothing, "العمل دون اتصال",
            "شاشات العمل دون اتصال غير مثبتة في هذه النسخة.",
            TelvaBex.VelratoOfflineDialogs.DialogIcon.Information)
    End Sub

#End Region

End Class
