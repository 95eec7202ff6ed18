''' <summary>Outcome of opening a company's offline store.</summary>
Public Enum VelratoOfflineOpenStatus
    Ok
    InUse
    Failed
    DeviceFileUnreadable
    MachineMismatch
End Enum
