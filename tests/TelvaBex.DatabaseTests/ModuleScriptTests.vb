' Runs the program's embedded module scripts and templates where the program runs them, each
' database test on a company of its own. A test that needs a database first calls NewCompany,
' which points the shared program settings at the SQL Server, drives the new-company wizard to
' Finish and records the database name. Dispose then writes back the five settings and the product
' type saved at construction and drops every recorded database along with its COMPANY row. xUnit
' makes a new instance for each test and disposes it afterwards, so _saved and _databases belong
' to one test only. The template, script and assistant tests need no database.
Imports System.Data.SqlClient
Imports Newtonsoft.Json.Linq
Imports TelvaBex

' The module scripts and templates that the program reads from its own assembly, run where the
' program runs them. The database tests make a new company with the new-company wizard on the SQL
' Server replacement (stubs/SqlServer); one the replacement can't run yet is skipped with what it lacks.
Public Class ModuleScriptTests
    Implements IDisposable
    ''' <summary>
    ''' The program's default settings object, reached by reflection from its assembly; NewCompany
    ''' writes through it.
    ''' </summary>
    Private Shared ReadOnly Settings As Configuration.ApplicationSettingsBase = CType(GetType(FrmNewCompany).Assembly.GetType("TelvaBex.My.MySettings", True).GetProperty("Default").GetValue(Nothing), Configuration.ApplicationSettingsBase)
    ''' <summary>
    ''' _saved and Dispose match values to keys by position, so their order matters.
    ''' </summary>
    Private Shared ReadOnly Names As String() = {"server_name", "name_sa", "pas_sa", "Company_db", "serverCn"}
    ' The stand-in's port is start.sh's SQLSERVER_PORT where one is set.
    Private Shared ReadOnly Server As String = "127.0.0.1" & If(Environment.GetEnvironmentVariable("SQLSERVER_PORT") Is Nothing, "", "," & Environment.GetEnvironmentVariable("SQLSERVER_PORT"))
    ''' <summary>
    ''' Taken when the test class is constructed, before NewCompany overwrites any key; item i holds
    ''' the value of Names(i).
    ''' </summary>
    Private ReadOnly _saved As List(Of Object) = Names.Select(Function(n) Settings(n)).ToList()
    Private ReadOnly _databases As New List(Of String)
    ''' <summary>
    ''' Saved so Dispose can write it back to the module's SystemTypeName field, which the store
    ''' test changes.
    ''' </summary>
    Private ReadOnly _product As Object = SignedInCompany.Session("SystemTypeName")

    ' The settings and the product go back and each company made is dropped and unregistered.
    Public Sub Dispose() Implements IDisposable.Dispose
        For i = 0 To Names.Length - 1 : Settings(Names(i)) = _saved(i) : Next
        ' Undoes the product the store test sets.
        GetType(FrmNewCompany).Assembly.GetType("TelvaBex.TelvaBexModule", True).GetField("SystemTypeName").SetValue(Nothing, _product)
        ' Closes pooled connections that still hold the test databases, because DROP DATABASE
        ' fails while a session is using the database.
        SqlConnection.ClearAllPools()
        ' The IF guards let a name whose database was never made, or a server with no registry
        ' table, pass without error.
        Using c As New SqlConnection("Data Source=" & Server & ";Initial Catalog=master;User ID=sa;Password=Telva.Local1"), drop As New SqlCommand("IF OBJECT_ID(N'A_TelvaBex.dbo.COMPANY') IS NOT NULL DELETE A_TelvaBex.dbo.COMPANY WHERE databasename = @Name; IF DB_ID(@Name) IS NOT NULL EXEC(N'DROP DATABASE [' + @Name + N']')", c)
            ' A single parameter is reused; only its value changes for each database.
            Dim name = drop.Parameters.Add("@Name", SqlDbType.NVarChar, 128)
            c.Open()
            For Each database In _databases
                name.Value = database
                drop.ExecuteNonQuery()
            Next
        End Using
    End Sub

    ' A new company as the program makes one: the new-company wizard's own Finish (system type 0) on the
    ' replacement, as CompanyTemplateTests does.
    Private Function NewCompany(name As String) As String
        ' The wizard reads these keys, so they must be set before it is created.
        Settings("server_name") = Server : Settings("name_sa") = "sa" : Settings("pas_sa") = "Telva.Local1" : Settings("Company_db") = "A_TelvaBex"
        Settings("serverCn") = "Data Source=" & Server & ";Initial Catalog=master;User ID=sa;Password=Telva.Local1"
        ' The name plus eight hex characters of a new GUID, e.g. "CrmTest" becomes
        ' "CrmTest3f9a1c07", so runs never reuse a database.
        Dim database = name & Guid.NewGuid().ToString("N").Substring(0, 8)
        ' Recorded before the wizard runs, so a half-made database is still dropped.
        _databases.Add(database)
        Using wizard As New FrmNewCompany()
            Noting(wizard, AddressOf wizard.Show)
            wizard.Controls.Find("TXT_NAME", True).Single().Text = name
            wizard.Controls.Find("TXT_DATABASE", True).Single().Text = database
            CType(wizard.Controls.Find("SystemType", True).Single(), DevExpress.XtraEditors.ComboBoxEdit).SelectedIndex = 0
            ' Next leads to the admin account page, whose three fields are filled next.
            CType(wizard.Controls.Find("NextButton", True).Single(), Windows.Forms.Button).PerformClick()
            For Each field As String In {"Txt_UserName", "TXT_PASS", "TxtPassConfirm"}
                ' The password and its confirmation get the same value, so they match.
                wizard.Controls.Find(field, True).Single().Text = If(field = "Txt_UserName", "admin", "Telva.Local1")
            Next
            ' What Noting returns is kept only to explain a failure.
            Dim opened = Noting(wizard, Sub() CType(wizard.Controls.Find("FinishButton", True).Single(), Windows.Forms.Button).PerformClick())
            ' Success means the wizard closed itself. When it stays open, the message carries its
            ' status label and the collected texts; reading the label is skipped if the form is
            ' already disposed.
            Assert.False(wizard.Visible, If(wizard.IsDisposed, "", wizard.Controls.Find("StatusLabel", True).Single().Text & " | " & String.Join(" | ", opened)))
        End Using
        ' Points at the new company database rather than master; the services under test use it.
        Return "Data Source=" & Server & ";User ID=sa;Password=Telva.Local1;Initial Catalog=" & database
    End Function

    Private Shared Function Scalar(cs As String, sql As String, Optional sheet As Long = 0) As Object
        Using c As New SqlConnection(cs), cmd As New SqlCommand(sql, c)
            cmd.Parameters.AddWithValue("@sheet", sheet)
            c.Open()
            Return cmd.ExecuteScalar()
        End Using
    End Function

    <Fact>
    Public Sub StoreInstallBuildsTheStoreAndItsConnectorContract()
        Dim cs = NewCompany("VelratoStoreTest")
        ' The store runs under the Velrato product, which the company chooser sets for such a company.
        GetType(VelratoStoreRepository).Assembly.GetType("TelvaBex.TelvaBexModule").GetField("SystemTypeName").SetValue(Nothing, "Velrato")
        Dim repo As New VelratoStoreRepository(cs, 0)
        repo.Install()
        ' The second Install runs over a store that is already built, so installing must be
        ' repeatable.
        repo.Install()
        Using c = repo.Open()
            Assert.True(VelratoStoreRepository.Ready(c))
            Assert.True(VelratoStoreRepository.HasV2(c))
            Assert.True(VelratoStoreRepository.ContractCurrent(c))
            ' On a freshly installed store with nothing passed, the first blocker must be exactly
            ' this text.
            Assert.Equal("اختر مخزن المتجر (الخطوة 1)", VelratoStoreRepository.FirstEnableBlocker(c, Nothing))
        End Using
    End Sub

    <Fact>
    Public Sub OpeningCrmInstallsItsTablesWithATeamAndTheCollectionActivity()
        Dim cs = NewCompany("CrmTest")
        Dim crm As New SilaCrmService(cs, 0)
        ' The tables are installed on first use; Installed confirms it.
        crm.EnsureReadyForUse()
        Assert.True(crm.Installed())
        Dim lookups = crm.List("Lookup").AsEnumerable()
        Assert.Contains(lookups, Function(r) CStr(r("Kind")) = "Team")
        Assert.Contains(lookups, Function(r) CStr(r("Kind")) = "Activity" AndAlso CStr(r("Name")) = "تحصيل")
    End Sub

    <Fact>
    Public Sub JournalNumbersComeFromTheSheetsNumberTable()
        Dim cs = NewCompany("QaidNumberTest")
        ' The lowest-numbered live sheet whose number table is TblQaidMalyNo.
        Dim sheet = CLng(Scalar(cs, "SELECT TOP(1) SheetID FROM dbo.TblSheet WHERE ISNULL(Del,0)<>1 AND LTRIM(RTRIM(TblNoName))=N'TblQaidMalyNo' ORDER BY SheetID"))
        ' Reads the trimmed table name back through @sheet; it is the table the allocator is
        ' handed.
        Dim table = CStr(Scalar(cs, "SELECT LTRIM(RTRIM(TblNoName)) FROM dbo.TblSheet WHERE SheetID=@sheet", sheet))
        Using c As New SqlConnection(cs)
            c.Open()
            ' The script embedded in the program's assembly installs dbo.SilaQaidAllocateNumber
            ' and runs as one batch.
            Using s = GetType(HospitalBootstrapService).Assembly.GetManifestResourceStream("TelvaBex.SilaQaidNumberAllocator.sql"), r As New IO.StreamReader(s), install As New SqlCommand(r.ReadToEnd(), c)
                install.ExecuteNonQuery()
            End Using
            Dim numbers As New List(Of Long)
            ' Two allocations in a row on the same connection.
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
            ' The numbers must be consecutive, e.g. 41 and then 42.
            Assert.Equal(numbers(0) + 1, numbers(1))
            ' The last number allocated must also be the highest QaidMalyID saved by user 1, so
            ' each allocation leaves a row in the sheet's table.
            Assert.Equal(numbers(1), CLng(Scalar(cs, "SELECT MAX(QaidMalyID) FROM dbo.[" & table & "] WHERE SaveUser=1")))
        End Using
    End Sub

    <Fact>
    Public Sub PharmacyImportAddsTheCatalogueOnce()
        Dim cs = NewCompany("PharmacyTest")
        Assert.True(HospitalPharmacyImportService.Preview(cs).Success)
        Dim first = HospitalPharmacyImportService.Apply(cs, 1)
        Assert.True(first.Success, first.Message)
        Assert.Equal(8, first.PharmacyItems)
        Assert.True(HospitalPharmacyImportService.GetState(cs).AlreadyImported)
        ' After the catalogue is in, a second Apply reports the same eight items, so importing
        ' twice adds nothing.
        Assert.Equal(8, HospitalPharmacyImportService.Apply(cs, 1).PharmacyItems)
    End Sub

    <Fact>
    Public Sub NewMedicalCompanyGetsItsBaseClinics()
        Dim cs = NewCompany("HospitalTest")
        ' The wizard's SaveNewCompanySystemType stores a medical company's type so.
        Scalar(cs, "UPDATE TblProgSetting SET SystemType=6")
        Dim result = HospitalBootstrapService.Apply(cs, False, 1)
        Assert.True(result.Success, result.Message)
        ' Bootstrapping a base medical company creates nine clinics.
        Assert.Equal(9, result.CreatedClinics)
        Assert.True(HospitalBootstrapService.GetState(cs).BaseReady)
    End Sub

    <Fact>
    Public Sub HospitalTemplatesPassTheirLoadChecks()
        ' Fixed item counts of the two packaged templates; editing a template changes them.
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
        ' "PHARM1-" followed by at least eight uppercase hex digits.
        Assert.Matches("^PHARM1-[0-9A-F]{8,}$", HospitalPharmacyImportService.BatchKey(script))
        ' The database name passed in must appear as the first value of a VALUES row.
        Assert.Contains("VALUES (N'dbX', N'", HospitalPharmacyImportService.PatchTarget(script, "dbX"))
        Assert.True(HospitalPharmacyImportService.SplitBatches(script).Count >= 3)
    End Sub

    <Fact>
    Public Sub AssistantFindsHowTheSystemWorks()
        ' The handler is called with no context and a JSON query, and its task is waited on
        ' through Result.
        Dim answer = SilaAiKnowledge.Tool().Handler(Nothing, New JObject From {{"query", "إيصال قبض"}}).Result
        Assert.True(answer.RowCount > 0)
        Assert.Contains("طريقة عمل سيلا", answer.TextForModel)
        Assert.Contains("سيلا AI", VelratoAiEngine.StaticPrompt())
    End Sub
End Class
