''' <summary>
''' Extends the inherited brand header with technician, date range, base currency and user name;
''' string properties start empty, never Nothing.
''' </summary>
Public NotInheritable Class VelratoMarbleWorkerStatementHeader
    Inherits VelratoMarbleBrandHeader

    Public Property TechnicianName As String = String.Empty
    Public Property FromDate As Date
    Public Property ToDate As Date
    Public Property BaseCurrencyName As String = String.Empty
    Public Property UserName As String = String.Empty

End Class
