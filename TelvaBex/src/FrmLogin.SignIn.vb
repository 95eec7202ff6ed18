Imports DevExpress.XtraEditors

' Members of the login form that its pieces and the startup coordinator call.
Partial Public Class FrmLogin

    Public Property UseAtomicStartup As Boolean
        Get
            Return _UseAtomicStartup
        End Get
        Set(value As Boolean)
            _UseAtomicStartup = value
        End Set
    End Property

    Public Property SilentPassword As String
        Get
            Return _SilentPassword
        End Get
        Set(value As String)
            _SilentPassword = value
        End Set
    End Property

    Public Property AllowResidentSelectionReturn As Boolean
        Get
            Return _AllowResidentSelectionReturn
        End Get
        Set(value As Boolean)
            _AllowResidentSelectionReturn = value
        End Set
    End Property

    Public Property ReturnToCompanySelectionOnCancel As Boolean
        Get
            Return _ReturnToCompanySelectionOnCancel
        End Get
        Set(value As Boolean)
            _ReturnToCompanySelectionOnCancel = value
        End Set
    End Property

    ''' <summary>Fills in the last signed-in user; Load then moves to the password box.</summary>
    Public Sub PresetUser(userNumber As Long, userNameText As String)
        _presetUser = True
        UserNo.Text = userNumber.ToString(System.Globalization.CultureInfo.InvariantCulture)
        UserName.Text = If(userNameText, "")
    End Sub

    ''' <summary>A read for sign-in: through the session cache under cacheKey when cacheable, else straight from the database.</summary>
    Private Function LoadLoginDataTable(sql As String, cacheKey As String, cacheable As Boolean) As DataTable
        If cacheable Then Return VelratoReadOnlyDataLoader.GetCachedDataTable(cacheKey, sql)
        Return VelratoReadOnlyDataLoader.ExecuteDataTable(sql)
    End Function

    ''' <summary>The cacheable sign-in reads of User_Setting, Prog_Setting and Tree_Setting, fetched in one round trip.</summary>
    Private Function LoginPrefetchEntries() As IEnumerable(Of KeyValuePair(Of String, String))
        Return {
            New KeyValuePair(Of String, String)("Login.UserSecurity|" & UserNo.Text.Trim, "SELECT * FROM TblSecurity a JOIN TblUser b ON a.GroupNo=b.GroupNo WHERE b.UserNo=N'" & UserNo.Text.Trim.Replace("'", "''") & "'"),
            New KeyValuePair(Of String, String)("Login.TblProgSetting.Global", "SELECT TOP(1) * FROM TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber"),
            New KeyValuePair(Of String, String)("Login.TblTreeStatic.All", "SELECT * FROM TblTreeStatic")}
    End Function

    ''' <summary>The stored password of the user number typed, or Nothing when there is no such user.</summary>
    Private Function StoredUserPassword() As Object
        Using cmd As New SqlClient.SqlCommand("SELECT UserPassword FROM TblUser WHERE UserNo=@UserNo", OBJ.SQLconn)
            cmd.Parameters.AddWithValue("@UserNo", UserNo.Text.Trim())
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>False, with the load's connection message, while the login has no open database connection.</summary>
    Private Function LoginConnectionOpen() As Boolean
        If OBJ.SQLconn.State = ConnectionState.Open Then Return True
        XtraMessageBox.Show(Me, "توجد مشكلة في الاتصال بقاعدة البيانات, الرجاء الإتصال بمسـؤول النظـام", "Error in Connection", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Return False
    End Function

    ''' <summary>Signs in when the user number and password match TblUser; otherwise stays on the password box.</summary>
    Private Sub BtnEnter_Click(sender As Object, e As EventArgs) Handles BtnEnter.Click
        If _maintenanceStop OrElse UserNo.Text.Trim() = "" OrElse Not LoginConnectionOpen() Then Return
        Dim stored = StoredUserPassword()
        If stored Is Nothing OrElse Not String.Equals(Convert.ToString(stored), UserPass.Text, StringComparison.Ordinal) Then
            Opacity = 1
            XtraMessageBox.Show(Me, "رقم المستخدم أو كلمة المرور غير صحيحة", "تسجيل الدخول", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            UserPass.Select()
            UserPass.SelectAll()
            Return
        End If
        User = UserNo.Text.Trim()
        UserCaption = UserName.Text
        Sys_Logging()
    End Sub

    ''' <summary>The preset sign-in Load defers: it runs the Enter button with the preset password.</summary>
    Private Sub SilentSignInNow()
        BtnEnter_Click(BtnEnter, EventArgs.Empty)
    End Sub

    Private Sub BtnClose_Click(sender As Object, e As EventArgs) Handles BtnClose.Click
        DialogResult = DialogResult.Cancel
        Close()
    End Sub

    ''' <summary>Sets a new password for the user once the current one is confirmed.</summary>
    Private Sub BtnChangePass_Click(sender As Object, e As EventArgs) Handles BtnChangePass.Click
        If Not LoginConnectionOpen() Then Return
        Dim stored = StoredUserPassword()
        If stored Is Nothing OrElse Not String.Equals(Convert.ToString(stored), UserPass.Text, StringComparison.Ordinal) Then
            XtraMessageBox.Show(Me, "أدخل رقم المستخدم وكلمة المرور الحالية أولًا", "تغيير كلمة المرور", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        Dim newPassword = XtraInputBox.Show(Me, "كلمة المرور الجديدة", "تغيير كلمة المرور", "")
        If String.IsNullOrEmpty(newPassword) Then Return
        Using cmd As New SqlClient.SqlCommand("UPDATE TblUser SET UserPassword=@UserPassword WHERE UserNo=@UserNo", OBJ.SQLconn)
            cmd.Parameters.AddWithValue("@UserPassword", newPassword)
            cmd.Parameters.AddWithValue("@UserNo", UserNo.Text.Trim())
            cmd.ExecuteNonQuery()
        End Using
        UserPass.Text = newPassword
    End Sub

    Private Sub BtnShowPass_Click(sender As Object, e As EventArgs) Handles BtnShowPass.Click
        UserPass.Properties.UseSystemPasswordChar = Not UserPass.Properties.UseSystemPasswordChar
    End Sub

    ''' <summary>The number pad types into the user-number or password box that last had focus.</summary>
    Private Sub NumberPad_Click(sender As Object, e As EventArgs) Handles Btn0.Click, Btn1.Click, Btn2.Click, Btn3.Click, Btn4.Click, Btn5.Click, Btn6.Click, Btn7.Click, Btn8.Click, Btn9.Click, BtnDel.Click
        Dim target As TextEdit = If(TryCast(FormActiveControl, TextEdit), UserPass)
        If sender Is BtnDel Then
            If target.Text.Length > 0 Then target.Text = target.Text.Substring(0, target.Text.Length - 1)
        Else
            target.Text &= CType(sender, SimpleButton).Text
        End If
        target.Select()
        target.SelectionStart = target.Text.Length
    End Sub

    ''' <summary>The user chosen from the list is the one whose number signs in.</summary>
    Private Sub UserName_SelectedIndexChanged(sender As Object, e As EventArgs) Handles UserName.SelectedIndexChanged
        If UserName.SelectedIndex >= 0 Then UserNo.Text = UserName.SelectedItem.Value1
    End Sub

    Private Sub EntryField_Enter(sender As Object, e As EventArgs) Handles UserNo.Enter, UserPass.Enter
        FormActiveControl = sender
    End Sub

    Private Sub BtnPriceCheacker_Click(sender As Object, e As EventArgs) Handles BtnPriceCheacker.Click
        Using barcodeReader As New FrmBarcodeReader()
            barcodeReader.ShowDialog(Me)
        End Using
    End Sub

    Private Sub BtnBackUp_Click(sender As Object, e As EventArgs) Handles BtnBackUp.Click
        Using backup As New FrmBackup()
            backup.ShowDialog(Me)
        End Using
    End Sub

    Private Sub BtnHelp_Click(sender As Object, e As EventArgs) Handles BtnHelp.Click
        ZaldaTorRuntime.Open(Me, ZaldaTorEntryPoint.Login, Convert.ToString(DataBaseName), SysCompanyName)
    End Sub

    ''' <summary>
    ''' Enter in the user-number box moves on to the password; elsewhere it signs in. Alt+F4 is
    ''' noted so that the close it starts is refused: the form has no close box, and the close
    ''' button (Escape) and the startup flow close it.
    ''' </summary>
    Private Sub FrmLogin_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.Alt AndAlso e.KeyCode = Keys.F4 Then ALT_F4 = True
        If e.KeyCode <> Keys.Enter Then Return
        e.Handled = True
        If UserNo.ContainsFocus Then UserPass.Select() Else BtnEnter.PerformClick()
    End Sub

    Private Sub FrmLogin_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If Not ALT_F4 Then Return
        ALT_F4 = False
        e.Cancel = True
    End Sub

    ''' <summary>A login closed without signing in ends the program, unless its caller goes back to company selection.</summary>
    Private Sub FrmLogin_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        If DialogResult <> DialogResult.OK AndAlso UserDr Is Nothing AndAlso Not ReturnToCompanySelectionOnCancel AndAlso Not AllowResidentSelectionReturn Then Application.Exit()
    End Sub

    ''' <summary>Set by a support sign-in; the TblUser sign-in of this form leaves it False.</summary>
    Private IsSupportLogin As Boolean

    ''' <summary>Claims the user's single desktop session; a support sign-in never claims.</summary>
    Private Sub ClaimSingleUserSession()
        Dim userNo = CLng(OBJ.ToDec(User))
        If Not SilaUserSingleSession.ShouldClaim(userNo, IsSupportLogin) Then Return
        Dim result = SilaUserSingleSession.Claim(OBJ.SQLconn.ConnectionString, userNo, SilaUserSingleSession.SourceDesktop, Environment.MachineName)
        If result.ErrorText <> "" Then Trace.TraceWarning("SILA_SINGLE_SESSION CLAIM_FAILED " & result.ErrorText)
    End Sub

    ''' <summary>Only a real user with a name is kept for presetting the next login.</summary>
    Friend Shared Function CanRememberLoginUser(userNo As Long, userName As String) As Boolean
        Return userNo > 0 AndAlso Not String.IsNullOrWhiteSpace(userName)
    End Function

    ''' <summary>Fills the NULL cells of a settings table with empty values, as the sign-in reads expect.</summary>
    Friend Shared Sub ReplaceDbNullValues(dt As DataTable)
        SilaTelegramAuthService.ReplaceDbNullValues(dt)
    End Sub
    ''' <summary>
    ''' Update over the network (AllowLocalUpdate): a newer build staged in the sharing folder's
    ''' "TelvaBex-Update" is copied into this program's own update folder and installed as the
    ''' company screen installs a downloaded one; the program restarts when its executable was
    ''' replaced. The main server and a machine set to skip updates are left as they are, and any
    ''' failure is only traced so the login still opens.
    ''' </summary>
    Private Sub Install_Local_Update()
        Try
            If My.Settings.IsMainServer OrElse My.Settings.SkipUpdate OrElse String.IsNullOrWhiteSpace(Convert.ToString(SharingPath)) Then Return
            Dim sourceRoot = IO.Path.Combine(Convert.ToString(SharingPath).Trim(), "TelvaBex-Update")
            Dim sourceExe = IO.Path.Combine(sourceRoot, "TelvaBex.exe")
            If Not IO.File.Exists(sourceExe) Then Return
            Dim offered As Version = Nothing, current As Version = Nothing
            ' Only a strictly newer build is taken.
            If Not Version.TryParse(FileVersionInfo.GetVersionInfo(sourceExe).FileVersion, offered) OrElse
               Not Version.TryParse(TelvaBexVersion, current) OrElse offered.CompareTo(current) <= 0 Then Return
            Dim applicationRoot = IO.Path.GetFullPath(Application.StartupPath)
            Dim updateRoot = IO.Path.Combine(applicationRoot, "TelvaBex-Update")
            If IO.Directory.Exists(updateRoot) Then IO.Directory.Delete(updateRoot, True)
            For Each sourceFile In IO.Directory.GetFiles(sourceRoot, "*", IO.SearchOption.AllDirectories)
                Dim target = IO.Path.Combine(updateRoot, sourceFile.Substring(sourceRoot.Length).TrimStart(IO.Path.DirectorySeparatorChar, IO.Path.AltDirectorySeparatorChar))
                IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(target))
                IO.File.Copy(sourceFile, target, True)
            Next
            Dim updateResult = SilaDirectUpdateInstaller.TryApply(applicationRoot, updateRoot, Sub(message) Trace.TraceInformation("LOCAL_UPDATE " & message))
            If updateResult Is Nothing OrElse (Not updateResult.ExecutableInstalled AndAlso updateResult.FilesApplied = 0) Then
                Trace.TraceWarning("LOCAL_UPDATE NOT_APPLIED")
                Return
            End If
            Try
                IO.Directory.Delete(updateRoot, True)
            Catch ex As Exception
                Trace.TraceWarning("LOCAL_UPDATE FOLDER_CLEANUP_SKIPPED " & ex.GetType().Name)
            End Try
            If updateResult.ExecutableInstalled Then Application.Restart()
        Catch ex As Exception
            Trace.TraceWarning("LOCAL_UPDATE SKIPPED " & ex.GetType().Name)
        End Try
    End Sub

End Class
