''' <summary>
''' One read of the main-device claim row, as SilaMainDeviceClaimRepository.Read fills it and the
''' claim policy judges it. A snapshot that was never filled reads as not ready.
''' </summary>
Public NotInheritable Class SilaMainDeviceClaimSnapshot
    Public Property TableReady As Boolean
    Public Property DatabaseUtcNow As Date
    Public Property MachineName As String = String.Empty
    Public Property DeviceFingerprint As String = String.Empty
    Public Property HostMode As String = String.Empty
    Public Property ServiceVersion As String = String.Empty
    Public Property LicenseKind As String = String.Empty
    Public Property Generation As Long
    Public Property ClaimedUtc As Date?
    Public Property LastHeartbeatUtc As Date?
    Public Property LeaseUntilUtc As Date?
    Public Property WorkersJson As String = String.Empty
    Public Property LastBackupUtc As Date?
    Public Property LastBackupState As String = String.Empty
    Public Property TakeoverRequestedBy As String = String.Empty
    Public Property TakeoverRequestedUtc As Date?
End Class
