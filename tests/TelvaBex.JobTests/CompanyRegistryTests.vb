Imports System.Configuration
Imports System.Data.SqlClient
Imports TelvaBex

Public Class CompanyRegistryTests
    ' The SQL Server that .ci/run starts on this machine (127.0.0.1, login sa).
    Private Const Master = "Data Source=127.0.0.1;Initial Catalog=master;User ID=sa;password=Telva.Local1;Integrated Security=false"

    ' A registry made as the new company wizard makes it, and a company registered in it, come back in the company
    ' screen's list.
    <Fact>
    Public Sub CompanyScreenListsTheCompanyRegisteredInANewRegistry()
        Dim registry = "TestRegistry_" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Try
            SilaCompanyRegistryProvisioning.EnsureRegistry(Master, registry)
            VelratoCompanyBusinessRegistry.RegisterNewBusiness(New SqlConnectionStringBuilder(Master) With {.InitialCatalog = registry}.ConnectionString, "TestCompany_db", "شركة الاختبار")
            Dim company = ShowCompanies(registry).Grid.Rows.Cast(Of DataRow)().Single()
            Assert.Equal("شركة الاختبار", company("COMPANY"))
            Assert.Equal("TestCompany_db", company("databasename"))
        Finally
            SqlConnection.ClearAllPools()
            Using connection As New SqlConnection(Master), drop As New SqlCommand("IF DB_ID(N'" & registry & "') IS NOT NULL DROP DATABASE [" & registry & "]", connection)
                connection.Open()
                drop.ExecuteNonQuery()
            End Using
        End Try
    End Sub

    ' A registry database that the server confirms absent (error 4060, then the check in master) is an empty list
    ' with the screen's own hint, not a failure.
    <Fact>
    Public Sub CompanyScreenShowsAnEmptyListWhenTheRegistryIsAbsent()
        Dim shown = ShowCompanies("TestRegistry_" & Guid.NewGuid().ToString("N").Substring(0, 8))
        Assert.Equal(0, shown.Grid.Rows.Count)
        Assert.StartsWith("لا يوجد سجل أنشطة على هذا الخادم بعد", shown.Status)
    End Sub

    ''' <summary>The company screen's list and status with the connection settings pointing at the registry (put back after).</summary>
    Private Shared Function ShowCompanies(registry As String) As (Grid As DataTable, Status As String)
        Dim settings = CType(GetType(FrmChoseCombany).Assembly.GetType("TelvaBex.My.MySettings", True).GetProperty("Default").GetValue(Nothing), ApplicationSettingsBase)
        Dim names = {"server_name", "name_sa", "pas_sa", "Company_db"}
        Dim saved = names.Select(Function(n) settings(n)).ToList()
        Try
            settings("server_name") = "127.0.0.1" : settings("name_sa") = "sa" : settings("pas_sa") = "Telva.Local1" : settings("Company_db") = registry
            Using form As New FrmChoseCombany()
                form.show_company(True)
                Dim grid = CType(form.Controls.Find("GridControl1", True).Single(), DevExpress.XtraGrid.GridControl)
                Return (CType(grid.DataSource, DataTable), form.Controls.Find("ResidentStartupStatus", True).Single().Text)
            End Using
        Finally
            For i = 0 To names.Length - 1 : settings(names(i)) = saved(i) : Next
        End Try
    End Function
End Class
