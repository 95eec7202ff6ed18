''' <summary>
''' Module contract keyed by a Long owner id; ValidateForFinalize also hands back a message through
''' ByRef.
''' </summary>
Public Interface IClinicalModule
    Sub LoadData(ByVal ownerId As Long)
    Sub SaveData(ByVal ownerId As Long)
    Function ValidateForFinalize(ByRef message As String) As Boolean
    Function BuildClinicalSummary() As String
    Function HasUnsavedChanges() As Boolean
End Interface
