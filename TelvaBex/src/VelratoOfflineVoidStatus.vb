''' <summary>Outcome of voiding an offline entry; callers test success as the value 0.</summary>
Public Enum VelratoOfflineVoidStatus
    Ok = 0
    AlreadyVoided
    ReasonEmpty
    ReasonTooLong
    ReasonInvalid
    TargetNotFound
    TargetIsControl
End Enum
