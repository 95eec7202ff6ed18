''' <summary>
''' The decisions the wizard's preparation page collects from the user
''' before the preparation runs. Pure data: what to install, with which
''' options.
''' </summary>
Public NotInheritable Class VelratoBranchPreparePlan

    ''' <summary>The file name of the SQL Server installer to run.</summary>
    Public Property InstallerFile As String = String.Empty

    ''' <summary>The instance name to create.</summary>
    Public Property InstanceName As String = "SILABRANCH"

    ''' <summary>The TCP port the instance will listen on.</summary>
    Public Property Port As Integer = 14330

    ''' <summary>The local Windows administrator to add as sysadmin.</summary>
    Public Property WindowsAdministrator As String = String.Empty

    ''' <summary>True when TCP should be enabled on the new instance.</summary>
    Public Property EnableTcp As Boolean = True

    ''' <summary>True when SQL authentication should be switched on (the branch computers need a login).</summary>
    Public Property EnableSqlSignIn As Boolean = True

    ''' <summary>True when a Windows firewall rule should be added for the instance.</summary>
    Public Property AddFirewallRule As Boolean = True

End Class
