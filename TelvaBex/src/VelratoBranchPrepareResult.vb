''' <summary>
''' The outcome of the preparation, which the wizard reads to decide what
''' is next.
''' </summary>
Public NotInheritable Class VelratoBranchPrepareResult

    ''' <summary>True when the preparation finished successfully.</summary>
    Public Property Ok As Boolean

    ''' <summary>True when the Windows administrator denied the elevation prompt.</summary>
    Public Property Declined As Boolean

    ''' <summary>The exit code of the preparation.</summary>
    Public Property ExitCode As Integer

    ''' <summary>One plain-language line for the wizard: what happened or why it failed.</summary>
    Public Property Message As String = String.Empty

End Class
