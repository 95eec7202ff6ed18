Partial Public NotInheritable Class SilaBranchSession

    ''' <summary>
    ''' Installs an opened connection as the session's company connection: the device's branch copy
    ''' when it is the stored local profile of the company, else the online company database.
    ''' </summary>
    Public Shared Function BindOpenedConnectionAsync(opened As SqlClient.SqlConnection, companyDatabase As String) As Task
        Dim profile = VelratoBranchProfileStore.TryLoad(companyDatabase)
        If profile IsNot Nothing AndAlso opened IsNot Nothing AndAlso
           String.Equals(opened.Database, profile.Database, StringComparison.OrdinalIgnoreCase) AndAlso
           String.Equals(opened.DataSource, profile.Server, StringComparison.OrdinalIgnoreCase) Then
            SilaBranchFallback.BindOpenedLocalGlobals(profile, profile.ConnectionString(15), opened)
        ElseIf SilaCloudRuntime.IsOnlineBinding Then
            SilaBranchFallback.BindOpenedOnlineGlobals(companyDatabase, SilaCompanyLinkState.SessionConnectionString(SilaCloudRuntime.ConnectionString(companyDatabase), companyDatabase), opened)
        Else
            SilaBranchFallback.BindOpenedOnlineGlobals(companyDatabase, VelratoConnectionSettings.OnlineCompanyConnectionString(companyDatabase, 15), opened)
        End If
        Return Task.CompletedTask
    End Function
End Class
