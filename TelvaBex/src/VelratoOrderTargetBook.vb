''' <summary>
''' Describes a sheet as plain properties; SheetName starts as an empty string rather than Nothing.
''' </summary>
Public NotInheritable Class VelratoOrderTargetBook
    Public Property SheetID As Long
    Public Property SheetName As String = String.Empty
    Public Property BookType As Integer
    Public Property StopStock As Boolean
End Class
