' Data objects passed between the WhatsApp workflows and the UI. Archive files and report previews
' record a SHA-256 of their bytes, so the attachment later given to the outbox can be tied to what
' was validated or confirmed. A preview may receive its bytes after construction, once, under its
' own lock, while a center draft receives them at construction and never changes. The result and
' debt-claim classes are plain property bags.
Imports ZaldaTor.Core.Contracts

''' <summary>
''' Wraps an archive file that is validated and hashed once at construction, then re-read and
''' checked again by BuildAttachment.
''' </summary>
Public NotInheritable Class SilaWhatsAppArchiveFile
    Public ReadOnly Property LocalPath As String
    Public ReadOnly Property Kind As String
    Public ReadOnly Property SourceId As String
    ''' <summary>
    ''' Each instance gets a new id, so wrapping the same file twice yields two request ids.
    ''' </summary>
    Public ReadOnly Property RequestId As Guid = Guid.NewGuid()
    Public ReadOnly Property Sha256 As String
    Public ReadOnly Property Diagnostic As String
    ''' <summary>
    ''' OutboxId, FailureDiagnostic and ResultText are the only members writable after construction.
    ''' </summary>
    Public Property OutboxId As Long
    Public Property FailureDiagnostic As String
    Public Property ResultText As String = "جاهز للإرسال"

    Public Sub New(ByVal path As String, ByVal attachmentKind As String, ByVal archiveSourceId As String)
        LocalPath = path : Kind = attachmentKind : SourceId = archiveSourceId
        ' FileInfo.Length throws for a missing file, so construction fails for a vanished path. An
        ' empty Diagnostic means the file passed validation.
        Diagnostic = SilaWhatsAppCenterPresenter.ValidateAttachment(System.IO.Path.GetFileName(path), New System.IO.FileInfo(path).Length, attachmentKind)
        If Diagnostic.Length > 0 Then
            ' WA_ATTACHMENT_TOO_LARGE gets the size-limit text, and any other diagnostic gets the
            ' unsupported-type text, replacing the default ready text.
            ResultText = If(Diagnostic = "WA_ATTACHMENT_TOO_LARGE",
                           "يتجاوز حد الحجم المسموح لهذا النوع",
                           "نوع الملف غير مدعوم في خدمة واتساب الحالية")
        End If

        Using hashProvider As System.Security.Cryptography.SHA256 = System.Security.Cryptography.SHA256.Create()
            Using stream As System.IO.FileStream = System.IO.File.OpenRead(path)
                ' The hash is stored as uppercase hex without dashes and is compared only with the
                ' hash computed the same way in BuildAttachment.
                Sha256 = System.BitConverter.ToString(hashProvider.ComputeHash(stream)).Replace("-", "")
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Refuses files that failed validation, then hashes the attachment's TemporaryBytes. If the
    ''' file changed on disk since construction, it throws an IOException asking the user to prepare
    ''' it again from the archive.
    ''' </summary>
    Public Function BuildAttachment() As SilaWhatsAppOutboxAttachment
        If Diagnostic.Length > 0 Then Throw New System.InvalidOperationException(Diagnostic)
        Dim attachment As SilaWhatsAppOutboxAttachment =
            SilaWhatsAppCenterPresenter.BuildAttachment(System.IO.Path.GetFileName(LocalPath), System.IO.File.ReadAllBytes(LocalPath), Kind)
        Using hashProvider As System.Security.Cryptography.SHA256 = System.Security.Cryptography.SHA256.Create()
            Dim actual As String = System.BitConverter.ToString(
                hashProvider.ComputeHash(attachment.TemporaryBytes)).Replace("-", "")
            If actual <> Sha256 Then Throw New System.IO.IOException("تغيرت نسخة الإرسال؛ أعد تجهيزها من الأرشيف.")
        End Using
        Return attachment
    End Function
End Class

''' <summary>
''' Recipient, message, file name and command id are fixed at construction; the PDF bytes may be
''' frozen later, once.
''' </summary>
Public NotInheritable Class SilaWhatsAppReportPreview
    Private ReadOnly _commandId As Guid
    Private ReadOnly _recipientE164 As String
    Private ReadOnly _messageText As String
    Private ReadOnly _displayFileName As String
    ''' <summary>
    ''' Guards the three attachment fields. It is exposed as AttachmentSyncRoot so the workflow can
    ''' hold it across both export and freeze.
    ''' </summary>
    Private ReadOnly _attachmentSync As New Object()
    Private _attachmentBytes() As Byte
    Private _attachmentSha256 As String
    ''' <summary>
    ''' Stays zero until bytes are frozen.
    ''' </summary>
    Private _attachmentSizeBytes As Long

    Friend Sub New(ByVal commandId As Guid,
                   ByVal recipientE164 As String,
                   ByVal messageText As String,
                   ByVal displayFileName As String)
        Me.New(commandId, recipientE164, messageText, displayFileName, Nothing, String.Empty)
    End Sub

    Friend Sub New(ByVal commandId As Guid,
                   ByVal recipientE164 As String,
                   ByVal messageText As String,
                   ByVal displayFileName As String,
                   ByVal attachmentBytes() As Byte,
                   ByVal attachmentSha256 As String)
        _commandId = commandId
        _recipientE164 = recipientE164
        _messageText = messageText
        _displayFileName = displayFileName
        If attachmentBytes IsNot Nothing Then
            ' The bytes are cloned so later changes to the caller's array cannot alter the frozen
            ' attachment.
            _attachmentBytes = CType(attachmentBytes.Clone(), Byte())
            _attachmentSizeBytes = _attachmentBytes.Length
            ' The hash is stored as given and is not recomputed from the bytes.
            _attachmentSha256 = If(attachmentSha256, String.Empty)
        Else
            _attachmentSha256 = String.Empty
        End If
    End Sub

    Public ReadOnly Property CommandId As Guid
        Get
            Return _commandId
        End Get
    End Property

    Public ReadOnly Property RecipientE164 As String
        Get
            Return _recipientE164
        End Get
    End Property

    Public ReadOnly Property MessageText As String
        Get
            Return _messageText
        End Get
    End Property

    Public ReadOnly Property DisplayFileName As String
        Get
            Return _displayFileName
        End Get
    End Property

    Public ReadOnly Property AttachmentSizeBytes As Long
        Get
            SyncLock _attachmentSync
                Return _attachmentSizeBytes
            End SyncLock
        End Get
    End Property

    Public ReadOnly Property AttachmentSha256 As String
        Get
            SyncLock _attachmentSync
                Return _attachmentSha256
            End SyncLock
        End Get
    End Property

    Friend ReadOnly Property AttachmentSyncRoot As Object
        Get
            Return _attachmentSync
        End Get
    End Property

    ''' <summary>
    ''' True once bytes exist, whether they came from construction or from FreezeAttachment.
    ''' </summary>
    Friend ReadOnly Property HasFrozenAttachment As Boolean
        Get
            SyncLock _attachmentSync
                Return _attachmentBytes IsNot Nothing
            End SyncLock
        End Get
    End Property

    ''' <summary>
    ''' Input is validated before the lock is taken. A call after bytes exist returns silently and
    ''' keeps the first bytes, even when different ones are passed.
    ''' </summary>
    Friend Sub FreezeAttachment(ByVal bytes() As Byte, ByVal sha256 As String)
        If bytes Is Nothing OrElse bytes.Length = 0 Then
            Throw New InvalidOperationException("WA_REPORT_EXPORT_EMPTY")
        End If
        If String.IsNullOrWhiteSpace(sha256) Then
            Throw New InvalidOperationException("WA_REPORT_ATTACHMENT_HASH_REQUIRED")
        End If

        SyncLock _attachmentSync
            If _attachmentBytes IsNot Nothing Then Return

            _attachmentBytes = CType(bytes.Clone(), Byte())
            _attachmentSizeBytes = _attachmentBytes.Length
            _attachmentSha256 = sha256
        End SyncLock
    End Sub

    ''' <summary>
    ''' Each call yields a new attachment with its own byte copy; SizeBytes and ActualSizeBytes both
    ''' carry the frozen length.
    ''' </summary>
    Friend Function CreateAttachment() As SilaWhatsAppOutboxAttachment
        SyncLock _attachmentSync
            If _attachmentBytes Is Nothing Then
                Throw New InvalidOperationException("WA_REPORT_ATTACHMENT_NOT_FROZEN")
            End If

            Return New SilaWhatsAppOutboxAttachment() With {
                .AttachmentKind = "Document",
                .SafeFileName = _displayFileName,
                .MimeType = "application/pdf",
                .SizeBytes = _attachmentSizeBytes,
                .ActualSizeBytes = _attachmentSizeBytes,
                .Sha256 = _attachmentSha256,
                .TemporaryBytes = CType(_attachmentBytes.Clone(), Byte())
            }
        End SyncLock
    End Function
End Class

''' <summary>
''' An immutable counterpart of a frozen preview: bytes and hash are required at construction and
''' strings are trimmed. No lock is needed because nothing changes afterwards.
''' </summary>
Public NotInheritable Class SilaWhatsAppCenterDocumentDraft
    Private ReadOnly _messageText As String
    Private ReadOnly _displayFileName As String
    Private ReadOnly _sourceKind As String
    Private ReadOnly _sourceId As String
    Private ReadOnly _attachmentBytes() As Byte
    Private ReadOnly _attachmentSha256 As String

    Friend Sub New(ByVal messageText As String,
                   ByVal displayFileName As String,
                   ByVal sourceKind As String,
                   ByVal sourceId As String,
                   ByVal attachmentBytes() As Byte,
                   ByVal attachmentSha256 As String)
        ' Uses the same error codes as FreezeAttachment, so callers can handle both paths alike.
        If attachmentBytes Is Nothing OrElse attachmentBytes.Length = 0 Then
            Throw New InvalidOperationException("WA_REPORT_EXPORT_EMPTY")
        End If
        If String.IsNullOrWhiteSpace(attachmentSha256) Then
            Throw New InvalidOperationException("WA_REPORT_ATTACHMENT_HASH_REQUIRED")
        End If
        _messageText = (If(messageText, String.Empty)).Trim()
        _displayFileName = (If(displayFileName, String.Empty)).Trim()
        _sourceKind = (If(sourceKind, String.Empty)).Trim()
        _sourceId = (If(sourceId, String.Empty)).Trim()
        ' Cloning keeps the draft independent of the caller's array.
        _attachmentBytes = CType(attachmentBytes.Clone(), Byte())
        _attachmentSha256 = attachmentSha256.Trim()
    End Sub

    Public ReadOnly Property MessageText As String
        Get
            Return _messageText
        End Get
    End Property

    Public ReadOnly Property DisplayFileName As String
        Get
            Return _displayFileName
        End Get
    End Property

    Public ReadOnly Property SourceKind As String
        Get
            Return _sourceKind
        End Get
    End Property

    Public ReadOnly Property SourceId As String
        Get
            Return _sourceId
        End Get
    End Property

    Public ReadOnly Property AttachmentSizeBytes As Long
        Get
            Return _attachmentBytes.Length
        End Get
    End Property

    Public ReadOnly Property AttachmentSha256 As String
        Get
            Return _attachmentSha256
        End Get
    End Property

    ''' <summary>
    ''' Returns a fresh byte copy on every call, so no attachment's buffer can affect another or the
    ''' draft.
    ''' </summary>
    Public Function CreateAttachment() As SilaWhatsAppOutboxAttachment
        Return New SilaWhatsAppOutboxAttachment() With {
            .AttachmentKind = "Document",
            .SafeFileName = _displayFileName,
            .MimeType = "application/pdf",
            .SizeBytes = _attachmentBytes.Length,
            .ActualSizeBytes = CLng(_attachmentBytes.Length),
            .Sha256 = _attachmentSha256,
            .TemporaryBytes = CType(_attachmentBytes.Clone(), Byte())
        }
    End Function
End Class

''' <summary>
''' A default instance, with Queued False and Job Nothing, is what the workflow returns when the
''' preview is declined.
''' </summary>
Public NotInheritable Class SilaWhatsAppReportSendResult
    Public Property Queued As Boolean
    Public Property Job As SilaWhatsAppOutboxJob
End Class

Public NotInheritable Class SilaWhatsAppDebtClaimInput
    Public Property DurableId As String
    Public Property Name As String
    Public Property Phone As String
    Public Property Message As String
    Public Property AccountId As Long
End Class

''' <summary>
''' Repeats the claim input's fields and adds the normalized recipient, batch and request ids, and
''' an outcome text.
''' </summary>
Public NotInheritable Class SilaWhatsAppDebtClaimOutcome
    Public Property DurableId As String
    Public Property Name As String
    Public Property RecipientE164 As String
    Public Property Message As String
    Public Property AccountId As Long
    Public Property BatchId As Guid
    Public Property RequestId As Guid
    Public Property Outcome As String
End Class
