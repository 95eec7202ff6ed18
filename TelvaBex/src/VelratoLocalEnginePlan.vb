''' <summary>
''' Yerel motor kurulum plani.
''' </summary>
Public NotInheritable Class VelratoLocalEnginePlan
    ''' <summary>
    ''' The strings start empty rather than Nothing, while Published and SizeBytes default to False
    ''' and zero.
    ''' </summary>
    Public Property Published As Boolean
    Public Property Description As String = ""
    Public Property SizeBytes As Long
    Public Property LocalDbVersion As String = ""
    Public Property Message As String = ""
End Class
