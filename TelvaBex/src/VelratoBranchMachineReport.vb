''' <summary>
''' The full readiness report for a branch machine: every check with its
''' result, the facts they were based on, and whether the machine may be
''' prepared.
''' </summary>
Public NotInheritable Class VelratoBranchMachineReport

    ''' <summary>Every checked item, in the order it should be shown.</summary>
    Public ReadOnly Property Items As New List(Of VelratoBranchMachineItem)()

    ''' <summary>The facts the checks were based on.</summary>
    Public Property Facts As VelratoBranchMachineFacts

    ''' <summary>True only when there is at least one item and every item passed.</summary>
    Public ReadOnly Property Ready As Boolean
        Get
            ' The count check is needed because All is True on an empty list. Without it, a report
            ' with no checks would read as ready. CanPrepare is set separately and is not derived
            ' from this.
            Return Items.Count > 0 AndAlso Items.All(Function(i) i.Ok)
        End Get
    End Property

    ''' <summary>True when the machine is one the preparation can work on.</summary>
    Public Property CanPrepare As Boolean

    ''' <summary>A one-line plain-language result the wizard can show below the report.</summary>
    Public Property Summary As String = String.Empty

    ''' <summary>The data source a branch computer should connect to for this machine; empty when the machine cannot serve a branch.</summary>
    Public Property DataSourceForPcs As String = String.Empty

End Class
