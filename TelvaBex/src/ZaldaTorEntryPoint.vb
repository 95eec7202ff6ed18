''' <summary>
''' Where the support screen was opened from. ZaldaTorRuntime maps each member by name to
''' ZaldaTor.Core.SupportEntryPoint, so every member needs a same-named member there.
''' </summary>
Public Enum ZaldaTorEntryPoint
    Login
    MainShell
    Settings
    WorkspaceSettings
End Enum
