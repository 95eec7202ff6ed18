' Wires the device's prayer-time features together: it picks a writable folder for per-device
' state, loads the signed package, reads company settings from the database, merges company and
' device choices into effective settings, and keeps a notification scheduler running on them.
' InitializeAsync must run first, since it creates the state store, package service, update client
' and scheduler. Every change to settings, device state or the package follows the same path:
' recalculate effective settings, restart the scheduler, raise SnapshotChanged. Shared mutable
' fields are read and written under _syncRoot. Dispose cancels one token that stops the background
' update loop and any pending settings load.
Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Reflection
Imports System.Security
Imports System.Threading
Imports Newtonsoft.Json

Public NotInheritable Class VelratoReligiousRuntimeService
    Implements IDisposable

    ''' <summary>
    ''' Fixed +2 hour offset that GetDaySnapshot converts its input time to before asking for the
    ''' day's data.
    ''' </summary>
    Private Shared ReadOnly LibyaOffset As TimeSpan = TimeSpan.FromHours(2)

    Private ReadOnly _applicationName As String
    Private ReadOnly _serverName As String
    Private ReadOnly _databaseName As String
    Private ReadOnly _connectionString As String
    Private ReadOnly _applicationDirectory As String
    Private ReadOnly _userId As Integer
    ''' <summary>
    ''' Guards _initialized, _companySettings, _effectiveSettings, _sessionSoundMuted,
    ''' _schedulerDiagnostic and _settingsRepository across the UI thread and background
    ''' continuations.
    ''' </summary>
    Private ReadOnly _syncRoot As New Object
    ''' <summary>
    ''' Cancelled in Dispose, which ends RunUpdateLoopAsync, makes LoadCompanySettingsAsync drop its
    ''' result, and cancels a waiting CheckForUpdatesAsync.
    ''' </summary>
    Private ReadOnly _cancellation As New CancellationTokenSource()
    ''' <summary>
    ''' Count of one, so the daily loop and a manual CheckForUpdatesAsync never run an update check
    ''' at the same time.
    ''' </summary>
    Private ReadOnly _updateGate As New SemaphoreSlim(1, 1)

    Private _stateStore As VelratoReligiousDeviceStateStore
    Private _settingsRepository As SilaReligiousSettingsRepository
    Private _packageService As SilaReligiousPackageService
    Private _updateClient As VelratoReligiousUpdateClient
    Private _scheduleService As SilaReligiousScheduleService
    Private _httpClient As HttpClient
    Private _companySettings As New SilaReligiousCompanySettings()
    Private _effectiveSettings As New SilaReligiousEffectiveSettings()
    Private _deviceState As New VelratoReligiousDeviceState()
    Private _initialized As Boolean
    Private _disposed As Boolean
    ''' <summary>
    ''' Seeded from the stored device state in InitializeAsync, then replaced by the flag from each
    ''' accepted update manifest. While true, RestartScheduler leaves the scheduler stopped.
    ''' </summary>
    Private _emergencyNotificationsDisabled As Boolean
    Private _schedulerDiagnostic As String
    ''' <summary>
    ''' Held only in memory for this instance. It is never written to the state store.
    ''' </summary>
    Private _sessionSoundMuted As Boolean

    Public Event SnapshotChanged(sender As Object, e As EventArgs)
    Public Event NotificationDue(sender As Object, scheduledEvent As SilaReligiousScheduledEvent)
    Public Event DiagnosticChanged(sender As Object, message As String)

    ''' <summary>
    ''' Null inputs become defaults before trimming: a missing application name becomes "TelvaBex",
    ''' a missing directory becomes the AppDomain base directory, and the rest become empty strings.
    ''' </summary>
    Public Sub New(applicationName As String, serverName As String, databaseName As String, connectionString As String, applicationDirectory As String, userId As Integer)
        _applicationName = If(applicationName, "TelvaBex").Trim()
        _serverName = If(serverName, String.Empty).Trim()
        _databaseName = If(databaseName, String.Empty).Trim()
        _connectionString = If(connectionString, String.Empty).Trim()
        _applicationDirectory = If(applicationDirectory, AppDomain.CurrentDomain.BaseDirectory).Trim()
        _userId = userId
    End Sub

    Public ReadOnly Property IsInitialized As Boolean
        Get
            SyncLock _syncRoot
                Return _initialized
            End SyncLock
        End Get
    End Property

    ''' <summary>
    ''' Returns a copy, so callers cannot change the stored settings. The session mute is applied on
    ''' top of the stored value: a stored NotificationSound of True with the session muted yields
    ''' False, while the stored value stays True.
    ''' </summary>
    Public ReadOnly Property EffectiveSettings As SilaReligiousEffectiveSettings
        Get
            SyncLock _syncRoot
                Dim settings = CopyEffectiveSettings(_effectiveSettings)
                settings.NotificationSound = settings.NotificationSound AndAlso Not _sessionSoundMuted
                Return settings
            End SyncLock
        End Get
    End Property

    Public ReadOnly Property SessionSoundMuted As Boolean
        Get
            SyncLock _syncRoot
                Return _sessionSoundMuted
            End SyncLock
        End Get
    End Property

    ''' <summary>
    ''' Exits without raising SnapshotChanged when the value does not change. The event is raised
    ''' after the lock is released, so handlers can read the other locked properties.
    ''' </summary>
    Public Sub SetSessionSoundMuted(muted As Boolean)
        ThrowIfDisposed()
        SyncLock _syncRoot
            If _sessionSoundMuted = muted Then Return
            _sessionSoundMuted = muted
        End SyncLock

        RaiseEvent SnapshotChanged(Me, EventArgs.Empty)
    End Sub

    Public ReadOnly Property CompanySettings As SilaReligiousCompanySettings
        Get
            SyncLock _syncRoot
                Return CopyCompanySettings(_companySettings)
            End SyncLock
        End Get
    End Property

    ''' <summary>
    ''' Reads the store on every call rather than returning _deviceState. Before InitializeAsync it
    ''' returns a fresh default state.
    ''' </summary>
    Public ReadOnly Property DeviceState As VelratoReligiousDeviceState
        Get
            Return If(_stateStore Is Nothing, New VelratoReligiousDeviceState(), _stateStore.Load())
        End Get
    End Property

    Public ReadOnly Property ActivePackage As SilaReligiousPackage
        Get
            Return If(_packageService Is Nothing, Nothing, _packageService.ActivePackage)
        End Get
    End Property

    Public ReadOnly Property PackageHealth As SilaReligiousPackageHealth
        Get
            Return If(_packageService Is Nothing, New SilaReligiousPackageHealth(), _packageService.Health)
        End Get
    End Property

    ''' <summary>
    ''' Skips null entries and sorts by NameAr with the current culture. With no active package it
    ''' returns an empty list, so RecalculateEffectiveSettings then resolves with no city codes.
    ''' </summary>
    Public ReadOnly Property Cities As List(Of SilaReligiousCity)
        Get
            Dim package = ActivePackage
            If package Is Nothing Then Return New List(Of SilaReligiousCity)()
            Return package.Cities _
                .Where(Function(item) item IsNot Nothing) _
                .OrderBy(Function(item) item.NameAr, StringComparer.CurrentCulture) _
                .ToList()
        End Get
    End Property

    ''' <summary>
    ''' Tries the machine-wide ProgramData folder, then the per-user LocalAppData folder, then the
    ''' temp folder. Only access, IO and security errors move on to the next location; any other
    ''' exception propagates. The temp attempt has no catch, and it raises a diagnostic because
    ''' settings saved there last only for the session.
    ''' </summary>
    Private Function CreateStateStore() As VelratoReligiousDeviceStateStore
        Dim localProgramData = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
        Try
            Return New VelratoReligiousDeviceStateStore(
                VelratoReligiousDeviceStateStore.BuildContextDirectory(localProgramData, _applicationName, _serverName, _databaseName))
        Catch exception As Exception When TypeOf exception Is UnauthorizedAccessException OrElse TypeOf exception Is IOException OrElse TypeOf exception Is SecurityException
            Trace.WriteLine("Religious ProgramData storage is unavailable: " & exception.ToString())
        End Try

        Dim localAppData = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
        Try
            Return New VelratoReligiousDeviceStateStore(
                VelratoReligiousDeviceStateStore.BuildContextDirectory(localAppData, _applicationName, _serverName, _databaseName))
        Catch exception As Exception When TypeOf exception Is UnauthorizedAccessException OrElse TypeOf exception Is IOException OrElse TypeOf exception Is SecurityException
            Trace.WriteLine("Religious LocalAppData storage is unavailable: " & exception.ToString())
        End Try

        Dim temporaryDirectory = Path.Combine(Path.GetTempPath(), "VelratoReligiousSession")
        RaiseDiagnostic("سيتم حفظ إعدادات مواقيت الصلاة لهذه الجلسة فقط.")
        Return New VelratoReligiousDeviceStateStore(
            VelratoReligiousDeviceStateStore.BuildContextDirectory(temporaryDirectory, _applicationName, _serverName, _databaseName))
    End Function

    ''' <summary>
    ''' The state store is created first because the package service, update client and scheduler
    ''' all receive it. At this point _companySettings is still the default instance, because the
    ''' database load starts only at the end of this method.
    ''' </summary>
    Public Async Function InitializeAsync() As Task
        ThrowIfDisposed()
        _stateStore = CreateStateStore()
        _deviceState = _stateStore.Load()
        _emergencyNotificationsDisabled = _deviceState.EmergencyReligiousNotificationsDisabled

        Dim publicKeys = SilaReligiousTrustedKeys.GetPublicKeys()
        _packageService = New SilaReligiousPackageService(
            _stateStore,
            publicKeys,
            Nothing,
            AllowDevelopmentPackages(),
            GetClientVersion(),
            Nothing,
            AddressOf SilaReligiousEmbeddedBootstrap.OpenStream)
        Await _packageService.InitializeAsync(New SilaReligiousCompanyContext With {
            .ApplicationName = _applicationName,
            .ServerName = _serverName,
            .DatabaseName = _databaseName,
            .CompanyCityCode = _companySettings.CityCode
        }).ConfigureAwait(False)

        Dim handler = New HttpClientHandler() With {
            .AutomaticDecompression = DecompressionMethods.GZip Or DecompressionMethods.Deflate
        }
        _httpClient = New HttpClient(handler) With {
            .Timeout = TimeSpan.FromSeconds(10)
        }
        _httpClient.DefaultRequestHeaders.UserAgent.ParseAdd("TelvaBex-Religious/1.0")
        ' ORs TLS 1.2 into the process-wide protocol flags, so protocols that were already enabled
        ' stay enabled.
        ServicePointManager.SecurityProtocol = ServicePointManager.SecurityProtocol Or SecurityProtocolType.Tls12
        ' The update client and scheduler get lambdas instead of a package object, so they always
        ' read the package service's current ActivePackage, even after an update reinitializes it.
        _updateClient = New VelratoReligiousUpdateClient(
            New Uri("https://updates.example/religious/v1/"),
            _httpClient,
            _stateStore,
            publicKeys,
            Function() _packageService.ActivePackage,
            AllowDevelopmentPackages(),
            GetClientVersion(),
            Function() DateTimeOffset.UtcNow)
        _scheduleService = New SilaReligiousScheduleService(
            Function() _packageService.ActivePackage,
            _stateStore,
            AddressOf HandleNotificationDue,
            Function() DateTimeOffset.UtcNow)
        AddHandler _scheduleService.DiagnosticChanged, AddressOf HandleSchedulerDiagnostic

        ' Effective settings are resolved before _initialized is set and before the scheduler
        ' starts, because RestartScheduler reads them.
        RecalculateEffectiveSettings()
        SyncLock _syncRoot
            _initialized = True
        End SyncLock

        RestartScheduler()
        RaiseEvent SnapshotChanged(Me, EventArgs.Empty)
        ' Both tasks are started without Await, so InitializeAsync returns before company settings
        ' load and before the first update check, which waits 30 seconds.
        LoadCompanySettingsAsync(_cancellation.Token)
        RunUpdateLoopAsync(_cancellation.Token)
    End Function

    ''' <summary>
    ''' With a blank connection string it returns at once and _settingsRepository stays Nothing, so
    ''' SaveCompanySettings later throws InvalidOperationException. The schema check and load run on
    ''' the thread pool so the database calls do not block the caller.
    ''' </summary>
    Private Async Function LoadCompanySettingsAsync(cancellationToken As CancellationToken) As Task
        Dim repository As SilaReligiousSettingsRepository = Nothing
        If String.IsNullOrWhiteSpace(_connectionString) Then Return
        repository = New SilaReligiousSettingsRepository(_connectionString)

        Try
            Dim settings As SilaReligiousCompanySettings = Await Task.Run(Function()
                                                                              repository.EnsureSchema()
                                                                              Return repository.Load()
                                                                          End Function, cancellationToken).ConfigureAwait(False)
            ' A result that arrives after Dispose or cancellation is discarded instead of being
            ' applied.
            If _disposed OrElse cancellationToken.IsCancellationRequested Then Return

            SyncLock _syncRoot
                _settingsRepository = repository
                _companySettings = CopyCompanySettings(settings)
            End SyncLock

            RecalculateEffectiveSettings()
            RestartScheduler()
            RaiseEvent SnapshotChanged(Me, EventArgs.Empty)
        Catch ex As OperationCanceledException
        Catch ex As Exception
            Trace.WriteLine("Religious settings initialization failed: " & ex.ToString())
            RaiseDiagnostic("تعذر تحميل إعدادات مواقيت الصلاة.")
        End Try
    End Function

    ''' <summary>
    ''' The input is converted to LibyaOffset first, so 10:00 UTC becomes 12:00 +02:00. Without a
    ''' package service, the snapshot factory still builds a result from null inputs.
    ''' </summary>
    Public Function GetDaySnapshot(libyaNow As DateTimeOffset) As SilaReligiousDaySnapshot
        Dim packageService = _packageService
        Dim settings = EffectiveSettings
        Dim snapshot = If(packageService Is Nothing, SilaReligiousSnapshotFactory.Create(Nothing, Nothing, libyaNow.ToOffset(LibyaOffset)),
                          packageService.GetDaySnapshot(settings.CityCode, libyaNow.ToOffset(LibyaOffset)))
        Dim schedulerDiagnostic As String
        SyncLock _syncRoot
            schedulerDiagnostic = _schedulerDiagnostic
        End SyncLock
        ' A non-blank scheduler diagnostic overwrites the snapshot's health error. A blank one,
        ' stored when the scheduler clears its message, leaves the package's own error in place.
        If snapshot IsNot Nothing AndAlso snapshot.Health IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(schedulerDiagnostic) Then
            snapshot.Health.LastError = schedulerDiagnostic
        End If
        Return snapshot
    End Function

    ''' <summary>
    ''' Saves to the database before touching memory. If Save throws, the in-memory settings and the
    ''' scheduler stay as they were. The copy keeps later changes to the caller's object from
    ''' leaking in.
    ''' </summary>
    Public Sub SaveCompanySettings(settings As SilaReligiousCompanySettings)
        ThrowIfDisposed()
        If settings Is Nothing Then Throw New ArgumentNullException(NameOf(settings))
        Dim repository = _settingsRepository
        If repository Is Nothing Then Throw New InvalidOperationException("إعدادات الشركة غير متاحة حالياً.")
        repository.Save(settings)
        SyncLock _syncRoot
            _companySettings = CopyCompanySettings(settings)
        End SyncLock
        RecalculateEffectiveSettings()
        RestartScheduler()
        RaiseEvent SnapshotChanged(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Must run after InitializeAsync has created the store. Only these five fields are copied onto
    ''' the latest stored state inside UpdateAtomically, so other stored fields, such as the
    ''' emergency flag, are kept.
    ''' </summary>
    Public Sub SaveDeviceSettings(state As VelratoReligiousDeviceState)
        ThrowIfDisposed()
        If state Is Nothing Then Throw New ArgumentNullException(NameOf(state))
        _deviceState = _stateStore.UpdateAtomically(Sub(latest)
                                                        latest.CityOverrideCode = state.CityOverrideCode
                                                        latest.MutePrayerNotifications = state.MutePrayerNotifications
                                                        latest.MuteDailyContentNotifications = state.MuteDailyContentNotifications
                                                        latest.MuteOccasionNotifications = state.MuteOccasionNotifications
                                                        latest.SoundEnabled = state.SoundEnabled
                                                    End Sub)
        RecalculateEffectiveSettings()
        RestartScheduler()
        RaiseEvent SnapshotChanged(Me, EventArgs.Empty)
    End Sub

    Public Sub Reschedule(reason As String)
        If _scheduleService Is Nothing Then Return
        _scheduleService.Reschedule(reason)
    End Sub

    ''' <summary>
    ''' Combines company settings, freshly loaded device state and the city codes of the active
    ''' package. The resolved object replaces the previous one under the lock.
    ''' </summary>
    Private Sub RecalculateEffectiveSettings()
        Dim cityCodes = Cities.Select(Function(item) item.Code)
        Dim resolved = SilaReligiousSettingsResolver.Resolve(_companySettings, _stateStore.Load(), cityCodes)
        SyncLock _syncRoot
            _effectiveSettings = resolved
        End SyncLock
    End Sub

    ''' <summary>
    ''' Always stops first, so a change that turns notifications off leaves the scheduler stopped.
    ''' It starts again only when no emergency stop is in force, the panel is enabled and a city
    ''' code has been resolved.
    ''' </summary>
    Private Sub RestartScheduler()
        If _scheduleService Is Nothing Then Return
        _scheduleService.Stop()
        Dim settings = EffectiveSettings
        If _emergencyNotificationsDisabled OrElse Not settings.PanelEnabled OrElse String.IsNullOrWhiteSpace(settings.CityCode) Then Return
        _scheduleService.Start(_userId, settings.CityCode, settings.ToNotificationPreferences())
    End Sub

    ''' <summary>
    ''' Dropped after Dispose so no notification reaches subscribers of a disposed service.
    ''' </summary>
    Private Sub HandleNotificationDue(scheduledEvent As SilaReligiousScheduledEvent)
        If scheduledEvent Is Nothing OrElse _disposed Then Return
        RaiseEvent NotificationDue(Me, scheduledEvent)
    End Sub

    ''' <summary>
    ''' Null becomes an empty string so GetDaySnapshot treats it as cleared. DiagnosticChanged fires
    ''' only for non-blank text, but SnapshotChanged always fires so views refresh their health
    ''' display.
    ''' </summary>
    Private Sub HandleSchedulerDiagnostic(message As String)
        If _disposed Then Return
        SyncLock _syncRoot
            _schedulerDiagnostic = If(message, String.Empty)
        End SyncLock
        If Not String.IsNullOrWhiteSpace(message) Then RaiseDiagnostic(message)
        RaiseEvent SnapshotChanged(Me, EventArgs.Empty)
    End Sub

    Private Sub RaiseDiagnostic(message As String)
        RaiseEvent DiagnosticChanged(Me, message)
    End Sub

    ''' <summary>
    ''' Always False here, so both the package service and the update client are given False.
    ''' </summary>
    Private Shared Function AllowDevelopmentPackages() As Boolean
        Return False
    End Function
    Private Shared Function GetClientVersion() As Version
        Dim assembly = GetType(VelratoReligiousRuntimeService).Assembly
        Dim fileVersion As Version = Nothing
        If Version.TryParse(FileVersionInfo.GetVersionInfo(assembly.Location).FileVersion, fileVersion) Then Return fileVersion
        Return assembly.GetName().Version
    End Function

    Private Shared Function CopyCompanySettings(source As SilaReligiousCompanySettings) As SilaReligiousCompanySettings
        If source Is Nothing Then Return New SilaReligiousCompanySettings()
        Return New SilaReligiousCompanySettings With {
            .PanelEnabled = source.PanelEnabled,
            .CityCode = source.CityCode,
            .PrayerNotifications = source.PrayerNotifications,
            .DailyContentNotifications = source.DailyContentNotifications,
            .OccasionNotifications = source.OccasionNotifications,
            .NotificationSound = source.NotificationSound
        }
    End Function

    Private Shared Function CopyEffectiveSettings(source As SilaReligiousEffectiveSettings) As SilaReligiousEffectiveSettings
        If source Is Nothing Then Return New SilaReligiousEffectiveSettings()
        Return New SilaReligiousEffectiveSettings With {
            .PanelEnabled = source.PanelEnabled,
            .CityCode = source.CityCode,
            .PrayerNotifications = source.PrayerNotifications,
            .DailyContentNotifications = source.DailyContentNotifications,
            .OccasionNotifications = source.OccasionNotifications,
            .NotificationSound = source.NotificationSound
        }
    End Function

    Private Sub ThrowIfDisposed()
        If _disposed Then Throw New ObjectDisposedException(NameOf(VelratoReligiousRuntimeService))
    End Sub

    ''' <summary>
    ''' Repeat calls return early. Cancelling before disposing the token source lets waiting tasks
    ''' see cancellation rather than a disposed source.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If _disposed Then Return
        _disposed = True
        _cancellation.Cancel()
        If _scheduleService IsNot Nothing Then
            RemoveHandler _scheduleService.DiagnosticChanged, AddressOf HandleSchedulerDiagnostic
            _scheduleService.Dispose()
        End If
        If _httpClient IsNot Nothing Then _httpClient.Dispose()
        _cancellation.Dispose()
    End Sub

    ''' <summary>
    ''' Before InitializeAsync, it returns a result with an error message instead of throwing.
    ''' Waiting on the gate uses the service's own token, so a call still waiting when Dispose runs
    ''' ends with OperationCanceledException.
    ''' </summary>
    Public Async Function CheckForUpdatesAsync(force As Boolean) As Task(Of VelratoReligiousUpdateResult)
        ThrowIfDisposed()
        If _updateClient Is Nothing Then
            Return New VelratoReligiousUpdateResult With {
                .ErrorMessage = "خدمة تحديث الحزمة الدينية غير مهيأة."
            }
        End If

        Await _updateGate.WaitAsync(_cancellation.Token).ConfigureAwait(False)
        Try
            Dim result = Await _updateClient.CheckForUpdatesAsync(force, _cancellation.Token).ConfigureAwait(False)
            ' Stays False when the manifest is rejected, so only an accepted manifest can change
            ' the emergency flag or restart the scheduler.
            Dim emergencyChanged As Boolean
            If result.ManifestAccepted Then
                emergencyChanged = _emergencyNotificationsDisabled <> result.EmergencyNotificationsDisabled
                _emergencyNotificationsDisabled = result.EmergencyNotificationsDisabled
            End If

            ' A downloaded package only takes effect after the package service reloads it.
            ' Effective settings are then recalculated because the city list may have changed.
            If result.Updated Then
                Await _packageService.InitializeAsync(New SilaReligiousCompanyContext With {
                    .ApplicationName = _applicationName,
                    .ServerName = _serverName,
                    .DatabaseName = _databaseName,
                    .CompanyCityCode = _companySettings.CityCode
                }).ConfigureAwait(False)
                RecalculateEffectiveSettings()
                RaiseEvent SnapshotChanged(Me, EventArgs.Empty)
            End If

            ' The scheduler restarts when the package changed or the emergency flag flipped either
            ' way, so it stops when the flag turns on and resumes when it turns off.
            If result.Updated OrElse emergencyChanged Then RestartScheduler()
            If Not String.IsNullOrWhiteSpace(result.ErrorMessage) Then
                Trace.WriteLine("Religious update failed: " & result.ErrorMessage)
            End If
            ' The result goes back to the caller even when it carries an error; failures are only
            ' traced here. The Finally releases the gate on every path, including exceptions.
            Return result
        Finally
            _updateGate.Release()
        End Try
    End Function

    ''' <summary>
    ''' Waits 30 seconds after start, then checks about once a day. The 24-hour delay counts from
    ''' the end of each check. A failed check is traced and the loop continues; cancellation from
    ''' Dispose ends the loop silently.
    ''' </summary>
    Private Async Function RunUpdateLoopAsync(cancellationToken As CancellationToken) As Task
        Try
            Await Task.Delay(TimeSpan.FromSeconds(30), cancellationToken).ConfigureAwait(False)
            Do Until cancellationToken.IsCancellationRequested
                Try
                    Await CheckForUpdatesAsync(False).ConfigureAwait(False)
                Catch checkException As Exception When Not TypeOf checkException Is OperationCanceledException
                    Trace.WriteLine("Religious update check failed: " & checkException.ToString())
                End Try
                Await Task.Delay(TimeSpan.FromHours(24), cancellationToken).ConfigureAwait(False)
            Loop
        Catch ex As OperationCanceledException
        Catch ex As Exception
            Trace.WriteLine("Religious update loop stopped: " & ex.ToString())
        End Try
    End Function
End Class
