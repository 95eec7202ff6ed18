' Fetches, validates and stores the catalogue for desktop updates. TryDownloadBytes fetches a
' remote manifest only from HTTPS URLs on a fixed host list, with a size cap. TryParseManifest
' then checks the schema, product, fields and every file entry before it builds a
' SilaClientUpdateManifest. WritePlan saves the accepted manifest as update-plan.json in the
' update folder, and TryReadPlan rebuilds it from there. WriteLocalManifest and
' TryReadLocalManifest keep release-manifest.json in the application root, holding the installed
' version and the hash of each file. The only shared state is TestFetchOverride, which replaces
' the network fetch whenever it is set.
Option Strict On
Option Explicit On

Imports System.IO
Imports System.Net
Imports System.Security.Cryptography
Imports System.Text
Imports System.Threading
Imports Newtonsoft.Json.Linq

''' <summary>
''' Holds only shared members and has a private constructor, so callers use it as a function library
''' and never create an instance.
''' </summary>
Friend NotInheritable Class SilaClientUpdateChannel

    ' ------------------------------------------------------------------
    ' ثوابت قناة التحديث العكسي (desktop-update)
    ' ------------------------------------------------------------------

    Public Const DesktopProduct As String = "desktop"
    ''' <summary>
    ''' The schema tag must match exactly, case included, or TryParseManifest rejects the whole
    ''' catalogue.
    ''' </summary>
    Public Const ManifestSchema As String = "sila-update.v1"
    ''' <summary>
    ''' Written and read inside the update folder that callers pass to WritePlan and TryReadPlan.
    ''' </summary>
    Public Const PlanFileName As String = "update-plan.json"
    ''' <summary>
    ''' Lives in the application root and uses relativePath and packageVersion keys, not the path
    ''' and version keys of the remote catalogue.
    ''' </summary>
    Public Const LocalManifestFileName As String = "release-manifest.json"
    Public Const ServiceExecutableName As String = "TelvaBex.Service.exe"

    ' نسبة حجم ملفات الترقية المجمّعة إلى حجم setup-desktop.zip، فوقها يُجبر الإعداد الكامل
    Public Const FullSetupRatioThreshold As Double = 0.6
    ''' <summary>
    ''' 8 * 1024 * 1024 = 8,388,608 bytes, checked against the raw buffer before any JSON parsing
    ''' starts.
    ''' </summary>
    Public Const MaxManifestBytes As Integer = 8 * 1024 * 1024
    ''' <summary>
    ''' Caps the files array in both the remote catalogue and the plan file, and also caps how long
    ''' the removed, protect and noBody lists can grow.
    ''' </summary>
    Public Const MaxManifestEntries As Integer = 20000

    ' دوال اختبار وحقن اعتمادية لتزوير الاستجابات دون شبكة حقيقية
    Friend Shared TestFetchOverride As Func(Of String, Byte())

    ''' <summary>
    ''' Private so the class cannot be instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    ' ------------------------------------------------------------------
    ' سياسة المضيفات الموثوقة
    ' ------------------------------------------------------------------

    Public Shared Function IsAllowedHost(uriValue As Uri) As Boolean
        If uriValue Is Nothing Then Return False
        ' Plain http and any other scheme fail here, before the host is looked at.
        If Not String.Equals(uriValue.Scheme, "https", StringComparison.OrdinalIgnoreCase) Then Return False
        Dim host As String = uriValue.DnsSafeHost.TrimEnd("."c)
        ' Matching is exact and ignores case, so subdomains or look-alike hosts of the listed
        ' names are not accepted.
        Return String.Equals(host, "www.dropbox.com", StringComparison.OrdinalIgnoreCase) OrElse
               String.Equals(host, "dl.dropboxusercontent.com", StringComparison.OrdinalIgnoreCase) OrElse
               String.Equals(host, "s.erp-update.example", StringComparison.OrdinalIgnoreCase)
    End Function

    Public Shared Function IsAllowedUrl(url As String) As Boolean
        If String.IsNullOrWhiteSpace(url) Then Return False
        Dim parsed As Uri = Nothing
        ' Relative URLs fail to parse as absolute and are rejected.
        If Not Uri.TryCreate(url, UriKind.Absolute, parsed) Then Return False
        Return IsAllowedHost(parsed)
    End Function

    Public Shared Function IsProtectedPath(relativePath As String, prefixes As IEnumerable(Of String)) As Boolean
        ' A blank path counts as protected, so callers leave it untouched instead of acting on it.
        If String.IsNullOrWhiteSpace(relativePath) Then Return True
        ' With no prefix list nothing is protected.
        If prefixes Is Nothing Then Return False
        For Each prefix In prefixes
            ' Blank prefixes are skipped; StartsWith("") would otherwise mark every path as
            ' protected.
            If String.IsNullOrWhiteSpace(prefix) Then Continue For
            ' This is a raw text prefix test, so "cfg" also matches "cfg2\x.dll" and not only the
            ' folder "cfg".
            If relativePath.StartsWith(prefix, StringComparison.OrdinalIgnoreCase) Then Return True
        Next
        Return False
    End Function

    Public Shared Function IsSafeRelativePath(root As String, relativePath As String, ByRef fullPath As String) As Boolean
        fullPath = Nothing
        If String.IsNullOrWhiteSpace(root) OrElse String.IsNullOrWhiteSpace(relativePath) Then Return False
        If Path.IsPathRooted(relativePath) Then Return False
        ' Any ".." substring is refused, including harmless names like "a..b.txt", which keeps the
        ' check simple and strict.
        If relativePath.IndexOf("..", StringComparison.Ordinal) >= 0 Then Return False

        Dim candidate As String
        Try
            ' GetFullPath throws on illegal characters or malformed paths, and that exception is
            ' turned into a rejection.
            candidate = Path.GetFullPath(Path.Combine(root, relativePath))
        Catch
            Return False
        End Try

        ' Trailing separators are trimmed so a root with or without a final backslash gives the
        ' same base.
        Dim rootFull As String = Path.GetFullPath(root).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar)
        ' Adding the separator stops sibling folders from passing: with root "C:\App", the path
        ' "C:\AppData\x" fails while "C:\App\x" passes. A path that resolves to the root itself
        ' also fails.
        If Not candidate.StartsWith(rootFull & Path.DirectorySeparatorChar, StringComparison.OrdinalIgnoreCase) Then
            Return False
        End If

        fullPath = candidate
        Return True
    End Function

    Public Shared Function IsSha256Text(value As String) As Boolean
        ' Accepts exactly 64 hex characters in either case, which is the text length of a SHA-256
        ' digest.
        If String.IsNullOrEmpty(value) OrElse value.Length <> 64 Then Return False
        For Each c As Char In value
            Dim isDigit As Boolean = (c >= "0"c AndAlso c <= "9"c)
            Dim isUpperHex As Boolean = (c >= "A"c AndAlso c <= "F"c)
            Dim isLowerHex As Boolean = (c >= "a"c AndAlso c <= "f"c)
            If Not (isDigit OrElse isUpperHex OrElse isLowerHex) Then Return False
        Next
        Return True
    End Function

    ' ------------------------------------------------------------------
    ' دوال بايتية وتنزيل مضبوط (تُستخدم من قناة التحديث ومن اختبارات الحقن)
    ' ------------------------------------------------------------------

    Public Shared Function ComputeSha256(bytes As Byte()) As String
        Using sha As SHA256 = SHA256.Create()
            ' Produces 64 uppercase hex characters with the dashes removed. Manifest hashes may be
            ' lowercase, so comparisons with this output must ignore case.
            Return BitConverter.ToString(sha.ComputeHash(bytes)).Replace("-", String.Empty).ToUpperInvariant()
        End Using
    End Function

    Public Shared Function ComputeFileSha256(filePath As String) As String
        ' Hashes the file as a stream instead of loading it into memory, so large files work too.
        Using stream As FileStream = File.OpenRead(filePath)
            Using sha As SHA256 = SHA256.Create()
                Return BitConverter.ToString(sha.ComputeHash(stream)).Replace("-", String.Empty).ToUpperInvariant()
            End Using
        End Using
    End Function

    Public Shared Function TryDownloadBytes(url As String, maximumBytes As Long, ByRef bytes As Byte()) As Boolean
        bytes = Nothing
        ' The URL check runs before the test hook, so hooked tests still go through the host
        ' policy.
        If Not IsAllowedUrl(url) Then Return False

        Dim hook As Func(Of String, Byte()) = TestFetchOverride
        ' When a hook is set, it makes a single attempt with no retries, and any exception it
        ' throws becomes a false result.
        If hook IsNot Nothing Then
            Try
                Dim result As Byte() = hook(url)
                ' Empty or oversized hook results are rejected under the same rule as network
                ' downloads.
                If result Is Nothing OrElse result.LongLength = 0 OrElse result.LongLength > maximumBytes Then
                    Return False
                End If
                bytes = result
                Return True
            Catch
                Return False
            End Try
        End If

        ' A zero or negative limit is raised to 1 on the network path, so only a one-byte response
        ' could then pass.
        If maximumBytes <= 0 Then maximumBytes = 1
        Using client As New WebClient()
            ' TLS 1.2 is ORed into the process-wide setting, which keeps protocols already enabled
            ' and also affects other connections in the process.
            ServicePointManager.SecurityProtocol = ServicePointManager.SecurityProtocol Or SecurityProtocolType.Tls12
            client.Headers.Add("User-Agent", "TelvaBexUpdate/1.0")
            ' Makes up to three attempts. After failed attempts 1, 2 and 3 it waits 2, 4 and 6
            ' seconds, so a total failure takes about 12 seconds of waiting on top of the
            ' requests.
            For attempt As Integer = 1 To 3
                Try
                    Dim downloaded As Byte() = client.DownloadData(url)
                    ' The full body is downloaded before its size is checked. An empty or
                    ' oversized body counts as a failed attempt and is retried.
                    If downloaded IsNot Nothing AndAlso downloaded.LongLength > 0 AndAlso downloaded.LongLength <= maximumBytes Then
                        bytes = downloaded
                        Return True
                    End If
                Catch
                End Try
                Thread.Sleep(TimeSpan.FromSeconds(2 * attempt))
            Next
        End Using
        Return False
    End Function

    ' ------------------------------------------------------------------
    ' قراءة كتالوج الإصدار
    ' ------------------------------------------------------------------

    Public Shared Function TryParseManifest(bytes As Byte(), ByRef manifest As SilaClientUpdateManifest, ByRef failure As String) As Boolean
        manifest = Nothing
        failure = Nothing
        ' The size check runs before decoding, so huge payloads never reach the JSON parser.
        If bytes Is Nothing OrElse bytes.Length = 0 OrElse bytes.Length > MaxManifestBytes Then
            failure = "MANIFEST_SIZE_REJECTED"
            Return False
        End If

        Try
            ' Strips a leading U+FEFF byte-order mark that survives UTF-8 decoding, since
            ' JObject.Parse would otherwise fail on it.
            Dim root As JObject = JObject.Parse(Encoding.UTF8.GetString(bytes).TrimStart(ChrW(&HFEFF)))
            ' A missing schema or product field reads as Nothing and fails the ordinal comparison.
            If Not String.Equals(CStr(root("schema")), ManifestSchema, StringComparison.Ordinal) OrElse
               Not String.Equals(CStr(root("product")), DesktopProduct, StringComparison.Ordinal) Then
                failure = "MANIFEST_SCHEMA_REJECTED"
                Return False
            End If

            ' Convert.ToBoolean yields False for a missing requiresFullSetup, so a catalogue
            ' without the flag is treated as incremental.
            Dim item As New SilaClientUpdateManifest With {
                .Schema = ManifestSchema,
                .Product = DesktopProduct,
                .Version = CStr(root("version")),
                .FilesBase = CStr(root("filesBase")),
                .RequiresFullSetup = Convert.ToBoolean(root("requiresFullSetup")),
                .MinimumClientVersion = CStr(root("minimumClientVersion"))
            }

            ' filesBase is required and must be on an allowed host only for incremental updates. A
            ' full-setup catalogue may leave it empty, but it always needs a version.
            If String.IsNullOrWhiteSpace(item.Version) OrElse (Not item.RequiresFullSetup AndAlso (String.IsNullOrWhiteSpace(item.FilesBase) OrElse Not IsAllowedUrl(item.FilesBase))) Then
                failure = "MANIFEST_FIELDS_REJECTED"
                Return False
            End If

            Dim filesToken As JToken = root("files")
            Dim files As JArray = TryCast(filesToken, JArray)
            ' A files array is required even when a full setup is requested.
            If files Is Nothing OrElse files.Count = 0 OrElse files.Count > MaxManifestEntries Then
                failure = "MANIFEST_FILES_REJECTED"
                Return False
            End If

            For Each entryToken In files
                Dim entry As New SilaClientUpdateManifestEntry With {
                    .Path = CStr(entryToken("path")),
                    .Size = Convert.ToInt64(entryToken("size")),
                    .Sha256 = CStr(entryToken("sha256"))
                }
                ' A path is limited to 400 characters, must be relative and must not contain "..".
                ' A size of zero is allowed, but a negative size is not. A missing size converts
                ' to 0.
                If String.IsNullOrWhiteSpace(entry.Path) OrElse entry.Path.Length > 400 OrElse Path.IsPathRooted(entry.Path) OrElse
                   entry.Path.IndexOf("..", StringComparison.Ordinal) >= 0 OrElse Not IsSha256Text(entry.Sha256) OrElse entry.Size < 0 Then
                    ' A single bad entry rejects the whole catalogue, so no partial file list is
                    ' ever returned.
                    failure = "MANIFEST_ENTRY_REJECTED"
                    Return False
                End If
                item.Files.Add(entry)
            Next

            ' The removed, protect and noBody lists are optional; if one is missing or not an
            ' array it is simply left empty.
            AppendTextList(TryCast(root("removed"), JArray), item.Removed)
            AppendTextList(TryCast(root("protect"), JArray), item.Protect)
            AppendTextList(TryCast(root("noBody"), JArray), item.NoBody)

            manifest = item
            Return True
        Catch
            ' Any other exception ends up here, such as invalid JSON or a non-numeric size, and is
            ' reported as a parse failure.
            failure = "MANIFEST_PARSE_REJECTED"
            Return False
        End Try
    End Function

    ' ------------------------------------------------------------------
    ' خطة الترقية داخل مجلد ‎_update المحلي
    ' ------------------------------------------------------------------

    Public Shared Function WritePlan(updateRoot As String, manifest As SilaClientUpdateManifest) As Boolean
        Try
            ' The plan has its own schema tag, so TryReadPlan will not accept a raw catalogue file
            ' in place of a plan.
            Dim root As New JObject From {
                {"schema", New JValue("sila-update-plan.v1")},
                {"version", New JValue(manifest.Version)},
                {"filesBase", New JValue(manifest.FilesBase)},
                {"requiresFullSetup", New JValue(manifest.RequiresFullSetup)},
                {"minimumClientVersion", New JValue(manifest.MinimumClientVersion)}
            }
            Dim files As New JArray()
            For Each entry In manifest.Files
                files.Add(New JObject From {
                    {"path", New JValue(entry.Path)},
                    {"size", New JValue(entry.Size)},
                    {"sha256", New JValue(entry.Sha256)}
                })
            Next
            root("files") = files
            root("removed") = TextListToArray(manifest.Removed)
            root("protect") = TextListToArray(manifest.Protect)
            root("noBody") = TextListToArray(manifest.NoBody)
            ' Written as UTF-8 without a BOM, replacing any earlier plan. I/O errors, such as a
            ' missing folder, make the method return False.
            File.WriteAllText(Path.Combine(updateRoot, PlanFileName), root.ToString(Newtonsoft.Json.Formatting.None), New UTF8Encoding(False))
            Return True
        Catch
            Return False
        End Try
    End Function

    Public Shared Function TryReadPlan(updateRoot As String, ByRef manifest As SilaClientUpdateManifest) As Boolean
        manifest = Nothing
        Try
            Dim planPath As String = Path.Combine(updateRoot, PlanFileName)
            ' Having no plan file is a normal outcome and is reported as False, not as an error.
            If Not File.Exists(planPath) Then Return False

            Dim root As JObject = JObject.Parse(File.ReadAllText(planPath, Encoding.UTF8))
            If Not String.Equals(CStr(root("schema")), "sila-update-plan.v1", StringComparison.Ordinal) Then Return False

            ' The plan does not store schema or product, so both are filled in from the constants.
            Dim item As New SilaClientUpdateManifest With {
                .Schema = ManifestSchema,
                .Product = DesktopProduct,
                .Version = CStr(root("version")),
                .FilesBase = CStr(root("filesBase")),
                .RequiresFullSetup = Convert.ToBoolean(root("requiresFullSetup")),
                .MinimumClientVersion = CStr(root("minimumClientVersion"))
            }

            Dim files As JArray = TryCast(root("files"), JArray)
            ' The same entry cap as the remote catalogue applies when the plan is read back from
            ' disk.
            If files Is Nothing OrElse files.Count = 0 OrElse files.Count > MaxManifestEntries Then Return False

            For Each token In files
                Dim relativePath As String = CStr(token("path"))
                Dim hash As String = CStr(token("sha256"))
                ' Each entry's path and hash are checked again, so a plan edited on disk cannot
                ' bring in rooted paths, ".." paths or malformed hashes.
                If String.IsNullOrWhiteSpace(relativePath) OrElse Path.IsPathRooted(relativePath) OrElse
                   relativePath.IndexOf("..", StringComparison.Ordinal) >= 0 OrElse Not IsSha256Text(hash) Then
                    Return False
                End If
                item.Files.Add(New SilaClientUpdateManifestEntry With {
                    .Path = relativePath,
                    .Size = Convert.ToInt64(token("size")),
                    .Sha256 = hash
                })
            Next

            AppendTextList(TryCast(root("removed"), JArray), item.Removed)
            AppendTextList(TryCast(root("protect"), JArray), item.Protect)
            AppendTextList(TryCast(root("noBody"), JArray), item.NoBody)

            manifest = item
            Return True
        Catch
            Return False
        End Try
    End Function

    ' ------------------------------------------------------------------
    ' ملف الكتالوج المحلي (release-manifest.json) في جذر التطبيق
    ' ------------------------------------------------------------------

    Public Shared Function TryReadLocalManifest(applicationRoot As String, ByRef version As String, ByRef hashes As Dictionary(Of String, String)) As Boolean
        version = Nothing
        hashes = Nothing
        Try
            ' A missing local manifest returns False, which leaves version and hashes as Nothing.
            Dim manifestPath As String = Path.Combine(applicationRoot, LocalManifestFileName)
            If Not File.Exists(manifestPath) Then Return False

            Dim root As JObject = JObject.Parse(File.ReadAllText(manifestPath, Encoding.UTF8))
            Dim files As JArray = TryCast(root("files"), JArray)
            If files Is Nothing Then Return False

            ' Keys ignore case. Forward slashes become backslashes, so "bin/A.dll" and "BIN\a.dll"
            ' end up as one key, and the later entry wins.
            Dim map As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            For Each entry In files
                Dim relativePath As String = CStr(entry("relativePath"))
                Dim hash As String = CStr(entry("sha256"))
                ' One entry with a blank path or hash fails the whole read.
                If String.IsNullOrWhiteSpace(relativePath) OrElse String.IsNullOrWhiteSpace(hash) Then Return False
                map(relativePath.Replace("/"c, "\"c)) = hash
            Next

            ' A missing packageVersion still returns True, but with version set to Nothing.
            version = CStr(root("packageVersion"))
            hashes = map
            Return True
        Catch
            Return False
        End Try
    End Function

    Public Shared Sub WriteLocalManifest(applicationRoot As String, manifest As SilaClientUpdateManifest)
        ' There is no exception handling here, so write failures reach the caller. Paths are
        ' stored as the manifest gives them, and the reader normalises slashes later.
        Dim root As New JObject From {
            {"packageVersion", New JValue(manifest.Version)}
        }
        Dim files As New JArray()
        For Each entry In manifest.Files
            files.Add(New JObject From {
                {"relativePath", New JValue(entry.Path)},
                {"size", New JValue(entry.Size)},
                {"sha256", New JValue(entry.Sha256)}
            })
        Next
        root("files") = files
        File.WriteAllText(Path.Combine(applicationRoot, LocalManifestFileName), root.ToString(Newtonsoft.Json.Formatting.None), New UTF8Encoding(False))
    End Sub

    ' ------------------------------------------------------------------
    ' ماذا الجديد: قراءة العنوان والنقاط من json المدمج
    ' ------------------------------------------------------------------

    Public Shared Sub ParseWhatsNew(json As String, notesAr As String, ByRef title As String, ByRef highlights As List(Of String))
        ' Both outputs are reset first, so every exit path leaves them in a known state.
        title = Nothing
        highlights = New List(Of String)()
        Try
            If Not String.IsNullOrWhiteSpace(json) Then
                Dim root As JObject = JObject.Parse(json)
                title = CStr(root("title"))
                Dim items As JArray = TryCast(root("highlights"), JArray)
                If items IsNot Nothing Then
                    For Each token In items
                        Dim value As JValue = TryCast(token, JValue)
                        If value IsNot Nothing AndAlso value.Type = JTokenType.String Then
                            Dim text As String = CStr(value)
                            ' Keeps at most 20 highlights. Non-string and empty items are skipped
                            ' without counting toward the limit.
                            If text.Length > 0 AndAlso highlights.Count < 20 Then highlights.Add(text)
                        End If
                    Next
                End If
            End If
        Catch
            ' On a parse error both outputs are reset, so a half-filled list is never returned.
            title = Nothing
            highlights = New List(Of String)()
        End Try
        ' When the JSON has no usable title, even after a parse error, the trimmed notesAr text is
        ' used as the title.
        If String.IsNullOrWhiteSpace(title) AndAlso Not String.IsNullOrWhiteSpace(notesAr) Then
            title = notesAr.Trim()
        End If
    End Sub

    Private Shared Sub AppendTextList(values As JArray, target As List(Of String))
        ' A null array, meaning the field is absent or not an array, adds nothing.
        If values Is Nothing Then Return
        For Each token In values
            Dim value As JValue = TryCast(token, JValue)
            If value IsNot Nothing AndAlso value.Type = JTokenType.String Then
                Dim text As String = CStr(value)
                ' Only non-empty strings of up to 400 characters are kept. Numbers, objects and
                ' nulls in the array are ignored.
                If text.Length > 0 AndAlso text.Length <= 400 AndAlso
                   target.Count <= MaxManifestEntries Then target.Add(text)
            End If
        Next
    End Sub

    Private Shared Function TextListToArray(values As List(Of String)) As JArray
        ' Turns each string into a JSON string value, keeping the order the list was read in.
        Dim array As New JArray()
        For Each value In values
            array.Add(New JValue(value))
        Next
        Return array
    End Function

End Class
