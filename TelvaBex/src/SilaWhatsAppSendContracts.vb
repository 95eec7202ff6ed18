' Defines the data shapes for sending a WhatsApp message, with an optional attachment. The request
' carries the recipient, the text, the attachment fields and caller context. The result carries
' provider identifiers, outcome flags, diagnostics and an optional retry delay.
Imports System

Public NotInheritable Class SilaWhatsAppSendRequest
    Public Property Recipient As String
    Public Property Text As String
    Public Property AttachmentUrl As String
    Public Property AttachmentFileName As String
    Public Property AttachmentMimeType As String
    Public Property SourceKind As String
    Public Property SourceId As String
    Public Property UserNumber As String
    Public Property DeviceFingerprint As String
    Public Property RequestId As Guid
End Class

Public NotInheritable Class SilaWhatsAppSendResult
    Public Property ProviderMessageId As String
    Public Property ProviderJid As String
    Public Property ProviderStatus As String
    ''' <summary>
    ''' Accepted, Failed and UnknownOutcome are separate Booleans, so nothing in this class keeps
    ''' them mutually exclusive.
    ''' </summary>
    Public Property Accepted As Boolean
    Public Property Failed As Boolean
    Public Property UnknownOutcome As Boolean
    Public Property Retryable As Boolean
    Public Property DiagnosticCode As String
    Public Property UserMessageArabic As String
    Public Property DiagnosticDetail As String
    Public Property RetryAfter As System.Nullable(Of TimeSpan)
End Class
