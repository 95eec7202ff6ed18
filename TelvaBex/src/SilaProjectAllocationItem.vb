''' <summary>
''' Carries one document picked for re-allocation, identified by kind code, ID and sheet type.
''' </summary>
Public NotInheritable Class SilaProjectAllocationItem
    Public Sub New()
        Kind = ""
    End Sub

    Public Property Kind As String
    Public Property DocumentID As Long
    Public Property DocumentType As Long
End Class
