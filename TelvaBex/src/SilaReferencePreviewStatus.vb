''' <summary>Outcome of opening a document preview from the reference copy.</summary>
Public Enum SilaReferencePreviewStatus
    Failed
    Shown
    NotAllowed
    NoBuilder
    NotFound
End Enum
