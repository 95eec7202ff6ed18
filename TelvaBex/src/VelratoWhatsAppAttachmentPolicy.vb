''' <summary>
''' Validates an outbound WhatsApp attachment's declared kind, file name, MIME type and size, and
''' returns an error code string, or Nothing when every check passes. ValidateMetadata picks a byte
''' limit from the kind. It then asks MimeForFileName for the single MIME type that the extension
''' implies for that kind. IsKnownExtension and IsAllowedMime are used only to choose between the
''' mismatch and not-allowed codes. Size checks run last and compare against both the kind's limit
''' and the actual byte count. The class holds no state and cannot be instantiated.
''' </summary>
Public NotInheritable Class VelratoWhatsAppAttachmentPolicy
    ''' <summary>
    ''' Limits use binary units, so images allow 5 * 1024 * 1024 = 5,242,880 bytes.
    ''' </summary>
    Public Const MaximumImageBytes As Long = 5 * 1024L * 1024L
    Public Const MaximumDocumentBytes As Long = 100 * 1024L * 1024L
    Public Const MaximumVideoBytes As Long = 50 * 1024L * 1024L
    Public Const MaximumAudioBytes As Long = 16 * 1024L * 1024L
    ''' <summary>
    ''' Stickers allow 100 * 1024 = 102,400 bytes.
    ''' </summary>
    Public Const MaximumStickerBytes As Long = 100 * 1024L

    ''' <summary>
    ''' The private constructor keeps callers from creating instances, since every member is shared.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Shared Function ValidateMetadata(attachment As SilaWhatsAppOutboxAttachment) As String
        If attachment Is Nothing Then Return "WA_ATTACHMENT_MISSING"
        ' A null kind becomes empty and falls through to the kind-not-allowed return.
        Dim kind = (If(attachment.AttachmentKind, String.Empty)).Trim()
        ' The MIME type is lowercased because IsAllowedMime compares with case-sensitive = against
        ' lowercase literals.
        Dim mime = (If(attachment.MimeType, String.Empty)).Trim().ToLowerInvariant()
        Dim maximum As Long
        If String.Equals(kind, "Image", StringComparison.OrdinalIgnoreCase) Then
            maximum = MaximumImageBytes
        ElseIf String.Equals(kind, "Document", StringComparison.OrdinalIgnoreCase) Then
            maximum = MaximumDocumentBytes
        ElseIf String.Equals(kind, "Video", StringComparison.OrdinalIgnoreCase) Then
            maximum = MaximumVideoBytes
        ElseIf String.Equals(kind, "Audio", StringComparison.OrdinalIgnoreCase) Then
            maximum = MaximumAudioBytes
        ElseIf String.Equals(kind, "Sticker", StringComparison.OrdinalIgnoreCase) Then
            maximum = MaximumStickerBytes
        Else
            Return "WA_ATTACHMENT_KIND_NOT_ALLOWED"
        End If
        ' The file name decides the expected MIME type; for example, kind "Image" with "photo.JPG"
        ' expects "image/jpeg".
        Dim allowedMime = MimeForFileName(kind, attachment.SafeFileName)
        If String.IsNullOrWhiteSpace(allowedMime) Then
            ' When no MIME type can be derived, a recognised extension or a MIME type valid for
            ' this kind means mismatch; for example, kind "Video" with "clip.mp3" gives mismatch.
            If IsKnownExtension(attachment.SafeFileName) OrElse IsAllowedMime(kind, mime) Then
                Return "WA_ATTACHMENT_MIME_MISMATCH"
            End If
            Return "WA_ATTACHMENT_MIME_NOT_ALLOWED"
        End If
        ' For example, "photo.png" declared as "image/jpeg" is a mismatch, while the same file
        ' declared as "application/pdf" is not allowed for an image.
        If Not String.Equals(mime, allowedMime, StringComparison.OrdinalIgnoreCase) Then
            If IsAllowedMime(kind, mime) Then Return "WA_ATTACHMENT_MIME_MISMATCH"
            Return "WA_ATTACHMENT_MIME_NOT_ALLOWED"
        End If
        ' Size checks are reached only after the MIME checks pass.
        If attachment.SizeBytes < 0 Then Return "WA_ATTACHMENT_SIZE_INVALID"
        If attachment.SizeBytes > maximum Then Return "WA_ATTACHMENT_TOO_LARGE"
        ' ActualSizeBytes wins when it is not Nothing, then the TemporaryBytes length, and -1
        ' marks that no byte count is known.
        Dim actualSize = If(attachment.ActualSizeBytes, If(attachment.TemporaryBytes Is Nothing, -1L, attachment.TemporaryBytes.Length))
        If actualSize < 0 Then Return "WA_ATTACHMENT_BYTES_MISSING"
        ' The declared size must match exactly; for example, SizeBytes 2048 against 2047 actual
        ' bytes fails.
        If attachment.SizeBytes <> actualSize Then Return "WA_ATTACHMENT_SIZE_MISMATCH"
        Return Nothing
    End Function

    Private Shared Function MimeForFileName(kind As String, safeFileName As String) As String
        ' A name with a directory part returns Nothing, because GetFileName("a/b.png") gives
        ' "b.png", which differs from the input.
        If String.IsNullOrWhiteSpace(safeFileName) OrElse System.IO.Path.GetFileName(safeFileName) <> safeFileName Then Return Nothing
        Dim extension = System.IO.Path.GetExtension(safeFileName).ToLowerInvariant()
        ' An extension not matched under its kind reaches the final Return Nothing.
        Select Case (If(kind, String.Empty)).Trim().ToLowerInvariant()
            Case "image"
                If extension = ".jpg" OrElse extension = ".jpeg" Then Return "image/jpeg"
                If extension = ".png" Then Return "image/png"
                If extension = ".gif" Then Return "image/gif"
                If extension = ".webp" Then Return "image/webp"
            Case "document"
                Select Case extension
                    Case ".pdf" : Return "application/pdf"
                    Case ".doc" : Return "application/msword"
                    Case ".docx" : Return "application/vnd.openxmlformats-officedocument.wordprocessingml.document"
                    Case ".xls" : Return "application/vnd.ms-excel"
                    Case ".xlsx" : Return "application/vnd.openxmlformats-officedocument.spreadsheetml.sheet"
                    Case ".txt" : Return "text/plain"
                    Case ".csv" : Return "text/csv"
                End Select
            Case "video"
                If extension = ".mp4" Then Return "video/mp4"
            Case "audio"
                If extension = ".mp3" Then Return "audio/mpeg"
                If extension = ".m4a" Then Return "audio/mp4"
            Case "sticker"
                ' A sticker accepts only .webp, which maps to the same MIME type as a webp image.
                If extension = ".webp" Then Return "image/webp"
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Lists the same MIME types per kind that MimeForFileName can return, and expects mime already
    ''' lowercased.
    ''' </summary>
    Private Shared Function IsAllowedMime(kind As String, mime As String) As Boolean
        Select Case (If(kind, String.Empty)).Trim().ToLowerInvariant()
            Case "image" : Return mime = "image/jpeg" OrElse mime = "image/png" OrElse mime = "image/gif" OrElse mime = "image/webp"
            Case "document" : Return mime = "application/pdf" OrElse mime = "application/msword" OrElse mime = "application/vnd.openxmlformats-officedocument.wordprocessingml.document" OrElse mime = "application/vnd.ms-excel" OrElse mime = "application/vnd.openxmlformats-officedocument.spreadsheetml.sheet" OrElse mime = "text/plain" OrElse mime = "text/csv"
            Case "video" : Return mime = "video/mp4"
            Case "audio" : Return mime = "audio/mpeg" OrElse mime = "audio/mp4"
            Case "sticker" : Return mime = "image/webp"
        End Select
        Return False
    End Function

    Private Shared Function IsKnownExtension(safeFileName As String) As Boolean
        ' Checks the extension regardless of kind; a null name yields an empty extension and
        ' returns False.
        Dim extension = (If(System.IO.Path.GetExtension(If(safeFileName, String.Empty)), String.Empty)).ToLowerInvariant()
        Return extension = ".jpg" OrElse extension = ".jpeg" OrElse extension = ".png" OrElse extension = ".gif" OrElse extension = ".webp" OrElse extension = ".pdf" OrElse extension = ".doc" OrElse extension = ".docx" OrElse extension = ".xls" OrElse extension = ".xlsx" OrElse extension = ".txt" OrElse extension = ".csv" OrElse extension = ".mp4" OrElse extension = ".mp3" OrElse extension = ".m4a"
    End Function
End Class
