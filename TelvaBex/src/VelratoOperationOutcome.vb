''' <summary>State of a recorded operation; RolledBack and Unknown are terminal.</summary>
Public Enum VelratoOperationOutcome
    NotStarted
    Running
    Succeeded
    RolledBack
    Unknown
End Enum
