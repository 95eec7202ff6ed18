''' <summary>Where the offline entry chain first fails verification; None when it holds.</summary>
Public Enum SilaOfflineBreakKind
    None
    BadRef
    BadPayloadHash
    BadSignature
    BadSeal
    WrongPrevSeal
    OutOfOrder
    MissingSequence
    DuplicateSequence
    CaptureTimeBackwards
End Enum
