Imports System.Windows.Forms
Imports TelvaBex

Public Class StartTests
    ' No registry server answers (the settings name a port where nothing listens, put back after): the company
    ' screen shows an empty list and its own message instead of failing.
    <Fact>
    Public Sub CompanyScreenShowsItsMessageWhenTheRegistryCannotBeReached()
        Dim settings = CType(GetType(FrmChoseCombany).Assembly.GetType("TelvaBex.My.MySettings", True).GetProperty("Default").GetValue(Nothing), Configuration.ApplicationSettingsBase)
        Dim names = {"server_name", "name_sa", "pas_sa"}
        Dim saved = names.Select(Function(n) settings(n)).ToList()
        settings("server_name") = "127.0.0.1,1" : settings("name_sa") = "sa" : settings("pas_sa") = "Telva.Local1"
        Dim boxes As New List(Of String)
        Try
            Using form As New FrmChoseCombany(), closer As New Timer With {.Interval = 200}
                ' A box that opens meanwhile (the load's own message, or an error window) is noted and closed.
                AddHandler closer.Tick, Sub()
                                            For Each box In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal).ToList()
                                                boxes.Add(box.GetType().Name)
                                                box.Close()
                                            Next
                                        End Sub
                closer.Start()
                form.Show()
                Application.DoEvents()
                Assert.DoesNotContain(NameOf(FrmVelratoErrorDetails), boxes)
                form.show_company(True)
                Dim status = form.Controls.Find("ResidentStartupStatus", True).Single()
                Assert.Equal("تعذر تحميل قائمة الشركات. تحقق من إعدادات الاتصال بقاعدة النظام، أو افتح الدعم الفني.", status.Text)
                Dim grid = CType(form.Controls.Find("GridControl1", True).Single(), DevExpress.XtraGrid.GridControl)
                Assert.Equal(0, CType(grid.DataSource, DataTable).Rows.Count)
            End Using
        Finally
            For i = 0 To names.Length - 1 : settings(names(i)) = saved(i) : Next
        End Try
    End Sub

    ' The licence server's host is the shipped ActivationServerHost setting, this machine, not the code's own address.
    <Fact>
    Public Sub ActivationConnectionNamesTheConfiguredHost()
        Dim programModule = GetType(FrmChoseCombany).Assembly.GetType("TelvaBex.TelvaBexModule", True)
        Dim product = programModule.GetField("SystemTypeName"), server = programModule.GetField("ServerConnectionString")
        Dim before = {product.GetValue(Nothing), server.GetValue(Nothing)}
        Using form As New FrmChoseCombany()
            Try
                product.SetValue(Nothing, programModule.GetField("VelratoName").GetValue(Nothing))
                form.SetSystemInfo()
                Assert.Equal("127.0.0.1", New SqlClient.SqlConnectionStringBuilder(CStr(server.GetValue(Nothing))).DataSource)
            Finally
                product.SetValue(Nothing, before(0))
                server.SetValue(Nothing, before(1))
            End Try
        End Using
    End Sub

    ' The connection settings saved from the connection screen are what the next start reads (a new settings
    ' instance reads the user's file); they are put back after.
    <Fact>
    Public Sub ConnectionSettingsSavedFromTheConnectionScreenAreReadAtTheNextStart()
        Dim settingsType = GetType(FrmConnectServer).Assembly.GetType("TelvaBex.My.MySettings", True)
        Dim settings = CType(settingsType.GetProperty("Default").GetValue(Nothing), Configuration.ApplicationSettingsBase)
        Dim names = {"server_name", "name_sa", "pas_sa", "Company_db", "serverCn", "CnServer"}
        settings.Reload()
        Dim saved = names.Select(Function(n) settings(n)).ToList()
        Try
            Using screen As New FrmConnectServer()
                Noting(screen, AddressOf screen.Show)
                screen.Controls.Find("ServerName", True).Single().Text = "127.0.0.1,1"
                screen.Controls.Find("LoginName", True).Single().Text = "sa"
                screen.Controls.Find("CompanyDb", True).Single().Text = "A_Saved"
                CType(screen.Controls.Find("BtnSave", True).Single(), Button).PerformClick()
            End Using
            Dim nextStart = CType(Activator.CreateInstance(settingsType, True), Configuration.ApplicationSettingsBase)
            Assert.Equal("127.0.0.1,1", CStr(nextStart("server_name")))
            Assert.Equal("A_Saved", CStr(nextStart("Company_db")))
        Finally
            For i = 0 To names.Length - 1 : settings(names(i)) = saved(i) : Next
            settings.Save()
        End Try
    End Sub
End Class
