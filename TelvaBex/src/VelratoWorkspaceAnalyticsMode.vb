''' <summary>When workspace analytics load; saved and read back by name.</summary>
Public Enum VelratoWorkspaceAnalyticsMode
    OnDemand
    IdleAuto
    Disabled
End Enum
