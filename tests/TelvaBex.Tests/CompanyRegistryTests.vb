Imports System.Configuration
Imports System.Data.SqlClient
Imports TelvaBex

Public Class CompanyRegistryTests
    ' Through the SQL Server that .ci/run starts on this machine (127.0.0.1, login sa): a registry made as the new
    ' company wizard makes it, and a company registered in it, come back in the company screen's list.
    <Fact>
    Public Sub CompanyScreenListsTheCompanyRegisteredInANewRegistry()
        Dim registry = "TestRegistry_" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim master = "Data Source=127.0.0.1;Initial Catalog=master;User ID=sa;password=Telva.Local1;Integrated Security=false"
        Dim settings = CType(GetType(FrmChoseCombany).Assembly.GetType("TelvaBex.My.MySettings", True).GetProperty("Default").GetValue(Nothing), ApplicationSettingsBase)
        Dim names = {"server_name", "name_sa", "pas_sa", "Company_db"}
        Dim saved = names.Select(Function(n) settings(n)).ToList()
        Try
            SilaCompanyRegistryProvisioning.EnsureRegistry(master, registry)
            VelratoCompanyBusinessRegistry.RegisterNewBusiness(New SqlConnectionStringBuilder(master) With {.InitialCatalog = registry}.ConnectionString, "TestCompany_db", "شركة الاختبار")
            settings("server_name") = "127.0.0.1" : settings("name_sa") = "sa" : settings("pas_sa") = "Telva.Local1" : settings("Company_db") = registry
            Using form As New FrmChoseCombany()
                form.show_company(True)
                Dim grid = CType(form.Controls.Find("GridControl1", True).Single(), DevExpress.XtraGrid.GridControl)
                Dim company = CType(grid.DataSource, DataTable).Rows.Cast(Of DataRow)().Single()
                Assert.Equal("شركة الاختبار", company("COMPANY"))
                Assert.Equal("TestCompany_db", company("databasename"))
            End Using
        Finally
            For i = 0 To names.Length - 1 : settings(names(i)) = saved(i) : Next
            SqlConnection.ClearAllPools()
            Using connection As New SqlConnection(master), drop As New SqlCommand("IF DB_ID(N'" & registry & "') IS NOT NULL DROP DATABASE [" & registry & "]", connection)
                connection.Open()
                drop.ExecuteNonQuery()
            End Using
        End Try
    End Sub
End Class
