''' <summary>
''' Runs a file with arguments within a TimeSpan timeout, returning a string.
''' </summary>
Public Interface IZaldaTorProcessRunner
    Function Execute(ByVal fileName As String, ByVal arguments As String, ByVal timeout As TimeSpan) As String
End Interface
