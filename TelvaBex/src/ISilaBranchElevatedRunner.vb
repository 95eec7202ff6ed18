''' <summary>
''' Runs a file with arguments under a millisecond timeout, returning an Integer.
''' </summary>
Public Interface ISilaBranchElevatedRunner
    Function Run(ByVal fileName As String, ByVal arguments As String, ByVal timeoutMilliseconds As Integer) As Integer
End Interface
