Imports System.Configuration
Imports System.Windows.Forms
Imports TelvaBex

' For the database tests: a company signed in as the program signs one in, made once per test run.
'     SignedInCompany.Ensure()          ' the company's database name; the session's globals are then set
'     Dim main = ...                    ' open a screen as FrmMain's ribbon item does (Bar*.PerformClick)
' Ensure saves the connection settings as the connection screen does (SQL Server stand-in: 127.0.0.1, sa), makes a
' company from the template through the new company wizard's own Finish (admin user 1, password 00), then opens
' FrmLogin as the startup coordinator opens it behind the licence check (which refuses here) and signs the admin in
' through its Enter button: the version gate, repairs, Tree/User/Prog_Setting, lab catalog and user history run.
' It needs the stand-in built from this tree (stubs/SqlServer/start.sh; with SQLSERVER_PORT set, a stand-in of one's
' own on that port, which Ensure then uses). It throws with the form's status or the windows shown when a step fails.
' The database tests share this company and one message loop under Xvfb, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
<Assembly: UpdateScriptBesideTheHost>

''' <summary>Before every database test (the new company wizard and the sign-in read the program's update script beside the
''' running program, which under the test host is the host's own folder, shared by every checkout): this build's script
''' is put there once per test host, replacing one that another build left.</summary>
Friend NotInheritable Class UpdateScriptBesideTheHostAttribute
    Inherits Xunit.Sdk.BeforeAfterTestAttribute
    Private Shared _placed As Boolean

    Public Overrides Sub Before(methodUnderTest As Reflection.MethodInfo)
        If _placed Then Return
        Dim script = IO.Path.Combine(Application.StartupPath, "AlterSQLTelvaBexTables.sql"), built = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "AlterSQLTelvaBexTables.sql")
        If Not IO.File.Exists(script) OrElse IO.File.ReadAllText(script) <> IO.File.ReadAllText(built) Then
            ' Renamed into place, so that a test host of another lane reading it meanwhile reads one whole script.
            Dim copy = script & "." & Process.GetCurrentProcess().Id
            IO.File.Copy(built, copy, True)
            If IO.File.Exists(script) Then IO.File.Replace(copy, script, Nothing) Else IO.File.Move(copy, script)
        End If
        _placed = True
    End Sub
End Class

Friend Module SignedInCompany
    Friend Const AdminUser = "1", AdminPassword = "00"
    Private _database As String

    ''' <summary>The program's module (Friend): a session member by name.</summary>
    Friend Function Session(name As String) As Object
        Dim t = GetType(FrmLogin).Assembly.GetType("TelvaBex.TelvaBexModule", True)
        Dim f = t.GetField(name)
        Return If(f IsNot Nothing, f.GetValue(Nothing), t.GetProperty(name).GetValue(Nothing))
    End Function

    ''' <summary>The connection settings as the connection screen saves them for the stand-in (a test may have changed
    ''' or reloaded them since), with the company that the company screen's open sets where one is given.</summary>
    Friend Function ConnectionSettings(Optional database As String = Nothing) As ApplicationSettingsBase
        Dim settings = CType(GetType(FrmLogin).Assembly.GetType("TelvaBex.My.MySettings", True).GetProperty("Default").GetValue(Nothing), ApplicationSettingsBase)
        ' The stand-in's port is start.sh's SQLSERVER_PORT where one is set.
        Dim server = "127.0.0.1" & If(Environment.GetEnvironmentVariable("SQLSERVER_PORT") Is Nothing, "", "," & Environment.GetEnvironmentVariable("SQLSERVER_PORT"))
        settings("server_name") = server : settings("name_sa") = "sa" : settings("pas_sa") = "Telva.Local1" : settings("Company_db") = "A_TelvaBex"
        settings("serverCn") = "Data Source=" & server & ";User ID=sa;Password=Telva.Local1"
        If database IsNot Nothing Then settings("Database") = database
        ' Saved as the connection screen saves them: the program's own settings writes reload the saved file first.
        settings.Save()
        Return settings
    End Function

    Friend Function Ensure() As String
        If _database IsNot Nothing Then Return _database
        Dim settings = ConnectionSettings()
        Dim database = "JobTest" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Using wizard As New FrmNewCompany()
            Noting(wizard, AddressOf wizard.Show)
            wizard.Controls.Find("TXT_NAME", True).Single().Text = "Job test company"
            wizard.Controls.Find("TXT_DATABASE", True).Single().Text = database
            CType(wizard.Controls.Find("NextButton", True).Single(), Button).PerformClick()
            Dim status = wizard.Controls.Find("StatusLabel", True).Single()
            Dim opened = Noting(wizard, Sub() CType(wizard.Controls.Find("FinishButton", True).Single(), Button).PerformClick())
            If wizard.Visible Then Throw New InvalidOperationException(status.Text & " | " & String.Join(" | ", opened))
        End Using
        ' What the company screen's open sets before the licence check, then the login as the coordinator opens it.
        settings("Database") = database
        Dim login As New FrmLogin() With {.UseAtomicStartup = True, .ReturnToCompanySelectionOnCancel = True}
        Noting(login, AddressOf login.Show)
        login.Controls.Find("UserNo", True).Single().Text = AdminUser
        login.Controls.Find("UserPass", True).Single().Text = AdminPassword
        Dim signIn = Noting(login, Sub() CType(login.Controls.Find("BtnEnter", True).Single(), Button).PerformClick())
        If login.DialogResult <> DialogResult.OK Then Throw New InvalidOperationException("sign-in: " & String.Join(" | ", signIn))
        login.Dispose()
        _database = database
        Return database
    End Function
End Module
