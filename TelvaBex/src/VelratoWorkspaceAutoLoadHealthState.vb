''' <summary>Whether idle auto-load still runs, or fell back to on demand for this session or this device.</summary>
Public Enum VelratoWorkspaceAutoLoadHealthState
    Healthy
    OnDemandForSession
    OnDemandForDevice
End Enum
