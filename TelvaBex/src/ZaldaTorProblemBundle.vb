' Builds and reads support problem bundles, which are zip archives holding a problem.json manifest
' plus numbered attachments. Export checks each attachment and the total size, then builds the
' manifest with the issue id, client, product, problem text and each file's path, name, size and
' SHA-256. It writes the archive to a temporary file in a folder named after the issue, then swaps
' it over any earlier bundle for the same issue while holding a lock file. ExpandForUpload works
' the other way round. It turns uploaded bundle bytes into a readable summary file followed by
' each listed attachment under its original name.
Imports System.Text
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports ZaldaTor.Core

Public NotInheritable Class ZaldaTorProblemBundle
    Private Sub New()
    End Sub

    ' Reads a .zip selected by the user. Returns Nothing when the
    ' file isn't a Sila bundle.
    Public Shared Function ExpandForUpload(fileName As String,
                                           content As Byte()) As List(Of KeyValuePair(Of String, Byte()))
        ' Null content, or a name not ending in .zip (in any case), gives Nothing rather than an
        ' error; a null file name counts as empty, so it also gives Nothing.
        If content Is Nothing OrElse
           Not String.Equals(IO.Path.GetExtension(If(fileName, "")), ".zip",
                             StringComparison.OrdinalIgnoreCase) Then Return Nothing
        ' The bytes must also pass SupportProblemBundlePolicy.Validate before the archive is
        ' opened; a failing bundle likewise gives Nothing.
        If Not SupportProblemBundlePolicy.Validate(content).IsValid Then Return Nothing
        Dim result As New List(Of KeyValuePair(Of String, Byte()))
        ' Entry names are decoded as UTF-8, the same encoding Export writes them with.
        Using source As New IO.MemoryStream(content, writable:=False),
              archive As New IO.Compression.ZipArchive(source,
                  IO.Compression.ZipArchiveMode.Read, leaveOpen:=False, entryNameEncoding:=Encoding.UTF8)
            Dim entry = archive.GetEntry("problem.json")
            Dim marker As JObject
            ' The decoder throws on invalid UTF-8 instead of substituting characters, so a corrupt
            ' manifest raises an exception rather than producing garbled text.
            Using reader As New IO.StreamReader(entry.Open(), New UTF8Encoding(encoderShouldEmitUTF8Identifier:=False, throwOnInvalidBytes:=True))
                marker = JObject.Parse(reader.ReadToEnd())
            End Using
            ' The requested_by and diagnostic_reference lines are added only when those tokens are
            ' non-empty; every other summary line is always added.
            Dim summary As New StringBuilder()
            summary.AppendLine("ملخص المشكلة من سيلا")
            summary.AppendLine("العميل: " & CStr(marker.SelectToken("client.name")))
            If CStr(marker.SelectToken("client.requested_by")) <> "" Then summary.AppendLine("طلبها: " & CStr(marker.SelectToken("client.requested_by")))
            summary.AppendLine("البرنامج: " & CStr(marker.SelectToken("product.name")) & " " & CStr(marker.SelectToken("product.version")))
            ' created_utc sits at the top level of the manifest, so it is read with the indexer;
            ' the other fields are dotted paths into the nested objects Export writes.
            summary.AppendLine("التاريخ (UTC): " & CStr(marker("created_utc")))
            summary.AppendLine("العنوان: " & CStr(marker.SelectToken("problem.subject")))
            If CStr(marker.SelectToken("problem.diagnostic_reference")) <> "" Then summary.AppendLine("رمز التشخيص: " & CStr(marker.SelectToken("problem.diagnostic_reference")))
            summary.AppendLine()
            summary.AppendLine(CStr(marker.SelectToken("problem.description")))
            ' The summary is always the first element of the result and is encoded without a byte
            ' order mark.
            result.Add(New KeyValuePair(Of String, Byte())(
                "ملخص-المشكلة.txt", New UTF8Encoding(False).GetBytes(summary.ToString())))
            ' Walks the manifest's files array rather than the archive's entries, so only listed
            ' entries are returned, in manifest order, under original_name instead of their
            ' numbered path; a listed path missing from the archive is skipped.
            For Each item In marker("files").Children(Of JObject)()
                Dim bundleEntry = archive.GetEntry(CStr(item("path")))
                If bundleEntry Is Nothing Then Continue For
                Using bundleEntryStream = bundleEntry.Open(), memory As New IO.MemoryStream
                    bundleEntryStream.CopyTo(memory)
                    result.Add(New KeyValuePair(Of String, Byte())(CStr(item("original_name")), memory.ToArray()))
                End Using
            Next
        End Using
        Return result
    End Function

    Public Shared Function Export(info As ZaldaTorProblemInfo,
                                  files As IEnumerable(Of KeyValuePair(Of String, Byte())),
                                  outputRoot As String) As String
        If info Is Nothing OrElse info.IssueID = Guid.Empty OrElse
           String.IsNullOrWhiteSpace(info.ClientName) Then
            Throw New ArgumentException("اسم العميل ومرجع المشكلة مطلوبان لتصدير الحزمة.")
        End If
        If String.IsNullOrWhiteSpace(outputRoot) Then
            Throw New ArgumentException("اختر مجلدًا لحفظ حزمة المشكلة.")
        End If
        Dim entries As New List(Of KeyValuePair(Of String, Byte()))
        Dim fileManifest As New JArray()
        Dim expandedBytes As Long = 0
        Dim index = 0
        ' A null files sequence counts as empty, which gives a bundle holding only problem.json.
        For Each item In If(files, Enumerable.Empty(Of KeyValuePair(Of String, Byte())))
            index += 1
            ' At most 60 attachments (the bundle policy's limit), which is why a three-digit index
            ' is enough for the entry prefix.
            If index > SupportProblemBundlePolicy.MaximumProblemFiles Then Throw New IO.InvalidDataException(
                "تتجاوز مرفقات المشكلة العدد المسموح به للحزمة الواحدة.")
            ' The sanitised name is normalised to Unicode form C, so the entry path and the
            ' manifest's original_name carry the same code points for the same visible name.
            Dim name = SupportAttachmentPolicy.SanitizeDownloadFileName(item.Key).
                Normalize(System.Text.NormalizationForm.FormC)
            If String.Equals(IO.Path.GetExtension(name), ".zip", StringComparison.OrdinalIgnoreCase) Then Throw New IO.InvalidDataException(
                    "أرفق الملفات الأصلية للمشكلة؛ لا يمكن وضع حزمة مضغوطة داخل حزمة أخرى.")
            ' The content is cloned, so later changes to the caller's array do not alter what is
            ' hashed and written; null content becomes an empty array.
            Dim content = If(item.Value Is Nothing, New Byte() {}, DirectCast(item.Value.Clone(), Byte()))
            Dim kind = If(String.Equals(IO.Path.GetExtension(name), ".wav", StringComparison.OrdinalIgnoreCase),
                SupportAttachmentKind.VoiceMessage, SupportAttachmentKind.Other)
            ' Each attachment is validated on its own with the trailing arguments fixed at 0 and
            ' 0L; the combined size limit is enforced separately below.
            Dim attachmentValidation = SupportAttachmentPolicy.Validate(
                New SupportAttachmentInput() With {
                    .FileName = name, .Content = content, .Kind = kind}, 0, 0L)
            If Not attachmentValidation.IsValid Then
                Throw New IO.InvalidDataException("لا يمكن إضافة المرفق «" &
                                                  name & "» إلى حزمة المشكلة: " &
                                                  attachmentValidation.ErrorMessage)
            End If
            ' 52428800 is 50 × 1024 × 1024. The check runs after adding, so the file that crosses
            ' the limit aborts the whole export: for example, 30 MiB plus 25 MiB throws on the
            ' second file.
            expandedBytes += content.LongLength
            If expandedBytes > 52428800L Then Throw New IO.InvalidDataException(
                "يتجاوز الحجم الإجمالي لمرفقات المشكلة 50 ميجابايت. " &
                "قلّل المرفقات ثم أعد التصدير.")
            ' For example, a third file named log.txt becomes attachments/003-log.txt; the index
            ' prefix keeps entry names distinct even when two sanitised names are equal.
            Dim relativePath = "attachments/" & index.ToString("000", Globalization.CultureInfo.InvariantCulture) & "-" & name
            entries.Add(New KeyValuePair(Of String, Byte())(relativePath, content))
            fileManifest.Add(New JObject() From {
                {"path", relativePath}, {"original_name", name}, {"bytes", content.LongLength},
                {"sha256", SupportAttachmentPolicy.ComputeSha256Hex(content)}})
        Next
        ' Bounded trims each text field and throws instead of truncating, so a field that is too
        ' long stops the export rather than being cut silently.
        Dim marker As New JObject() From {
            {"format", "zaldator-problem-v1"},
            {"issue_id", info.IssueID.ToString("N")},
            {"wire_encoding", "json-ascii-deflate-stored-v1"},
            {"file_count", entries.Count},
            {"expanded_bytes", expandedBytes},
            {"created_utc", DateTime.UtcNow.ToString("O", Globalization.CultureInfo.InvariantCulture)},
            {"client", New JObject() From {
                {"name", Bounded(info.ClientName, 200)}, {"contact", Bounded(info.ClientContact, 200)},
                {"requested_by", Bounded(info.RequestedBy, 200)}}},
            {"product", New JObject() From {
                {"name", Bounded(info.Product, 100)}, {"version", Bounded(info.Version, 100)}}},
            {"problem", New JObject() From {
                {"subject", Bounded(info.Subject, 500)},
                {"description", Bounded(info.Description, 12000)},
                {"diagnostic_reference", Bounded(info.DiagnosticReference, 100)}}},
            {"files", fileManifest}
        }
        Dim markerBytes = Encoding.ASCII.GetBytes(
            JsonConvert.SerializeObject(marker, Formatting.Indented, New JsonSerializerSettings With {
                .StringEscapeHandling = StringEscapeHandling.EscapeNonAscii
            }))
        If markerBytes.Length > 131072 Then
            Throw New IO.InvalidDataException(
                "تفاصيل الحزمة طويلة جدًا؛ قلّل النص أو أسماء المرفقات ثم أعد التصدير.")
        End If
        ' The folder name is the issue id as 32 hex digits without hyphens, so repeated exports of
        ' one issue land in the same folder under the root's full path.
        Dim folder = IO.Path.Combine(IO.Path.GetFullPath(outputRoot), info.IssueID.ToString("N"))
        IO.Directory.CreateDirectory(folder)
        ' A folder that is a reparse point, such as a symbolic link or junction, is refused.
        If (IO.File.GetAttributes(folder) And IO.FileAttributes.ReparsePoint) <> 0 Then Throw New IO.InvalidDataException(
            "اختر مجلدًا عاديًا لحفظ حزمة المشكلة.")
        Dim clientNameForFile = SupportAttachmentPolicy.SanitizeDownloadFileName(info.ClientName)
        ' The name is cut to 70 characters first, and then any trailing dots and spaces left by
        ' the cut are removed.
        If clientNameForFile.Length > 70 Then clientNameForFile = clientNameForFile.Substring(0, 70).TrimEnd("."c, " "c)
        Dim outputPath = IO.Path.Combine(folder, "مشكلة-" & clientNameForFile & "-" & info.IssueID.ToString("N") & ".zip")
        Dim staged = IO.Path.Combine(folder, "bundle-" & Guid.NewGuid().ToString("N") & ".tmp")
        ' The lock file is opened with FileShare.None, so a second export into the same folder
        ' fails to open it while this one holds it; DeleteOnClose removes the file when it is
        ' disposed.
        Using package = New IO.FileStream(IO.Path.Combine(folder, ".package.lock"), IO.FileMode.OpenOrCreate,
                          IO.FileAccess.ReadWrite, IO.FileShare.None, 4096, IO.FileOptions.DeleteOnClose)
            ' The earlier bundle is looked up while the lock is held, so it cannot change between
            ' this check and the replace below.
            Dim previousBundle = PreviousProblemPackage(folder, info.IssueID)
            Try
                Using stream = New IO.FileStream(staged, IO.FileMode.CreateNew, IO.FileAccess.Write,
                                            IO.FileShare.None)
                    ' leaveOpen keeps the file stream usable after the archive writes its central
                    ' directory on dispose, which the Flush and Length calls below need.
                    Using archive = New IO.Compression.ZipArchive(stream,
                                            IO.Compression.ZipArchiveMode.Create, leaveOpen:=True, entryNameEncoding:=Encoding.UTF8)
                        ' problem.json is written first and stored uncompressed; attachments use
                        ' the Optimal default.
                        WriteEntry(archive, "problem.json", markerBytes,
                               IO.Compression.CompressionLevel.NoCompression)
                        For Each item In entries
                            WriteEntry(archive, item.Key, item.Value)
                        Next
                    End Using
                    ' The data is flushed to disk before the size check and before the temporary
                    ' file takes the published bundle's place; 10485760 is 10 MiB.
                    stream.Flush(True)
                    If stream.Length > 10485760L Then Throw New IO.InvalidDataException(
                        "حجم حزمة المشكلة أكبر من 10 ميجابايت. قلّل المرفقات أو اللقطات " &
                        "ثم أعد التصدير؛ لم تُحذف أي مرفقات من الحزمة بصمت.")
                End Using
                ' An earlier bundle is overwritten in place without a backup and then renamed if
                ' its name differs from outputPath, for example after the client name changed;
                ' with no earlier bundle, the temporary file is simply moved to outputPath.
                Dim current = If(previousBundle, outputPath)
                If IO.File.Exists(current) Then
                    IO.File.Replace(staged, current, destinationBackupFileName:=Nothing)
                Else
                    IO.File.Move(staged, current)
                End If
                If Not String.Equals(current, outputPath, StringComparison.OrdinalIgnoreCase) Then IO.File.Move(current, outputPath)
                Return outputPath
            Finally
                ' Removes the temporary file whenever a step fails; after a successful Replace or
                ' Move the file no longer exists, so nothing is deleted.
                If IO.File.Exists(staged) Then IO.File.Delete(staged)
            End Try
        End Using
    End Function

    ''' <summary>
    ''' Returns Nothing when the folder has no zip; otherwise it returns the single zip's path only
    ''' after checking that it belongs to this issue, and throws in every other case so Export never
    ''' overwrites an unrelated file.
    ''' </summary>
    Private Shared Function PreviousProblemPackage(folder As String, issueID As Guid) As String
        Dim existingBundles = IO.Directory.GetFiles(folder, "*.zip", IO.SearchOption.TopDirectoryOnly)
        If existingBundles.Length = 0 Then Return Nothing
        If existingBundles.Length <> 1 Then Throw New IO.InvalidDataException(
            "يحتوي مجلد المشكلة على أكثر من حزمة. احتفظ بالحزمة المطلوبة في مجلد مستقل ثم أعد التصدير.")
        Dim path = existingBundles(0)
        Dim actualName = IO.Path.GetFileName(path)
        ' The existing file must match the name pattern Export uses, must not be a reparse point,
        ' and must be no larger than the 10 MiB cap Export applies to new bundles.
        If Not actualName.StartsWith("مشكلة-", StringComparison.Ordinal) OrElse
           Not actualName.EndsWith("-" & issueID.ToString("N") & ".zip", StringComparison.OrdinalIgnoreCase) OrElse (IO.File.GetAttributes(path) And IO.FileAttributes.ReparsePoint) <> 0 OrElse
           New IO.FileInfo(path).Length > 10485760L Then Throw New IO.InvalidDataException(
            "يحتوي مجلد المشكلة على ملف آخر؛ اختر مجلد تصدير مستقلًا.")
        Dim bytes = IO.File.ReadAllBytes(path)
        If Not SupportProblemBundlePolicy.Validate(bytes).IsValid Then Throw New IO.InvalidDataException(
            "الحزمة الموجودة لا يمكن التحقق منها؛ احتفظ بها واختر مجلد تصدير آخر.")
        Using source As New IO.MemoryStream(bytes, writable:=False),
              archive As New IO.Compression.ZipArchive(source,
                  IO.Compression.ZipArchiveMode.Read)
            Using reader As New IO.StreamReader(archive.GetEntry("problem.json").Open(),
                                                New UTF8Encoding(encoderShouldEmitUTF8Identifier:=False,
                                                                 throwOnInvalidBytes:=True))
                ' The manifest's issue_id is compared with the requested id ignoring case.
                If Not String.Equals(CStr(JObject.Parse(reader.ReadToEnd())("issue_id")),
                        issueID.ToString("N"), StringComparison.OrdinalIgnoreCase) Then Throw New IO.InvalidDataException(
                    "الحزمة الموجودة تخص مشكلة أخرى؛ اختر مجلد تصدير مستقلًا.")
            End Using
        End Using
        Return path
    End Function

    ''' <summary>
    ''' Null becomes empty, and the length is measured after trimming; for example, a 201-character
    ''' client name throws when the limit is 200.
    ''' </summary>
    Private Shared Function Bounded(value As String, limit As Integer) As String
        Dim text = If(value, "").Trim()
        If text.Length > limit Then Throw New IO.InvalidDataException(
            "أحد حقول بيانات المشكلة أطول من الحد المسموح به؛ اختصره ثم أعد التصدير.")
        Return text
    End Function

    Private Shared Sub WriteEntry(archive As IO.Compression.ZipArchive,
                                  name As String, content As Byte(),
                                  Optional compression As IO.Compression.CompressionLevel =
                                      IO.Compression.CompressionLevel.Optimal)
        ' Writes the whole array into a new entry, using Optimal compression unless the caller
        ' passes another level.
        Using stream = archive.CreateEntry(name, compression).Open()
            stream.Write(content, 0, content.Length)
        End Using
    End Sub

End Class
