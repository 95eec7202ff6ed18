''' <summary>The status object VelratoOfflineRunner reports.</summary>
Public NotInheritable Class VelratoOfflineRunnerStatus
    ''' <summary>
    ''' Result starts as "ok" and the text fields start empty, so a status nobody has filled in
    ''' still reads without null checks.
    ''' </summary>
    Public Property Result As String = "ok"
    Public Property LastRunUtc As DateTime
    Public Property Waiting As Integer
    Public Property Stopped As Boolean                         ' frozen state (the device-level switch)
    Public Property SnapshotBuiltUtc As DateTime
    Public Property Deposited As Integer
    Public Property Processed As Integer
    Public Property ResultsDone As Integer
    Public Property ResultsWaiting As Integer
    Public Property ResultsFailed As Integer
    Public Property MirrorWritten As Integer
    Public Property Message As String = String.Empty
    Public Property ReferenceResult As String = String.Empty
    Public Property Users As SilaOfflineUserPrepareResult
    Public Property UsersResult As String = String.Empty
    ''' <summary>
    ''' The list is created with each status and cannot be replaced, so steps are appended to it.
    ''' </summary>
    Public ReadOnly Property Steps As New List(Of String)

    Public ReadOnly Property SnapshotAge As TimeSpan
        Get
            ' An unset SnapshotBuiltUtc (DateTime.MinValue) gives zero instead of a huge age;
            ' otherwise the age is measured against the current UTC clock, so a snapshot built 90
            ' seconds ago gives 1:30.
            Return If(SnapshotBuiltUtc = Nothing, TimeSpan.Zero, DateTime.UtcNow - SnapshotBuiltUtc)
        End Get
    End Property
End Class
