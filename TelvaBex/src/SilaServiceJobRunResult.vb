''' <summary>
''' The result of running a queued job: where it ran, its id and its outcome.
''' </summary>
Public NotInheritable Class SilaServiceJobRunResult

    ''' <summary>
    ''' Stays "local" unless the caller records another place the job ran.
    ''' </summary>
    Public RanOn As String = "local"

    Public JobID As Long
    Public Outcome As SilaServiceJobOutcome

End Class
