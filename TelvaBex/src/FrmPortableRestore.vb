' Restores a chosen SQL Server backup file over the database that is open now, after a password
' gate. The constructor records the current database and decides whether the gate is already
' passed. A file pick or the run button leads to RestoreSelectedAsync, which stages and previews
' the file, asks for confirmation, rechecks that the open activity has not changed, and restores
' on a background task. The busy flag blocks re-entry and closing while this runs. Only a
' successful restore sets RestoredDatabaseName, which closes the form with OK.
Imports DevExpress.XtraEditors

Partial Public Class FrmPortableRestore
    Private ReadOnly connection As String
    Private ReadOnly registry As String
    Private ReadOnly currentDatabase As String
    ''' <summary>
    ''' When set, the user's own account password gates the restore instead of the connection
    ''' administrator password, and this object is passed to the restore call.
    ''' </summary>
    Private ReadOnly currentUserAuthorization As SilaLocalRestoreAuthorization
    Private busy As Boolean
    ''' <summary>
    ''' Once true, the password row stays hidden and no password is asked again in this form.
    ''' </summary>
    Private administrationVerified As Boolean
    ''' <summary>
    ''' Set only after RestoreCurrent returns without throwing; the Finally block treats a non-empty
    ''' value as success.
    ''' </summary>
    Public Property RestoredDatabaseName As String
    Public Sub New(connectionString As String, registryDatabase As String)
        Me.New(connectionString, registryDatabase, Nothing)
    End Sub
    Public Sub New(connectionString As String, registryDatabase As String, administrationPassword As String)
        Me.New(connectionString, registryDatabase, administrationPassword, Nothing)
    End Sub
    Friend Sub New(connectionString As String, registryDatabase As String, administrationPassword As String, userAuthorization As SilaLocalRestoreAuthorization)
        InitializeComponent()
        connection = connectionString
        registry = registryDatabase
        currentUserAuthorization = userAuthorization
        currentDatabase = VelratoPortableRestoreService.CurrentDatabase(connection, registry)
        ' A user authorization never pre-verifies here, so that user must always type their
        ' account password.
        administrationVerified = currentUserAuthorization Is Nothing AndAlso
            SilaCloudPolicy.IsConnectionAdministrator(administrationPassword)
        If currentUserAuthorization IsNot Nothing Then
            ' Verification is reset here and again in FormClosed, so each opening of the form
            ' needs a fresh password check.
            currentUserAuthorization.ResetPasswordVerification()
            passwordLabel.Text = "كلمة مرور حسابك"
            password.Properties.NullValuePrompt = "كلمة مرور المستخدم الحالي"
        End If
        target.Text = "النشاط الحالي: " & If(
            String.IsNullOrWhiteSpace(SysCompanyName), currentDatabase, SysCompanyName)
        ShowRestorePassword()
        status.Text = If(administrationVerified, "اختر النسخة لاستعادتها مباشرة في النشاط الحالي.",
            If(currentUserAuthorization IsNot Nothing, "اكتب كلمة مرور حسابك ثم اختر النسخة لاستعادتها مباشرة.",
                "اكتب كلمة المرور ثم اختر النسخة لاستعادتها مباشرة."))
    End Sub
    Private Sub ShowRestorePassword()
        password.Visible = Not administrationVerified
        passwordLabel.Visible = Not administrationVerified
        ' Row 2 holds the password controls. Its height is 44 scaled by DPI, so 144 DPI gives
        ' 44*144/96 = 66. Zero collapses the row once verification has passed.
        restoreLayout.RowStyles(2).Height =
            If(administrationVerified, 0.0F, CSng((44 * DeviceDpiOf(Me)) / 96))
    End Sub
    Private Sub ShowStatus(message As String, failed As Boolean)
        ' Callers reach this after awaits, when the form may already be disposed.
        If IsDisposed Then Return
        status.Text = message
        ' A failure colour is picked for contrast: a dark background (brightness below 0.5) gets
        ' Salmon, a light one gets Firebrick.
        status.Appearance.ForeColor =
            If(failed,
            (If(BackColor.GetBrightness() < 0.5F, Color.Salmon, Color.Firebrick)),
            ForeColor)
        status.Appearance.Options.UseForeColor = failed
    End Sub
    ''' <summary>
    ''' With a user authorization that is already verified, AssertAuthorized runs and any throw
    ''' lands in the Catch. Otherwise the typed text is checked against the account or the
    ''' administrator password. Success marks the form verified and hides the row.
    ''' </summary>
    Private Function VerifyRestorePassword() As Boolean
        Try
            If currentUserAuthorization IsNot Nothing Then
                If administrationVerified Then
                    currentUserAuthorization.AssertAuthorized(connection, registry)
                ElseIf Not currentUserAuthorization.VerifyPassword(connection, registry, password.Text) Then
                    ' An empty field gets a "type it first" prompt rather than "wrong password".
                    ' The field is cleared and focused for a retry.
                    ShowStatus(If(String.IsNullOrEmpty(password.Text),
                        "اكتب كلمة مرور حسابك أولًا.", "كلمة المرور غير صحيحة."), True)
                    password.Text = ""
                    password.Focus()
                    Return False
                End If
            ElseIf Not administrationVerified AndAlso
                Not SilaCloudPolicy.IsConnectionAdministrator(password.Text) Then
                ShowStatus(If(String.IsNullOrEmpty(password.Text),
                    "اكتب كلمة المرور أولًا.", "كلمة المرور غير صحيحة."), True)
                password.Text = ""
                password.Focus()
                Return False
            End If
        Catch ex As Exception
            ShowStatus("لم تبدأ الاستعادة: " & VelratoPortableRestoreService.FriendlyError(ex), True)
            password.Text = ""
            Return False
        End Try
        administrationVerified = True
        ShowRestorePassword()
        password.Text = ""
        Return True
    End Function
    ''' <summary>
    ''' Throws if the app went online, or if the global database name or server no longer match,
    ''' case-insensitively, the database and server this form was built for.
    ''' </summary>
    Private Sub AssertCurrentActivity()
        If SilaCloudRuntime.IsOnline OrElse
            Not String.Equals(CStr(DataBaseName), currentDatabase, StringComparison.OrdinalIgnoreCase) OrElse
            Not String.Equals(
                OBJ.SQLconn.DataSource,
                New SqlClient.SqlConnectionStringBuilder(connection).DataSource,
                StringComparison.OrdinalIgnoreCase) Then
            Throw New InvalidOperationException("تغير النشاط المفتوح. أعد فتح الاستعادة من النشاط المطلوب.")
        End If
    End Sub
    Private Sub RestoreClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Cancelling keeps the form alive while a background restore still touches its controls.
        If busy Then e.Cancel = True
    End Sub
    Private Sub RestoreClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        If currentUserAuthorization IsNot Nothing Then currentUserAuthorization.ResetPasswordVerification()
    End Sub
    Private Async Sub ChooseClick(sender As Object, e As EventArgs) _
        Handles choose.Click
        ' AndAlso binds tighter than OrElse, so this returns when busy, or when not yet verified
        ' and the check fails.
        If busy OrElse Not administrationVerified AndAlso Not VerifyRestorePassword() Then Return
        Using dialog As New OpenFileDialog()
            dialog.Filter = "نسخ SQL Server (*.bak;*.bck;*.backup)|*.bak;*.bck;*.backup|كل الملفات (*.*)|*.*"
            dialog.Title = "اختيار النسخة"
            ' A cancelled dialog leaves the file box unchanged and starts nothing.
            If dialog.ShowDialog(Me) <> DialogResult.OK Then Return
            file.Text = dialog.FileName
        End Using
        Await RestoreSelectedAsync()
    End Sub
    Private Async Sub RestoreClick(sender As Object, e As EventArgs) _
        Handles run.Click
        Await RestoreSelectedAsync()
    End Sub
    Private Async Function RestoreSelectedAsync() As Task
        ' This runs on every call; after the first success it reduces to AssertAuthorized for a
        ' user account, or it passes directly.
        If busy OrElse Not VerifyRestorePassword() Then Return
        ' Both statements after Then are conditional, so an empty path only shows the message and
        ' returns.
        If String.IsNullOrWhiteSpace(file.Text) Then ShowStatus("اختر ملف النسخة أولًا.", True) : Return
        ' Copied once, so edits to the box during the awaits do not change which file is restored.
        Dim selectedFile As String = file.Text
        busy = True
        run.Enabled = False
        choose.Enabled = False
        Dim stagedFile As String = Nothing
        Try
            Dim backup As VelratoBackupPreview
            Dim message As String
            ' Checked before staging and again after the confirmation box, since the open activity
            ' can change while the dialog waits.
            AssertCurrentActivity()
            ShowStatus("جارٍ فحص النسخة…", False)
            ' The staged copy, not the chosen path, is previewed and restored.
            stagedFile = Await Task.Run(Function() VelratoPortableRestoreService.StageLocalBackup(connection, selectedFile))
            backup = Await Task.Run(Function() VelratoPortableRestoreService.Preview(connection, stagedFile))
            message = target.Text & vbCrLf & "استعادة النسخة بتاريخ " & backup.Finished.ToString("yyyy-MM-dd HH:mm") &
                "؟" & vbCrLf & "ستُستبدل بيانات النشاط الحالي. ستُؤخذ نسخة أمان قبل الاستبدال."
            ' Button2 makes No the default, so pressing Enter does not replace the data.
            If XtraMessageBox.Show(Me, message, "تأكيد الاستعادة", MessageBoxButtons.YesNo,
                                   MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then
                ShowStatus("لم تبدأ الاستعادة.", False)
                Return
            End If
            AssertCurrentActivity()
            ShowStatus("جارٍ استعادة بيانات النشاط الحالي…", False)
            If currentUserAuthorization Is Nothing Then
                Await Task.Run(Sub() VelratoPortableRestoreService.RestoreCurrent(connection, stagedFile, registry))
            Else
                Await Task.Run(Sub() VelratoPortableRestoreService.RestoreCurrent(connection, stagedFile, registry, currentUserAuthorization))
            End If
            RestoredDatabaseName = currentDatabase
        Catch ex As VelratoNewerBackupException
            ShowStatus("لم تبدأ الاستعادة؛ بيانات النشاط كما هي.", True)
            XtraMessageBox.Show(Me, ex.Message, "النسخة من إصدار SQL Server أحدث",
                MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Catch ex As Exception
            ShowStatus("لم تكتمل الاستعادة: " & VelratoPortableRestoreService.FriendlyError(ex), True)
        Finally
            ' The staged copy is deleted on every outcome; a deletion failure is only traced so it
            ' cannot hide the restore result.
            If stagedFile IsNot Nothing Then
                Try
                    VelratoPortableRestoreService.DeleteStagedBackup(stagedFile)
                Catch
                    Trace.WriteLine("Restore staging cleanup pending.")
                End Try
            End If
            busy = False
            ' Controls are touched only if the form still exists; it closes with OK only when a
            ' restore succeeded.
            If Not IsDisposed Then
                run.Enabled = True
                choose.Enabled = True
                If Not String.IsNullOrWhiteSpace(RestoredDatabaseName) Then
                    DialogResult = DialogResult.OK
                    Me.Close()
                End If
            End If
        End Try
    End Function
End Class
