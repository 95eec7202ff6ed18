''' <summary>
''' Groups settings for running commands, such as connection and device identity strings, flags, log
''' directories and files, and delegates for custom execution and company connection lookup.
''' ResolveCompanyConnection turns a database name, or DefaultDatabase, into a connection string
''' through the lookup delegate.
''' </summary>
Public NotInheritable Class ZaldaTorCommandHostContext
    Public Property CentreConnection As String = ""
    Public Property AppCode As String = ""
    Public Property ActivationCode As String = ""
    Public Property DeviceFingerprint As String = ""
    Public Property DeviceName As String = ""
    Public Property ClientVersion As String = ""
    Public Property CanElevate As Boolean
    Public Property DiagnosticOnly As Boolean
    Public Property CompanyConnectionResolver As Func(Of String, String)
    Public Property DefaultDatabase As String = ""
    Public Property ApplicationRoot As String = ""
    Public Property UserLogRoots As New List(Of String)
    Public Property ExtraLogFiles As New List(Of String)
    Public Property ServiceLogRoot As String = ""
    Public Property CustomExecutor As Func(Of ZaldaTorCommandTicket, ZaldaTorCommandPayload, ZaldaTorCommandResult)

    ''' <summary>
    ''' Yields Nothing unless a resolver is set, a database name is available and the resolver
    ''' returns non-blank text.
    ''' </summary>
    Public Function ResolveCompanyConnection(databaseName As String) As String
        If CompanyConnectionResolver Is Nothing Then
            Return Nothing
        End If

        ' An empty or whitespace argument uses DefaultDatabase instead. Any other name is trimmed
        ' before lookup.
        Dim database = If(String.IsNullOrWhiteSpace(databaseName), DefaultDatabase, databaseName.Trim())
        If String.IsNullOrWhiteSpace(database) Then
            Return Nothing
        End If

        Dim connection = CompanyConnectionResolver.Invoke(database)
        ' Blank resolver output is returned as Nothing rather than as an empty string.
        Return If(String.IsNullOrWhiteSpace(connection), Nothing, connection)
    End Function
End Class
