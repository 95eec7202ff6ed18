''' <summary>Load state of the workspace's dynamic ribbon.</summary>
Public Enum SilaWorkspaceDynamicRibbonLoadState
    NotStarted
    Loading
    Ready
    Failed
End Enum
