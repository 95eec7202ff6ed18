' Startup pacing of the workspace shell.
Partial Public NotInheritable Class VelratoWorkspacePerformanceOptions

    ''' <summary>Seconds the main form waits after it shows before the deferred startup work.</summary>
    Public Shared ReadOnly Property DeferredStartupDelaySeconds As Integer
        Get
            Return 3
        End Get
    End Property

    ''' <summary>Residency passes of the sidebar right after startup; zero skips them.</summary>
    Public Shared ReadOnly Property SidebarInitialResidencyPasses As Integer
        Get
            Return 1
        End Get
    End Property
End Class
