''' <summary>
''' Four named verdicts; an unset AnchorVerdict holds SameDevice, the zero value.
''' </summary>
Friend Enum AnchorVerdict
    SameDevice
    Clone
    DiskOnlyMismatch
    Unknown
End Enum
