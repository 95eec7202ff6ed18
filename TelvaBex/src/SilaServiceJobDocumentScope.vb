''' <summary>The document a service job is scoped to, parsed from a "doc:{sheet}:{invoice}" scope key.</summary>
Public Structure SilaServiceJobDocumentScope
    Public Sheet As Long
    Public Invoice As Long
End Structure
