' Carries configuration, fingerprint, session and audit values as plain mutable properties with no
' logic of its own, so callers set and read every value.
Option Strict On

Friend NotInheritable Class SilaWhatsAppCenterDeviceState

    Public Property DeviceConfigId As Long

    Public Property DeviceFingerprint As String

    Public Property OriginalFingerprint As String

    Public Property Exists As Boolean

    Public Property IsEnabled As Boolean

    Public Property Mode As VelratoWhatsAppDeviceMode

    Public Property DispatcherFingerprint As String

    Public Property SessionId As String

    Public Property ConnectedNumber As String

    Public Property SessionStatus As SilaWhatsAppSessionStatus

    Public Property PendingRemoteCleanupSessionId As String

    Public Property PendingLocalCleanupSessionId As String

    ''' <summary>
    ''' Nullable, so Nothing can stand for an absent value here, as in UpdatedByUser and
    ''' CreatedAtUtc.
    ''' </summary>
    Public Property CreatedByUser As Long?

    Public Property UpdatedByUser As Long?

    Public Property CreatedAtUtc As Date?

    Public Property RowVersion As Byte()

End Class
