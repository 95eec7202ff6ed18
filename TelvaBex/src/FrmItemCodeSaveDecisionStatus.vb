''' <summary>
''' Five save-decision outcomes for an item code; Invalid is zero, the default.
''' </summary>
Public Enum FrmItemCodeSaveDecisionStatus
    Invalid
    Automatic
    ManualForNew
    ProtectExisting
    ManualNotAllowed
End Enum
