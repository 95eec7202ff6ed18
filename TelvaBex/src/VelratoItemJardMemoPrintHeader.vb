''' <summary>
''' Sealed header that adds six string fields to the inherited header, each starting as an empty
''' string instead of Nothing until assigned.
''' </summary>
Public NotInheritable Class VelratoItemJardMemoPrintHeader
    Inherits VelratoMarbleBrandHeader

    Public Property MemoNumber As String = String.Empty
    Public Property MemoDate As String = String.Empty
    Public Property StatusText As String = String.Empty
    Public Property SheetName As String = String.Empty
    Public Property StoreName As String = String.Empty
    Public Property TreeCostName As String = String.Empty
End Class
