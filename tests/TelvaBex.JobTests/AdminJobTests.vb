Imports System.Reflection
Imports System.Windows.Forms
Imports TelvaBex

' Administration jobs as a signed-in admin runs them, on a company made from the template on the SQL Server stand-in.
Public Class AdminJobTests
    ''' <summary>Runs act, closing and noting (caption: text) each window it opens, but the screens of the given types.</summary>
    Private Shared Function Boxes(act As Action, ParamArray screens As Type()) As List(Of String)
        Dim before = Application.OpenForms.Cast(Of Form)().ToList()
        Dim target = TryCast(act.Target, Form)
        If target IsNot Nothing Then before.Add(target)
        Dim opened As New List(Of String)
        Using closer As New Timer With {.Interval = 100}
            AddHandler closer.Tick, Sub()
                                        For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(o) Not before.Contains(o) AndAlso Not screens.Contains(o.GetType())).ToList()
                                            Dim text = String.Join(";", f.GetType().GetFields(BindingFlags.Instance Or BindingFlags.NonPublic).Where(Function(x) x.FieldType Is GetType(String)).Select(Function(x) CStr(x.GetValue(f))).Concat(Texts(f)))
                                            opened.Add(f.Text & ": " & CStr(text))
                                            f.Close()
                                        Next
                                    End Sub
            closer.Start()
            act()
            Application.DoEvents()
        End Using
        Return opened
    End Function

    Private Shared Function Texts(c As Control) As IEnumerable(Of String)
        Return c.Controls.Cast(Of Control)().SelectMany(Function(x) {x.Text}.Concat(Texts(x)))
    End Function

    Private Shared Function Find(Of T As Control)(form As Form, name As String) As T
        Dim found = form.Controls.Find(name, True)
        If found.Length <> 1 Then Throw New InvalidOperationException(form.Name & " has no " & name & (If(form.IsDisposed, " (closed)", "")))
        Return CType(found(0), T)
    End Function

    Private Shared Sub Click(form As Form, name As String)
        Find(Of Button)(form, name).PerformClick()
    End Sub

    <Fact>
    Public Sub SettingsSavedInTheSettingsScreenAreReadBackAndSetTheStatementsStart()
        SignedInCompany.Ensure()
        Dim setting As New FrmSetting()
        Dim shown = Boxes(AddressOf setting.Show)
        Assert.False(setting.IsDisposed, String.Join(" | ", shown))
        Dim year = Find(Of DevExpress.XtraEditors.DateEdit)(setting, "YearStartDate")
        Dim start = year.EditValue
        year.EditValue = Nothing
        Assert.Contains(Boxes(Sub() Click(setting, "btn_save")), Function(b) b.Contains("العام المالي"))
        ' A year starting a month later, and the gift option turned over.
        Dim later = CDate(start).AddMonths(1)
        year.EditValue = later
        Dim gift = Find(Of DevExpress.XtraEditors.ToggleSwitch)(setting, "AllowGift")
        Dim wanted = Not gift.IsOn
        gift.IsOn = wanted
        Dim saved = Boxes(Sub() Click(setting, "btn_save"))
        setting.Close()
        setting = New FrmSetting()
        Boxes(AddressOf setting.Show)
        Assert.True(wanted = Find(Of DevExpress.XtraEditors.ToggleSwitch)(setting, "AllowGift").IsOn, String.Join(" | ", saved))
        Assert.Equal(later, CDate(Find(Of DevExpress.XtraEditors.DateEdit)(setting, "YearStartDate").EditValue))
        ' The account statement opened from the ribbon (behind the licence) starts at the year start saved.
        Dim answer = GetType(FrmLogin).Assembly.GetType("TelvaBex.GlobalVariables", True).GetField("ReferenceLicenceAnswer")
        answer.SetValue(Nothing, New Func(Of String, Boolean?)(Function(tag) True))
        Try
            Using main As New FrmMain()
                shown = Boxes(AddressOf CType(Member(main, "BarTreeHaraka"), DevExpress.XtraBars.BarItem).PerformClick, GetType(FrmTreeHaraka))
                Dim statement = Application.OpenForms.OfType(Of FrmTreeHaraka)().SingleOrDefault()
                Assert.True(statement IsNot Nothing, String.Join(" | ", shown))
                Assert.Equal(later, CDate(Find(Of DevExpress.XtraEditors.DateEdit)(statement, "FromDate").EditValue))
                statement.Close()
            End Using
        Finally
            answer.SetValue(Nothing, Nothing)
        End Try
        ' The settings go back as they were.
        Find(Of DevExpress.XtraEditors.DateEdit)(setting, "YearStartDate").EditValue = start
        Find(Of DevExpress.XtraEditors.ToggleSwitch)(setting, "AllowGift").IsOn = Not wanted
        Boxes(Sub() Click(setting, "btn_save"))
        setting.Close()
    End Sub

    <Fact>
    Public Sub FreeQueryChangesAndShowsTheCompanysRows()
        SignedInCompany.Ensure()
        Dim query As New FrmQuery()
        Boxes(AddressOf query.Show)
        Assert.Contains(Boxes(Sub() Click(query, "btn_ok")), Function(b) b.StartsWith("Query"))
        Find(Of Control)(query, "QueryText").Text = "UPDATE TblProgSetting SET AdminNote = N'from the query screen'"
        Dim ran = Boxes(Sub() Click(query, "btn_ok"))
        Find(Of Control)(query, "QueryText").Text = "SELECT AdminNote FROM TblProgSetting"
        ran.AddRange(Boxes(Sub() Click(query, "btn_ok")))
        Dim view = CType(query.GetType().GetProperty("GridView1", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(query), DevExpress.XtraGrid.Views.Grid.GridView)
        Assert.True(view.RowCount > 0, String.Join(" | ", ran))
        Assert.Equal("from the query screen", CStr(view.GetRowCellValue(0, "AdminNote")))
        query.Close()
    End Sub
    ''' <summary>Signs a user in through FrmLogin as the startup coordinator opens it.</summary>
    Private Shared Function SignIn(user As String, password As String) As List(Of String)
        ' On the company's settings as the company screen keeps them (an earlier test may have reloaded them).
        SignedInCompany.ConnectionSettings(SignedInCompany.Ensure())
        Using login As New FrmLogin() With {.UseAtomicStartup = True, .ReturnToCompanySelectionOnCancel = True}
            Noting(login, AddressOf login.Show)
            login.Controls.Find("UserNo", True).Single().Text = user
            login.Controls.Find("UserPass", True).Single().Text = password
            Dim shown = Noting(login, Sub() Click(login, "BtnEnter"))
            shown.Add(login.DialogResult.ToString())
            Return shown
        End Using
    End Function

    <Fact>
    Public Sub UserOfAGroupWithFewerPermissionsSignsInWithoutTheSecurityScreen()
        SignedInCompany.Ensure()
        Dim answer = GetType(FrmLogin).Assembly.GetType("TelvaBex.GlobalVariables", True).GetField("ReferenceLicenceAnswer")
        answer.SetValue(Nothing, New Func(Of String, Boolean?)(Function(tag) True))
        Dim flags = BindingFlags.Instance Or BindingFlags.NonPublic
        Try
            Dim security As New FrmSecurity()
            Boxes(AddressOf security.Show)
            Find(Of Control)(security, "GroupName").Text = "Limited"
            ' The settings page (its module), its settings group and screen only, as a tick in their cells sets them (Access and Allowed).
            For Each row As DataRow In CType(GetType(FrmSecurity).GetField("PermissionTreeData", flags).GetValue(security), DataTable).Rows
                If {"module.settings.access", "settings.section.settings.access", "settings.system.access"}.Contains(row("AccessKey").ToString()) Then row("Access") = True : row("Allowed") = True
            Next
            Dim saved = Boxes(Sub() Click(security, "BtnSave"))
            Assert.True(Val(Find(Of Control)(security, "GroupNo").Text) > 0, String.Join(" | ", saved) & CStr(GetType(FrmSecurity).GetField("SaveSecurityGroupPriorCode", flags).GetValue(security)))
            Boxes(Sub() Click(security, "btn_add_user"), GetType(FrmUser))
            Dim card = Application.OpenForms.OfType(Of FrmUser)().Single()
            Find(Of Control)(card, "UserName").Text = "Clerk"
            Find(Of Control)(card, "UserPassword").Text = "11"
            saved = Boxes(Sub() Click(card, "BtnSave"))
            Dim clerk = Find(Of Control)(card, "UserNo").Text
            card.Close()
            security.Close()
            Assert.True(Val(clerk) > 1, String.Join(" | ", saved))
            Using connection As New SqlClient.SqlConnection(CType(SignedInCompany.Session("OBJ"), SilaDataAccess).SQLconn.ConnectionString)
                connection.Open()
                Dim granted As New SqlClient.SqlCommand("SELECT STRING_AGG(PermissionKey,N',') FROM dbo.TblSecurityPermission p JOIN dbo.TblUser u ON u.GroupNo=p.GroupNo WHERE u.UserNo=@user AND p.IsAllowed=1 AND p.PermissionKey LIKE N'%settings.%'", connection)
                granted.Parameters.AddWithValue("@user", CLng(clerk))
                Assert.Equal({"module.settings.access", "settings.section.settings.access", "settings.system.access"}, CStr(granted.ExecuteScalar()).Split(","c).OrderBy(Function(k) k))
            End Using
            Dim signedIn = SignIn(clerk, "11")
            Try
                Assert.True(signedIn.Last() = "OK", String.Join(" | ", signedIn))
                Assert.Equal(clerk, CStr(SignedInCompany.Session("User")))
                Using main As New FrmMain()
                    Noting(main, AddressOf main.Show)
                    GetType(FrmMain).GetMethod("PrepareCriticalUserServicesBeforeDisplay", flags).Invoke(main, Nothing)
                    Dim shell = main.ApplyAuthenticatedShellForLoginAsync(VelratoMainShellModeResolver.Resolve())
                    While Not shell.IsCompleted : Application.DoEvents() : End While
                    shell.GetAwaiter().GetResult()
                    Dim item = Function(name As String) CType(GetType(FrmMain).GetProperty(name, flags).GetValue(main), DevExpress.XtraBars.BarItem).Visibility
                    Assert.Equal(DevExpress.XtraBars.BarItemVisibility.Never, item("BarSecurity"))
                    Assert.Equal(DevExpress.XtraBars.BarItemVisibility.Always, item("BarSetting"))
                End Using
            Finally
                signedIn = SignIn(SignedInCompany.AdminUser, SignedInCompany.AdminPassword)
                Assert.True(signedIn.Last() = "OK", String.Join(" | ", signedIn))
            End Try
        Finally
            answer.SetValue(Nothing, Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub BackupTakenInTheBackupScreenRestoresAsAnotherCompany()
        Dim database = SignedInCompany.Ensure()
        SignedInCompany.ConnectionSettings(database)
        Dim folder = IO.Path.Combine(IO.Path.GetTempPath(), "backup-" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(folder)
        Dim file = IO.Path.Combine(folder, "company.bak")
        ' The backup screen on the signed-in company: its backup button, then the copy restored as another company.
        Dim backup As New FrmBackup()
        Boxes(AddressOf backup.Show)
        ' The server's folder is asked for (the stand-in names no machine): the path is typed and OK pressed; other boxes are noted and closed.
        Dim shown As New List(Of String)
        Using filler As New Timer With {.Interval = 100}
            AddHandler filler.Tick, Sub()
                                        For Each box In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal).ToList()
                                            Dim edit = Descendants(box).OfType(Of TextBox)().FirstOrDefault()
                                            shown.Add(box.Text & ": " & String.Join(";", Texts(box)))
                                            If edit IsNot Nothing Then
                                                edit.Text = file
                                                box.DialogResult = DialogResult.OK
                                            Else
                                                box.Close()
                                            End If
                                        Next
                                    End Sub
            filler.Start()
            Find(Of Button)(backup, "btn_Backup").PerformClick()
            Application.DoEvents()
        End Using
        backup.Close()
        ' The screen's backup service writes the copy under a name of its own in the folder given.
        Dim written = IO.Directory.GetFiles(folder, "*.bak")
        Assert.True(written.Length = 1, String.Join(" | ", shown) & CStr(SignedInCompany.Session("ERR")))
        Dim port = Environment.GetEnvironmentVariable("SQLSERVER_PORT")
        Dim company = "Data Source=127.0.0.1" & If(port Is Nothing, "", "," & port) & ";User ID=sa;Password=Telva.Local1;Initial Catalog=" & database
        Dim copy = database & "B"
        VelratoPortableRestoreService.Restore(company, written(0), copy, "Restored", False, "A_TelvaBex")
        Using connection As New SqlClient.SqlConnection(New SqlClient.SqlConnectionStringBuilder(company) With {.InitialCatalog = copy}.ConnectionString)
            connection.Open()
            Assert.Equal("المدير", CStr(New SqlClient.SqlCommand("SELECT UserName FROM dbo.TblUser WHERE UserNo=1", connection).ExecuteScalar()))
        End Using
        Using connection As New SqlClient.SqlConnection(company)
            connection.Open()
            Call New SqlClient.SqlCommand("USE master; DROP DATABASE [" & copy & "]", connection).ExecuteNonQuery()
        End Using
        IO.Directory.Delete(folder, True)
    End Sub

    <Fact>
    Public Sub AssistantRequestGoesToTheCloudServiceTheSettingNames()
        SignedInCompany.Ensure()
        Dim program = GetType(FrmLogin).Assembly
        Dim cloud = program.GetType("TelvaBex.SilaCloudRuntime", True)
        cloud.GetMethod("Initialize").Invoke(Nothing, Nothing)
        Dim binding = CType(cloud.GetField("_binding", BindingFlags.Static Or BindingFlags.NonPublic).GetValue(Nothing), VelratoCloudBinding)
        Dim was = binding.ServiceUrl
        ' No company key: the assistant's route is the cloud service of the company's binding; here this machine, where nothing answers.
        binding.ServiceUrl = "https://127.0.0.1:9/"
        Try
            Dim body = Newtonsoft.Json.Linq.JObject.Parse("{""model"":""m"",""max_tokens"":10,""messages"":[{""role"":""user"",""content"":""x""}]}")
            Dim sent = CType(program.GetType("TelvaBex.SilaAiClaudeClient", True).GetMethod("SendAsync", BindingFlags.Static Or BindingFlags.NonPublic).Invoke(Nothing, {body, Nothing, Threading.CancellationToken.None, Nothing}), Threading.Tasks.Task)
            Assert.True(sent.Wait(60000))
            Dim result = sent.GetType().GetProperty("Result").GetValue(sent)
            Dim value = Function(name As String) CStr(result.GetType().GetProperty(name).GetValue(result))
            Assert.True(value("Route") = "gateway" AndAlso value("ErrorCode") = "network", value("Route") & " " & value("ErrorCode") & " " & value("Text"))
        Finally
            binding.ServiceUrl = was
        End Try
    End Sub

    <Fact>
    Public Sub ReportRunInTheStudioPreviewsTheCompanysRows()
        SignedInCompany.Ensure()
        ' The studio is the Sila product's: the product as the company screen sets it for such a company, only inside the test.
        Dim product = GetType(FrmMain).Assembly.GetType("TelvaBex.TelvaBexModule", True).GetField("SystemTypeName"), was = product.GetValue(Nothing)
        product.SetValue(Nothing, SignedInCompany.Session("VelratoName"))
        ' Sila Web on: its schema, with the studio's library, as turning it on installs it.
        Dim company = CType(SignedInCompany.Session("OBJ"), SilaDataAccess).SQLconn.ConnectionString
        Call New SilaWebRepository(company, 0).Install()
        ' A balanced entry of two lines (taken out again at the end).
        Dim entry As New SqlClient.SqlCommand("DECLARE @q bigint; INSERT dbo.TblQaidNo (DocumentDate, Del, DocumentWait) VALUES (@day, 0, 0); SET @q = SCOPE_IDENTITY(); " &
            "INSERT dbo.TblQaid (QaidID, TreeID, ma, da, Note, Del, DocumentWait) SELECT TOP (1) @q, TreeID, 10, 0, @note, 0, 0 FROM dbo.TblTree ORDER BY TreeID; " &
            "INSERT dbo.TblQaid (QaidID, TreeID, ma, da, Note, Del, DocumentWait) SELECT TOP (1) @q, TreeID, 0, 10, @note, 0, 0 FROM dbo.TblTree ORDER BY TreeID DESC; SELECT @q", New SqlClient.SqlConnection(company))
        entry.Parameters.AddWithValue("@day", Date.Today)
        entry.Parameters.AddWithValue("@note", "Studio preview line")
        entry.Connection.Open()
        Dim qaid = entry.ExecuteScalar()
        Dim main As New FrmMain()
        Try
            Dim shown = Boxes(AddressOf CType(Member(main, "BarReportStudio"), DevExpress.XtraBars.BarItem).PerformClick, GetType(FrmSilaStudio))
            Dim studio = Application.OpenForms.OfType(Of FrmSilaStudio)().SingleOrDefault()
            Assert.True(studio IsNot Nothing, String.Join(" | ", shown))
            Dim until = Now.AddSeconds(60)
            While CBool(Member(studio, "busy")) AndAlso Now < until : Application.DoEvents() : Threading.Thread.Sleep(20) : End While
            Dim failure = CType(Member(studio, "loadFailure"), Exception)
            Assert.True(failure Is Nothing, String.Join(" | ", shown) & If(failure Is Nothing, "", failure.ToString()))
            ' The catalog (with the library's sharing list, asked for the admin) lists the ready reports on the company.
            Dim ready = CType(Member(studio, "readyRows"), DataTable)
            Assert.Contains("ميزان المراجعة", ready.Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("title"))))
            ' The journal lines source chosen in «تقارير جاهزة» and run: a posted entry's lines, written into the company, come back.
            CType(Member(studio, "Tabs"), DevExpress.XtraTab.XtraTabControl).SelectedTabPage = CType(Member(studio, "ReadyPage"), DevExpress.XtraTab.XtraTabPage)
            Dim view = CType(Member(studio, "ReadyView"), DevExpress.XtraGrid.Views.Grid.GridView)
            ' Run with no report chosen: the studio's own message.
            view.FocusedRowHandle = DevExpress.XtraGrid.GridControl.InvalidRowHandle
            CType(Member(studio, "RunButton"), Button).PerformClick()
            Assert.Equal("حدد تقريرًا من القائمة أولًا.", CType(Member(studio, "StatusLabel"), Control).Text)
            view.FocusedRowHandle = view.GetRowHandle(ready.Rows.IndexOf(ready.Select("title = 'سطور القيود'").First()))
            CType(Member(studio, "RunButton"), Button).PerformClick()
            until = Now.AddSeconds(60)
            While (CBool(Member(studio, "busy")) OrElse Member(studio, "currentRun") Is Nothing) AndAlso Member(studio, "lastFailure") Is Nothing AndAlso Now < until : Application.DoEvents() : Threading.Thread.Sleep(20) : End While
            Dim result = CType(Member(studio, "resultTable"), DataTable)
            Assert.True(result IsNot Nothing, CStr(Member(studio, "lastFailure")))
            Assert.Equal(2, result.Select("note = 'Studio preview line'").Length)
        Finally
            For Each f In Application.OpenForms.OfType(Of FrmSilaStudio)().ToList() : f.Close() : Next
            main.Dispose()
            product.SetValue(Nothing, was)
            entry.CommandText = "DELETE dbo.TblQaid WHERE QaidID = @q; DELETE dbo.TblQaidNo WHERE QaidID = @q"
            entry.Parameters.AddWithValue("@q", qaid)
            entry.ExecuteNonQuery()
            entry.Connection.Dispose()
        End Try
    End Sub

    Private Shared Function Descendants(c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control)().SelectMany(Function(x) {x}.Concat(Descendants(x)))
    End Function
End Class
