''' <summary>Result code of a reference manager operation; the manager text maps each to a line.</summary>
Public Enum SilaReferenceManagerCode
    Ok
    Failed
    Cancelled
    Busy
    StoreBusy
    NotEnabled
    NotProvisioned
    NotDue
    NoRight
    NeedsConsent
    ConsentDeclined
    ChooseInstance
    CompanyServerHere
    CannotHoldReference
    NotEnoughSpace
    NameTaken
    InstallFailed
    EngineFailed
    DeviceStopped
    SourceUnreachable
    ConnectionLost
    CopyFailed
    VerifyFailed
    RemoveFailed
End Enum
