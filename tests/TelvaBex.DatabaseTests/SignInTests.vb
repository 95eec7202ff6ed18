Imports System.Windows.Forms
Imports TelvaBex

' The sign-in of a new company's admin, behind the licence check (which refuses here): FrmLogin as the startup
' coordinator opens it, then the main window as the coordinator prepares it for the signed-in user.
Public Class SignInTests

    <Fact>
    Public Sub AdminSignsInAfterAWrongPasswordAndTheMainWindowShowsTheRibbonOfTheirPermissions()
        ' What the company screen's open leaves for the login: the company's settings and no connection, so the login
        ' connects from them as at a start (another database test may have pointed the session elsewhere meanwhile); the
        ' port setting, read at start, is empty (the server name carries the stand-in's port).
        SignedInCompany.ConnectionSettings(SignedInCompany.Ensure())("AccessPort") = ""
        GetType(FrmLogin).Assembly.GetType("TelvaBex.TelvaBexModule", True).GetField("AccessPort").SetValue(Nothing, "")
        CType(SignedInCompany.Session("OBJ"), SilaDataAccess).SQLconn.Close()
        Dim adminName As String
        Using login As New FrmLogin() With {.UseAtomicStartup = True, .ReturnToCompanySelectionOnCancel = True}
            Noting(login, AddressOf login.Show)
            ' The admin is chosen by name from the login's user list, as a user chooses.
            Dim users = CType(login.Controls.Find("UserName", True).Single(), DevExpress.XtraEditors.ComboBoxEdit)
            adminName = CStr(CType(SignedInCompany.Session("OBJ"), SilaDataAccess).GetValue("SELECT UserName FROM TblUser WHERE UserNo=" & SignedInCompany.AdminUser, "UserName"))
            users.SelectedIndex = Enumerable.Range(0, users.Properties.Items.Count).First(Function(i) users.Properties.Items(i).ToString() = adminName)
            Dim pass = login.Controls.Find("UserPass", True).Single()
            Dim enter = CType(login.Controls.Find("BtnEnter", True).Single(), Button)
            pass.Text = "wrong"
            Assert.Equal({"تسجيل الدخول"}, Noting(login, AddressOf enter.PerformClick))
            Assert.True(login.Visible)
            pass.Text = SignedInCompany.AdminPassword
            Dim signIn = Noting(login, AddressOf enter.PerformClick)
            Assert.True(login.DialogResult = DialogResult.OK, String.Join(" | ", signIn))
        End Using
        Assert.True(Logged("تسجيل الدخول"))
        Assert.Equal(adminName, CStr(SignedInCompany.Session("UserCaption")))

        Using main As New FrmMain()
            Noting(main, AddressOf main.Show)
            Dim flags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic
            GetType(FrmMain).GetMethod("PrepareCriticalUserServicesBeforeDisplay", flags).Invoke(main, Nothing)
            Dim shell = main.ApplyAuthenticatedShellForLoginAsync(VelratoMainShellModeResolver.Resolve())
            While Not shell.IsCompleted : Application.DoEvents() : End While
            shell.GetAwaiter().GetResult()
            Assert.True(main.Ribbon.Visible)
            Dim security = CType(GetType(FrmMain).GetProperty("BarSecurity", flags).GetValue(main), DevExpress.XtraBars.BarItem)
            Assert.Equal(DevExpress.XtraBars.BarItemVisibility.Always, security.Visibility)
        End Using
    End Sub

    ' The login's change of password wants the user's current password first; then the new one typed in its box is the
    ' user's, and the user signs in with it (the admin's own is put back after).
    <Fact>
    Public Sub ChangePasswordWantsTheCurrentOneThenTheNewOneSignsIn()
        SignedInCompany.ConnectionSettings(SignedInCompany.Ensure())("AccessPort") = ""
        GetType(FrmLogin).Assembly.GetType("TelvaBex.TelvaBexModule", True).GetField("AccessPort").SetValue(Nothing, "")
        CType(SignedInCompany.Session("OBJ"), SilaDataAccess).SQLconn.Close()
        Try
            Using login As New FrmLogin() With {.UseAtomicStartup = True, .ReturnToCompanySelectionOnCancel = True}
                Noting(login, AddressOf login.Show)
                Dim pass = login.Controls.Find("UserPass", True).Single(), change = CType(login.Controls.Find("BtnChangePass", True).Single(), Button)
                login.Controls.Find("UserNo", True).Single().Text = SignedInCompany.AdminUser
                pass.Text = "wrong"
                Assert.Contains("أدخل رقم المستخدم وكلمة المرور الحالية أولًا", SalesTests.Boxes(AddressOf change.PerformClick, typed:="51"))
                Assert.Equal("wrong", pass.Text)
                pass.Text = SignedInCompany.AdminPassword
                SalesTests.Boxes(AddressOf change.PerformClick, typed:="51")
                Assert.Equal("51", pass.Text)
                Dim signIn = Noting(login, AddressOf CType(login.Controls.Find("BtnEnter", True).Single(), Button).PerformClick)
                Assert.True(login.DialogResult = DialogResult.OK, String.Join(" | ", signIn))
            End Using
        Finally
            SalesTests.Scalar("UPDATE dbo.TblUser SET UserPassword=@p0 WHERE UserNo=@p1", SignedInCompany.AdminPassword, CLng(SignedInCompany.AdminUser))
        End Try
    End Sub

    ' Logout asks first, writes the user history, hides the main window and opens the login again; the licence check
    ' (which refuses here) closes that login and takes the user back to the company screen.
    <Fact>
    Public Sub LogoutAsksWritesTheHistoryAndTheRefusedLicenceEndsAtTheCompanyScreen()
        SignedInCompany.Ensure()
        Dim asked As New List(Of String), companyScreen = False
        Dim busy = GetType(FrmMain).Assembly.GetType("TelvaBex.VelratoStartupCoordinator", True).GetField("_isBusy", Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic)
        ' The program's awaits go on on its window thread, as under Application.Run.
        Dim context = Threading.SynchronizationContext.Current, finalExit = VelratoStartupCoordinator.IsFinalExitRequested
        Using main As New FrmMain(), answering As New Timer With {.Interval = 100}
            Noting(main, AddressOf main.Show)
            AddHandler answering.Tick, Sub()
                                           For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(o) o IsNot main).ToList()
                                               companyScreen = companyScreen OrElse TypeOf f Is FrmChoseCombany
                                               If f.Modal AndAlso TypeOf f IsNot FrmLogin Then asked.Add(f.Text) : f.DialogResult = DialogResult.Yes
                                               f.Close()
                                           Next
                                       End Sub
            answering.Start()
            Threading.SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
            Try
                CType(GetType(FrmMain).GetProperty("BarLogout", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(main), DevExpress.XtraBars.BarItem).PerformClick()
                Dim until = Now.AddSeconds(60)
                While (Not companyScreen OrElse CBool(busy.GetValue(Nothing))) AndAlso Now < until : Application.DoEvents() : Threading.Thread.Sleep(50) : End While
                For i = 1 To 10 : Application.DoEvents() : Threading.Thread.Sleep(50) : Next
            Finally
                Threading.SynchronizationContext.SetSynchronizationContext(context)
                ' The company screen closed here would end the program (final exit); the later tests' sign-ins go on.
                VelratoStartupCoordinator.IsFinalExitRequested = finalExit
            End Try
            Assert.False(main.Visible)
        End Using
        Assert.Equal("تسجيل الخروج", asked.First())
        Assert.True(companyScreen)
        Assert.True(Logged("تسجيل الخروج"))
    End Sub

    ' The admin signed in again from another device takes over his session: this main window's next session round says
    ' where, writes the automatic logout into his history and goes back to the login (the refused licence: the company screen).
    <Fact>
    Public Sub SignInOfTheSameUserElsewhereLogsThisSessionOutAtItsNextRound()
        SignedInCompany.Ensure()
        Assert.True(SilaUserSingleSession.IsWatching(1))
        Dim data = CType(SignedInCompany.Session("OBJ"), SilaDataAccess)
        ' What the other device's sign-in writes: its own session in the user's one row.
        Using cn As New SqlClient.SqlConnection(data.SQLconn.ConnectionString), claim As New SqlClient.SqlCommand("UPDATE dbo.TblUserActiveSession SET SessionID=NEWID(), Source=N'Desktop', ComputerName=N'ACCOUNTS-PC' WHERE UserNo=1", cn)
            cn.Open()
            Assert.Equal(1, claim.ExecuteNonQuery())
        End Using
        Dim told As New List(Of String), companyScreen = False
        Dim busy = GetType(FrmMain).Assembly.GetType("TelvaBex.VelratoStartupCoordinator", True).GetField("_isBusy", Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic)
        Dim context = Threading.SynchronizationContext.Current, finalExit = VelratoStartupCoordinator.IsFinalExitRequested
        Using main As New FrmMain(), answering As New Timer With {.Interval = 100}
            Noting(main, AddressOf main.Show)
            AddHandler answering.Tick, Sub()
                                           For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(o) o IsNot main).ToList()
                                               companyScreen = companyScreen OrElse TypeOf f Is FrmChoseCombany
                                               If f.Modal AndAlso TypeOf f IsNot FrmLogin Then told.Add(f.Text & ": " & String.Join(" ", f.GetType().GetFields(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Where(Function(x) x.FieldType Is GetType(String)).Select(Function(x) CStr(x.GetValue(f))).Concat(AdminTests.Texts(f))))
                                               f.Close()
                                           Next
                                       End Sub
            answering.Start()
            Threading.SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
            Try
                ' One round of the main window's session timer.
                GetType(FrmMain).GetMethod("LogoutTimer_Tick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(main, {Nothing, EventArgs.Empty})
                Dim until = Now.AddSeconds(60)
                While (Not companyScreen OrElse CBool(busy.GetValue(Nothing))) AndAlso Now < until : Application.DoEvents() : Threading.Thread.Sleep(50) : End While
                For i = 1 To 10 : Application.DoEvents() : Threading.Thread.Sleep(50) : Next
            Finally
                Threading.SynchronizationContext.SetSynchronizationContext(context)
                VelratoStartupCoordinator.IsFinalExitRequested = finalExit
            End Try
        End Using
        Assert.Contains(told, Function(t) t.StartsWith("الأمـان: ") AndAlso t.Contains("ACCOUNTS-PC"))
        Assert.True(companyScreen)
        Assert.True(Logged("تسجيل الخروج", "خروج تلقائي%ACCOUNTS-PC%"))
    End Sub

    ''' <summary>Whether the admin's user history has a row of the kind, its description like described (written in the background:
    ''' waited for up to 10 s).</summary>
    Private Shared Function Logged(kind As String, Optional described As String = "%") As Boolean
        Dim data = CType(SignedInCompany.Session("OBJ"), SilaDataAccess)
        Dim found = Function() data.CheckRecordExsist("SELECT TOP(1) UserNo FROM TblUserHitory WHERE UserNo=1 AND HarakaType=N'" & kind & "' AND HarakaWasf LIKE N'" & described & "'")
        Dim until = Now.AddSeconds(10)
        While Not found() AndAlso Now < until : Threading.Thread.Sleep(200) : End While
        Return found()
    End Function
End Class
