' Checks an HTTPS endpoint for signed religious content and installs the result. The check runs at
' most once per 24 hours unless forced. It fetches the manifest with an ETag and downloads its
' separate signature. It then verifies and validates the manifest and records its sequence and
' hash through the state store to block replays. Next it either restores the locally kept previous
' package for a rollback, or downloads the highest-sequence non-revoked package, checks its size
' and hash, writes it to a temp file, reloads and validates it, and promotes it. Cancellation
' propagates to the caller; every other failure ends up in the result's ErrorMessage.
Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Security.Cryptography
Imports System.Text
Imports Newtonsoft.Json

Public NotInheritable Class VelratoReligiousUpdateClient
    ''' <summary>
    ''' Byte caps: 128 KiB for the manifest, 16 KiB for its signature and 500 KiB for ".silaru"
    ''' packages; any other package path gets the 5 MiB cap chosen in CheckForUpdates.
    ''' </summary>
    Private Const MaximumManifestBytes As Integer = 131072
    Private Const MaximumSignatureBytes As Integer = 16384
    Private Const MaximumUpdateBytes As Integer = 512000

    Private ReadOnly baseUri As Uri
    Private ReadOnly httpClient As HttpClient
    Private ReadOnly stateStore As VelratoReligiousDeviceStateStore
    ''' <summary>
    ''' Maps key id to key text, looked up case-insensitively. It is passed both to manifest
    ''' signature verification and to every package load.
    ''' </summary>
    Private ReadOnly _publicKeys As IDictionary(Of String, String)
    ''' <summary>
    ''' Returns the currently installed package, which may be Nothing; it is consulted only after a
    ''' manifest has been accepted.
    ''' </summary>
    Private ReadOnly packageProvider As Func(Of SilaReligiousPackage)
    ''' <summary>
    ''' When False, ValidatePackagePolicy rejects packages whose distribution status is
    ''' DevelopmentOnly.
    ''' </summary>
    Private ReadOnly allowDevelopmentPackages As Boolean
    ''' <summary>
    ''' Compared with MinClientVersion on both the remote manifest and each loaded package.
    ''' </summary>
    Private ReadOnly clientVersion As Version
    ''' <summary>
    ''' Injectable clock; passing Nothing falls back to DateTimeOffset.UtcNow in the constructor.
    ''' </summary>
    Private ReadOnly utcNowProvider As Func(Of DateTimeOffset)

    Public Sub New(baseUri As Uri, httpClient As HttpClient, stateStore As VelratoReligiousDeviceStateStore, publicKeys As IDictionary(Of String, String), packageProvider As Func(Of SilaReligiousPackage), allowDevelopmentPackages As Boolean, clientVersion As Version, utcNowProvider As Func(Of DateTimeOffset))
        If baseUri Is Nothing Then Throw New ArgumentNullException(NameOf(baseUri))
        If Not String.Equals(baseUri.Scheme, Uri.UriSchemeHttps, StringComparison.OrdinalIgnoreCase) Then Throw New InvalidDataException("Religious update endpoint must use HTTPS.")
        If httpClient Is Nothing Then Throw New ArgumentNullException(NameOf(httpClient))
        If stateStore Is Nothing Then Throw New ArgumentNullException(NameOf(stateStore))
        If publicKeys Is Nothing Then Throw New ArgumentNullException(NameOf(publicKeys))
        If packageProvider Is Nothing Then Throw New ArgumentNullException(NameOf(packageProvider))
        If clientVersion Is Nothing Then Throw New ArgumentNullException(NameOf(clientVersion))

        ' Forces exactly one trailing slash so relative resolution appends rather than replaces. A
        ' base ending in ".../updates" becomes ".../updates/", so "manifest.json" resolves beneath
        ' it instead of replacing "updates".
        Me.baseUri = New Uri(baseUri.AbsoluteUri.TrimEnd("/"c) & "/", UriKind.Absolute)
        Me.httpClient = httpClient
        Me.stateStore = stateStore
        ' A new dictionary, so later changes to the caller's map have no effect here and key ids
        ' match regardless of case.
        Me._publicKeys = New Dictionary(Of String, String)(publicKeys, StringComparer.OrdinalIgnoreCase)
        Me.packageProvider = packageProvider
        Me.allowDevelopmentPackages = allowDevelopmentPackages
        Me.clientVersion = clientVersion
        Me.utcNowProvider = If(utcNowProvider, Function() DateTimeOffset.UtcNow)
    End Sub

    ''' <summary>
    ''' Runs the blocking check on the thread pool. The token can cancel the task before it starts,
    ''' and an OperationCanceledException inside it surfaces as a cancelled task.
    ''' </summary>
    Public Function CheckForUpdatesAsync(force As Boolean, cancellationToken As Threading.CancellationToken) As Task(Of VelratoReligiousUpdateResult)
        Return Task.Run(Function() CheckForUpdates(force, cancellationToken), cancellationToken)
    End Function

    Private Function CheckForUpdates(force As Boolean, cancellationToken As Threading.CancellationToken) As VelratoReligiousUpdateResult
        Dim result As New VelratoReligiousUpdateResult()
        Try
            cancellationToken.ThrowIfCancellationRequested()
            ' State is read once here. The emergency flag is reported even when the throttle below
            ' returns early.
            Dim state = stateStore.Load()
            result.EmergencyNotificationsDisabled = state.EmergencyReligiousNotificationsDisabled
            Dim nowUtc = utcNowProvider().ToUniversalTime()
            ' Throttle example: last check at 10:00 UTC and now 09:00 the next day is 23 hours, so
            ' the method returns with Checked still False; force skips this.
            If Not force AndAlso state.LastManifestCheckUtc.HasValue AndAlso nowUtc.Subtract(state.LastManifestCheckUtc.Value.ToUniversalTime()) < TimeSpan.FromHours(24) Then Return result

            Using request As New HttpRequestMessage(HttpMethod.Get, New Uri(baseUri, "manifest.json"))
                AddETag(request, state.ManifestETag)
                ' ResponseHeadersRead leaves the body unread so ReadLimitedBytes can enforce the
                ' cap while streaming.
                Using response = httpClient.SendAsync(request, HttpCompletionOption.ResponseHeadersRead, cancellationToken).GetAwaiter().GetResult()
                    ' Set as soon as any response arrives, so it stays True even when later steps
                    ' throw.
                    result.Checked = True
                    If response.StatusCode = HttpStatusCode.NotModified Then
                        ' Passing Nothing records only the check time and keeps the stored ETag
                        ' for the next conditional request.
                        SaveSuccessfulCheck(nowUtc, Nothing)
                        result.NotModified = True
                        Return result
                    End If

                    response.EnsureSuccessStatusCode()
                    Dim manifestBytes = ReadLimitedBytes(response.Content, MaximumManifestBytes, cancellationToken)
                    Dim manifest = DeserializeManifest(manifestBytes)
                    ' The key used for verification is chosen by the KeyId read from the manifest,
                    ' and verification runs on the exact bytes that were downloaded and later
                    ' hashed.
                    Dim signatureBytes = DownloadBytes("manifest.sig", MaximumSignatureBytes, cancellationToken)
                    SilaReligiousSignatureVerifier.Verify(manifestBytes, signatureBytes, manifest.KeyId, _publicKeys)
                    ' Runs only after signature verification. It also replaces null Updates and
                    ' RevokedPackageIds with empty lists, which SelectCandidate, TryApplyRollback
                    ' and ValidateDownloadedPackage then use without null checks.
                    ValidateRemoteManifest(manifest)
                    ' Lowercase hex of the raw manifest bytes, used below to tell a replay of the
                    ' same release from different content under a reused sequence.
                    Dim manifestHash = ComputeSha256Hex(manifestBytes)
                    ' The checks run against the state passed into the update callback, not the
                    ' snapshot loaded at the start of this method.
                    stateStore.UpdateAtomically(Sub(latest)
                                                    ' Downgrade example: with 42 stored, a manifest at
                                                    ' 41 throws, while 42 or 43 goes on to the next
                                                    ' check.
                                                    If manifest.ReleaseSequence < latest.LastAcceptedReligiousManifestSequence Then
                                                        Throw New InvalidDataException("Signed religious manifest is older than the last accepted release.")
                                                    End If
                                                    ' An equal sequence passes only when its hash
                                                    ' matches the stored one or no hash is stored yet.
                                                    ' With 42 stored under hash X, a 42 with hash Y is
                                                    ' rejected.
                                                    If manifest.ReleaseSequence = latest.LastAcceptedReligiousManifestSequence AndAlso
                                                       Not String.IsNullOrWhiteSpace(latest.LastAcceptedReligiousManifestSha256) AndAlso
                                                       Not String.Equals(latest.LastAcceptedReligiousManifestSha256, manifestHash, StringComparison.OrdinalIgnoreCase) Then
                                                        Throw New InvalidDataException("Signed religious manifest reuses an accepted sequence with different content.")
                                                    End If
                                                    latest.LastAcceptedReligiousManifestSequence = manifest.ReleaseSequence
                                                    latest.LastAcceptedReligiousManifestSha256 = manifestHash
                                                    ' The emergency switch follows every accepted
                                                    ' manifest, so a later manifest with False turns
                                                    ' notifications back on.
                                                    latest.EmergencyReligiousNotificationsDisabled = manifest.DisableReligiousNotifications
                                                End Sub)
                    result.ManifestAccepted = True
                    result.EmergencyNotificationsDisabled = manifest.DisableReligiousNotifications
                    ' Any throw from here on skips SaveSuccessfulCheck, leaving the last check
                    ' time unchanged, so the next unforced call retries; the accepted sequence is
                    ' already stored.
                    Dim etagText = If(response.Headers.ETag Is Nothing, Nothing, response.Headers.ETag.ToString())

                    Dim currentPackage = packageProvider()
                    ' A rollback command takes priority: no update is considered when one is
                    ' present.
                    If TryApplyRollback(manifest, currentPackage, result) Then
                        SaveSuccessfulCheck(nowUtc, etagText)
                        Return result
                    End If

                    Dim candidate = SelectCandidate(manifest, currentPackage)
                    If candidate Is Nothing Then
                        SaveSuccessfulCheck(nowUtc, etagText)
                        Return result
                    End If

                    ' Cap depends only on the path's extension; both caps bound the declared size
                    ' and the download.
                    Dim packageLimit = If(candidate.Path.EndsWith(".silaru", StringComparison.OrdinalIgnoreCase), MaximumUpdateBytes, 5 * 1024 * 1024)
                    ' The declared size is checked before any bytes are fetched; zero or negative
                    ' sizes are rejected too.
                    If candidate.Size <= 0 OrElse candidate.Size > packageLimit Then Throw New InvalidDataException("Remote religious package size is outside policy.")
                    Dim packageBytes = DownloadBytes(candidate.Path, packageLimit, cancellationToken)
                    ' Both exact length and hash must match the entry in the signed manifest, so
                    ' the download is tied to it.
                    If packageBytes.Length <> candidate.Size Then Throw New InvalidDataException("Downloaded religious package size does not match the signed manifest.")
                    If Not String.Equals(ComputeSha256Hex(packageBytes), candidate.Sha256, StringComparison.OrdinalIgnoreCase) Then Throw New InvalidDataException("Downloaded religious package SHA-256 does not match the signed manifest.")

                    ' Unique temp name in the context directory that keeps the package extension:
                    ' "x.silaru" becomes "incoming-<32 hex digits>.silaru.tmp".
                    Dim tempPath = Path.Combine(stateStore.ContextDirectory, $"incoming-{Guid.NewGuid():N}{Path.GetExtension(candidate.Path)}.tmp")
                    Try
                        WriteBytesWithFlush(tempPath, packageBytes)
                        ' The package is read back from disk with the same key map, so the file
                        ' that is promoted is the one that was validated.
                        Dim package = VelratoReligiousPackageReader.Load(tempPath, _publicKeys)
                        ValidateDownloadedPackage(package, candidate, manifest)
                        ' Promotion happens only after validation passes; the Finally block
                        ' removes the temp file if it is still present, whether this succeeded or
                        ' threw.
                        stateStore.PromoteVerifiedPackage(tempPath)
                    Finally
                        If File.Exists(tempPath) Then File.Delete(tempPath)
                    End Try

                    result.Updated = True
                    result.PackageId = candidate.PackageId
                    result.ReleaseSequence = candidate.Sequence
                    SaveSuccessfulCheck(nowUtc, etagText)
                    Return result
                End Using
            End Using
        Catch ex As OperationCanceledException
            ' Rethrown so the caller sees a cancelled task rather than an error message.
            Throw
        Catch ex As Exception
            ' HTTP, I/O, signature and validation failures all land here. Flags set earlier, such
            ' as Checked and ManifestAccepted, keep their values.
            result.ErrorMessage = ex.Message
            Return result
        End Try
    End Function

    ''' <summary>
    ''' Without an installed package the current sequence is 0, so any valid entry qualifies.
    ''' Example: current 5 not revoked, entries 3 and 4, gives Nothing; if 5 is revoked, 4 is chosen
    ''' even though it is lower.
    ''' </summary>
    Private Function SelectCandidate(manifest As VelratoReligiousRemoteManifest, currentPackage As SilaReligiousPackage) As SilaReligiousRemotePackageEntry
        Dim currentSequence As Long = 0
        Dim currentPackageId As String = Nothing
        If currentPackage IsNot Nothing AndAlso currentPackage.Manifest IsNot Nothing Then
            currentSequence = currentPackage.Manifest.ReleaseSequence
            currentPackageId = currentPackage.Manifest.PackageId
        End If
        Dim currentRevoked = Not String.IsNullOrWhiteSpace(currentPackageId) AndAlso manifest.RevokedPackageIds.Any(Function(item) String.Equals(item, currentPackageId, StringComparison.OrdinalIgnoreCase))
        Dim candidates As New List(Of SilaReligiousRemotePackageEntry)()
        If manifest.BasePackage IsNot Nothing Then candidates.Add(manifest.BasePackage)
        candidates.AddRange(manifest.Updates.Where(Function(item) item IsNot Nothing))
        ' Revoked entries never qualify. On equal sequences the stable descending sort keeps list
        ' order, so BasePackage wins a tie.
        Return candidates.
            Where(Function(item) (item.Sequence > currentSequence OrElse currentRevoked) AndAlso Not manifest.RevokedPackageIds.Any(Function(revoked) String.Equals(revoked, item.PackageId, StringComparison.OrdinalIgnoreCase))).
            OrderByDescending(Function(item) item.Sequence).
            FirstOrDefault()
    End Function

    ''' <summary>
    ''' Returns False when there is no rollback command. It returns True either when the target is
    ''' already installed, with Updated left False, or after restoring the previous package. It
    ''' throws when that package is missing or does not match.
    ''' </summary>
    Private Function TryApplyRollback(manifest As VelratoReligiousRemoteManifest, currentPackage As SilaReligiousPackage, result As VelratoReligiousUpdateResult) As Boolean
        If manifest.Rollback Is Nothing Then Return False
        If currentPackage IsNot Nothing AndAlso currentPackage.Manifest IsNot Nothing AndAlso
           String.Equals(currentPackage.Manifest.PackageId, manifest.Rollback.TargetPackageId, StringComparison.OrdinalIgnoreCase) Then
            result.PackageId = currentPackage.Manifest.PackageId
            result.ReleaseSequence = manifest.Rollback.Sequence
            Return True
        End If
        ' Only the previous package kept locally can be restored; nothing is downloaded for a
        ' rollback.
        If Not File.Exists(stateStore.PreviousPackagePath) Then Throw New InvalidDataException("Signed religious rollback target is not available locally.")
        ' Reloaded with the key map and checked for identity and policy before use.
        Dim previous = VelratoReligiousPackageReader.Load(stateStore.PreviousPackagePath, _publicKeys)
        If Not String.Equals(previous.Manifest.PackageId, manifest.Rollback.TargetPackageId, StringComparison.OrdinalIgnoreCase) Then Throw New InvalidDataException("Local previous package does not match the signed rollback target.")
        ValidatePackagePolicy(previous)
        ' A copy is promoted rather than the previous file itself; False makes the copy fail if
        ' the name already exists.
        Dim tempPath = Path.Combine(stateStore.ContextDirectory, $"rollback-{Guid.NewGuid():N}.silarp.tmp")
        Try
            File.Copy(stateStore.PreviousPackagePath, tempPath, False)
            stateStore.PromoteVerifiedPackage(tempPath)
        Finally
            If File.Exists(tempPath) Then File.Delete(tempPath)
        End Try
        result.Updated = True
        result.PackageId = previous.Manifest.PackageId
        ' Reports the rollback command's sequence, not the restored package's own release
        ' sequence.
        result.ReleaseSequence = manifest.Rollback.Sequence
        Return True
    End Function

    ''' <summary>
    ''' Both package id and release sequence must equal the chosen entry, so a validly signed but
    ''' different package is refused.
    ''' </summary>
    Private Sub ValidateDownloadedPackage(package As SilaReligiousPackage, candidate As SilaReligiousRemotePackageEntry, remoteManifest As VelratoReligiousRemoteManifest)
        ValidatePackagePolicy(package)
        If Not String.Equals(package.Manifest.PackageId, candidate.PackageId, StringComparison.OrdinalIgnoreCase) OrElse
           package.Manifest.ReleaseSequence <> candidate.Sequence Then
            Throw New InvalidDataException("Downloaded package identity does not match the signed remote manifest.")
        End If
        If remoteManifest.RevokedPackageIds.Any(Function(item) String.Equals(item, package.Manifest.PackageId, StringComparison.OrdinalIgnoreCase)) Then
            Throw New InvalidDataException("Downloaded religious package has been revoked.")
        End If
    End Sub

    ''' <summary>
    ''' Only "Production" and "DevelopmentOnly" are accepted, trimmed and case-insensitive, and a
    ''' missing status is rejected. An unparsable MinClientVersion is treated as too new. For
    ''' example, "2.1" against client 2.0.5 is rejected.
    ''' </summary>
    Private Sub ValidatePackagePolicy(package As SilaReligiousPackage)
        Dim distribution = If(package.Manifest.DistributionStatus, String.Empty).Trim()
        If String.Equals(distribution, "DevelopmentOnly", StringComparison.OrdinalIgnoreCase) Then
            If Not allowDevelopmentPackages Then Throw New InvalidDataException("DevelopmentOnly religious updates are disabled by production policy.")
        ElseIf Not String.Equals(distribution, "Production", StringComparison.OrdinalIgnoreCase) Then
            Throw New InvalidDataException("Unsupported religious package distribution status.")
        End If
        Dim minClientVersion As Version = Nothing
        If Not String.IsNullOrWhiteSpace(package.Manifest.MinClientVersion) AndAlso
           (Not Version.TryParse(package.Manifest.MinClientVersion, minClientVersion) OrElse minClientVersion > clientVersion) Then
            Throw New InvalidDataException("Downloaded religious package requires a newer client.")
        End If
    End Sub

    ''' <summary>
    ''' Accepts schema 1 only and mutates the manifest by filling in empty lists, which later steps
    ''' depend on.
    ''' </summary>
    Private Sub ValidateRemoteManifest(manifest As VelratoReligiousRemoteManifest)
        If manifest.SchemaVersion <> 1 Then Throw New InvalidDataException("Unsupported remote religious manifest schema.")
        If manifest.ReleaseSequence <= 0 Then Throw New InvalidDataException("Remote release sequence is invalid.")
        If String.IsNullOrWhiteSpace(manifest.KeyId) Then Throw New InvalidDataException("Remote manifest keyId is missing.")
        If manifest.Updates Is Nothing Then manifest.Updates = New List(Of SilaReligiousRemotePackageEntry)()
        If manifest.RevokedPackageIds Is Nothing Then manifest.RevokedPackageIds = New List(Of String)()
        If manifest.Rollback IsNot Nothing Then
            If String.IsNullOrWhiteSpace(manifest.Rollback.TargetPackageId) OrElse manifest.Rollback.Sequence <= 0 Then Throw New InvalidDataException("Remote religious rollback command is invalid.")
            ' A rollback to a revoked package is refused before any state is touched.
            If manifest.RevokedPackageIds.Any(Function(item) String.Equals(item, manifest.Rollback.TargetPackageId, StringComparison.OrdinalIgnoreCase)) Then Throw New InvalidDataException("Remote religious rollback target is revoked.")
        End If
        Dim minClientVersion As Version = Nothing
        If Not String.IsNullOrWhiteSpace(manifest.MinClientVersion) AndAlso
           (Not Version.TryParse(manifest.MinClientVersion, minClientVersion) OrElse minClientVersion > clientVersion) Then
            Throw New InvalidDataException("Remote religious release requires a newer client.")
        End If
        Dim candidates As New List(Of SilaReligiousRemotePackageEntry)()
        If manifest.BasePackage IsNot Nothing Then candidates.Add(manifest.BasePackage)
        candidates.AddRange(manifest.Updates.Where(Function(item) item IsNot Nothing))
        ' Each entry needs a positive sequence, a non-blank id, a path that passes
        ' ValidateRelativePath and a 64-character hash, the length ComputeSha256Hex produces; the
        ' hash comparison later ignores case.
        For Each item In candidates
            If item.Sequence <= 0 OrElse String.IsNullOrWhiteSpace(item.PackageId) Then Throw New InvalidDataException("Remote religious package identity is invalid.")
            ValidateRelativePath(item.Path)
            If String.IsNullOrWhiteSpace(item.Sha256) OrElse item.Sha256.Length <> 64 Then Throw New InvalidDataException("Remote religious package SHA-256 is invalid.")
        Next
    End Sub

    ''' <summary>
    ''' Backslashes count as separators. A leading slash, any colon, or a "." or ".." segment is
    ''' rejected. Example: "a\..\b" becomes "a/../b" and is refused, while "pkg/x.silaru" passes.
    ''' </summary>
    Private Shared Sub ValidateRelativePath(pathValue As String)
        If String.IsNullOrWhiteSpace(pathValue) Then Throw New InvalidDataException("Remote package path is empty.")
        Dim normalized = pathValue.Replace("\"c, "/"c)
        If normalized.StartsWith("/", StringComparison.Ordinal) OrElse normalized.Contains(":") OrElse normalized.Split("/"c).Any(Function(part) part = "." OrElse part = "..") Then Throw New InvalidDataException("Remote package path is unsafe.")
    End Sub

    Private Function DownloadBytes(relativePath As String, maximumBytes As Integer, cancellationToken As Threading.CancellationToken) As Byte()
        ' Checked again here because this method also fetches the fixed signature name.
        ValidateRelativePath(relativePath)
        Using response = httpClient.GetAsync(New Uri(baseUri, relativePath), HttpCompletionOption.ResponseHeadersRead, cancellationToken).GetAwaiter().GetResult()
            response.EnsureSuccessStatusCode()
            Return ReadLimitedBytes(response.Content, maximumBytes, cancellationToken)
        End Using
    End Function

    ''' <summary>
    ''' Two limits apply: a declared Content-Length over the cap fails at once, and a running total
    ''' guards against missing or false headers.
    ''' </summary>
    Private Shared Function ReadLimitedBytes(content As HttpContent, maximumBytes As Integer, cancellationToken As Threading.CancellationToken) As Byte()
        If content.Headers.ContentLength.HasValue AndAlso content.Headers.ContentLength.Value > maximumBytes Then Throw New InvalidDataException("Remote response exceeds the allowed size.")
        Using stream = content.ReadAsStreamAsync().GetAwaiter().GetResult()
            Using memory As New MemoryStream()
                Dim buffer(8191) As Byte
                Do
                    cancellationToken.ThrowIfCancellationRequested()
                    Dim read = stream.Read(buffer, 0, buffer.Length)
                    If read = 0 Then Exit Do
                    ' Example with a 16384 cap: two full 8192-byte reads reach exactly 16384 and
                    ' pass, and any further byte throws.
                    If memory.Length + read > maximumBytes Then Throw New InvalidDataException("Remote response exceeds the allowed size.")
                    memory.Write(buffer, 0, read)
                Loop
                Return memory.ToArray()
            End Using
        End Using
    End Function

    Private Shared Function DeserializeManifest(bytes() As Byte) As VelratoReligiousRemoteManifest
        Try
            ' The strict UTF-8 decoder throws on invalid bytes; that error is not a JsonException,
            ' so it passes the Catch below unchanged.
            Dim manifest = JsonConvert.DeserializeObject(Of VelratoReligiousRemoteManifest)(New UTF8Encoding(False, True).GetString(bytes), SilaReligiousJson.Settings)
            ' A JSON body of null deserializes to Nothing and is rejected here.
            If manifest Is Nothing Then Throw New InvalidDataException("Remote religious manifest is empty.")
            Return manifest
        Catch ex As JsonException
            Throw New InvalidDataException("Remote religious manifest JSON is invalid.", ex)
        End Try
    End Function

    Private Shared Sub AddETag(request As HttpRequestMessage, etag As String)
        If String.IsNullOrWhiteSpace(etag) Then Return
        Dim parsed As EntityTagHeaderValue = Nothing
        ' An unparsable stored ETag is dropped, so the request simply becomes unconditional.
        If EntityTagHeaderValue.TryParse(etag, parsed) Then request.Headers.IfNoneMatch.Add(parsed)
    End Sub

    Private Sub SaveSuccessfulCheck(checkedUtc As DateTimeOffset, etag As String)
        stateStore.UpdateAtomically(Sub(state)
                                         state.LastManifestCheckUtc = checkedUtc
                                         ' A blank ETag keeps the stored one, as on the 304 path.
                                         If Not String.IsNullOrWhiteSpace(etag) Then state.ManifestETag = etag
                                     End Sub)
    End Sub

    Private Shared Sub WriteBytesWithFlush(pathValue As String, bytes() As Byte)
        ' CreateNew fails if the file exists. WriteThrough together with Flush(True) pushes the
        ' bytes to disk before the package is reloaded and promoted.
        Using stream As New FileStream(pathValue, FileMode.CreateNew, FileAccess.Write, FileShare.None, 8192, FileOptions.WriteThrough)
            stream.Write(bytes, 0, bytes.Length)
            stream.Flush(True)
        End Using
    End Sub

    Private Shared Function ComputeSha256Hex(value() As Byte) As String
        Using sha As SHA256 = SHA256.Create()
            ' Yields 64 lowercase hex characters, the format compared against the stored manifest
            ' hash and the entries' Sha256 values.
            Return String.Concat(sha.ComputeHash(value).Select(Function(item) item.ToString("x2", Globalization.CultureInfo.InvariantCulture)))
        End Using
    End Function
End Class
