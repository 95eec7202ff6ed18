''' <summary>State of the workspace shortcut menu while its candidates load.</summary>
Public Enum VelratoWorkspaceShortcutMenuState
    Loading
    Ready
    Empty
    [Error]
End Enum
