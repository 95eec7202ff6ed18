''' <summary>
''' Holds plain data contracts for WhatsApp session administration: settings updates, recovery
''' status, rotation reservation and commit, session and log data, connection and QR results, and
''' media upload. The classes store properties only. Some also override ToString to print the type
''' name plus at most one identifying field, so that output leaves out phone numbers, proxy and
''' webhook addresses, and names.
''' </summary>
Public NotInheritable Class SilaWhatsAppSessionUpdateRequest
    Public Property Name As String
    Public Property PhoneNumber As String
    ''' <summary>
    ''' Each setting is a Boolean?, so a property can stay Nothing, which the type keeps distinct
    ''' from an explicit False.
    ''' </summary>
    Public Property AccountProtection As Boolean?
    Public Property LogMessages As Boolean?
    Public Property ReadIncomingMessages As Boolean?
    Public Property AutoRejectCalls As Boolean?
    Public Property IgnoreGroups As Boolean?
    Public Property IgnoreChannels As Boolean?
    Public Property IgnoreBroadcasts As Boolean?
    Public Property ProxyUrl As String
    Public Property AlwaysOnline As Boolean?
    Public Property WebhookUrl As String
    Public Property WebhookEnabled As Boolean?
    Public Property WebhookEvents As String()
    Public Overrides Function ToString() As String
        ' Returns only the type name and no field values.
        Return "SilaWhatsAppSessionUpdateRequest"
    End Function
End Class

Public NotInheritable Class SilaWhatsAppSessionRecoveryStatus
    Public Property Pending As Boolean
    Public Property State As VelratoWhatsAppSessionRecoveryState
    Public Property DiagnosticCode As String
    Public Property UserMessageArabic As String

    Public Overrides Function ToString() As String
        ' A Nothing DiagnosticCode becomes an empty string, giving
        ' SilaWhatsAppSessionRecoveryStatus(). A code of ABC gives
        ' SilaWhatsAppSessionRecoveryStatus(ABC).
        Return "SilaWhatsAppSessionRecoveryStatus(" & If(Me.DiagnosticCode, String.Empty) & ")"
    End Function
End Class

Public NotInheritable Class SilaWhatsAppRotationReservation
    Public Property Acquired As Boolean
    ''' <summary>
    ''' Friend, so only code in the same assembly can read or set the operation id, while Acquired
    ''' stays public.
    ''' </summary>
    Friend Property OperationId As Guid
End Class

Public NotInheritable Class SilaWhatsAppRotationCommitResult
    Public Property Committed As Boolean
    Public Property RecoveryPending As Boolean
    Public Property DiagnosticCode As String
End Class

Public NotInheritable Class SilaWhatsAppSessionAdministrationSummary
    Public Property SessionId As String
    Public Property Status As SilaWhatsAppSessionStatus
    Public Property PhoneNumber As String
    Public Overrides Function ToString() As String
        Return "SilaWhatsAppSessionAdministrationSummary(" & If(Me.SessionId, String.Empty) & ")"
    End Function
End Class

Public NotInheritable Class SilaWhatsAppPhoneVerificationResult
    Public Property Exists As Boolean
    Public Overrides Function ToString() As String
        ' Boolean.ToString yields True or False, so the output reads
        ' SilaWhatsAppPhoneVerificationResult(True) or SilaWhatsAppPhoneVerificationResult(False).
        Return "SilaWhatsAppPhoneVerificationResult(" & Me.Exists.ToString() & ")"
    End Function
End Class

Public NotInheritable Class SilaWhatsAppSessionUserInfo
    Public Property Id As String
    Public Property Name As String
    Public Property Lid As String

    Public Overrides Function ToString() As String
        ' Like the other overrides, this falls back to an empty string when Id is Nothing and
        ' leaves out Name and Lid.
        Return "SilaWhatsAppSessionUserInfo(" & If(Id, String.Empty) & ")"
    End Function
End Class

Public NotInheritable Class SilaWhatsAppSessionLogEntry
    Public Property Id As Long
    Public Property WhatsAppSessionId As Long
    Public Property EventType As String
    Public Property Status As String
    Public Property OccurredAt As DateTimeOffset

    Public Overrides Function ToString() As String
        Return "SilaWhatsAppSessionLogEntry(" & Id.ToString() & ")"
    End Function
End Class

Public NotInheritable Class SilaWhatsAppSessionLogPage
    Public Property CurrentPage As Integer
    Public Property LastPage As Integer
    Public Property PerPage As Integer
    Public Property Total As Integer
    ''' <summary>
    ''' Not initialised here, so Items is Nothing until a caller assigns a list.
    ''' </summary>
    Public Property Items As IList(Of SilaWhatsAppSessionLogEntry)
    Public Overrides Function ToString() As String
        Return "SilaWhatsAppSessionLogPage(" & CurrentPage.ToString() & ")"
    End Function
End Class

Public NotInheritable Class SilaWhatsAppSessionConnectResult
    Public Property Status As SilaWhatsAppSessionStatus
    Public Property QrPayload As String
End Class

Public NotInheritable Class SilaWhatsAppSessionConnectionResult
    Public Property Status As SilaWhatsAppSessionStatus
    Public Property QrPayload As String
End Class

Public NotInheritable Class SilaWhatsAppQrCodeResult
    Public Property QrPayload As String
End Class

Public NotInheritable Class SilaWhatsAppSessionStatusResult
    Public Property Status As SilaWhatsAppSessionStatus
End Class

Public NotInheritable Class SilaWhatsAppMediaUploadRequest
    ''' <summary>
    ''' The whole file content is held in memory as one byte array.
    ''' </summary>
    Public Property Content As Byte()
    Public Property MimeType As String
    Public Property FileName As String
End Class

Public NotInheritable Class SilaWhatsAppMediaUploadResult
    Public Property Success As Boolean
    Public Property PublicUrl As String
    Public Property DiagnosticCode As String
    Public Property UserMessageArabic As String
    Public Property DiagnosticDetail As String
    ''' <summary>
    ''' Stays Nothing unless a delay is assigned, which is distinct from a zero TimeSpan.
    ''' </summary>
    Public Property RetryAfter As System.Nullable(Of TimeSpan)
End Class
