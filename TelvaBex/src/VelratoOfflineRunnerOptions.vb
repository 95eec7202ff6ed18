''' <summary>Configuration for VelratoOfflineRunner.</summary>
Public NotInheritable Class VelratoOfflineRunnerOptions
    ''' <summary>
    ''' Defaults to empty rather than Nothing, so it can be read without a null check.
    ''' </summary>
    Public Property ConnectionString As String = String.Empty
    Public Property UserNo As Long = -1
    Public Property BranchId As Long = 0
    Public Property ConnectionFor As Func(Of String, String)   ' per-database connection builder
    Public Property Trace As Action(Of String)
    Public Property Mode As String = "all"
    Public Property PrepareUsers As Boolean = False
    Public Property PrepareBudget As TimeSpan = TimeSpan.FromSeconds(20)
    ''' <summary>
    ''' This and the other delegate properties default to Nothing, so code that uses them must check
    ''' before invoking.
    ''' </summary>
    Public Property IsSaving As Func(Of Boolean)
    Public Property UsersTrace As Action(Of String)
End Class
