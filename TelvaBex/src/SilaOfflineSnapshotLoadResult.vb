''' <summary>
''' Pairs a load status with a snapshot and a detail text that defaults to empty.
''' </summary>
Public NotInheritable Class SilaOfflineSnapshotLoadResult
    Public Status As VelratoOfflineSnapshotLoadStatus
    Public Snapshot As VelratoOfflineSnapshot
    Public Detail As String = String.Empty
End Class
