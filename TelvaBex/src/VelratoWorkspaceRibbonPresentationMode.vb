''' <summary>How a workspace ribbon is laid out; SingleSurface gets the taller single-surface height.</summary>
Public Enum VelratoWorkspaceRibbonPresentationMode
    SingleSurface
    DocumentTypePages
    CommandPages
    SingleScreen
    MultiScreen
End Enum
