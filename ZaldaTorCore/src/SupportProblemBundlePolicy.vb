' Validates a support problem package, which is a ZIP archive holding one problem.json manifest
' plus up to 60 attachments under attachments/. Validate first checks the raw bytes for a
' single-part archive with no trailing comment. It then opens the archive with ZipArchive to vet
' every entry name and size, and deserializes the manifest into the private data-contract classes.
' Finally it matches each manifest file record to its entry, its SHA-256 and
' SupportAttachmentPolicy. ReadBounded guards each decompression, and each failed check and each
' exception caught at the end returns the same Invalid result.
Imports System.Globalization
Imports System.IO
Imports System.IO.Compression
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Json
Imports System.Text
Imports System.Text.RegularExpressions

Public NotInheritable Class SupportProblemBundlePolicy
    Public Const FormatName As String = "zaldator-problem-v1"
    ''' <summary>
    ''' The archive may hold one entry more than this, for the manifest.
    ''' </summary>
    Public Const MaximumProblemFiles As Integer = 60
    ''' <summary>
    ''' Kept equal to the manifest size limit written out as a literal in Validate.
    ''' </summary>
    Public Const MaximumManifestBytes As Integer = 131072

    ''' <summary>
    ''' Only shared members are used, so no instances are created.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Shared Function Validate(content As Byte()) As SupportPolicyValidationResult
        ' Input shorter than 22 bytes, the smallest end-of-central-directory record, or longer
        ' than 10 MiB is rejected before any parsing.
        If content Is Nothing OrElse content.Length < 22 OrElse content.Length > 10485760 Then Return Invalid()
        ' The archive must start with a ZIP local file header signature, so data placed in front
        ' of an archive fails here.
        If content(0) <> 80 OrElse content(1) <> 75 OrElse content(2) <> 3 OrElse content(3) <> 4 Then Return Invalid()
        ' Because the comment length is forced to zero below, the end record must fill exactly the
        ' last 22 bytes; an archive with a comment or trailing bytes has no signature at this
        ' offset.
        Dim endOfCentralDirectory = content.Length - 22
        ' The disk number and the central-directory disk must both be zero, which rules out
        ' multi-part archives, and the comment length at offset 20 must be zero.
        If BitConverter.ToUInt32(content, endOfCentralDirectory) <> &H6054B50UI OrElse
            BitConverter.ToUInt16(content, endOfCentralDirectory + 4) <> 0 OrElse
            BitConverter.ToUInt16(content, endOfCentralDirectory + 6) <> 0 OrElse
            BitConverter.ToUInt16(content, endOfCentralDirectory + 20) <> 0 Then Return Invalid()
        ' The total entry count at offset 10 must lie in 1..61 and equal the per-disk count at
        ' offset 8.
        Dim declaredEntries As Integer = BitConverter.ToUInt16(content, endOfCentralDirectory + 10)
        If declaredEntries < 1 OrElse declaredEntries > MaximumProblemFiles + 1 OrElse BitConverter.ToUInt16(content, endOfCentralDirectory + 8) <> declaredEntries Then Return Invalid()
        ' Central-directory offset plus size must land exactly on the end record, leaving no gap;
        ' the sum is taken in Long so two large UInt32 values cannot overflow.
        If CLng(BitConverter.ToUInt32(content, endOfCentralDirectory + 12)) + CLng(BitConverter.ToUInt32(content, endOfCentralDirectory + 16)) <> endOfCentralDirectory Then Return Invalid()
        Try
            Using buffer As New MemoryStream(content, writable:=False)
                Using archive As New ZipArchive(buffer, ZipArchiveMode.Read, leaveOpen:=False, entryNameEncoding:=Encoding.UTF8)
                    ' The count parsed by ZipArchive must agree with the raw end record.
                    If archive.Entries.Count <> declaredEntries Then Return Invalid()
                    ' Keys compare case-insensitively, so names differing only in letter case
                    ' count as duplicates.
                    Dim entries As New Dictionary(Of String, ZipArchiveEntry)(StringComparer.OrdinalIgnoreCase)
                    Dim totalAttachmentBytes As Long
                    For Each entry As ZipArchiveEntry In archive.Entries
                        Dim name = entry.FullName
                        ' Rejects empty names, names not in Unicode form C, backslashes, embedded
                        ' nulls, directory entries ending in a slash, duplicates, and one
                        ' particular file-type value in the high 16 bits of the external
                        ' attributes.
                        If String.IsNullOrEmpty(name) OrElse Not String.Equals(name, name.Normalize(NormalizationForm.FormC), StringComparison.Ordinal) OrElse name.Contains("\") OrElse name.IndexOf(ControlChars.NullChar) >= 0 OrElse name.EndsWith("/", StringComparison.Ordinal) OrElse entries.ContainsKey(name) OrElse ((entry.ExternalAttributes >> 16) And &HF000) = 40960 Then Return Invalid()
                        ' Apart from the manifest, only flat names such as
                        ' attachments/001-notes.txt pass: three digits, a hyphen, then at least
                        ' one character and no further slash.
                        If name <> "problem.json" AndAlso Not Regex.IsMatch(name, "\Aattachments/[0-9]{3}-[^/]+\z", RegexOptions.CultureInvariant) Then Return Invalid()
                        ' Uncompressed limits are 128 KiB for the manifest and 10 MiB per
                        ' attachment, and every entry must have at least one byte.
                        Dim maximumBytes As Long = If(name = "problem.json", 131072L, 10485760L)
                        If entry.Length < 1 OrElse entry.Length > maximumBytes Then Return Invalid()
                        If name <> "problem.json" Then
                            ' The declared attachment sizes are summed and capped at 50 MiB in
                            ' total.
                            totalAttachmentBytes += entry.Length
                            If totalAttachmentBytes > 52428800L Then Return Invalid()
                        End If
                        entries.Add(name, entry)
                    Next
                    Dim manifestEntry As ZipArchiveEntry = Nothing
                    If Not entries.TryGetValue("problem.json", manifestEntry) Then Return Invalid()
                    ' ReadBounded checks the real decompressed length, since entry.Length comes
                    ' from the archive's own headers.
                    Dim manifestBytes = ReadBounded(manifestEntry, MaximumManifestBytes)
                    ' The throwing decoder turns malformed UTF-8 into a DecoderFallbackException,
                    ' an ArgumentException that is caught below; decoded text containing a null
                    ' character is refused too.
                    If New UTF8Encoding(encoderShouldEmitUTF8Identifier:=False, throwOnInvalidBytes:=True).GetString(manifestBytes).IndexOf(ControlChars.NullChar) >= 0 Then Return Invalid()
                    ' MaxItemsInObjectGraph caps how many objects deserialization may build from
                    ' the manifest.
                    Dim serializer As New DataContractJsonSerializer(GetType(ProblemManifest), New DataContractJsonSerializerSettings With {.MaxItemsInObjectGraph = 4096})
                    Dim manifest As ProblemManifest
                    Using manifestBuffer As New MemoryStream(manifestBytes, writable:=False)
                        manifest = CType(serializer.ReadObject(manifestBuffer), ProblemManifest)
                    End Using
                    Dim issueId As Guid
                    ' Bounded fails on Nothing, so every text field must be non-null even when
                    ' blank is allowed; only the client name and each original name must be
                    ' non-blank. IssueID must be 32 hex digits in format N and not the empty Guid.
                    ' Files.Length + 1 must equal the entry count, and each record below claims a
                    ' distinct existing entry. Together these mean every attachment entry is
                    ' described exactly once.
                    If manifest Is Nothing OrElse manifest.Format <> FormatName OrElse Not Guid.TryParseExact(manifest.IssueID, "N", issueId) OrElse issueId = Guid.Empty OrElse
                        manifest.Client Is Nothing OrElse Not Bounded(manifest.Client.Name, 200, required:=True) OrElse Not Bounded(manifest.Client.Contact, 200) OrElse Not Bounded(manifest.Client.RequestedBy, 200) OrElse
                        manifest.Product Is Nothing OrElse Not Bounded(manifest.Product.Name, 100) OrElse Not Bounded(manifest.Product.Version, 100) OrElse
                        manifest.Problem Is Nothing OrElse Not Bounded(manifest.Problem.Subject, 500) OrElse Not Bounded(manifest.Problem.Description, 12000) OrElse Not Bounded(manifest.Problem.DiagnosticReference, 100) OrElse
                        manifest.Files Is Nothing OrElse manifest.Files.Length > MaximumProblemFiles OrElse manifest.Files.Length + 1 <> entries.Count Then Return Invalid()
                    Dim createdAt As DateTimeOffset
                    ' CreatedUtc only has to parse with the invariant culture.
                    If Not DateTimeOffset.TryParse(manifest.CreatedUtc, CultureInfo.InvariantCulture, DateTimeStyles.None, createdAt) Then Return Invalid()
                    ' Claimed paths are tracked case-insensitively, so two records cannot point at
                    ' one entry.
                    Dim attachmentPaths As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
                    For index As Integer = 0 To manifest.Files.Length - 1
                        Dim file = manifest.Files(index)
                        ' The original name must already equal its sanitized form and fit in 180
                        ' characters, so it can be used unchanged in the expected path.
                        If file Is Nothing OrElse Not Bounded(file.OriginalName, 180, required:=True) OrElse SupportAttachmentPolicy.SanitizeDownloadFileName(file.OriginalName) <> file.OriginalName Then Return Invalid()
                        ' The path is fixed by position: a first record named report.txt must use
                        ' attachments/001-report.txt, the second record uses 002, and so on.
                        Dim expectedPath = "attachments/" & (index + 1).ToString("000", CultureInfo.InvariantCulture) & "-" & file.OriginalName
                        Dim attachmentEntry As ZipArchiveEntry = Nothing
                        ' Declared bytes must equal the entry length and sha256 must be 64 hex
                        ' digits; a null hash becomes an empty string so the regex rejects it
                        ' instead of throwing.
                        If file.Path <> expectedPath OrElse Not attachmentPaths.Add(file.Path) OrElse Not entries.TryGetValue(file.Path, attachmentEntry) OrElse file.Bytes <> attachmentEntry.Length OrElse Not Regex.IsMatch(If(file.Sha256, String.Empty), "\A[0-9a-fA-F]{64}\z", RegexOptions.CultureInvariant) Then Return Invalid()
                        Dim extension = System.IO.Path.GetExtension(file.OriginalName)
                        ' Attachments ending in .zip are refused whatever their content.
                        If String.Equals(extension, ".zip", StringComparison.OrdinalIgnoreCase) Then Return Invalid()
                        Dim attachmentBytes = ReadBounded(attachmentEntry, 10485760L)
                        ' The hash is recomputed from the decompressed bytes and compared without
                        ' regard to the case of hex letters.
                        If Not String.Equals(SupportAttachmentPolicy.ComputeSha256Hex(attachmentBytes), file.Sha256, StringComparison.OrdinalIgnoreCase) Then Return Invalid()
                        ' Only .wav attachments are validated as voice messages. Every other
                        ' extension goes through with kind Other.
                        Dim kind = If(String.Equals(extension, ".wav", StringComparison.OrdinalIgnoreCase), SupportAttachmentKind.VoiceMessage, SupportAttachmentKind.Other)
                        ' Each attachment is finally checked by SupportAttachmentPolicy under its
                        ' original name and kind, with both numeric arguments passed as zero.
                        Dim attachmentValidation = SupportAttachmentPolicy.Validate(New SupportAttachmentInput With {.FileName = file.OriginalName, .Content = attachmentBytes, .Kind = kind}, 0, 0L)
                        If Not attachmentValidation.IsValid Then Return Invalid()
                    Next
                End Using
            End Using
            Return SupportPolicyValidationResult.Valid()
        Catch ex As InvalidDataException
            Return Invalid()
        Catch ex As IOException
            Return Invalid()
        Catch ex As ArgumentException
            Return Invalid()
        Catch ex As SerializationException
            Return Invalid()
        Catch ex As NotSupportedException
            Return Invalid()
        Catch ex As OverflowException
            Return Invalid()
        End Try
    End Function

    ''' <summary>
    ''' Every failure shares this one message, so a caller cannot tell which check rejected the
    ''' package.
    ''' </summary>
    Private Shared Function Invalid() As SupportPolicyValidationResult
        Return SupportPolicyValidationResult.Invalid("The support problem package is incomplete, invalid, or exceeds its limits.")
    End Function

    ''' <summary>
    ''' Nothing always fails, length is counted in UTF-16 characters, and required also refuses
    ''' empty or whitespace-only text.
    ''' </summary>
    Private Shared Function Bounded(value As String, maximum As Integer, Optional required As Boolean = False) As Boolean
        Return value IsNot Nothing AndAlso value.Length <= maximum AndAlso value.IndexOf(ControlChars.NullChar) < 0 AndAlso (Not required OrElse Not String.IsNullOrWhiteSpace(value))
    End Function

    ''' <summary>
    ''' Trusts neither the declared length nor the stream. It throws InvalidDataException as soon as
    ''' the output would pass the limit or the declared length, and also when the stream ends short.
    ''' For example, an entry declaring 100 bytes that inflates to 150 throws on the chunk that
    ''' crosses 100.
    ''' </summary>
    Private Shared Function ReadBounded(entry As ZipArchiveEntry, limit As Long) As Byte()
        If entry.Length < 0 OrElse entry.Length > limit Then Throw New InvalidDataException()
        ' The capacity cast stays in Integer range because the length was already checked against
        ' the limit, which is at most 10 MiB in this class.
        Using stream = entry.Open(), output As New MemoryStream(CInt(entry.Length))
            Dim buffer(8191) As Byte
            Do
                Dim read = stream.Read(buffer, 0, buffer.Length)
                If read = 0 Then Exit Do
                If output.Length + read > limit OrElse output.Length + read > entry.Length Then Throw New InvalidDataException()
                output.Write(buffer, 0, read)
            Loop
            If output.Length <> entry.Length Then Throw New InvalidDataException()
            Return output.ToArray()
        End Using
    End Function

    ''' <summary>
    ''' Every member is IsRequired, so a missing key makes ReadObject throw SerializationException,
    ''' which Validate turns into Invalid; an explicit JSON null still deserializes and is then
    ''' caught by the checks in Validate.
    ''' </summary>
    <DataContract>
    Private NotInheritable Class ProblemManifest
        <DataMember(Name:="format", IsRequired:=True)>
        Public Property Format As String
        <DataMember(Name:="issue_id", IsRequired:=True)>
        Public Property IssueID As String
        <DataMember(Name:="created_utc", IsRequired:=True)>
        Public Property CreatedUtc As String
        <DataMember(Name:="client", IsRequired:=True)>
        Public Property Client As ClientMetadata
        <DataMember(Name:="product", IsRequired:=True)>
        Public Property Product As ProductMetadata
        <DataMember(Name:="problem", IsRequired:=True)>
        Public Property Problem As ProblemMetadata
        <DataMember(Name:="files", IsRequired:=True)>
        Public Property Files As FileMetadata()
    End Class

    <DataContract>
    Private NotInheritable Class ClientMetadata
        <DataMember(Name:="name", IsRequired:=True)>
        Public Property Name As String
        <DataMember(Name:="contact", IsRequired:=True)>
        Public Property Contact As String
        <DataMember(Name:="requested_by", IsRequired:=True)>
        Public Property RequestedBy As String
    End Class

    <DataContract>
    Private NotInheritable Class ProductMetadata
        <DataMember(Name:="name", IsRequired:=True)>
        Public Property Name As String
        <DataMember(Name:="version", IsRequired:=True)>
        Public Property Version As String
    End Class

    <DataContract>
    Private NotInheritable Class ProblemMetadata
        <DataMember(Name:="subject", IsRequired:=True)>
        Public Property Subject As String
        <DataMember(Name:="description", IsRequired:=True)>
        Public Property Description As String
        <DataMember(Name:="diagnostic_reference", IsRequired:=True)>
        Public Property DiagnosticReference As String
    End Class

    <DataContract>
    Private NotInheritable Class FileMetadata
        <DataMember(Name:="path", IsRequired:=True)>
        Public Property Path As String
        <DataMember(Name:="original_name", IsRequired:=True)>
        Public Property OriginalName As String
        ''' <summary>
        ''' Compared with the uncompressed length of the matching entry.
        ''' </summary>
        <DataMember(Name:="bytes", IsRequired:=True)>
        Public Property Bytes As Long
        <DataMember(Name:="sha256", IsRequired:=True)>
        Public Property Sha256 As String
    End Class
End Class
