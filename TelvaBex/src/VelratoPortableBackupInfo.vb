' Holds a company's portable backup request status; Size, ReadyUtc and ExpiresUtc are nullable, so
' they may stay unset.
Option Strict On
Option Explicit On

Public Class VelratoPortableBackupInfo
    Public Property RequestId As Guid
    Public Property CompanyId As Guid
    Public Property State As String
    Public Property Size As Long?
    Public Property Sha256 As String
    Public Property ReadyUtc As DateTime?
    Public Property ExpiresUtc As DateTime?
    Public Property ErrorCode As String
End Class
