Partial Public NotInheritable Class VelratoConnectionSettings

    ''' <summary>The company database a connection works on: a stored branch copy answers for its company, any other connection for its own catalog.</summary>
    Public Shared Function DatabaseOf(connectionString As String) As String
        Dim catalog = New SqlClient.SqlConnectionStringBuilder(If(connectionString, String.Empty)).InitialCatalog
        If VelratoBranchProfileStore.HasAny() Then
            Dim profile = VelratoBranchProfileStore.ListAll().FirstOrDefault(Function(p) String.Equals(p.Database, catalog, StringComparison.OrdinalIgnoreCase))
            If profile IsNot Nothing Then Return profile.CompanyDatabase
        End If
        Return catalog
    End Function
End Class
