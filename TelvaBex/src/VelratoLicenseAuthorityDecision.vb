''' <summary>
''' Carries a license authority outcome: kind, result code, stop scope, optional confirmation time.
''' </summary>
Public NotInheritable Class VelratoLicenseAuthorityDecision
    Public Property Kind As SilaLicenseAuthorityKind
    Public Property ResultCode As String = String.Empty
    Public Property StopScope As SilaLicenseStopScope
    Public Property ConfirmedAtUtc As Date?
End Class
