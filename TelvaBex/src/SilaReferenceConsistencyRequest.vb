''' <summary>Whether the copy engine chooses its consistency pass itself or always runs two passes.</summary>
Public Enum SilaReferenceConsistencyRequest
    Auto
    ForceTwoPass
End Enum
