Imports System.Windows.Forms
Imports TelvaBex

' The sign-in of a new company's admin, behind the licence check (which refuses here): FrmLogin as the startup
' coordinator opens it, then the main window as the coordinator prepares it for the signed-in user.
Public Class SignInTests

    <Fact>
    Public Sub AdminSignsInAfterAWrongPasswordAndTheMainWindowShowsTheRibbonOfTheirPermissions()
        SignedInCompany.Ensure()
        Using login As New FrmLogin() With {.UseAtomicStartup = True, .ReturnToCompanySelectionOnCancel = True}
            Noting(login, AddressOf login.Show)
            login.Controls.Find("UserNo", True).Single().Text = SignedInCompany.AdminUser
            Dim pass = login.Controls.Find("UserPass", True).Single()
            Dim enter = CType(login.Controls.Find("BtnEnter", True).Single(), Button)
            pass.Text = "wrong"
            Assert.Equal({"تسجيل الدخول"}, Noting(login, AddressOf enter.PerformClick))
            Assert.True(login.Visible)
            pass.Text = SignedInCompany.AdminPassword
            Noting(login, AddressOf enter.PerformClick)
            Assert.Equal(DialogResult.OK, login.DialogResult)
        End Using
        Dim data = CType(SignedInCompany.Session("OBJ"), SilaDataAccess)
        ' The user history row is written in the background.
        Dim logged = Function() data.CheckRecordExsist("SELECT TOP(1) UserNo FROM TblUserHitory WHERE UserNo=1 AND HarakaType=N'تسجيل الدخول'")
        Dim until = Now.AddSeconds(10)
        While Not logged() AndAlso Now < until : Threading.Thread.Sleep(200) : End While
        Assert.True(logged())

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
End Class
