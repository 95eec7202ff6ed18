''' <summary>
''' One line of the machine readiness report: what was checked, the result,
''' and the observed value.
''' </summary>
Public NotInheritable Class VelratoBranchMachineItem

    ''' <summary>A stable identifier for the check (for example <c>sqlServer</c>).</summary>
    Public Property Key As String = String.Empty

    ''' <summary>What was checked, in plain words.</summary>
    Public Property Caption As String = String.Empty

    ''' <summary>True when the check passed.</summary>
    Public Property Ok As Boolean

    ''' <summary>The measured or observed value, shown next to the result.</summary>
    Public Property Detail As String = String.Empty

End Class
