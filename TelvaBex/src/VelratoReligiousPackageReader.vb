' Opens a zipped religious package from disk, checks it layer by layer and returns a
' SilaReligiousPackage, or throws without returning anything partial. Load fixes the order: file
' size, then archive-wide limits and entry paths, then manifest.json and manifest.sig are read,
' the manifest is parsed and checked, and the signature is verified over the raw manifest bytes.
' Only after that are payload files read and compared by size and SHA-256 against the manifest's
' file list. BuildPackage then parses the JSON payloads into cities, prayer days and optional
' lists and runs SilaReligiousPackageValidator. Failures surface as FileNotFoundException or
' InvalidDataException.
Imports System.Globalization
Imports System.IO
Imports System.IO.Compression
Imports System.Security.Cryptography
Imports System.Text
Imports Newtonsoft.Json

Public NotInheritable Class VelratoReligiousPackageReader
    ''' <summary>
    ''' Limits in bytes: the compressed file may be at most 5,242,880, each entry at most 2,097,152
    ''' when expanded, all entries together 20,971,520 by their declared sizes, and the archive at
    ''' most 128 entries.
    ''' </summary>
    Public Const MaximumPackageBytes As Long = 5 * 1024 * 1024
    Private Const MaximumEntryBytes As Long = 2 * 1024 * 1024
    Private Const MaximumExpandedBytes As Long = 20 * 1024 * 1024
    Private Const MaximumEntryCount As Integer = 128
    ''' <summary>
    ''' Only shared members exist, so instances are never created.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' The path must name an existing file; publicKeys goes unchanged to the signature verifier
    ''' together with the manifest's KeyId.
    ''' </summary>
    Public Shared Function Load(packagePath As String,
                                publicKeys As IDictionary(Of String, String)) As SilaReligiousPackage
        If String.IsNullOrWhiteSpace(packagePath) OrElse Not File.Exists(packagePath) Then
            Throw New FileNotFoundException("Religious package was not found.", packagePath)
        End If
        Dim fileInfo = New FileInfo(packagePath)
        ' An empty file and anything over MaximumPackageBytes are rejected before the archive is
        ' opened, so this limit applies to the compressed size on disk.
        If fileInfo.Length <= 0 OrElse fileInfo.Length > MaximumPackageBytes Then
            Throw New InvalidDataException("Religious package size is invalid.")
        End If

        ' All entry reads happen inside this block; the returned package is built from copied byte
        ' arrays, so disposing the archive here leaves it intact.
        Using archive = ZipFile.OpenRead(packagePath)
            ' Counts, names and declared sizes are checked before any entry is decompressed.
            ValidateArchiveEntries(archive)
            Dim manifestEntry = FindRequiredEntry(archive, "manifest.json")
            Dim signatureEntry = FindRequiredEntry(archive, "manifest.sig")
            Dim manifestBytes = ReadEntryBytes(manifestEntry, MaximumEntryBytes)
            Dim signatureBytes = ReadEntryBytes(signatureEntry, MaximumEntryBytes)
            Dim manifest = Deserialize(Of SilaReligiousPackageManifest)(manifestBytes, "manifest.json")
            ValidateManifest(manifest)
            ' The signature covers manifestBytes exactly as stored, not the parsed object, so any
            ' byte change to manifest.json fails here.
            SilaReligiousSignatureVerifier.Verify(manifestBytes, signatureBytes, manifest.KeyId, publicKeys)
            Dim payloads = LoadAndVerifyPayloads(archive, manifest)
            Return BuildPackage(manifest, payloads)
        End Using

    End Function

    ''' <summary>
    ''' Works from the declared Length values in the zip directory, which is why ReadEntryBytes
    ''' checks again against the data actually read. Example: ten 2 MiB entries total exactly 20 MiB
    ''' and pass, while an eleventh entry of any nonzero size pushes the total over and throws.
    ''' </summary>
    Private Shared Sub ValidateArchiveEntries(archive As ZipArchive)
        If archive.Entries.Count > MaximumEntryCount Then
            Throw New InvalidDataException("Religious package contains too many entries.")
        End If

        Dim expandedBytes As Long
        ' Names compare case-insensitively, so "Cities.json" and "cities.json" count as
        ' duplicates, matching the case-insensitive lookups used later.
        Dim names As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For Each entry In archive.Entries
            ValidateSafeRelativePath(entry.FullName)
            If Not names.Add(entry.FullName) Then
                Throw New InvalidDataException("Duplicate archive entry: " & entry.FullName)
            End If
            If entry.Length < 0 OrElse entry.Length > MaximumEntryBytes Then
                Throw New InvalidDataException("Archive entry is too large: " & entry.FullName)
            End If
            expandedBytes += entry.Length
            If expandedBytes > MaximumExpandedBytes Then
                Throw New InvalidDataException("Expanded religious package is too large.")
            End If
        Next
    End Sub

    ''' <summary>
    ''' Rejects rooted paths, anything with a colon, and any "." or ".." segment once backslashes
    ''' are treated as slashes; for example "prayers\..\x.json" splits into prayers, .., x.json and
    ''' throws.
    ''' </summary>
    Private Shared Sub ValidateSafeRelativePath(pathValue As String)
        If String.IsNullOrWhiteSpace(pathValue) Then
            Throw New InvalidDataException("Archive entry path is empty.")
        End If
        If pathValue.StartsWith("/", StringComparison.Ordinal) OrElse
           pathValue.StartsWith("\", StringComparison.Ordinal) OrElse
           pathValue.Contains(":") Then
            Throw New InvalidDataException("Archive entry path is not relative: " & pathValue)
        End If
        Dim parts = pathValue.Replace("\"c, "/"c).Split("/"c)
        If parts.Any(Function(part) part = ".." OrElse part = ".") Then
            Throw New InvalidDataException("Archive entry path escapes the package: " & pathValue)
        End If
    End Sub

    ''' <summary>
    ''' A null manifest, a schema other than 1, a sequence of zero or below, or missing source data
    ''' all throw before the file list is examined.
    ''' </summary>
    Private Shared Sub ValidateManifest(manifest As SilaReligiousPackageManifest)
        If manifest Is Nothing Then Throw New InvalidDataException("Religious package manifest is empty.")
        If manifest.SchemaVersion <> 1 Then Throw New InvalidDataException("Unsupported religious package schema.")
        If String.IsNullOrWhiteSpace(manifest.PackageId) Then Throw New InvalidDataException("Package id is missing.")
        If manifest.ReleaseSequence <= 0 Then Throw New InvalidDataException("Release sequence is invalid.")
        ' Only the date parts are compared, so a package valid from and to the same day passes.
        If manifest.ValidFrom.Date > manifest.ValidTo.Date Then Throw New InvalidDataException("Package coverage is invalid.")
        If String.IsNullOrWhiteSpace(manifest.SourceName) OrElse
           String.IsNullOrWhiteSpace(manifest.SourceUrl) Then
            Throw New InvalidDataException("Package source metadata is incomplete.")
        End If
        ValidateDistributionGovernance(manifest)
        If manifest.Files Is Nothing OrElse manifest.Files.Count = 0 Then
            Throw New InvalidDataException("Package payload file list is empty.")
        End If
        Dim names As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For Each item In manifest.Files
            If item Is Nothing Then Throw New InvalidDataException("Package file metadata is empty.")
            ValidateSafeRelativePath(item.Path)
            ' manifest.json and manifest.sig are handled separately and may not also be listed as
            ' payloads.
            If String.Equals(item.Path, "manifest.json", StringComparison.OrdinalIgnoreCase) OrElse
               String.Equals(item.Path, "manifest.sig", StringComparison.OrdinalIgnoreCase) Then
                Throw New InvalidDataException("Manifest files cannot be payload entries.")
            End If
            If Not names.Add(item.Path) Then Throw New InvalidDataException("Duplicate manifest file: " & item.Path)
            If item.Size < 0 OrElse item.Size > MaximumEntryBytes Then
                Throw New InvalidDataException("Manifest file size is invalid: " & item.Path)
            End If
            ' 64 characters is the hex length of a SHA-256 digest; the characters themselves are
            ' not checked here, and a value that is not the digest fails the hash comparison in
            ' LoadAndVerifyPayloads.
            If String.IsNullOrWhiteSpace(item.Sha256) OrElse item.Sha256.Length <> 64 Then
                Throw New InvalidDataException("Manifest file hash is invalid: " & item.Path)
            End If
        Next

    End Sub

    ''' <summary>
    ''' The status is trimmed and compared case-insensitively; a null status becomes empty and is
    ''' rejected. DevelopmentOnly stops here, while Production also needs a license reference, both
    ''' verification references, importer, reviewer, approver and an approval time.
    ''' </summary>
    Private Shared Sub ValidateDistributionGovernance(manifest As SilaReligiousPackageManifest)
        Dim status = If(manifest.DistributionStatus, String.Empty).Trim()
        If Not String.Equals(status, "DevelopmentOnly", StringComparison.OrdinalIgnoreCase) AndAlso
           Not String.Equals(status, "Production", StringComparison.OrdinalIgnoreCase) Then
            Throw New InvalidDataException("Unsupported religious package distribution status.")
        End If
        If Not String.Equals(status, "Production", StringComparison.OrdinalIgnoreCase) Then Return
        If String.IsNullOrWhiteSpace(manifest.LicenseReference) Then
            Throw New InvalidDataException("Production religious package has no redistribution license reference.")
        End If
        If String.IsNullOrWhiteSpace(manifest.GoldenCalendarReference) OrElse
           String.IsNullOrWhiteSpace(manifest.AwqafVerificationReference) Then
            Throw New InvalidDataException("Production religious package verification evidence is incomplete.")
        End If
        If String.IsNullOrWhiteSpace(manifest.ImportedBy) OrElse
           String.IsNullOrWhiteSpace(manifest.ReviewedBy) OrElse
           String.IsNullOrWhiteSpace(manifest.ApprovedBy) OrElse
           Not manifest.ApprovedUtc.HasValue Then
            Throw New InvalidDataException("Production religious package governance metadata is incomplete.")
        End If
        ' The earlier blank checks guarantee both names are non-null here; "ops " and "OPS" count
        ' as the same person and are rejected.
        If String.Equals(manifest.ReviewedBy.Trim(), manifest.ApprovedBy.Trim(), StringComparison.OrdinalIgnoreCase) Then
            Throw New InvalidDataException("Production religious package review and approval must be separated.")
        End If
    End Sub

    ''' <summary>
    ''' The first pass rejects any archive entry that is neither a manifest file nor listed in the
    ''' manifest. The second reads each listed file and requires its actual length and SHA-256 to
    ''' match the manifest. The result maps manifest paths, case-insensitively, to their bytes.
    ''' </summary>
    Private Shared Function LoadAndVerifyPayloads(archive As ZipArchive,
                                                  manifest As SilaReligiousPackageManifest) _
                                                  As Dictionary(Of String, Byte())
        Dim expectedNames = New HashSet(Of String)(
            manifest.Files.Select(Function(entry) entry.Path), StringComparer.OrdinalIgnoreCase)
        For Each archiveEntry In archive.Entries
            If Not String.Equals(archiveEntry.FullName, "manifest.json", StringComparison.OrdinalIgnoreCase) AndAlso
               Not String.Equals(archiveEntry.FullName, "manifest.sig", StringComparison.OrdinalIgnoreCase) AndAlso
               Not expectedNames.Contains(archiveEntry.FullName) Then
                Throw New InvalidDataException("Unexpected archive entry: " & archiveEntry.FullName)
            End If
        Next

        Dim result As New Dictionary(Of String, Byte())(StringComparer.OrdinalIgnoreCase)
        For Each manifestEntry In manifest.Files
            Dim payload = ReadEntryBytes(FindRequiredEntry(archive, manifestEntry.Path), MaximumEntryBytes)
            ' Comparing the length first reports a size mismatch separately from a content
            ' mismatch.
            If payload.Length <> manifestEntry.Size Then
                Throw New InvalidDataException("Payload size mismatch: " & manifestEntry.Path)
            End If
            ' Sha256Hex produces lowercase hex, and the comparison ignores case, so uppercase hex
            ' in the manifest also matches.
            If Not String.Equals(Sha256Hex(payload), manifestEntry.Sha256, StringComparison.OrdinalIgnoreCase) Then
                Throw New InvalidDataException("Payload hash mismatch: " & manifestEntry.Path)
            End If
            result(manifestEntry.Path) = payload
        Next

        Return result

    End Function

    ''' <summary>
    ''' cities.json must be present; hijri, content, rules and reminders become empty lists when
    ''' absent. Every payload under prayers/ ending in .json is read as that city's daily records.
    ''' </summary>
    Private Shared Function BuildPackage(manifest As SilaReligiousPackageManifest,
                                         payloads As Dictionary(Of String, Byte())) As SilaReligiousPackage
        Dim cities = DeserializeRequiredList(Of SilaReligiousCity)(payloads, "cities.json")
        Dim hijri = DeserializeOptionalList(Of SilaReligiousHijriDay)(payloads, "hijri.json")
        Dim content = DeserializeOptionalList(Of SilaReligiousContentItem)(payloads, "content.json")
        Dim rules = DeserializeOptionalList(Of SilaReligiousOccasionRule)(payloads, "rules.json")
        Dim reminders = DeserializeOptionalList(Of SilaReligiousAdvanceReminderRule)(payloads, "reminders.json")
        Dim prayerDays As New Dictionary(Of String, SilaReligiousCalendarDay)(StringComparer.OrdinalIgnoreCase)
        For Each payload In payloads
            If Not payload.Key.StartsWith("prayers/", StringComparison.OrdinalIgnoreCase) OrElse
               Not payload.Key.EndsWith(".json", StringComparison.OrdinalIgnoreCase) Then
                Continue For
            End If
            ' The city code is the bare file name, so "prayers/abc.json" and "prayers/x/abc.json"
            ' both give "abc".
            Dim cityCode = Path.GetFileNameWithoutExtension(payload.Key)
            Dim records = Deserialize(Of List(Of SilaReligiousPrayerDayRecord))(payload.Value, payload.Key)
            For Each record In records
                Dim prayerDay = ConvertPrayerDay(cityCode, record)
                Dim key = SilaReligiousPackage.BuildDayKey(cityCode, prayerDay.GregorianDate)
                ' A city and date may appear only once across all prayer files, including two
                ' files that yield the same city code.
                If prayerDays.ContainsKey(key) Then
                    Throw New InvalidDataException("Duplicate prayer day: " & key)
                End If
                prayerDays.Add(key, prayerDay)
            Next
        Next

        Dim package = New SilaReligiousPackage(manifest, cities, prayerDays, hijri, content, rules, reminders)
        ' Runs only after every payload has parsed; all reported errors are joined with " | " into
        ' one exception message.
        Dim errors = SilaReligiousPackageValidator.Validate(package)
        If errors.Count > 0 Then
            Throw New InvalidDataException("Religious package validation failed: " & String.Join(" | ", errors))
        End If
        Return package
    End Function

    ''' <summary>
    ''' The date must be exactly yyyy-MM-dd in the invariant culture, so "2024-03-05" parses. Six
    ''' times are required, while Imsak and Keroob may be blank.
    ''' </summary>
    Private Shared Function ConvertPrayerDay(cityCode As String,
                                             record As SilaReligiousPrayerDayRecord) _
                                             As SilaReligiousCalendarDay
        If record Is Nothing Then Throw New InvalidDataException("Prayer day record is empty.")
        Dim gregorian As Date
        If Not Date.TryParseExact(
            record.Date, "yyyy-MM-dd", CultureInfo.InvariantCulture,
            DateTimeStyles.None, gregorian) Then
            Throw New InvalidDataException("Prayer day date is invalid: " & record.Date)
        End If
        Return New SilaReligiousCalendarDay With {
            .CityCode = cityCode,
            .GregorianDate = gregorian.Date,
            .Times = New SilaReligiousPrayerTimes With {
                .Fajr = ParseTime(record.Fajr, "Fajr"),
                .Sunrise = ParseTime(record.Sunrise, "Sunrise"),
                .Dhuhr = ParseTime(record.Dhuhr, "Dhuhr"),
                .Asr = ParseTime(record.Asr, "Asr"),
                .Maghrib = ParseTime(record.Maghrib, "Maghrib"),
                .Isha = ParseTime(record.Isha, "Isha"),
                .Imsak = ParseOptionalTime(record.Imsak, "Imsak"),
                .Keroob = ParseOptionalTime(record.Keroob, "Keroob")
            }
        }
    End Function

    ''' <summary>
    ''' The format takes hours and minutes only, so "05:07" becomes 5 h 7 min, while "05:07:00" is
    ''' rejected.
    ''' </summary>
    Private Shared Function ParseTime(value As String, fieldName As String) As TimeSpan
        Dim result As TimeSpan
        If Not TimeSpan.TryParseExact(
            value, "hh\:mm", CultureInfo.InvariantCulture, result) Then
            Throw New InvalidDataException(fieldName & " time is invalid: " & value)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Null, empty or whitespace means the time is absent; any other text must pass the same format
    ''' as a required time.
    ''' </summary>
    Private Shared Function ParseOptionalTime(value As String,
                                              fieldName As String) As TimeSpan?
        If String.IsNullOrWhiteSpace(value) Then Return Nothing
        Return ParseTime(value, fieldName)
    End Function

    ''' <summary>
    ''' A missing file throws, while the lookup ignores case because the payload dictionary uses a
    ''' case-insensitive comparer.
    ''' </summary>
    Private Shared Function DeserializeRequiredList(Of T)(payloads As Dictionary(Of String, Byte()),
                                                          pathValue As String) As List(Of T)
        Dim bytes As Byte() = Nothing
        If Not payloads.TryGetValue(pathValue, bytes) Then
            Throw New InvalidDataException("Required package payload is missing: " & pathValue)
        End If
        Return Deserialize(Of List(Of T))(bytes, pathValue)
    End Function

    ''' <summary>
    ''' A missing file yields an empty list, not Nothing, so callers can enumerate the result
    ''' directly.
    ''' </summary>
    Private Shared Function DeserializeOptionalList(Of T)(payloads As Dictionary(Of String, Byte()),
                                                          pathValue As String) As List(Of T)
        Dim bytes As Byte() = Nothing
        If Not payloads.TryGetValue(pathValue, bytes) Then Return New List(Of T)()
        Return Deserialize(Of List(Of T))(bytes, pathValue)
    End Function

    ''' <summary>
    ''' Bytes are decoded as UTF-8 and parsed with the shared SilaReligiousJson settings; only
    ''' JsonException is wrapped with the file path, and other exceptions pass through.
    ''' </summary>
    Private Shared Function Deserialize(Of T)(bytes As Byte(), pathValue As String) As T
        Try
            Return JsonConvert.DeserializeObject(Of T)(
                Encoding.UTF8.GetString(bytes), SilaReligiousJson.Settings)
        Catch ex As JsonException
            Throw New InvalidDataException("Invalid JSON payload: " & pathValue, ex)
        End Try
    End Function

    ''' <summary>
    ''' Matching ignores case, and either zero matches or more than one throws, so callers always
    ''' receive exactly one entry.
    ''' </summary>
    Private Shared Function FindRequiredEntry(archive As ZipArchive,
                                              pathValue As String) As ZipArchiveEntry
        Dim entries = archive.Entries _
            .Where(Function(entry) String.Equals(entry.FullName, pathValue, StringComparison.OrdinalIgnoreCase)) _
            .ToList()
        If entries.Count <> 1 Then
            Throw New InvalidDataException("Required archive entry is missing or duplicated: " & pathValue)
        End If
        Return entries(0)
    End Function

    ''' <summary>
    ''' The declared length is checked first, then the whole stream is copied into memory and its
    ''' real length checked, since the data read can differ from what the zip directory declares.
    ''' </summary>
    Private Shared Function ReadEntryBytes(entry As ZipArchiveEntry,
                                           maximumBytes As Long) As Byte()
        If entry.Length > maximumBytes Then Throw New InvalidDataException("Archive entry is too large: " & entry.FullName)
        Using source = entry.Open(), destination = New MemoryStream()
            source.CopyTo(destination)
            If destination.Length > maximumBytes Then
                Throw New InvalidDataException("Archive entry expanded beyond its limit.")
            End If
            Return destination.ToArray()
        End Using
    End Function

    ''' <summary>
    ''' Each of the 32 digest bytes becomes two lowercase hex digits, giving the 64 characters
    ''' ValidateManifest requires.
    ''' </summary>
    Private Shared Function Sha256Hex(value As Byte()) As String
        Using hashAlgorithm = SHA256.Create()
            Dim digest = hashAlgorithm.ComputeHash(value)
            Return String.Concat(digest.Select(Function(item) item.ToString("x2", CultureInfo.InvariantCulture)))
        End Using
    End Function
End Class
