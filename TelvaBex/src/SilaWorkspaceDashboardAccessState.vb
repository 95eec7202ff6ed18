''' <summary>What a workspace dashboard shows: its data, a denial, a wait, an empty state or an error.</summary>
Public Enum SilaWorkspaceDashboardAccessState
    Allowed
    Denied
    Loading
    Empty
    [Error]
End Enum
