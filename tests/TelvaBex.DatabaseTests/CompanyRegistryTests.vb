Imports System.Configuration
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports TelvaBex

Public Class CompanyRegistryTests
    ' The SQL Server that .ci/run starts on this machine (127.0.0.1, login sa; start.sh's SQLSERVER_PORT where one is set).
    Private Shared ReadOnly Server As String = "127.0.0.1" & If(Environment.GetEnvironmentVariable("SQLSERVER_PORT") Is Nothing, "", "," & Environment.GetEnvironmentVariable("SQLSERVER_PORT"))
    Private Shared ReadOnly Master As String = "Data Source=" & Server & ";Initial Catalog=master;User ID=sa;password=Telva.Local1;Integrated Security=false"

    ' A registry made as the new company wizard makes it, and a company registered in it, come back in the company
    ' screen's list.
    <Fact>
    Public Sub CompanyScreenListsTheCompanyRegisteredInANewRegistry()
        Dim company = InNewRegistry(Function(registry) ShowCompanies(registry).Grid).Rows.Cast(Of DataRow)().Single()
        Assert.Equal("شركة الاختبار", company("COMPANY"))
        Assert.Equal("TestCompany_db", company("databasename"))
    End Sub

    ' The company screen's connection settings (its connection screen, saved) point it at a registry, whose company it
    ' then lists.
    <Fact>
    Public Sub ConnectionSettingsSavedFromTheCompanyScreenListTheRegistrysCompanies()
        Dim listed = InNewRegistry(Function(registry) ShowCompanies("TestRegistry_absent", "BtnSQL", Sub(box)
                                                                                                        If TypeOf box Is FrmConnectServer AndAlso box.Tag Is Nothing Then
                                                                                                            box.Tag = "typed"
                                                                                                            box.Controls.Find("ServerName", True).Single().Text = Server
                                                                                                            box.Controls.Find("LoginName", True).Single().Text = "sa"
                                                                                                            box.Controls.Find("LoginPassword", True).Single().Text = "Telva.Local1"
                                                                                                            box.Controls.Find("CompanyDb", True).Single().Text = registry
                                                                                                            CType(box.Controls.Find("BtnSave", True).Single(), Button).PerformClick()
                                                                                                        Else
                                                                                                            box.Close()
                                                                                                        End If
                                                                                                    End Sub).Grid)
        Assert.Equal("TestCompany_db", listed.Rows.Cast(Of DataRow)().Single()("databasename"))
    End Sub

    ' The company screen's edit renames the focused company in the registry (its rename screen, saved), and the list
    ' shows the new name.
    <Fact>
    Public Sub CompanyScreenRenamesTheFocusedCompany()
        Dim renamed = InNewRegistry(Function(registry) ShowCompanies(registry, "BtnEditDB", Sub(box)
                                                                                             If TypeOf box Is Frm_UpdateNameCompany AndAlso box.Tag Is Nothing Then
                                                                                                 box.Tag = "renamed"
                                                                                                 box.Controls.Find("COMPANY", True).Single().Text = "شركة بعد التعديل"
                                                                                                 CType(box.Controls.Find("BtnSave", True).Single(), Button).PerformClick()
                                                                                             Else
                                                                                                 box.Close()
                                                                                             End If
                                                                                         End Sub).Grid)
        Dim company = renamed.Rows.Cast(Of DataRow)().Single()
        Assert.Equal("شركة بعد التعديل", company("COMPANY"))
        Assert.Equal("TestCompany_db", company("databasename"))
    End Sub

    ' The company screen's delete asks first, then takes the focused company off the list.
    <Fact>
    Public Sub CompanyScreenDeletesTheFocusedCompanyAfterAsking()
        Dim asked As New List(Of String)
        Dim left = InNewRegistry(Function(registry) ShowCompanies(registry, "BtnDeleteDB", Sub(box)
                                                                                              asked.Add(box.Text)
                                                                                              box.DialogResult = DialogResult.Yes
                                                                                              box.Close()
                                                                                          End Sub).Grid)
        Assert.Equal({"حذف الشركة"}, asked)
        Assert.Equal(0, left.Rows.Count)
    End Sub

    ' The company screen's refresh lists a company registered since the screen opened, says so, and shows its logo again
    ' in place of the tools (opened for its buttons).
    <Fact>
    Public Sub CompanyScreenRefreshListsACompanyRegisteredSinceItOpenedAndShowsTheLogoAgain()
        Dim context = Threading.SynchronizationContext.Current
        ' The refresh's await goes on on its window thread, as under Application.Run.
        Threading.SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        Try
            Dim shown = InNewRegistry(Function(registry) ShowCompanies(registry, "BtnRefreshCompanies", Sub(box) box.Close(),
                Sub() VelratoCompanyBusinessRegistry.RegisterNewBusiness(New SqlConnectionStringBuilder(Master) With {.InitialCatalog = registry}.ConnectionString, "SecondCompany_db", "الشركة الثانية")))
            Assert.Equal({"SecondCompany_db", "TestCompany_db"}, shown.Grid.Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("databasename"))).OrderBy(Function(n) n))
            Assert.Equal("تم تحديث قائمة الشركات.", shown.Status)
            Assert.True(shown.Logo)
        Finally
            Threading.SynchronizationContext.SetSynchronizationContext(context)
        End Try
    End Sub

    ' The new company wizard stays on its first step, with its own message, while the company's name is empty.
    <Fact>
    Public Sub NewCompanyWizardAsksForTheNameBeforeItsNextStep()
        Using wizard As New FrmNewCompany()
            Noting(wizard, AddressOf wizard.Show)
            wizard.Controls.Find("TXT_NAME", True).Single().Text = ""
            CType(wizard.Controls.Find("NextButton", True).Single(), Button).PerformClick()
            Assert.Equal("اكتب اسم الشركة أولًا.", wizard.Controls.Find("StatusLabel", True).Single().Text)
            Assert.Equal(0, CType(wizard.Controls.Find("Steps", True).Single(), DevExpress.XtraTab.XtraTabControl).SelectedTabPageIndex)
        End Using
    End Sub

    ''' <summary>Runs act on a new registry (made as the new company wizard makes it) that lists one company; the registry is dropped after.</summary>
    Private Shared Function InNewRegistry(Of T)(act As Func(Of String, T)) As T
        Dim registry = "TestRegistry_" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Try
            SilaCompanyRegistryProvisioning.EnsureRegistry(Master, registry)
            VelratoCompanyBusinessRegistry.RegisterNewBusiness(New SqlConnectionStringBuilder(Master) With {.InitialCatalog = registry}.ConnectionString, "TestCompany_db", "شركة الاختبار")
            Return act(registry)
        Finally
            SqlConnection.ClearAllPools()
            Using connection As New SqlConnection(Master), drop As New SqlCommand("IF DB_ID(N'" & registry & "') IS NOT NULL DROP DATABASE [" & registry & "]", connection)
                connection.Open()
                drop.ExecuteNonQuery()
            End Using
        End Try
    End Function

    ' A registry database that the server confirms absent (error 4060, then the check in master) is an empty list
    ' with the screen's own hint, not a failure.
    <Fact>
    Public Sub CompanyScreenShowsAnEmptyListWhenTheRegistryIsAbsent()
        Dim shown = ShowCompanies("TestRegistry_" & Guid.NewGuid().ToString("N").Substring(0, 8))
        Assert.Equal(0, shown.Grid.Rows.Count)
        Assert.StartsWith("لا يوجد سجل أنشطة على هذا الخادم بعد", shown.Status)
    End Sub

    ''' <summary>The company screen's list and status with the connection settings pointing at the registry (put back after).
    ''' With a button: the screen shown (meanwhile run once it is), the button pressed on the focused company and its work
    ''' waited for (the button enabled again), each box it opens given to answer.</summary>
    Private Shared Function ShowCompanies(registry As String, Optional button As String = Nothing, Optional answer As Action(Of Form) = Nothing, Optional meanwhile As Action = Nothing) As (Grid As DataTable, Status As String, Logo As Boolean)
        Dim settings = CType(GetType(FrmChoseCombany).Assembly.GetType("TelvaBex.My.MySettings", True).GetProperty("Default").GetValue(Nothing), ApplicationSettingsBase)
        ' Every setting is kept, as a saved connection screen reloads them all from the file (one read loads them first).
        settings("server_name").ToString()
        Dim saved = settings.PropertyValues.Cast(Of SettingsPropertyValue)().ToDictionary(Function(p) p.Name, Function(p) p.PropertyValue)
        Dim culture = Threading.Thread.CurrentThread.CurrentUICulture
        Try
            settings("server_name") = Server : settings("name_sa") = "sa" : settings("pas_sa") = "Telva.Local1" : settings("Company_db") = registry
            Using form As New FrmChoseCombany()
                If button Is Nothing Then
                    form.show_company(True)
                Else
                    Noting(form, AddressOf form.Show)
                    form.Enabled = True
                    form.Controls.Find("SidebarTools", True).Single().Visible = True
                    Using answering As New Timer With {.Interval = 100}
                        AddHandler answering.Tick, Sub()
                                                       For Each box In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal).ToList() : answer(box) : Next
                                                   End Sub
                        answering.Start()
                        If meanwhile IsNot Nothing Then meanwhile()
                        Dim pressed = CType(form.Controls.Find(button, True).Single(), Button), until = Now.AddSeconds(20)
                        pressed.PerformClick()
                        While Not pressed.Enabled AndAlso Now < until : Application.DoEvents() : Threading.Thread.Sleep(20) : End While
                    End Using
                End If
                Dim grid = CType(form.Controls.Find("GridControl1", True).Single(), DevExpress.XtraGrid.GridControl)
                Return (CType(grid.DataSource, DataTable), form.Controls.Find("ResidentStartupStatus", True).Single().Text, form.Controls.Find("PictureEditLogo", True).Single().Visible AndAlso Not form.Controls.Find("SidebarTools", True).Single().Visible)
            End Using
        Finally
            For Each value In saved : settings(value.Key) = value.Value : Next
            ' A saved connection screen wrote the user's settings file: it gets them back too.
            If button = "BtnSQL" Then settings.Save()
            Threading.Thread.CurrentThread.CurrentUICulture = culture
        End Try
    End Function

    ' A branch's local copy registered with a login secret that begins and ends with a space keeps the secret as
    ' given, so the branch still signs in with it.
    <Fact>
    Public Sub BranchLocalCopyKeepsTheSpacesOfItsLoginSecret()
        Dim company = "TestBranchCopy_" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim companyCs = New SqlConnectionStringBuilder(Master) With {.InitialCatalog = company}.ConnectionString
        Try
            Using connection As New SqlConnection(Master), create As New SqlCommand("CREATE DATABASE [" & company & "]", connection)
                connection.Open()
                create.ExecuteNonQuery()
            End Using
            VelratoBranchLocalCopyRegistry.Register(companyCs, New VelratoBranchLocalCopyEntry With {
                .BranchID = 1, .ServerName = "BRANCH-PC", .DatabaseName = "Branch_db", .LoginName = "branch", .LoginSecret = " Branch Pass1 "})
            Assert.Equal(" Branch Pass1 ", VelratoBranchLocalCopyRegistry.ReadForBranch(companyCs, 1).LoginSecret)
        Finally
            SqlConnection.ClearAllPools()
            Using connection As New SqlConnection(Master), drop As New SqlCommand("IF DB_ID(N'" & company & "') IS NOT NULL DROP DATABASE [" & company & "]", connection)
                connection.Open()
                drop.ExecuteNonQuery()
            End Using
        End Try
    End Sub
End Class
