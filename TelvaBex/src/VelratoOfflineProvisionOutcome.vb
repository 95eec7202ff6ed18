Public NotInheritable Class VelratoOfflineProvisionOutcome

    ' Outcome of provisioning a device for offline work.

    Public Property Status As String = "failed"
    Public Property DeviceCode As String = String.Empty
    Public Property Message As String = String.Empty
    Public Property DeviceName As String
    Public Property Users As SilaOfflineUserPrepareResult

End Class
