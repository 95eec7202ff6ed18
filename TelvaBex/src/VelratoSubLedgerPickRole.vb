''' <summary>
''' What an account picker offers sub-ledgers for: None offers none, Auto lets the pick policy
''' decide, General and Party name the role.
''' </summary>
Public Enum VelratoSubLedgerPickRole
    None
    Auto
    General
    Party
End Enum
