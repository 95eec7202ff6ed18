''' <summary>
''' Holds a status string defaulting to "ok", seven integer counts starting at zero, and a message
''' starting empty; every property is freely settable.
''' </summary>
Public NotInheritable Class SilaBranchOutboxSendResult
    Public Property Status As String = "ok"
    Public Property Deposited As Integer
    Public Property AlreadyReceived As Integer
    Public Property Processed As Integer
    Public Property Done As Integer
    Public Property Waiting As Integer
    Public Property Failed As Integer
    Public Property Built As Integer
    Public Property Message As String = String.Empty
End Class
