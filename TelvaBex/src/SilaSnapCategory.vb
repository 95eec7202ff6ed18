''' <summary>
''' Holds a category's id, code, name, parent id and path string.
''' </summary>
Public NotInheritable Class SilaSnapCategory
    Public Id As Long
    Public Code As String = String.Empty
    Public Name As String = String.Empty
    Public ParentId As Long
    Public Path As String = String.Empty
End Class
