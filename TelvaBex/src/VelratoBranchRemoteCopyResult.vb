''' <summary>
''' One line-item remote-copy outcome.
''' </summary>
Public NotInheritable Class VelratoBranchRemoteCopyResult
    ''' <summary>
    ''' Status starts as "failed" and Code as Failed, so a result that is never filled in reads as a
    ''' failure.
    ''' </summary>
    Public Property Status() As String = "failed"
    Public Property Line() As String = String.Empty
    Public Property Detail() As String = String.Empty
    Public Property Code() As SilaBranchSeedCode = SilaBranchSeedCode.Failed
    ''' <summary>
    ''' The properties from here down start at zero or False until they are set.
    ''' </summary>
    Public Property BytesPulled() As Long
    Public Property Seconds() As Double
    Public Property Seeded() As Boolean
    Public Property Resumed() As Boolean
End Class
