''' <summary>How a workspace dashboard shows its movement grid; kept per dashboard mode in the view preference.</summary>
Public Enum VelratoWorkspaceGridPresentation
    Standard
End Enum
