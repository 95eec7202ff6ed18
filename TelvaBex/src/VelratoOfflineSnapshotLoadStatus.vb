''' <summary>Outcome of loading the offline snapshot file.</summary>
Public Enum VelratoOfflineSnapshotLoadStatus
    Ok
    Missing
    Unreadable
    UnknownVersion
End Enum
