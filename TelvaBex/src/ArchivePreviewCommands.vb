''' <summary>
''' Two preview command modes; ViewOnly is zero and so the default.
''' </summary>
Public Enum ArchivePreviewCommands
    ViewOnly
    ViewAndFile
End Enum
