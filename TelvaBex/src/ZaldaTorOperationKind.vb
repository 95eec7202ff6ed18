''' <summary>Why the support screen runs an operation; a refresh shows no busy state.</summary>
Public Enum ZaldaTorOperationKind
    UserAction
    Refresh
End Enum
