' Builds the prayer-time day view from a verified package and manages which package is active on
' this device. At startup, SilaReligiousPackageService loads the current package (or the previous
' one), then compares it with a bootstrap file and an optional embedded bootstrap stream by
' release sequence. A newer bootstrap file is promoted into the state store. A newer embedded
' package is only used in memory. The chosen package, its health and the company context are
' published together under one lock, and SilaReligiousSnapshotFactory later turns that package
' into a per-day snapshot for a city and a local time.
Imports System.IO
Imports System.IO.Compression
Imports System.Text
Imports Newtonsoft.Json

''' <summary>
''' Stateless factory with a private constructor, so it is used only through its shared functions.
''' </summary>
Public NotInheritable Class SilaReligiousSnapshotFactory

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns early with IsAvailable left unset and a status message at the first missing piece.
    ''' The checks run in this order: package, city, coverage window, today's record. Only a fully
    ''' resolved day reaches IsAvailable = True with an empty message.
    ''' </summary>
    Public Shared Function Create(package As SilaReligiousPackage,
                                  cityCode As String,
                                  libyaNow As DateTimeOffset) As SilaReligiousDaySnapshot

        Dim snapshot As New SilaReligiousDaySnapshot With {
            .GregorianDate = libyaNow.Date
        }

        If package Is Nothing OrElse package.Manifest Is Nothing Then
            snapshot.StatusMessage = "بيانات مواقيت الصلاة غير متاحة."
            snapshot.Health.LastError = snapshot.StatusMessage
            Return snapshot
        End If

        ' Health is filled in before the city lookup, so a snapshot for an unknown city still
        ' reports package coverage.
        snapshot.Health = CreateHealth(package, libyaNow.Date)

        ' City codes match ordinally ignoring case, so "TRP" and "trp" select the same city. Null
        ' entries in the list are skipped.
        Dim selectedCity = package.Cities.
            FirstOrDefault(Function(item) item IsNot Nothing AndAlso
                           String.Equals(item.Code, cityCode, StringComparison.OrdinalIgnoreCase))
        If selectedCity Is Nothing Then
            snapshot.StatusMessage = "اختر مدينة مواقيت الصلاة."
            Return snapshot
        End If
        snapshot.City = selectedCity

        ' Dates past ValidTo (DaysRemaining below zero) and dates before ValidFrom are both
        ' refused, even when a day record happens to exist.
        If snapshot.Health.IsCoverageExpired OrElse libyaNow.Date < package.Manifest.ValidFrom.Date Then
            snapshot.StatusMessage = "بيانات مواقيت الصلاة غير متاحة لهذا التاريخ."
            Return snapshot
        End If

        Dim today = package.FindDay(selectedCity.Code, libyaNow.Date)
        If today Is Nothing Then
            snapshot.StatusMessage = "بيانات الصلاة غير متاحة لهذا التاريخ."
            Return snapshot
        End If
        ' Yesterday and tomorrow may be Nothing at the edges of coverage. They are passed as they
        ' are to the calculator for next-prayer and display-period decisions.
        Dim previous = package.FindDay(selectedCity.Code, libyaNow.Date.AddDays(-1))
        Dim tomorrow = package.FindDay(selectedCity.Code, libyaNow.Date.AddDays(1))

        snapshot.Times = today.Times
        snapshot.HijriDay = VelratoReligiousContentService.FindHijriDay(package, libyaNow.Date)
        snapshot.NextPrayer = SilaReligiousDayCalculator.GetNextPrayer(today, tomorrow, libyaNow)
        ' Countdown is set only when a next prayer was found. For example, a prayer at 13:10 with
        ' libyaNow at 12:55 gives 15 minutes.
        If snapshot.NextPrayer IsNot Nothing Then
            snapshot.Countdown = snapshot.NextPrayer.OccursAt.Subtract(libyaNow)
        End If
        snapshot.DisplayPeriod = SilaReligiousDayCalculator.GetDisplayPeriod(previous, today, tomorrow, libyaNow)
        snapshot.DailyContent = VelratoReligiousContentService.SelectDailyContent(package, libyaNow.Date)
        snapshot.CarouselItems = VelratoReligiousContentService.GetCarouselItems(package)
        snapshot.QuranCarouselItems = VelratoReligiousContentService.GetQuranCarouselItems(package)
        snapshot.DevotionalCarouselItems = VelratoReligiousContentService.GetDevotionalCarouselItems(package)
        snapshot.AdvanceReminders = SilaReligiousReminderResolver.Resolve(package, selectedCity.Code, libyaNow)
        snapshot.Occasions = VelratoReligiousContentService.ResolveOccasions(package, libyaNow.Date)
        snapshot.IsAvailable = True
        snapshot.StatusMessage = String.Empty
        Return snapshot
    End Function

    ''' <summary>
    ''' Requires a non-null Manifest, since it is dereferenced without a check. Both ends are
    ''' reduced to whole dates, so the difference is a whole number of days. For example, ValidTo 30
    ''' days after localDate gives DaysRemaining 30 and NeedsUpdate true (at most 60). On the last
    ''' covered day DaysRemaining is 0 and not expired; the next day gives -1 and expired.
    ''' </summary>
    Public Shared Function CreateHealth(package As SilaReligiousPackage,
                                        localDate As Date) As SilaReligiousPackageHealth
        Dim coverageEnd = package.Manifest.ValidTo.Date
        Dim daysRemaining = CInt(Math.Floor(coverageEnd.Subtract(localDate.Date).TotalDays))
        Return New SilaReligiousPackageHealth With {
            .IsLoaded = True,
            .SignatureValid = True,
            .PackageId = package.Manifest.PackageId,
            .SourceName = package.Manifest.SourceName,
            .ValidFrom = package.Manifest.ValidFrom.Date,
            .ValidTo = package.Manifest.ValidTo.Date,
            .DaysRemaining = daysRemaining,
            .NeedsUpdate = daysRemaining <= 60,
            .IsCoverageExpired = daysRemaining < 0,
            .LastError = String.Empty
        }
    End Function

End Class

''' <summary>
''' Plain holder for the context passed to InitializeAsync. The service stores it and returns it
''' from CompanyContext.
''' </summary>
Public NotInheritable Class SilaReligiousCompanyContext
    Public Property ApplicationName As String
    Public Property ServerName As String
    Public Property DatabaseName As String
    Public Property CompanyCityCode As String
End Class

''' <summary>
''' JSON shape of one remote package entry, mapped by the camelCase names in the attributes.
''' </summary>
Public NotInheritable Class SilaReligiousRemotePackageEntry
    <JsonProperty("sequence")>
    Public Property Sequence As Long
    <JsonProperty("packageId")>
    Public Property PackageId As String
    <JsonProperty("path")>
    Public Property Path As String
    <JsonProperty("size")>
    Public Property Size As Long
    <JsonProperty("sha256")>
    Public Property Sha256 As String
End Class

''' <summary>
''' JSON shape of a rollback instruction naming a target package id and a sequence.
''' </summary>
Public NotInheritable Class SilaReligiousRemoteRollback
    <JsonProperty("targetPackageId")>
    Public Property TargetPackageId As String
    <JsonProperty("sequence")>
    Public Property Sequence As Long
End Class

''' <summary>
''' Adapts the shared VelratoReligiousPackageReader.Load call to ISilaReligiousPackageLoader, so the
''' service can take any loader through its constructor.
''' </summary>
Public NotInheritable Class SilaReligiousPackageReaderAdapter
    Implements ISilaReligiousPackageLoader

    Public Function Load(packagePath As String,
                         publicKeys As IDictionary(Of String, String)) As SilaReligiousPackage Implements ISilaReligiousPackageLoader.Load
        Return VelratoReligiousPackageReader.Load(packagePath, publicKeys)
    End Function
End Class

Public NotInheritable Class SilaReligiousPackageService

    ''' <summary>
    ''' _syncRoot guards _activePackage, _health and _companyContext. Every other field is set once
    ''' in the constructor.
    ''' </summary>
    Private ReadOnly _stateStore As VelratoReligiousDeviceStateStore
    Private ReadOnly _publicKeys As IDictionary(Of String, String)
    Private ReadOnly _loader As ISilaReligiousPackageLoader
    Private ReadOnly _bootstrapPackagePath As String
    Private ReadOnly _allowDevelopmentPackages As Boolean
    Private ReadOnly _clientVersion As Version
    Private ReadOnly _utcNowProvider As Func(Of DateTimeOffset)
    Private ReadOnly _embeddedBootstrapFactory As Func(Of Stream)
    Private ReadOnly _syncRoot As New Object
    Private _activePackage As SilaReligiousPackage
    Private _health As New SilaReligiousPackageHealth
    Private _companyContext As SilaReligiousCompanyContext
    ''' <summary>
    ''' Two MiB cap on a manifest entry read while peeking a release sequence, checked both before
    ''' and after decompression.
    ''' </summary>
    Private Const MaximumManifestPeekBytes As Long = 2 * 1024 * 1024

    ''' <summary>
    ''' The bootstrap path may be null or blank; every later file access treats that as "no
    ''' bootstrap file". Without a clock provider, DateTimeOffset.UtcNow is used.
    ''' </summary>
    Public Sub New(stateStore As VelratoReligiousDeviceStateStore,
                   publicKeys As IDictionary(Of String, String),
                   loader As ISilaReligiousPackageLoader,
                   bootstrapPackagePath As String,
                   allowDevelopmentPackages As Boolean,
                   clientVersion As Version,
                   Optional utcNowProvider As Func(Of DateTimeOffset) = Nothing,
                   Optional embeddedBootstrapFactory As Func(Of Stream) = Nothing)
        If stateStore Is Nothing Then Throw New ArgumentNullException(NameOf(stateStore))
        If publicKeys Is Nothing Then Throw New ArgumentNullException(NameOf(publicKeys))
        If loader Is Nothing Then Throw New ArgumentNullException(NameOf(loader))
        If clientVersion Is Nothing Then Throw New ArgumentNullException(NameOf(clientVersion))
        _stateStore = stateStore
        ' The keys are copied into a new case-insensitive dictionary. Later changes to the
        ' caller's dictionary therefore do not reach the loader.
        _publicKeys = New Dictionary(Of String, String)(publicKeys, StringComparer.OrdinalIgnoreCase)
        _loader = loader
        _bootstrapPackagePath = bootstrapPackagePath
        _allowDevelopmentPackages = allowDevelopmentPackages
        _clientVersion = clientVersion
        _utcNowProvider = If(utcNowProvider, Function() DateTimeOffset.UtcNow)
        _embeddedBootstrapFactory = embeddedBootstrapFactory
    End Sub

    ''' <summary>
    ''' Convenience constructor that uses SilaReligiousPackageReaderAdapter as the loader.
    ''' </summary>
    Public Sub New(stateStore As VelratoReligiousDeviceStateStore,
                   publicKeys As IDictionary(Of String, String),
                   bootstrapPackagePath As String,
                   allowDevelopmentPackages As Boolean,
                   clientVersion As Version,
                   Optional utcNowProvider As Func(Of DateTimeOffset) = Nothing,
                   Optional embeddedBootstrapFactory As Func(Of Stream) = Nothing)
        Me.New(
            stateStore,
            publicKeys,
            CType(New SilaReligiousPackageReaderAdapter(), ISilaReligiousPackageLoader),
            bootstrapPackagePath,
            allowDevelopmentPackages,
            clientVersion,
            utcNowProvider,
            embeddedBootstrapFactory)
    End Sub

    Public ReadOnly Property ActivePackage As SilaReligiousPackage
        Get
            SyncLock _syncRoot
                Return _activePackage
            End SyncLock
        End Get
    End Property

    ''' <summary>
    ''' Health is recomputed on every read while a package is active, so DaysRemaining and the
    ''' expiry flags follow the current date. A copy is returned so callers cannot change the shared
    ''' instance.
    ''' </summary>
    Public ReadOnly Property Health As SilaReligiousPackageHealth
        Get
            SyncLock _syncRoot
                If _activePackage IsNot Nothing Then
                    _health = SilaReligiousSnapshotFactory.CreateHealth(_activePackage, CurrentLibyaDate())
                End If
                Return CopyHealth(_health)
            End SyncLock
        End Get
    End Property

    Public ReadOnly Property CompanyContext As SilaReligiousCompanyContext
        Get
            SyncLock _syncRoot
                Return _companyContext
            End SyncLock
        End Get
    End Property

    ''' <summary>
    ''' Runs the blocking file and archive work on the thread pool. The returned health is a copy
    ''' taken at the moment of publishing.
    ''' </summary>
    Public Function InitializeAsync(companyContext As SilaReligiousCompanyContext) As Task(Of SilaReligiousPackageHealth)
        Return Task.Run(Function() Initialize(companyContext))
    End Function

    ''' <summary>
    ''' Only the package reference is read under the lock. The snapshot is built outside it, so a
    ''' concurrent Initialize cannot mix two packages into one snapshot.
    ''' </summary>
    Public Function GetDaySnapshot(cityCode As String,
                                   libyaNow As DateTimeOffset) As SilaReligiousDaySnapshot
        Dim current As SilaReligiousPackage
        SyncLock _syncRoot
            current = _activePackage
        End SyncLock
        Return SilaReligiousSnapshotFactory.Create(current, cityCode, libyaNow)
    End Function

    ''' <summary>
    ''' Diagnostics collect one labelled message per failed step. They reach health only when no
    ''' package at all ends up selected.
    ''' </summary>
    Private Function Initialize(companyContext As SilaReligiousCompanyContext) As SilaReligiousPackageHealth
        Dim diagnostics As New List(Of String)
        Dim current = TryLoadCandidate(_stateStore.CurrentPackagePath, "current", diagnostics)
        Dim previous As SilaReligiousPackage = Nothing
        If current Is Nothing Then
            ' The previous package is tried only when the current one is missing or fails to load
            ' or validate.
            previous = TryLoadCandidate(_stateStore.PreviousPackagePath, "previous", diagnostics)
        End If
        If current Is Nothing Then current = previous
        Dim selected = current

        Dim candidate As SilaReligiousPackage
        ' The archive header is peeked first so a full load is skipped when the bootstrap is not
        ' newer. For example, with an active sequence of 7, a peeked 7 skips the file and a peeked
        ' 8 loads it. An unreadable peek (Nothing) still loads it.
        If Not ShouldSkipCandidateLoad(TryPeekFileReleaseSequence(_bootstrapPackagePath), selected) Then
            candidate = TryLoadCandidate(_bootstrapPackagePath, "bootstrap", diagnostics)
            ' Selection needs both a strictly newer loaded release and a successful promotion. If
            ' promotion fails, the older installed package stays selected.
            If IsNewerRelease(candidate, selected) AndAlso
               TryPromoteCandidate(_bootstrapPackagePath, "bootstrap promotion", diagnostics) Then
                selected = candidate
            End If
        End If
        ' The embedded bootstrap is compared against whatever is selected after the bootstrap
        ' step, including a just-promoted file. It is never promoted, and its temporary copy is
        ' deleted in Finally even when loading throws.
        If Not ShouldSkipCandidateLoad(TryPeekEmbeddedReleaseSequence(), selected) Then
            Dim stagedPath As String = Nothing
            Dim embedded As SilaReligiousPackage
            Try
                embedded = TryLoadEmbeddedBootstrap(stagedPath, diagnostics)
                If IsNewerRelease(embedded, selected) Then selected = embedded
            Finally
                If Not String.IsNullOrWhiteSpace(stagedPath) AndAlso File.Exists(stagedPath) Then
                    File.Delete(stagedPath)
                End If
            End Try
        End If

        Dim health As SilaReligiousPackageHealth
        If selected Is Nothing Then
            health = New SilaReligiousPackageHealth With {
                .IsLoaded = False,
                .SignatureValid = False,
                .LastError = String.Join(" | ", diagnostics.Where(Function(item) Not String.IsNullOrWhiteSpace(item)))
            }
            If String.IsNullOrWhiteSpace(health.LastError) Then
                health.LastError = "No verified religious package is installed."
            End If
        Else
            health = SilaReligiousSnapshotFactory.CreateHealth(selected, CurrentLibyaDate())
        End If

        ' Context, package and health are replaced together in one lock, so readers never see a
        ' package paired with another package's health. A null context is stored as an empty one.
        SyncLock _syncRoot
            _companyContext = If(companyContext, New SilaReligiousCompanyContext)
            _activePackage = selected
            _health = health
            Return CopyHealth(_health)
        End SyncLock
    End Function

    ''' <summary>
    ''' The local date uses a fixed two-hour offset from the injected UTC clock, with no
    ''' daylight-saving adjustment.
    ''' </summary>
    Private Function CurrentLibyaDate() As Date
        Return _utcNowProvider().
            ToOffset(TimeSpan.FromHours(2)).
            Date
    End Function

    Private Function TryLoadCandidate(pathValue As String,
                                      label As String,
                                      diagnostics As IList(Of String)) As SilaReligiousPackage
        ' A missing path returns Nothing without adding a diagnostic. Only load or policy failures
        ' are recorded, prefixed with the label.
        If String.IsNullOrWhiteSpace(pathValue) OrElse Not File.Exists(pathValue) Then Return Nothing
        Try
            Dim package = _loader.Load(pathValue, _publicKeys)
            ValidateClientPolicy(package)
            Return package
        Catch ex As Exception
            diagnostics.Add(label & ": " & ex.Message)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Strictly greater sequence only, so an equal release never replaces the active one. A
    ''' candidate without a manifest never wins, and any candidate with a manifest beats an empty
    ''' selection.
    ''' </summary>
    Private Shared Function IsNewerRelease(candidate As SilaReligiousPackage,
                                           active As SilaReligiousPackage) As Boolean
        If candidate Is Nothing OrElse candidate.Manifest Is Nothing Then Return False
        If active Is Nothing OrElse active.Manifest Is Nothing Then Return True
        Return candidate.Manifest.ReleaseSequence > active.Manifest.ReleaseSequence
    End Function

    Private Function TryPromoteCandidate(sourcePath As String,
                                         diagnosticLabel As String,
                                         diagnostics As IList(Of String)) As Boolean
        If String.IsNullOrWhiteSpace(sourcePath) OrElse Not File.Exists(sourcePath) Then Return False
        Try
            ' The source is copied to a uniquely named temporary file in the context directory,
            ' and that copy is what gets promoted. The Finally removes the temporary file if it
            ' still exists afterwards, whether promotion succeeded or threw.
            Dim stagedPath As String = Path.Combine(_stateStore.ContextDirectory, "bootstrap-" & Guid.NewGuid().ToString("N") & ".silarp.tmp")
            Try
                File.Copy(sourcePath, stagedPath, False)
                _stateStore.PromoteVerifiedPackage(stagedPath)
            Finally
                If File.Exists(stagedPath) Then File.Delete(stagedPath)
            End Try
            Return True
        Catch ex As Exception
            diagnostics.Add(diagnosticLabel & ": " & ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' stagedPath is ByRef and assigned before the stream is opened, so the caller's Finally can
    ''' delete the partial file even after a failure here.
    ''' </summary>
    Private Function TryLoadEmbeddedBootstrap(ByRef stagedPath As String,
                                              diagnostics As IList(Of String)) As SilaReligiousPackage
        If _embeddedBootstrapFactory Is Nothing Then Return Nothing
        Try
            stagedPath = Path.Combine(_stateStore.ContextDirectory, "embedded-bootstrap-" & Guid.NewGuid().ToString("N") & ".silarp.tmp")
            ' The factory is called once here and once more in TryPeekEmbeddedReleaseSequence. It
            ' therefore has to return a fresh readable stream on each call.
            Using source = _embeddedBootstrapFactory()
                If source Is Nothing Then
                    diagnostics.Add("embedded bootstrap: resource was not found")
                    Return Nothing
                End If
                Dim total As Long
                ' CreateNew fails instead of overwriting if the name already exists. WriteThrough
                ' and Flush(True) put the bytes on disk before the file is closed and reloaded.
                Using target As New FileStream(stagedPath, FileMode.CreateNew, FileAccess.Write, FileShare.None, 81920, FileOptions.WriteThrough)
                    Dim buffer(81919) As Byte
                    Do
                        Dim read = source.Read(buffer, 0, buffer.Length)
                        If read <= 0 Then Exit Do
                        total += read
                        ' The total is checked before writing, so no more than 5242880 bytes (5
                        ' MiB) is ever written. A larger stream aborts with a diagnostic.
                        If total > 5242880L Then
                            Throw New InvalidDataException("Embedded religious package is too large.")
                        End If
                        target.Write(buffer, 0, read)
                    Loop
                    target.Flush(True)
                End Using
            End Using
            ' Loading happens only after both streams are disposed, so the loader sees a closed,
            ' complete file.
            Return TryLoadCandidate(stagedPath, "embedded bootstrap", diagnostics)
        Catch ex As Exception
            diagnostics.Add("embedded bootstrap: " & ex.Message)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' An unknown peeked sequence or an empty selection never skips loading. Otherwise loading is
    ''' skipped when the peeked value is at most the selected sequence.
    ''' </summary>
    Private Shared Function ShouldSkipCandidateLoad(candidateSequence As Long?,
                                                    selected As SilaReligiousPackage) As Boolean
        If Not candidateSequence.HasValue OrElse selected Is Nothing OrElse selected.Manifest Is Nothing Then
            Return False
        End If
        Return candidateSequence.Value <= selected.Manifest.ReleaseSequence
    End Function

    ''' <summary>
    ''' Any error while opening or parsing returns Nothing, which makes the caller fall back to a
    ''' full load.
    ''' </summary>
    Private Shared Function TryPeekFileReleaseSequence(pathValue As String) As Long?
        Try
            If String.IsNullOrWhiteSpace(pathValue) OrElse Not File.Exists(pathValue) Then Return Nothing
            Using stream As New FileStream(pathValue, FileMode.Open, FileAccess.Read, FileShare.Read, 81920, FileOptions.SequentialScan)
                Return TryPeekReleaseSequenceFromStream(stream)
            End Using
        Catch
            Return Nothing
        End Try
    End Function

    Private Function TryPeekEmbeddedReleaseSequence() As Long?
        If _embeddedBootstrapFactory Is Nothing Then Return Nothing
        Try
            Using source = _embeddedBootstrapFactory()
                If source Is Nothing Then Return Nothing
                ' The resource is buffered in memory and rewound to position 0 before the archive
                ' is read. Going over 5 MiB returns Nothing, and the full load then reports the
                ' size error itself.
                Using packageStream As New MemoryStream
                    Dim copyBuffer(81919) As Byte
                    Do
                        Dim read = source.Read(copyBuffer, 0, copyBuffer.Length)
                        If read <= 0 Then Exit Do
                        packageStream.Write(copyBuffer, 0, read)
                        If packageStream.Length > 5242880L Then Return Nothing
                    Loop
                    packageStream.Position = 0L
                    Return TryPeekReleaseSequenceFromStream(packageStream)
                End Using
            End Using
        Catch
            Return Nothing
        End Try
    End Function

    Private Shared Function TryPeekReleaseSequenceFromStream(packageStream As Stream) As Long?
        ' leaveOpen is True, so the stream stays owned and disposed by the caller. Only a root
        ' entry named exactly manifest.json (any case) is read. Exceptions propagate to the
        ' calling Try blocks.
        Using archive As New ZipArchive(packageStream, ZipArchiveMode.Read, True)
            Dim manifestEntry = archive.Entries.
                FirstOrDefault(Function(entry) String.Equals(entry.FullName, "manifest.json", StringComparison.OrdinalIgnoreCase))
            If manifestEntry Is Nothing OrElse manifestEntry.Length > MaximumManifestPeekBytes Then Return Nothing
            Using source = manifestEntry.Open
                Using bounded As New MemoryStream
                    source.CopyTo(bounded)
                    ' The declared entry length was checked above. This rechecks the actual number
                    ' of decompressed bytes against the same limit.
                    If bounded.Length > MaximumManifestPeekBytes Then Return Nothing
                    Dim manifest As SilaReligiousPackageManifest =
                        JsonConvert.DeserializeObject(Of SilaReligiousPackageManifest)(
                            Encoding.UTF8.GetString(bounded.ToArray()),
                            SilaReligiousJson.Settings)
                    If manifest Is Nothing Then Return Nothing
                    Return manifest.ReleaseSequence
                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Throws to reject a package, and TryLoadCandidate turns that into a diagnostic. The
    ''' distribution status is trimmed and compared ignoring case. A missing status becomes empty
    ''' and is rejected as unsupported.
    ''' </summary>
    Private Sub ValidateClientPolicy(package As SilaReligiousPackage)
        If package Is Nothing OrElse package.Manifest Is Nothing Then
            Throw New InvalidDataException("Religious package metadata is empty.")
        End If

        Dim distribution = If(package.Manifest.DistributionStatus, String.Empty).Trim()
        If String.Equals(distribution, "DevelopmentOnly", StringComparison.OrdinalIgnoreCase) Then
            If Not _allowDevelopmentPackages Then
                Throw New InvalidDataException("DevelopmentOnly religious packages are disabled by production policy.")
            End If
        ElseIf Not String.Equals(distribution, "Production", StringComparison.OrdinalIgnoreCase) Then
            Throw New InvalidDataException("Unsupported religious package distribution status: " & distribution)
        End If

        Dim minimum As Version = Nothing
        ' A blank MinClientVersion places no limit. Otherwise Version ordering applies: for
        ' example, a minimum of "2.1" is greater than client 2.0.5, so the package is refused.
        If Not String.IsNullOrWhiteSpace(package.Manifest.MinClientVersion) Then
            If Not Version.TryParse(package.Manifest.MinClientVersion, minimum) Then
                Throw New InvalidDataException("Invalid minimum client version: " & package.Manifest.MinClientVersion)
            End If
            If minimum > _clientVersion Then
                Throw New InvalidDataException("Religious package requires client version " & package.Manifest.MinClientVersion & " or newer.")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Field-by-field copy so the instance guarded by _syncRoot never leaves the class. A null
    ''' source yields a default health object.
    ''' </summary>
    Private Shared Function CopyHealth(source As SilaReligiousPackageHealth) As SilaReligiousPackageHealth
        If source Is Nothing Then Return New SilaReligiousPackageHealth
        Return New SilaReligiousPackageHealth With {
            .IsLoaded = source.IsLoaded,
            .SignatureValid = source.SignatureValid,
            .PackageId = source.PackageId,
            .SourceName = source.SourceName,
            .ValidFrom = source.ValidFrom,
            .ValidTo = source.ValidTo,
            .DaysRemaining = source.DaysRemaining,
            .NeedsUpdate = source.NeedsUpdate,
            .IsCoverageExpired = source.IsCoverageExpired,
            .LastError = source.LastError
        }
    End Function

End Class
