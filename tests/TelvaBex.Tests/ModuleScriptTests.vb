Imports System.Data.SqlClient
Imports Newtonsoft.Json.Linq
Imports TelvaBex

' The module scripts and templates that the program reads from its own assembly, run where the
' program runs them. The database tests make a new company through the company template on the SQL
' Server replacement (stubs/SqlServer); until the template builds a company there they are skipped.
Public Class ModuleScriptTests
    Private Const NeedsServer As String = "waits until the company template builds a company on the SQL Server replacement"

    ' A new company as the program makes one: an empty database, the template's schema and seeds.
    Private Shared Function NewCompany(name As String) As String
        Dim server = "Data Source=127.0.0.1;User ID=sa;Password=Telva.Local1;Pooling=false;"
        Using c As New SqlConnection(server & "Initial Catalog=master")
            c.Open()
            Using cmd As New SqlCommand("DECLARE @q nvarchar(300)=QUOTENAME(@n), @sql nvarchar(400); IF DB_ID(@n) IS NOT NULL BEGIN SET @sql=N'DROP DATABASE '+@q; EXEC(@sql); END; SET @sql=N'CREATE DATABASE '+@q; EXEC(@sql);", c)
                cmd.Parameters.AddWithValue("@n", name)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        Dim cs = server & "Initial Catalog=" & name
        SilaCompanyTemplate.CreateSchema(cs)
        SilaCompanyTemplate.SeedModules(cs, "admin", "1")
        Return cs
    End Function

    Private Shared Function Scalar(cs As String, sql As String, Optional sheet As Long = 0) As Object
        Using c As New SqlConnection(cs), cmd As New SqlCommand(sql, c)
            cmd.Parameters.AddWithValue("@sheet", sheet)
            c.Open()
            Return cmd.ExecuteScalar()
        End Using
    End Function

    <Fact(Skip:=NeedsServer)>
    Public Sub StoreInstallBuildsTheStoreAndItsConnectorContract()
        Dim cs = NewCompany("dbVelratoStoreTest")
        ' The store runs under the Velrato product, which the company chooser sets for such a company.
        GetType(VelratoStoreRepository).Assembly.GetType("TelvaBex.TelvaBexModule").GetField("SystemTypeName").SetValue(Nothing, "Velrato")
        Dim repo As New VelratoStoreRepository(cs, 0)
        repo.Install()
        repo.Install()
        Using c = repo.Open()
            Assert.True(VelratoStoreRepository.Ready(c))
            Assert.True(VelratoStoreRepository.HasV2(c))
            Assert.True(VelratoStoreRepository.ContractCurrent(c))
            Assert.Equal("اختر مخزن المتجر (الخطوة 1)", VelratoStoreRepository.FirstEnableBlocker(c, Nothing))
        End Using
    End Sub

    <Fact(Skip:=NeedsServer)>
    Public Sub OpeningCrmInstallsItsTablesWithATeamAndTheCollectionActivity()
        Dim cs = NewCompany("dbCrmTest")
        Dim crm As New SilaCrmService(cs, 0)
        crm.EnsureReadyForUse()
        Assert.True(crm.Installed())
        Dim lookups = crm.List("Lookup").AsEnumerable()
        Assert.Contains(lookups, Function(r) CStr(r("Kind")) = "Team")
        Assert.Contains(lookups, Function(r) CStr(r("Kind")) = "Activity" AndAlso CStr(r("Name")) = "تحصيل")
    End Sub

    <Fact(Skip:=NeedsServer)>
    Public Sub JournalNumbersComeFromTheSheetsNumberTable()
        Dim cs = NewCompany("dbQaidNumberTest")
        Dim sheet = CLng(Scalar(cs, "SELECT TOP(1) SheetID FROM dbo.TblSheet WHERE ISNULL(Del,0)<>1 AND ISNULL(TblNoName,N'')<>N'' ORDER BY SheetID"))
        Dim table = CStr(Scalar(cs, "SELECT LTRIM(RTRIM(TblNoName)) FROM dbo.TblSheet WHERE SheetID=@sheet", sheet))
        Using c As New SqlConnection(cs)
            c.Open()
            Using s = GetType(HospitalBootstrapService).Assembly.GetManifestResourceStream("TelvaBex.SilaQaidNumberAllocator.sql"), r As New IO.StreamReader(s), install As New SqlCommand(r.ReadToEnd(), c)
                install.ExecuteNonQuery()
            End Using
            Dim numbers As New List(Of Long)
            For i = 1 To 2
                Using cmd As New SqlCommand("dbo.SilaQaidAllocateNumber", c) With {.CommandType = CommandType.StoredProcedure}
                    cmd.Parameters.Add("@DocumentType", SqlDbType.BigInt).Value = sheet
                    cmd.Parameters.Add("@NumberTableName", SqlDbType.NVarChar, 128).Value = table
                    cmd.Parameters.Add("@SaveUser", SqlDbType.BigInt).Value = 1L
                    cmd.Parameters.Add("@AllocatedNumber", SqlDbType.BigInt).Direction = ParameterDirection.Output
                    cmd.ExecuteNonQuery()
                    numbers.Add(CLng(cmd.Parameters("@AllocatedNumber").Value))
                End Using
            Next
            Assert.Equal(numbers(0) + 1, numbers(1))
            Assert.Equal(numbers(1), CLng(Scalar(cs, "SELECT MAX(QaidMalyID) FROM dbo.[" & table & "] WHERE SaveUser=1")))
        End Using
    End Sub

    <Fact(Skip:=NeedsServer)>
    Public Sub PharmacyImportAddsTheCatalogueOnce()
        Dim cs = NewCompany("dbPharmacyTest")
        Assert.True(HospitalPharmacyImportService.Preview(cs).Success)
        Dim first = HospitalPharmacyImportService.Apply(cs, 1)
        Assert.True(first.Success, first.Message)
        Assert.Equal(8, first.PharmacyItems)
        Assert.True(HospitalPharmacyImportService.GetState(cs).AlreadyImported)
        Assert.Equal(8, HospitalPharmacyImportService.Apply(cs, 1).PharmacyItems)
    End Sub

    <Fact(Skip:=NeedsServer)>
    Public Sub NewMedicalCompanyGetsItsBaseClinics()
        Dim cs = NewCompany("dbHospitalTest")
        Scalar(cs, "UPDATE dbo.TblProgSetting SET SystemType=6")
        Dim result = HospitalBootstrapService.Apply(cs, False, 1)
        Assert.True(result.Success, result.Message)
        Assert.Equal(9, result.CreatedClinics)
        Assert.True(HospitalBootstrapService.GetState(cs).BaseReady)
    End Sub

    <Fact>
    Public Sub HospitalTemplatesPassTheirLoadChecks()
        Assert.Equal(1604, HospitalBootstrapService.LoadTemplate().Items.Count)
        Assert.Equal(36, HospitalBootstrapService.LoadSupplementalTemplate().Items.Count)
        ' Every packaged analysis has a report group, or the catalogue import stops.
        For Each item In HospitalBootstrapService.LoadTemplate().Items.Concat(HospitalBootstrapService.LoadSupplementalTemplate().Items).Where(Function(i) i.Kind = "Lab")
            Assert.NotEqual("", LabReportGroupService.DefaultGroup(item.Key))
        Next
    End Sub

    <Fact>
    Public Sub PharmacyScriptCarriesItsBatchKeyAndTargetRow()
        Dim script = HospitalPharmacyImportService.ReadScript()
        Assert.Matches("^PHARM1-[0-9A-F]{8,}$", HospitalPharmacyImportService.BatchKey(script))
        Assert.Contains("VALUES (N'dbX', N'", HospitalPharmacyImportService.PatchTarget(script, "dbX"))
        Assert.True(HospitalPharmacyImportService.SplitBatches(script).Count >= 3)
    End Sub

    <Fact>
    Public Sub AssistantFindsHowTheSystemWorks()
        Dim answer = SilaAiKnowledge.Tool().Handler(Nothing, New JObject From {{"query", "إيصال قبض"}}).Result
        Assert.True(answer.RowCount > 0)
        Assert.Contains("طريقة عمل سيلا", answer.TextForModel)
        Assert.Contains("سيلا AI", VelratoAiEngine.StaticPrompt())
    End Sub
End Class
