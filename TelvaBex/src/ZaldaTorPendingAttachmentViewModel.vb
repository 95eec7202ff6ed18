' Builds the display model for an attachment queued for upload, with a preview flag taken from the
' file extension, a localized kind label and a readable size. The private constructor means
' instances come only from Create.
Imports System.IO
Imports ZaldaTor.Core

Public NotInheritable Class ZaldaTorPendingAttachmentViewModel

    Private Sub New()
    End Sub

    Public Property UploadRequestId As Guid
    Public Property FileName As String
    Public Property Kind As SupportAttachmentKind
    Public Property KindText As String
    Public Property FileSizeBytes As Long
    Public Property FileSizeText As String
    Public Property CanPreview As Boolean
    Public Property IsVoice As Boolean

    Public Shared Function Create(attachment As ZaldaTorPendingAttachment) As ZaldaTorPendingAttachmentViewModel
        If attachment Is Nothing Then
            Throw New ArgumentNullException(NameOf(attachment))
        End If

        ' Lower-casing makes ".PNG" match; a name without an extension gives an empty string, so
        ' can_preview is False.
        Dim extension = Path.GetExtension(If(attachment.FileName, String.Empty)).ToLowerInvariant()
        ' This list matches AllowedExtensions in ZaldaTorAttachmentOpenService. Keep the two in
        ' step, or an item shown as previewable may be refused when opened.
        Dim can_preview As Boolean = extension = ".jpg" OrElse
                                     extension = ".jpeg" OrElse
                                     extension = ".png" OrElse
                                     extension = ".pdf" OrElse
                                     extension = ".txt" OrElse
                                     extension = ".wav" OrElse
                                     extension = ".docx" OrElse
                                     extension = ".xlsx"
        ' Missing content counts as zero bytes.
        Dim size_bytes As Long = If(attachment.Content Is Nothing, 0, attachment.Content.Length)
        ' Sizes under 1024 bytes show as whole bytes with an Arabic unit, and larger ones as
        ' kilobytes with one decimal, so 1536 bytes shows as 1.5. That number is formatted with
        ' the current culture. IsVoice depends only on Kind, not on a .wav extension.
        Return New ZaldaTorPendingAttachmentViewModel With {
            .UploadRequestId = attachment.UploadRequestId,
            .FileName = If(attachment.FileName, String.Empty),
            .Kind = attachment.Kind,
            .KindText = ZaldaTorCodeMapper.AttachmentKindArabic(attachment.Kind.ToString()),
            .FileSizeBytes = size_bytes,
            .FileSizeText = If(size_bytes < 1024,
                               size_bytes.ToString() & " بايت",
                               (size_bytes / 1024.0R).ToString("0.0") & " ك.ب"),
            .CanPreview = can_preview,
            .IsVoice = attachment.Kind = SupportAttachmentKind.VoiceMessage
        }
    End Function

End Class
