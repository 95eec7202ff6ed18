' Checks support-ticket attachments before upload and prepares their bytes and names for storage
' and download. Validate runs its checks in a fixed order and returns the first failure: required
' name and content, per-kind count caps, per-file and total size caps, blocked extensions, and WAV
' pairing. It then dispatches on the lower-cased extension to a content check, so the declared
' type and the actual bytes must agree. Zip files go to SupportProblemBundlePolicy and WAV files
' to SupportWaveAudioMetadata. NormalizeContentForUpload reuses the same text decoder that
' validation uses, so a .txt file that passes validation can be re-encoded.
' SanitizeDownloadFileName reduces a stored name to one file-name segment, and ComputeSha256Hex
' produces a hex digest.
Imports System.IO
Imports System.IO.Compression
Imports System.Security.Cryptography
Imports System.Text

Public NotInheritable Class SupportAttachmentPolicy
    ''' <summary>
    ''' Size caps in bytes: 10 MiB is 10,485,760 and the 50 MiB total is 52,428,800.
    ''' </summary>
    Public Const MaximumFileBytes As Long = 10L * 1024L * 1024L
    Public Const MaximumAttachmentCount As Integer = 30
    Public Const MaximumVoiceMessageCount As Integer = 20
    Public Const MaximumVoiceDurationSeconds As Integer = 90
    Public Const MaximumTotalBytes As Long = 50L * 1024L * 1024L

    Private Sub New()
    End Sub

    ''' <summary>
    ''' A single existing count is charged to the input's own kind and the other count is passed as
    ''' zero. A voice message is therefore measured against the twenty-message cap, and anything
    ''' else against the thirty-attachment cap. A null input takes the document branch and then
    ''' fails the name check.
    ''' </summary>
    Public Shared Function Validate(input As SupportAttachmentInput, existingAttachmentCount As Integer, existingTotalBytes As Long) As SupportPolicyValidationResult
        If input IsNot Nothing AndAlso input.Kind = SupportAttachmentKind.VoiceMessage Then
            Return Validate(input, 0, existingAttachmentCount, existingTotalBytes)
        End If

        Return Validate(input, existingAttachmentCount, 0, existingTotalBytes)
    End Function

    ''' <summary>
    ''' The count checks use &gt;=, so with 29 documents already present a thirtieth is accepted and
    ''' a thirty-first is rejected.
    ''' </summary>
    Public Shared Function Validate(
            input As SupportAttachmentInput,
            existingDocumentCount As Integer,
            existingVoiceMessageCount As Integer,
            existingTotalBytes As Long) As SupportPolicyValidationResult

        If input Is Nothing OrElse String.IsNullOrWhiteSpace(input.FileName) Then
            Return SupportPolicyValidationResult.Invalid("Attachment file name is required.")
        End If

        If input.Content Is Nothing OrElse input.Content.Length = 0L Then
            Return SupportPolicyValidationResult.Invalid("Attachment content is required.")
        End If

        If existingDocumentCount < 0S OrElse existingVoiceMessageCount < 0S OrElse existingTotalBytes < 0 Then
            Return SupportPolicyValidationResult.Invalid("Existing attachment totals are invalid.")
        End If

        If input.Kind = SupportAttachmentKind.VoiceMessage AndAlso
           existingVoiceMessageCount >= MaximumVoiceMessageCount Then
            Return SupportPolicyValidationResult.Invalid("A ticket cannot have more than twenty voice messages.")
        End If

        If input.Kind <> SupportAttachmentKind.VoiceMessage AndAlso
           existingDocumentCount >= MaximumAttachmentCount Then
            Return SupportPolicyValidationResult.Invalid("A ticket cannot have more than thirty attachments.")
        End If

        If input.Content.Length > MaximumFileBytes Then
            Return SupportPolicyValidationResult.Invalid("Attachment exceeds the 10 MiB file limit.")
        End If

        ' The test is written as a subtraction so the sum is never computed and cannot overflow.
        ' For example, with 45 MiB stored, a 6 MiB file fails because 45 is greater than 44, while
        ' 44 MiB plus 6 MiB, exactly 50, passes.
        If existingTotalBytes > MaximumTotalBytes - input.Content.Length Then
            Return SupportPolicyValidationResult.Invalid("Attachments exceed the 50 MiB total limit.")
        End If

        ' Only the last extension counts, so "report.pdf.exe" yields ".exe" and is blocked. A name
        ' with no extension yields an empty string and falls to Case Else.
        Dim extension = Path.GetExtension(input.FileName).ToLowerInvariant()
        If extension = ".exe" OrElse extension = ".docm" OrElse extension = ".xlsm" Then
            Return SupportPolicyValidationResult.Invalid("Executable and macro attachments are not allowed.")
        End If

        ' This check and the next one together tie .wav to VoiceMessage in both directions.
        If input.Kind = SupportAttachmentKind.VoiceMessage AndAlso extension <> ".wav" Then
            Return SupportPolicyValidationResult.Invalid("Voice messages must use the WAV format.")
        End If

        If extension = ".wav" AndAlso input.Kind <> SupportAttachmentKind.VoiceMessage Then
            Return SupportPolicyValidationResult.Invalid("WAV files must be classified as voice messages.")
        End If

        ' A known extension whose bytes fail its check drops through to the type-mismatch result
        ' below, while an unknown extension returns immediately. The zip result is returned as-is,
        ' whether valid or not.
        Select Case extension
            Case ".zip"
                Return SupportProblemBundlePolicy.Validate(input.Content)
            Case ".jpg", ".jpeg"
                If HasJpegHeader(input.Content) Then
                    Return SupportPolicyValidationResult.Valid()
                End If
            Case ".png"
                If HasPngHeader(input.Content) Then
                    Return SupportPolicyValidationResult.Valid()
                End If
            Case ".pdf"
                If HasPdfHeader(input.Content) Then
                    Return SupportPolicyValidationResult.Valid()
                End If
            Case ".docx"
                If IsOpenXmlPackage(input.Content, "word/") Then
                    Return SupportPolicyValidationResult.Valid()
                End If
            Case ".xlsx"
                If IsOpenXmlPackage(input.Content, "xl/") Then
                    Return SupportPolicyValidationResult.Valid()
                End If
            Case ".txt"
                If IsSafeText(input.Content) Then
                    Return SupportPolicyValidationResult.Valid()
                End If
            Case ".wav"
                If IsSupportedPcmWave(input.Content) Then
                    Return SupportPolicyValidationResult.Valid()
                End If
            Case Else
                Return SupportPolicyValidationResult.Invalid("Attachment extension is not allowed.")
        End Select

        Return SupportPolicyValidationResult.Invalid("Attachment content does not match its declared file type.")
    End Function

    ''' <summary>
    ''' Only the success of TryRead matters here; the parsed metadata is discarded.
    ''' </summary>
    Private Shared Function IsSupportedPcmWave(content As Byte()) As Boolean
        Dim metadata As SupportWaveAudioMetadata = Nothing
        Return SupportWaveAudioMetadata.TryRead(content, metadata)
    End Function

    ''' <summary>
    ''' The digest is 32 bytes, so the result is 64 lowercase hex characters. A null input throws
    ''' instead of hashing.
    ''' </summary>
    Public Shared Function ComputeSha256Hex(content As Byte()) As String
        If content Is Nothing Then
            Throw New ArgumentNullException(NameOf(content))
        End If

        Using hasher = SHA256.Create()
            Dim hash = hasher.ComputeHash(content)
            Dim builder As New StringBuilder(hash.Length * 2)
            For Each value As Byte In hash
                builder.Append(value.ToString("x2"))
            Next
            Return builder.ToString()
        End Using
    End Function

    ''' <summary>
    ''' Non-text content comes back as a copy of the array. Text is decoded by the same rules as
    ''' validation and re-encoded as UTF-8 without a BOM, so UTF-16 uploads are stored as UTF-8.
    ''' Undecodable or control-laden text throws InvalidDataException. A null file name counts as
    ''' having no extension.
    ''' </summary>
    Public Shared Function NormalizeContentForUpload(fileName As String, content As Byte()) As Byte()
        If content Is Nothing Then
            Throw New ArgumentNullException(NameOf(content))
        End If

        If Not String.Equals(Path.GetExtension(If(fileName, String.Empty)), ".txt", StringComparison.OrdinalIgnoreCase) Then
            Return CType(content.Clone(), Byte())
        End If

        Dim decoded As String = Nothing
        If Not TryDecodeSafeText(content, decoded) Then
            Throw New InvalidDataException("Text attachment contains invalid or unsafe characters.")
        End If

        Return New UTF8Encoding(False, True).GetBytes(decoded)
    End Function

    Public Shared Function SanitizeDownloadFileName(fileName As String) As String
        ' Forward slashes become backslashes before Path.GetFileName keeps the last segment; on
        ' Windows, "dir/sub/a.txt" yields "a.txt".
        Dim candidate = (If(fileName, String.Empty)).Replace("/"c, "\"c)
        candidate = Path.GetFileName(candidate)

        ' Characters that are invalid in file names for the platform, and control characters, are
        ' dropped rather than replaced.
        Dim invalidCharacters = Path.GetInvalidFileNameChars()
        Dim builder As New StringBuilder(candidate.Length)
        For Each ch As Char In candidate
            If Array.IndexOf(invalidCharacters, ch) < 0 AndAlso Not Char.IsControl(ch) Then
                builder.Append(ch)
            End If
        Next

        ' Trailing spaces and dots are removed, so "report. " becomes "report", and a name made
        ' only of dots ends up empty and becomes "download.bin".
        candidate = builder.ToString().Trim().TrimEnd("."c)
        If candidate.Length = 0 OrElse candidate = "." OrElse candidate = ".." Then
            Return "download.bin"
        End If

        Dim extension = Path.GetExtension(candidate)
        ' The extension is kept, so "CON.txt" becomes "download.txt". A blank base name also
        ' counts as reserved, so ".txt" becomes "download.txt".
        If IsReservedWindowsName(Path.GetFileNameWithoutExtension(candidate)) Then
            candidate = "download" & extension
        End If

        ' The base name is cut so that the base plus the extension totals 180 characters. For
        ' example, a 200-character name ending ".pdf" keeps 176 base characters.
        If candidate.Length > 180 Then
            extension = Path.GetExtension(candidate)
            candidate = Path.GetFileNameWithoutExtension(candidate).Substring(0, Math.Max(1, 180 - extension.Length)) & extension
        End If

        Return candidate
    End Function

    ''' <summary>
    ''' Matching trims and upper-cases the name first, so " nul " is reserved. COM and LPT are
    ''' reserved only with a single parsed digit from 1 to 9, so "COM0" and "LPT" are not.
    ''' </summary>
    Private Shared Function IsReservedWindowsName(baseName As String) As Boolean
        If String.IsNullOrWhiteSpace(baseName) Then
            Return True
        End If

        Dim normalized = baseName.Trim().ToUpperInvariant()
        If normalized = "CON" OrElse normalized = "PRN" OrElse normalized = "AUX" OrElse normalized = "NUL" Then
            Return True
        End If

        If normalized.Length = 4 AndAlso (normalized.StartsWith("COM", StringComparison.Ordinal) OrElse normalized.StartsWith("LPT", StringComparison.Ordinal)) Then
            Dim suffix As Integer
            Return Integer.TryParse(normalized.Substring(3), suffix) AndAlso suffix >= 1 AndAlso suffix <= 9
        End If

        Return False
    End Function

    Private Shared Function HasJpegHeader(content As Byte()) As Boolean
        ' Content shorter than the three-byte signature is rejected before indexing.
        Return content.Length >= 3 AndAlso content(0) = &HFF AndAlso content(1) = &HD8 AndAlso content(2) = &HFF
    End Function

    Private Shared Function HasPngHeader(content As Byte()) As Boolean
        ' All eight leading bytes must match exactly; shorter content fails before the loop.
        Dim signature = {&H89, &H50, &H4E, &H47, &HD, &HA, &H1A, &HA}
        If content.Length < signature.Length Then
            Return False
        End If

        For index As Integer = 0 To signature.Length - 1
            If content(index) <> signature(index) Then
                Return False
            End If
        Next

        Return True
    End Function

    Private Shared Function HasPdfHeader(content As Byte()) As Boolean
        ' Only the first five bytes are checked against the ASCII prefix; nothing later in the
        ' file is examined.
        Dim signature = Encoding.ASCII.GetBytes("%PDF-")
        If content.Length < signature.Length Then
            Return False
        End If

        For index As Integer = 0 To signature.Length - 1
            If content(index) <> signature(index) Then
                Return False
            End If
        Next

        Return True
    End Function

    ''' <summary>
    ''' The archive is read from memory without copying the array. Any entry whose path ends in
    ''' vbaProject.bin rejects the package at once. Acceptance needs a root [Content_Types].xml plus
    ''' at least one entry under requiredFolder, so a workbook renamed to .docx fails because it has
    ''' "xl/" entries but no "word/" entries. Corrupt archives surface as the caught exceptions and
    ''' yield False.
    ''' </summary>
    Private Shared Function IsOpenXmlPackage(content As Byte(), requiredFolder As String) As Boolean
        Try
            Using stream As New MemoryStream(content, False)
                Using archive As New ZipArchive(stream, ZipArchiveMode.Read, False)
                    Dim hasContentTypes As Boolean = False
                    Dim hasRequiredContent As Boolean = False

                    For Each entry As ZipArchiveEntry In archive.Entries
                        If entry.FullName.EndsWith("vbaProject.bin", StringComparison.OrdinalIgnoreCase) Then
                            Return False
                        End If

                        If String.Equals(entry.FullName, "[Content_Types].xml", StringComparison.OrdinalIgnoreCase) Then
                            hasContentTypes = True
                        End If

                        If entry.FullName.StartsWith(requiredFolder, StringComparison.OrdinalIgnoreCase) Then
                            hasRequiredContent = True
                        End If
                    Next

                    Return hasContentTypes AndAlso hasRequiredContent
                End Using
            End Using
        Catch ex As InvalidDataException
            Return False
        Catch ex As IOException
            Return False
        End Try
    End Function

    Private Shared Function IsSafeText(content As Byte()) As Boolean
        Dim decoded As String = Nothing
        Return TryDecodeSafeText(content, decoded)
    End Function

    ''' <summary>
    ''' Detection order: a little-endian BOM, a big-endian BOM, the little-endian heuristic, the
    ''' big-endian heuristic, then strict UTF-8. Every decoder is built to throw on invalid bytes,
    ''' and the catch turns that into False with decoded cleared.
    ''' </summary>
    Private Shared Function TryDecodeSafeText(content As Byte(), ByRef decoded As String) As Boolean
        Try
            If content.Length >= 2 AndAlso content(0) = &HFF AndAlso content(1) = &HFE Then
                Dim utf16 As New UnicodeEncoding(False, True, True)
                ' Decoding starts at offset 2 so the BOM bytes are not part of the text. A file
                ' holding only a BOM decodes to an empty string and fails the printable check.
                decoded = utf16.GetString(content, 2, content.Length - 2)
                Return IsPrintableText(decoded)
            ElseIf content.Length >= 2 AndAlso content(0) = &HFE AndAlso content(1) = &HFF Then
                Dim utf16BigEndian As New UnicodeEncoding(True, True, True)
                decoded = utf16BigEndian.GetString(content, 2, content.Length - 2)
                Return IsPrintableText(decoded)
            ElseIf IsLikelyUtf16(content, True) Then
                Dim utf16LittleNoBom As New UnicodeEncoding(False, False, True)
                decoded = utf16LittleNoBom.GetString(content)
                Return IsPrintableText(decoded)
            ElseIf IsLikelyUtf16(content, False) Then
                Dim utf16BigNoBom As New UnicodeEncoding(True, False, True)
                decoded = utf16BigNoBom.GetString(content)
                Return IsPrintableText(decoded)
            Else
                Dim utf8 As New UTF8Encoding(False, True)
                decoded = utf8.GetString(content)
                Return IsPrintableText(decoded)
            End If
        Catch ex As DecoderFallbackException
            decoded = Nothing
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Input must have an even length of at least four bytes. Each two-byte unit counts whether its
    ''' high byte is zero (evenZeroCount) and whether its low byte is zero (oddZeroCount), where
    ''' high and low depend on littleEndian. For example, 48 00 69 00 read little-endian gives two
    ''' units, both high bytes zero and no zero low bytes, so it passes. Plain ASCII with no zero
    ''' bytes fails both directions and falls back to UTF-8.
    ''' </summary>
    Private Shared Function IsLikelyUtf16(content As Byte(), littleEndian As Boolean) As Boolean
        If content.Length < 4 OrElse content.Length Mod 2 <> 0 Then
            Return False
        End If

        Dim pairCount = content.Length \ 2
        Dim evenZeroCount = 0
        Dim oddZeroCount = 0

        For index As Integer = 0 To pairCount - 1
            Dim firstValue = content(index * 2)
            Dim secondValue = content(index * 2 + 1)
            If littleEndian Then
                If secondValue = 0 Then evenZeroCount += 1
                If firstValue = 0 Then oddZeroCount += 1
            Else
                If firstValue = 0 Then evenZeroCount += 1
                If secondValue = 0 Then oddZeroCount += 1
            End If
        Next

        ' At least half the units need a zero high byte, and at most a quarter may have a zero low
        ' byte.
        Return evenZeroCount * 2 >= pairCount AndAlso oddZeroCount * 4 <= pairCount
    End Function

    ''' <summary>
    ''' Empty text is refused. Among control characters, only tab, line feed and carriage return are
    ''' allowed, so a single NUL or escape character rejects the whole text.
    ''' </summary>
    Private Shared Function IsPrintableText(value As String) As Boolean
        If String.IsNullOrEmpty(value) Then
            Return False
        End If

        For Each ch As Char In value
            If Char.IsControl(ch) AndAlso ch <> Convert.ToChar(CShort(9)) AndAlso
               ch <> Convert.ToChar(CShort(10)) AndAlso ch <> Convert.ToChar(CShort(13)) Then
                Return False
            End If
        Next

        Return True
    End Function
End Class
