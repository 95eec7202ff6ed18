''' <summary>
''' Plain result holders for offline processing, reading, depositing and provisioning, each starting
''' with a non-empty Status and, where present, an empty Message.
''' </summary>
Public NotInheritable Class VelratoOfflineProcessResult
    Public Property Status As String = "processed"
    Public Property Processed As Integer
End Class

Public NotInheritable Class VelratoOfflineReadResult
    Public Property Status As String = "ok"
    Public Property Done As Integer
    Public Property Waiting As Integer
    Public Property Failed As Integer
    Public Property Unchanged As Integer
    ''' <summary>
    ''' Starts as an empty string rather than Nothing, so it can be read without a null check.
    ''' </summary>
    Public Property Message As String = String.Empty
End Class

Public NotInheritable Class VelratoOfflineDepositResult
    Public Property Status As String = "ok"
    Public Property Deposited As Integer
    Public Property AlreadyReceived As Integer
    Public Property Refused As Integer
    ''' <summary>
    ''' Stays 0 unless assigned.
    ''' </summary>
    Public Property StoppedAtSeq As Long
    Public Property Message As String = String.Empty
End Class

Public NotInheritable Class VelratoOfflineProvisionResult
    Public Property Status As String = "ok"
    Public Property DeviceCode As String = String.Empty
    ''' <summary>
    ''' Stays 0 unless assigned.
    ''' </summary>
    Public Property NextSeq As Long
    Public Property Message As String = String.Empty
End Class
