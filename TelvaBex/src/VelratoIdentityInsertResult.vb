''' <summary>
''' Carries the outcome of an identity insert: the new identity, an error message, whether atomic
''' identity was used, and the previous document number.
''' </summary>
Public NotInheritable Class VelratoIdentityInsertResult
    Public Property Identity As Long
    Public Property ErrorMessage As String
    Public Property UsedAtomicIdentity As Boolean
    Public Property PreviousDocumentNo As String
End Class
