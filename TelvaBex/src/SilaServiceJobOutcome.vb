''' <summary>
''' The outcome of executing one claimed job. Failures come back as Success=False
''' with a ResultText the queue displays.
''' </summary>
Public NotInheritable Class SilaServiceJobOutcome
    Public Success As Boolean
    Public ResultCode As Integer
    Public ResultText As String = ""
    ''' <summary>
    ''' Set only by successful outcomes; failures leave it Nothing.
    ''' </summary>
    Public RowsAffected As Integer?
End Class
