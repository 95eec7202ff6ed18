''' <summary>
''' Mode of a sub-ledger pick scope (VelratoSubLedgerPickScope.Mode): 0 disabled, 1 every account of
''' the sub-ledger, 2 only the allowed controls.
''' </summary>
Public Enum VelratoSubLedgerPickMode
    Disabled = 0
    Unrestricted = 1
    AllowedControlsExactOnly = 2
End Enum
