''' <summary>Why entering the reference copy succeeded or was refused.</summary>
Public Enum VelratoReferenceEnterStatus
    Ok
    Failed
    AlreadyActive
    CompanyUnknown
    LicenceRefused
    CopyMissing
    CopyNotReady
    NotAReference
    GuardIncomplete
    SettingsMissing
    UserMissing
    BranchCancelled
End Enum
