''' <summary>
''' Outcome of entering the reference copy: the status, a short reason for the log, the line shown
''' to the user and the timings of the entry and of the guard check.
''' </summary>
Public NotInheritable Class VelratoReferenceEnterResult
    Public Property Status As VelratoReferenceEnterStatus
    Public Property Reason As String = String.Empty
    Public Property Message As String = String.Empty
    Public Property AsOfUtc As Date?
    Public Property Milliseconds As Long
    Public Property GuardCheckMilliseconds As Long
    Public Property GuardTablesChecked As Integer

    Public ReadOnly Property Success As Boolean
        Get
            Return Status = VelratoReferenceEnterStatus.Ok
        End Get
    End Property
End Class
