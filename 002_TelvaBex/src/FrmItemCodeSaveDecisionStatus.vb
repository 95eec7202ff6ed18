''' <summary>
''' Invalid is zero, so an unassigned decision status reads as Invalid.
''' </summary>
Public Enum FrmItemCodeSaveDecisionStatus
    Invalid
    Automatic
    Manual
    Existing
    ManualNotAllowed
End Enum
