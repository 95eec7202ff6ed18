''' <summary>
''' Holds a store's numeric id and its name, empty by default.
''' </summary>
Public NotInheritable Class SilaSnapStore
    Public Id As Integer
    Public Name As String = String.Empty
End Class
