' Runs one command text on a connection string, with separate connect and command timeouts in
' seconds, cancellable.
Imports System.Threading

Friend Interface ILocalEngineSqlProbe
    Function Query(ByVal connectionString As String, ByVal commandText As String, ByVal connectTimeoutSeconds As Integer, ByVal commandTimeoutSeconds As Integer, ByVal token As CancellationToken) As LocalEngineSqlResult
End Interface
