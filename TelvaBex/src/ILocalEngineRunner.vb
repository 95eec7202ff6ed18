' Process runner with a plain and an elevated variant, both taking file, arguments, millisecond
' timeout and token, returning LocalEngineRunResult.
Imports System.Threading

Friend Interface ILocalEngineRunner
    Function Run(ByVal fileName As String, ByVal arguments As String, ByVal timeoutMilliseconds As Integer, ByVal token As CancellationToken) As LocalEngineRunResult
    Function RunElevated(ByVal fileName As String, ByVal arguments As String, ByVal timeoutMilliseconds As Integer, ByVal token As CancellationToken) As LocalEngineRunResult
End Interface
