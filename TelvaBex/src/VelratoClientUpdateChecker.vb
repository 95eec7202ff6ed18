' Decides when to ask the update server for a client update offer, and hands any offer to the main
' window. Start checks the environment, product and licence, and lets only its first call go
' ahead, using a lock and a flag. It stores the connection string and device identity in shared
' fields, then starts a background thread that waits 90 seconds and calls RunAutomaticCheck.
' RunAutomaticCheck keeps to a 24-hour interval and honours a per-version snooze, both held as
' round-trip UTC strings under a current-user registry key, then calls ShowOffer, which moves the
' dialogs onto the main form's thread. CheckNow and CheckPublicChannel are manual checks that
' return the offer to their caller instead.
Option Strict On
Option Explicit On

Imports System
Imports System.Globalization
Imports System.Threading
Imports Microsoft.Win32

Public NotInheritable Class VelratoClientUpdateChecker

    ''' <summary>
    ''' Current-user registry subkey holding the LastCheckUtc, SnoozeUntilUtc and SnoozedVersion
    ''' values, each written with the "O" round-trip format.
    ''' </summary>
    Private Const RegistryPath As String = "Software\TelvaBex\Update"
    Private Const SettingsColumnName As String = "AutoUpdateCheck"
    ''' <summary>
    ''' Minimum gap between automatic server checks, compared against LastCheckUtc in
    ''' RunAutomaticCheck.
    ''' </summary>
    Private Const CheckIntervalHours As Integer = 24
    Private Const SnoozeHours As Integer = 24
    ''' <summary>
    ''' Delay the background worker sleeps before its only automatic check.
    ''' </summary>
    Private Const StartupDelaySeconds As Integer = 90

    ''' <summary>
    ''' StartSync guards _started so only the first Start call past the licence gates goes further.
    ''' The flag is set before the settings and profile checks, so a Start that returns early still
    ''' blocks every later call.
    ''' </summary>
    Private Shared ReadOnly StartSync As New Object()
    Private Shared _started As Boolean

    ''' <summary>
    ''' Written once by Start and read by RunAutomaticCheck on the worker thread; RunAutomaticCheck
    ''' does nothing while either is unset.
    ''' </summary>
    Private Shared _connectionString As String
    Private Shared _identity As ZaldaTorDeviceIdentity

    ''' <summary> قناة التحديث العامة المفتوحة — لا تحتاج بوابة سيلا ولا رخصة (مسار تجريبي مؤقت). </summary>
    Public Const PublicManifestUrl As String = "https://updates.vendor.example/updates/desktop/manifest.json"

    Private Sub New()
    End Sub

    ''' <summary>
    ''' فحص يدوي من «فحص وتحديث» عبر «مدير خدمات سيلا».
    ''' يمرّر الرخصة والنسخة من الكلاينت المحلي فقط.
    ''' </summary>
    Public Shared Function CheckNow() As SilaClientUpdateOffer
        ' Any exception ends in Nothing, the same result as a non-product or an unconfigured
        ' profile; only the licence gate returns a distinct NOT_ELIGIBLE code.
        Try
            ' المنتجات غير سيلا لا تُفحص.
            If Not SilaUpdateProductPolicy.IsSilaProduct() Then Return Nothing

            ' شرطان للفحص اليدوي: الحزمة الميدوية نشطة (رخصة سحابية) + نوع الاشتراك خدمي (SS / اشتراك).
            If Not IsEligibleSubscriptionLicense() Then
                Return New SilaClientUpdateOffer With {.ResultCode = "NOT_ELIGIBLE"}
            End If

            ' Builds its own profile from ServerConnectionString instead of the shared field, so a
            ' manual check works even when Start never ran or returned early.
            Dim profile = ZaldaTorConnectionProfile.FromEnvironment(Convert.ToString(ServerConnectionString))
            If Not profile.IsConfigured Then Return Nothing

            Dim identity = BuildIdentity(
                Convert.ToString(My.Settings.ApplicationName_),
                Convert.ToString(GlobalVariables.ActivationKeyCode),
                Convert.ToString(GlobalVariables.MachineSerial),
                Convert.ToString(Application.ProductVersion))

            Dim offer = ZaldaTorSqlTransport.GetClientUpdate(profile.ConnectionString, identity, Convert.ToString(SystemTypeName))
            ' The check time is recorded whether or not an offer came back, which also pushes the
            ' next automatic check 24 hours later.
            WriteLastCheckUtc(DateTime.UtcNow)
            If offer IsNot Nothing AndAlso offer.IsOffer Then
                ' الفاحص اليدوي لا يخضع للإرجاء 24 ساعة (آخر إرجاء) — التحديث الفوري للمالك هو المقصود.
            End If
            Return offer
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary> هل المستخدم الحالي فريق سيلا (المسؤول)؟</summary>
    Public Shared Function IsVelratoTeamAdministrator() As Boolean
        ' True only when CurrentUserNumber returns 0.
        Return VelratoWorkspaceAuthorizationService.CurrentUserNumber() = 0
    End Function

    ''' <summary>
    ''' فحص يدوي مباشر وفوري من الإنترنت (قناة التحديث العامة المفتوحة) — بدون رخصة
    ''' ودون قاعدة النظام. مسار تجريبي مؤقت لفريق سيلا: يجلب التارأة من <see cref="PublicManifestUrl"/>
    ''' ويقارن رقم إصدارها بنسخة التطبيق الحالية ليظهر العرض فوراً عبر نفس مسار الإظهار.
    ''' </summary>
    Public Shared Function CheckPublicChannel() As SilaClientUpdateOffer
        Try
            Dim payload As Byte() = Nothing
            ' Download is capped at 8388608 bytes (8 × 1024 × 1024); a failed download or parse
            ' returns Nothing rather than an offer.
            If Not SilaClientUpdateChannel.TryDownloadBytes(PublicManifestUrl, 8388608L, payload) Then Return Nothing
            Dim manifest As SilaClientUpdateManifest = Nothing
            Dim reason As String = Nothing
            If Not SilaClientUpdateChannel.TryParseManifest(payload, manifest, reason) Then Return Nothing

            Dim remoteVersion As Version = Nothing
            Dim currentVersion As Version = Nothing
            ' Both versions must parse as System.Version, or the result is Nothing.
            If Not Version.TryParse(manifest.Version, remoteVersion) OrElse Not Version.TryParse(Application.ProductVersion, currentVersion) Then Return Nothing

            ' Example: manifest 2.4.1 against app 2.4.0 gives a positive comparison and an OK
            ' offer; 2.4.0 against 2.4.0 gives 0, so the result is UP_TO_DATE. Note that "2.4"
            ' compares below "2.4.0" because a missing build number counts as -1.
            If remoteVersion.CompareTo(currentVersion) <= 0 Then
                Return New SilaClientUpdateOffer With {.ResultCode = "UP_TO_DATE", .Version = manifest.Version}
            End If

            ' Setup and files URLs are fixed here rather than read from the manifest; a null
            ' MinimumClientVersion becomes an empty string.
            Return New SilaClientUpdateOffer With {
                .ResultCode = "OK",
                .Version = manifest.Version,
                .ManifestUrl = PublicManifestUrl,
                .SetupUrl = "https://www.dropbox.com/scl/fi/FILE_ID_PLACEHOLDER/TelvaBex-Setup.exe?rlkey=RLKEY_PLACEHOLDER&dl=1",
                .FilesUrl = "https://www.dropbox.com/scl/fi/FILE_ID_PLACEHOLDER/TelvaBex-Files.rar?rlkey=RLKEY_PLACEHOLDER&dl=1",
                .RequiresFullSetup = manifest.RequiresFullSetup,
                .MinimumClientVersion = If(manifest.MinimumClientVersion, ""),
                .NotesAr = "فحص فريق سيلا: الإصدار المنشور على قناة التحديث العامة."
            }
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>شرط الفحص: الحزمة الميدوية نشطة + نوع الاشتراك خدمي (Subscription/SS)
    ''' + اشتراك غير منتهٍ. تاريخ انتهاء لا يتجاوز <c>MinDate+1</c> يعني اشتراكاً بلا انتهاء.</summary>
    Public Shared Function IsEligibleSubscriptionLicense() As Boolean
        If Not GlobalVariables.IsModernLicense Then Return False
        If Not String.Equals(GlobalVariables.ModernLicenseKind, "Subscription", StringComparison.OrdinalIgnoreCase) Then Return False
        ' تاريخ انتهاء فعلي (بعد MinDate+1) وقد انقضى → اشتراك منتهٍ، دون فحص تحديثات.
        If GlobalVariables.ActivationExpireDate > DateTime.MinValue.AddDays(1) AndAlso
           GlobalVariables.ActivationExpireDate <= DateTime.Now Then Return False
        Return True
    End Function

    ''' <summary>
    ''' The gates run in order: headless host, branch database, product, then licence. All of them
    ''' come before the lock, so a call turned away here does not set _started.
    ''' </summary>
    Public Shared Sub Start(activationConnectionString As String, appCode As String, activationCode As String, legacyFingerprint As String, clientVersion As String)
        Try
            If SilaHeadlessCompanyHost.IsHeadless Then Return
            If SilaBranchMode.IsBranchDatabase Then Return

            ' المنتجات غير سيلا لا تُفحص.
            If Not SilaUpdateProductPolicy.IsSilaProduct() Then Return
            ' شرط كامل: نسخة سحابية + اشتراك خدمي (Subscription/SS) + اشتراك غير منتهي.
            If Not IsEligibleSubscriptionLicense() Then Return
            SyncLock StartSync
                If _started Then Return
                _started = True

                ' A disabled setting returns after _started is already True, so automatic checks
                ' stay off for the rest of the process.
                If Not ResolveEnabled(ProgDr) Then Return

                Dim profile = ZaldaTorConnectionProfile.FromEnvironment(activationConnectionString)
                _connectionString = If(profile.IsConfigured, profile.ConnectionString, Nothing)
                If String.IsNullOrEmpty(_connectionString) Then Return

                _identity = BuildIdentity(appCode, activationCode, legacyFingerprint, clientVersion)
                ' A background thread, so it never keeps the process alive on exit.
                Dim worker = New Thread(AddressOf DeferredCheckWorker) With {
                    .IsBackground = True,
                    .Name = "VelratoClientUpdateChecker"
                }
                worker.Start()
            End SyncLock
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' يحدّد تفعيل الفحص التلقائي من عمود <c>AutoUpdateCheck</c> في صف الإعدادات؛
    ''' غياب العمود أو قيمته الفارغة يعني التفعيل.
    ''' </summary>
    Public Shared Function ResolveEnabled(settings As DataRow) As Boolean
        ' A null row, a missing column or a DBNull value all mean enabled. Otherwise any non-zero
        ' integer enables the check: 0 gives False, 1 gives True. A non-numeric value throws, and
        ' Start's Catch then ends without a check.
        If settings Is Nothing OrElse Not settings.Table.Columns.Contains(SettingsColumnName) Then Return True
        If settings.IsNull(SettingsColumnName) Then Return True
        Return Convert.ToInt32(settings(SettingsColumnName), CultureInfo.InvariantCulture) <> 0
    End Function

    Public Shared Sub Snooze(version As String)
        Try
            Using key = Registry.CurrentUser.CreateSubKey(RegistryPath)
                If key IsNot Nothing Then
                    ' The snooze ends 24 hours after the click. The version is stored alongside it
                    ' so only that exact version is suppressed.
                    key.SetValue("SnoozeUntilUtc", DateTime.UtcNow.AddHours(SnoozeHours).ToString("O", CultureInfo.InvariantCulture))
                    key.SetValue("SnoozedVersion", If(version, String.Empty))
                End If
            End Using
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Returns without contacting the server until Start has stored both shared fields.
    ''' </summary>
    Friend Shared Sub RunAutomaticCheck()
        Try
            If _identity Is Nothing OrElse String.IsNullOrEmpty(_connectionString) Then Return

            Dim lastCheck = ReadDateValue("LastCheckUtc")
            ' Example: a last check 10 hours ago returns here, while 25 hours ago proceeds. A
            ' missing or unparseable value always proceeds.
            If lastCheck.HasValue AndAlso DateTime.UtcNow - lastCheck.Value < TimeSpan.FromHours(CheckIntervalHours) Then Return

            Dim offer = ZaldaTorSqlTransport.GetClientUpdate(_connectionString, _identity, Convert.ToString(SystemTypeName))
            ' Recorded before the offer is inspected, so an empty or failed answer still counts as
            ' this interval's check.
            WriteLastCheckUtc(DateTime.UtcNow)
            If offer Is Nothing OrElse Not offer.IsOffer Then Return

            Dim snoozeUntil = ReadDateValue("SnoozeUntilUtc")
            Dim snoozedVersion = ReadTextValue("SnoozedVersion")
            ' Both conditions must hold for the snooze to apply: it is unexpired and the stored
            ' version matches the offered one ordinally. A newer version is shown at once even
            ' during a snooze.
            If snoozeUntil.HasValue AndAlso snoozeUntil.Value > DateTime.UtcNow AndAlso
               String.Equals(snoozedVersion, offer.Version, StringComparison.Ordinal) Then Return

            ShowOffer(offer, True)
        Catch
        End Try
    End Sub


    ''' <summary>
    ''' Looks for the first open FrmMain; without one, or if it is disposed, the offer is dropped
    ''' silently.
    ''' </summary>
    Friend Shared Sub ShowOffer(offer As SilaClientUpdateOffer, allowSnooze As Boolean)
        Dim main As Form = Nothing
        Try
            For Each openForm As Form In Application.OpenForms
                If TypeOf openForm Is FrmMain Then
                    main = openForm
                    Exit For
                End If
            Next
        Catch
        End Try
        If main Is Nothing OrElse main.IsDisposed Then Return

        Try
            ' BeginInvoke posts the dialogs to the main form's UI thread, because
            ' RunAutomaticCheck runs on the worker thread; this method returns without waiting for
            ' the user.
            main.BeginInvoke(New Action(
                Sub()
                    Try
                        Using updateForm As _
                            New FrmUpdateOffer(offer)

                            VelratoFormPlacement.CenterOnOwner(
                                updateForm,
                                main,
                                False)

                            ' OK opens the download dialog for the same offer. Any other result
                            ' snoozes only when the caller allowed it and the dialog reports a
                            ' snooze request.
                            If updateForm.ShowDialog(main) =
                               DialogResult.OK Then

                                Using downloadForm As New FrmDownload With {
                                        .Offer = offer
                                    }

                                    VelratoFormPlacement.CenterOnOwner(
                                        downloadForm,
                                        main,
                                        False)

                                    downloadForm.ShowDialog(main)
                                End Using

                            ElseIf allowSnooze AndAlso
                                   updateForm.SnoozeRequested Then

                                Snooze(offer.Version)
                            End If
                        End Using
                    Catch
                    End Try
                End Sub))
        Catch
        End Try
    End Sub

    Friend Shared Sub EnqueueWebServerUpdate(webServerManifestUrl As String)
        Try
            ' Nothing is queued for a blank URL, a missing OBJ or SQLconn, or an empty connection
            ' string, and enqueue errors are swallowed.
            If String.IsNullOrWhiteSpace(webServerManifestUrl) Then Return

            If OBJ Is Nothing OrElse OBJ.SQLconn Is Nothing Then Return
            Dim connectionString = OBJ.SQLconn.ConnectionString

            If String.IsNullOrEmpty(connectionString) Then Return

            VelratoServiceJobRepository.Enqueue(
                connectionString,
                "webserver.update",
                webServerManifestUrl,
                Nothing,
                CByte(1),
                Nothing,
                SilaMainDeviceIdentity.MachineName)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' If the sleep is interrupted, the worker exits without checking.
    ''' </summary>
    Private Shared Sub DeferredCheckWorker()
        Try
            Thread.Sleep(TimeSpan.FromSeconds(StartupDelaySeconds))
        Catch
            Return
        End Try

        RunAutomaticCheck()
    End Sub

    ''' <summary>
    ''' The device fingerprint goes through SilaDeviceIdentity.AcceptedOr with the legacy value; the
    ''' device name always comes from Environment.MachineName.
    ''' </summary>
    Private Shared Function BuildIdentity(appCode As String, activationCode As String, legacyFingerprint As String, clientVersion As String) As ZaldaTorDeviceIdentity
        Return New ZaldaTorDeviceIdentity With {
            .AppCode = appCode,
            .ActivationCode = activationCode,
            .DeviceFingerprint = SilaDeviceIdentity.AcceptedOr(legacyFingerprint),
            .DeviceName = Environment.MachineName,
            .ClientVersion = clientVersion
        }
    End Function

    Private Shared Sub WriteLastCheckUtc(value As DateTime)
        Try
            Using key = Registry.CurrentUser.CreateSubKey(RegistryPath)
                If key IsNot Nothing Then key.SetValue("LastCheckUtc", value.ToString("O", CultureInfo.InvariantCulture))
            End Using
        Catch
        End Try
    End Sub

    Private Shared Function ReadDateValue(name As String) As DateTime?
        Try
            Using key = Registry.CurrentUser.OpenSubKey(RegistryPath, False)
                If key Is Nothing Then Return Nothing
                Dim raw = Convert.ToString(key.GetValue(name), CultureInfo.InvariantCulture)
                If String.IsNullOrEmpty(raw) Then Return Nothing
                Dim value As DateTime
                ' RoundtripKind restores the Kind written by "O", so a UTC value comes back as UTC
                ' for comparison with DateTime.UtcNow. A missing key, a missing value or a
                ' different format yields Nothing, which callers treat as no record.
                If Not DateTime.TryParseExact(raw, "O", CultureInfo.InvariantCulture, DateTimeStyles.RoundtripKind, value) Then Return Nothing
                Return value
            End Using
        Catch
            Return Nothing
        End Try
    End Function

    Private Shared Function ReadTextValue(name As String) As String
        Try
            Using key = Registry.CurrentUser.OpenSubKey(RegistryPath, False)
                If key Is Nothing Then Return Nothing
                ' A missing value converts to an empty string, which never equals a real offered
                ' version.
                Return Convert.ToString(key.GetValue(name), CultureInfo.InvariantCulture)
            End Using
        Catch
            Return Nothing
        End Try
    End Function
End Class
