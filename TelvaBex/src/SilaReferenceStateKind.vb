''' <summary>What the reference copy of this device looks like to the manager screen.</summary>
Public Enum SilaReferenceStateKind
    NotEnabled
    Preparing
    Ready
    Attention
End Enum
