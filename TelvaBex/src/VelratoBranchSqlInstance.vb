''' <summary>
''' One SQL Server instance found on the local machine -- its instance name
''' and installed version.
''' </summary>
Public NotInheritable Class VelratoBranchSqlInstance

    ''' <summary>The instance name: <c>MSSQLSERVER</c> for the default instance, otherwise its own name (for example <c>SILABRANCH</c>).</summary>
    Public Property InstanceName As String = String.Empty

    ''' <summary>The SQL Server instance id (for example <c>MSSQL15.SILABRANCH</c>).</summary>
    Public Property InstanceId As String = String.Empty

    ''' <summary>The version (for example "SQL Server 2019"), or empty when unknown.</summary>
    Public Property Version As String = String.Empty

    ''' <summary>The edition (for example "Express Edition"), or empty when unknown.</summary>
    Public Property Edition As String = String.Empty

    ''' <summary>True when this is the default instance rather than a named one.</summary>
    Public ReadOnly Property IsDefault As Boolean
        Get
            ' The match ignores case, so "mssqlserver" also counts as the default instance.
            Return String.Equals(InstanceName, "MSSQLSERVER", StringComparison.OrdinalIgnoreCase)
        End Get
    End Property

    ''' <summary>The value that belongs in the data source of a connection on this machine (<c>.</c> or <c>.\NAME</c>).</summary>
    Public ReadOnly Property LocalDataSource As String
        Get
            ' The default instance is addressed as ".". A named one becomes, for example,
            ' ".\SILABRANCH".
            If IsDefault Then Return "."
            Return ".\" & InstanceName
        End Get
    End Property

End Class
