Imports System.Configuration
Imports System.Windows.Forms
Imports TelvaBex

' A new company made by the wizard's own Finish on the SQL Server stand-in (stubs/SqlServer, 127.0.0.1, login sa),
' then read back by the sign-in's settings reads.
Public Class CompanyTemplateTests

    ' The stand-in's port is start.sh's SQLSERVER_PORT where one is set.
    Private Shared ReadOnly Server As String = "127.0.0.1" & If(Environment.GetEnvironmentVariable("SQLSERVER_PORT") Is Nothing, "", "," & Environment.GetEnvironmentVariable("SQLSERVER_PORT"))

    ''' <summary>
    ''' Single throws when the recursive search finds no control, or more than one, with that name,
    ''' so a renamed or duplicated control fails the test at once.
    ''' </summary>
    Private Shared Function Find(Of T As Control)(form As Form, name As String) As T
        Return CType(form.Controls.Find(name, True).Single(), T)
    End Function

    ' The program's module (TelvaBexModule) is Friend: its session members are reached by name.
    Private Shared ReadOnly Session As Type = GetType(FrmLogin).Assembly.GetType("TelvaBex.TelvaBexModule", True)
    ''' <summary>
    ''' Looks for a public shared field first and falls back to a public shared property of the same
    ''' name; an unknown name leaves GetProperty returning Nothing, which then throws.
    ''' </summary>
    Private Shared Function Member(name As String) As Object
        Dim field = Session.GetField(name)
        Return If(field IsNot Nothing, field.GetValue(Nothing), Session.GetProperty(name).GetValue(Nothing))
    End Function

    <Fact>
    Public Sub NewCompanyIsBuiltFromTheTemplateAndTheSignInReadsItsSettings()
        Dim settings = CType(GetType(FrmNewCompany).Assembly.GetType("TelvaBex.My.MySettings", True).GetProperty("Default").GetValue(Nothing), ApplicationSettingsBase)
        Dim names = {"server_name", "name_sa", "pas_sa", "Company_db", "serverCn"}
        ' The old values are kept in the same order as names, so Finally can put each back by its
        ' index.
        Dim saved = names.Select(Function(n) settings(n)).ToList()
        Dim database = "TplTest" & Guid.NewGuid().ToString("N").Substring(0, 8)
        ' The session a database test may have signed in (its connection and rows) is put back too.
        Dim sessionNames = {"ProgDr", "UserDr", "TreeDr", "User"}
        Dim sessionSaved = sessionNames.Select(Function(n) Member(n)).ToList()
        ' The shared connection's string and open state are captured here so Finally can reconnect
        ' the program exactly as it found it.
        Dim signedIn = CType(Member("OBJ"), SilaDataAccess).SQLconn.ConnectionString, wasOpen = CType(Member("OBJ"), SilaDataAccess).SQLconn.State = ConnectionState.Open
        Try
            ' Company_db names A_TelvaBex because the cleanup below deletes this test's row from
            ' that database's COMPANY table.
            settings("server_name") = Server : settings("name_sa") = "sa" : settings("pas_sa") = "Telva.Local1" : settings("Company_db") = "A_TelvaBex"
            settings("serverCn") = "Data Source=" & Server & ";Initial Catalog=master;User ID=sa;Password=Telva.Local1"
            Using wizard As New FrmNewCompany()
                Noting(wizard, AddressOf wizard.Show)
                Find(Of Control)(wizard, "TXT_NAME").Text = "Template test"
                Find(Of Control)(wizard, "TXT_DATABASE").Text = database
                Find(Of DevExpress.XtraEditors.ComboBoxEdit)(wizard, "SystemType").SelectedIndex = 0
                Find(Of Button)(wizard, "NextButton").PerformClick()
                ' Noting returns what was noted while Finish ran, and that goes into the assertion
                ' message; a disposed wizard can no longer report its status label, so the message
                ' is left empty then.
                Dim opened = Noting(wizard, Sub() Find(Of Button)(wizard, "FinishButton").PerformClick())
                Assert.False(wizard.Visible, If(wizard.IsDisposed, "", Find(Of Control)(wizard, "StatusLabel").Text & " | " & String.Join(" | ", opened)))
            End Using

            Dim data = CType(Member("OBJ"), SilaDataAccess)
            ' The connection must be closed before LocalConnection points it at the new database;
            ' the next line requires that it ends up open.
            If data.SQLconn.State <> ConnectionState.Closed Then data.SQLconn.Close()
            data.LocalConnection(Server, database, "sa", "Telva.Local1", False)
            Assert.Equal(ConnectionState.Open, data.SQLconn.State)
            Using login As New FrmLogin()
                Find(Of Control)(login, "UserNo").Text = "1"
                ' The session user is set to match the typed user number before the three settings
                ' reads run.
                Session.GetProperty("User").SetValue(Nothing, "1")
                login.User_Setting()
                login.Prog_Setting()
                login.Tree_Setting()
            End Using
            Assert.Equal(CStr(Member("TelvaBexVersion")), CStr(CType(Member("ProgDr"), DataRow)("VerNumber")))
            Assert.True(CBool(CType(Member("UserDr"), DataRow)("BarSecurity")))
            ' The template is expected to carry this fixed customer tree value into every new
            ' company.
            Assert.Equal(9L, CLng(CType(Member("TreeDr"), DataRow)("TreeID_Customer")))
        Finally
            ' The settings go back and the test's company is dropped and unregistered, so later tests see the machine as before.
            For i = 0 To names.Length - 1 : settings(names(i)) = saved(i) : Next
            Dim data = CType(Member("OBJ"), SilaDataAccess)
            If data.SQLconn.State <> ConnectionState.Closed Then data.SQLconn.Close()
            ' Clearing the pools releases pooled connections to the test database, without which
            ' the DROP DATABASE below fails while it is in use.
            SqlClient.SqlConnection.ClearAllPools()
            data.SQLconn.ConnectionString = signedIn
            If wasOpen Then data.SQLconn.Open()
            For i = 0 To sessionNames.Length - 1
                Dim field = Session.GetField(sessionNames(i))
                ' Each session member is written back the same way Member reads it: as a field
                ' where one exists, otherwise as a property.
                If field IsNot Nothing Then field.SetValue(Nothing, sessionSaved(i)) Else Session.GetProperty(sessionNames(i)).SetValue(Nothing, sessionSaved(i))
            Next
            Using connection As New SqlClient.SqlConnection("Data Source=" & Server & ";Initial Catalog=master;User ID=sa;Password=Telva.Local1"),
                  drop As New SqlClient.SqlCommand("IF DB_ID(N'A_TelvaBex') IS NOT NULL DELETE A_TelvaBex.dbo.COMPANY WHERE databasename = @Name; IF DB_ID(@Name) IS NOT NULL EXEC(N'DROP DATABASE [' + @Name + N']')", connection)
                drop.Parameters.AddWithValue("@Name", database)
                connection.Open()
                drop.ExecuteNonQuery()
            End Using
        End Try
    End Sub

    ' Under a culture whose calendar is not Gregorian (ar-SA: Umm al-Qura) the wizard still proposes 1 January of this year.
    <Fact>
    Public Sub NewCompanyYearStartsOnJanuaryFirstUnderAHijriCulture()
        Dim culture = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("ar-SA")
        Try
            Using wizard As New FrmNewCompany()
                Noting(wizard, AddressOf wizard.Show)
                ' The expected value uses the Gregorian Date constructor, so a year start taken
                ' from the culture's own calendar would not match it.
                Assert.Equal(New Date(Now.Year, 1, 1), CDate(Find(Of DevExpress.XtraEditors.DateEdit)(wizard, "YearStartDate").EditValue))
            End Using
        Finally
            ' The thread's culture is restored so later tests on this thread do not format or
            ' parse dates under ar-SA.
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub
End Class
