''' <summary>How densely the workspace home lays out its tiles, from the viewport's logical width.</summary>
Public Enum WorkspaceHomeVisualDensity
    Compact
    Regular
    Approved
End Enum
