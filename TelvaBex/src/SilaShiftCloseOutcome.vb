''' <summary>Outcome of closing a shift; Unknown when the close may or may not have been saved.</summary>
Public Enum SilaShiftCloseOutcome
    Succeeded
    Failed
    AlreadyClosed
    Unknown
End Enum
