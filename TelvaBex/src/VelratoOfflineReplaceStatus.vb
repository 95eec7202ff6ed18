''' <summary>Outcome of replacing a pending offline entry.</summary>
Public Enum VelratoOfflineReplaceStatus
    Ok
    TargetNotFound
    TargetIsControl
    AlreadyVoided
    NotPending
    KindMismatch
End Enum
