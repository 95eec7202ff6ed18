''' <summary>
''' Lists four heartbeat outcomes; Renewed is zero, so an unassigned result reads as Renewed.
''' </summary>
Public Enum VelratoMainDeviceHeartbeatResult As Integer
    Renewed = 0
    Lost = 1
    Yielded = 2
    Unavailable = 3
End Enum
