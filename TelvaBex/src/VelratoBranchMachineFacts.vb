''' <summary>
''' A point-in-time snapshot of a SQL Server instance on a machine.
''' </summary>
Public NotInheritable Class VelratoBranchMachineFacts

    ''' <summary>True when the connection was opened; false when the instance could not be reached.</summary>
    Public Property Connected As Boolean

    ''' <summary>The machine name the instance runs under.</summary>
    Public Property MachineName As String = String.Empty

    ''' <summary>The instance name reported by SQL Server (empty for the default instance).</summary>
    Public Property InstanceName As String = String.Empty

    ''' <summary>The edition reported by SQL Server (for example "Express Edition").</summary>
    Public Property Edition As String = String.Empty

    ''' <summary>The full product version reported by SQL Server.</summary>
    Public Property ProductVersion As String = String.Empty

    ''' <summary>The major version of the engine (2019 is 15, 2022 is 16, 2016 is 13).</summary>
    Public Property MajorVersion As Integer

    ''' <summary>The engine edition id reported by SQL Server (4 is Express Edition).</summary>
    Public Property EngineEdition As Integer

    ''' <summary>True when SQL Server allows connections in Windows Authentication mode only.</summary>
    Public Property WindowsSignInOnly As Boolean

    ''' <summary>True when the present Windows account is a member of the sysadmin role of this instance.</summary>
    Public Property IsSysAdmin As Boolean

    ''' <summary>True when the TCP protocol is enabled for this instance.</summary>
    Public Property TcpEnabled As Boolean

    ''' <summary>The TCP port the instance listens on, or empty when TCP has no fixed port.</summary>
    Public Property TcpPort As String = String.Empty

    ''' <summary>Whether the Windows firewall has an allow rule for the instance: Nothing when unknown, True when allowed, False when not.</summary>
    Public Property FirewallRule As Boolean?

    ''' <summary>Free megabytes on the drive holding the instance data folder, or -1 when unknown.</summary>
    Public Property FreeMegabytes As Long = -1

    ''' <summary>True when the instance runs on this very computer.</summary>
    Public Property IsLocal As Boolean

End Class
