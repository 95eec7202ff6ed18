Imports System.Data.SqlClient
Imports System.Reflection
Imports TelvaBex

' The Sila Web schema (with its add-ons) and the document-classification scripts, run where the
' program runs them, on a new company made from the company template on the SQL Server replacement
' (stubs/SqlServer). The classification test is skipped until the replacement takes what its row filter needs.
Public Class WebScriptTests
    Implements IDisposable
    Private ReadOnly _product As Object = SignedInCompany.Session("SystemTypeName")

    ' The product that NewCompany sets goes back, so the later tests run under the signed-in company's.
    Public Sub Dispose() Implements IDisposable.Dispose
        GetType(SilaWebRepository).Assembly.GetType("TelvaBex.TelvaBexModule").GetField("SystemTypeName").SetValue(Nothing, _product)
    End Sub

    ' A new company as the program makes one, under the system for which Sila Web is on.
    Private Shared Function NewCompany(name As String) As String
        Dim server = "Data Source=127.0.0.1" & If(Environment.GetEnvironmentVariable("SQLSERVER_PORT") Is Nothing, "", "," & Environment.GetEnvironmentVariable("SQLSERVER_PORT")) & ";User ID=sa;Password=Telva.Local1;Pooling=false;"
        Using c As New SqlConnection(server & "Initial Catalog=master"), cmd As New SqlCommand("DECLARE @q nvarchar(300)=QUOTENAME(@n),@s nvarchar(max); SET @s=CASE WHEN DB_ID(@n) IS NULL THEN N'' ELSE N'DROP DATABASE '+@q+N'; ' END+N'CREATE DATABASE '+@q; EXEC(@s);", c)
            cmd.Parameters.AddWithValue("@n", name)
            c.Open()
            cmd.ExecuteNonQuery()
        End Using
        Dim cs = server & "Initial Catalog=" & name
        SilaCompanyTemplate.CreateSchema(cs)
        SilaCompanyTemplate.SeedModules(cs, "admin", "1")
        Dim program = GetType(SilaWebRepository).Assembly.GetType("TelvaBex.TelvaBexModule")
        program.GetField("SystemTypeName").SetValue(Nothing, program.GetField("VelratoName").GetValue(Nothing))
        Return cs
    End Function

    <Fact>
    Public Sub WorkerUpkeepBringsAnOlderWebContractToTheOneTheSyncCentreReads()
        Dim cs = NewCompany("dbSilaWebTest")
        Dim repo As New SilaWebRepository(cs, 0)
        repo.Install()
        ' A company left on another contract: the service's upkeep, on the main device, applies this one.
        Using c As New SqlConnection(cs), cmd As New SqlCommand("EXEC sys.sp_updateextendedproperty @name=N'SilaWebContractSha256',@value=N'0',@level0type=N'SCHEMA',@level0name=N'sila_web'", c)
            c.Open()
            cmd.ExecuteNonQuery()
        End Using
        Dim program = GetType(SilaWebRepository).Assembly
        Dim mainDevice = program.GetType("TelvaBex.SilaWebMainDeviceGate").GetField("TestView", BindingFlags.Static Or BindingFlags.NonPublic)
        mainDevice.SetValue(Nothing, Activator.CreateInstance(program.GetType("TelvaBex.SilaWebMainDeviceView"), True))
        Try
            Assert.Equal("applied", program.GetType("TelvaBex.SilaWebContractUpkeep").GetMethod("RunHeadlessContractUpdate", BindingFlags.Static Or BindingFlags.NonPublic).Invoke(Nothing, {cs, False}))
        Finally
            mainDevice.SetValue(Nothing, Nothing)
        End Try
        Assert.Equal(SilaWebRepository.ScriptHash(SilaWebRepository.SchemaScript()), repo.InstalledContractHash())
        ' The branch-scope add-ons ran with it.
        Assert.Equal(1, Convert.ToInt32(repo.Read("SELECT CASE WHEN OBJECT_ID(N'sila_web.v1_financial_scope') IS NOT NULL AND OBJECT_ID(N'sila_web.report_studio_library',N'P') IS NOT NULL THEN 1 ELSE 0 END").Rows(0)(0)))
        Dim snapshot = New SilaWebSyncCenterService(cs, 0).LoadSnapshot(New SilaWebSyncFilter(), 7)
        Assert.Equal("", snapshot.SchemaMessage)
        Assert.Equal(1, snapshot.Worker.Rows.Count)
        Assert.Equal(0, snapshot.Requests.Rows.Count)
    End Sub

    <Fact>
    Public Sub WebUpgradeLeavesACompanyWithoutTheClassificationSwitchUntouched()
        Dim cs = NewCompany("dbWebNoClassificationTest")
        ' A company from before document classification: its settings have no switch column.
        Using c As New SqlConnection(cs), cmd As New SqlCommand("ALTER TABLE dbo.TblProgSetting DROP COLUMN DocumentClassificationEnabled", c)
            c.Open()
            cmd.ExecuteNonQuery()
        End Using
        Dim repo As New SilaWebRepository(cs, 0)
        repo.Install()
        Assert.Equal(SilaWebRepository.ScriptHash(SilaWebRepository.SchemaScript()), repo.InstalledContractHash())
        Assert.True(IsDBNull(repo.Read("SELECT COL_LENGTH(N'dbo.TblProgSetting',N'DocumentClassificationEnabled')").Rows(0)(0)))
    End Sub

    <Fact>
    Public Sub SignInWithLabelsInstallsTheClassificationScripts()
        Dim cs = NewCompany("dbClassificationTest")
        Call New SilaWebRepository(cs, 0).Install()
        Dim engine = GetType(SilaWebRepository).Assembly.GetType("TelvaBex.SilaDocumentClassificationEngine")
        Dim reason = engine.GetMethod("TryEngage", BindingFlags.Static Or BindingFlags.NonPublic).Invoke(Nothing, {cs})
        Assert.True(reason Is Nothing, CStr(reason) & " " & Convert.ToString(engine.GetProperty("LastFailure", BindingFlags.Static Or BindingFlags.NonPublic).GetValue(Nothing)))
        ' The next sign-in finds the installed contract current and runs nothing again.
        GetType(SilaWebRepository).Assembly.GetType("TelvaBex.SilaDocumentClassificationSchema").GetMethod("EnsureInstalled", BindingFlags.Static Or BindingFlags.NonPublic).Invoke(Nothing, {cs})
        Using c As New SqlConnection(cs), cmd As New SqlCommand("SELECT CASE WHEN OBJECT_ID(N'dbo.fnSilaDocumentClassificationAllowed',N'IF') IS NOT NULL AND OBJECT_ID(N'sila_web.SilaRefreshClassificationSessions',N'P') IS NOT NULL THEN 1 ELSE 0 END", c)
            c.Open()
            Assert.Equal(1, CInt(cmd.ExecuteScalar()))
        End Using
    End Sub
End Class
