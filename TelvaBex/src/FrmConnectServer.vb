' Loads the saved server, login, password and directory database into four boxes when the form
' opens. Test builds a connection string from the boxes and tries to open it. Save writes the
' boxes back through SilaSettingsStore.UpdateSettings, derives the catalog-less server connection
' from the stored values, and closes with OK. ConfirmRemoveCloudConnection is shared and does not
' use the form's fields.
Imports DevExpress.XtraEditors
Imports System.Data.SqlClient

''' <summary>
''' Edits the SQL Server connection kept in My.Settings: server, login, password and the
''' companies directory database. An empty login means Windows authentication.
''' </summary>
Public Class FrmConnectServer

    ''' <summary>
    ''' Asks before the device's online connection is removed; on Yes the connection returns to
    ''' local mode, which the administrator password must allow. True when it was removed.
    ''' </summary>
    Public Shared Function ConfirmRemoveCloudConnection(owner As IWin32Window, password As String) As Boolean
        ' Any answer other than Yes, including closing the box, returns False and leaves the
        ' online link as it is.
        If XtraMessageBox.Show(owner, "سيتم إلغاء ربط هذا الجهاز بالأونلاين والعودة إلى الاتصال المحلي. هل تريد المتابعة؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) <> DialogResult.Yes Then
            Return False
        End If
        ' Blocks the calling thread until the switch to local mode finishes; a failure there is
        ' thrown to the caller instead of returning False.
        SilaCloudRuntime.SelectLocalModeAsync(password, Threading.CancellationToken.None).GetAwaiter().GetResult()
        Return True
    End Function

    Private Sub FrmConnectServer_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ServerName.Text = My.Settings.server_name
        LoginName.Text = My.Settings.name_sa
        LoginPassword.Text = My.Settings.pas_sa
        CompanyDb.Text = My.Settings.Company_db
    End Sub

    Friend Function BuildConnectionString() As String
        ' The five-second timeout keeps Test and any other caller from waiting long on a server
        ' that cannot be reached.
        Dim builder As New SqlConnectionStringBuilder With {.DataSource = ServerName.Text.Trim(), .ConnectTimeout = 5}
        If LoginName.Text.Trim() = "" Then
            builder.IntegratedSecurity = True
        Else
            builder.UserID = LoginName.Text.Trim()
            ' The password is not trimmed, here or on save, so spaces around it stay part of it.
            builder.Password = LoginPassword.Text
        End If
        ' A blank database box leaves InitialCatalog unset, so the login's default database is
        ' opened.
        If CompanyDb.Text.Trim() <> "" Then builder.InitialCatalog = CompanyDb.Text.Trim()
        Return builder.ConnectionString
    End Function

    Private Sub BtnTest_Click(sender As Object, e As EventArgs) Handles BtnTest.Click
        Try
            Using conn As New SqlConnection(BuildConnectionString())
                conn.Open()
            End Using
            ' Success only proves the login could open a connection; Using closes it at once.
            XtraMessageBox.Show("تم الاتصال بالخادم بنجاح", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            XtraMessageBox.Show("تعذر الاتصال بالخادم: " & ex.Message, "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    Private Sub BtnSave_Click(sender As Object, e As EventArgs) Handles BtnSave.Click
        If ServerName.Text.Trim() = "" Then
            XtraMessageBox.Show("الرجاء إدخال اسم الخادم", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If
        SilaSettingsStore.UpdateSettings(Sub()
                                             ' Save stores the same trimmed text that Test used,
                                             ' so a tested connection is the one saved.
                                             My.Settings.server_name = SilaSettingsStore.CleanXml(ServerName.Text.Trim())
                                             My.Settings.name_sa = SilaSettingsStore.CleanXml(LoginName.Text.Trim())
                                             My.Settings.pas_sa = SilaSettingsStore.CleanXml(LoginPassword.Text)
                                             My.Settings.Company_db = SilaSettingsStore.CleanXml(CompanyDb.Text.Trim())
                                             ' The server connection (no catalog) that the new company wizard opens.
                                             My.Settings.serverCn = SilaStartupConnectionDefaults.BuildServerConnectionString(New SilaStartupConnectionProfile(My.Settings.server_name, My.Settings.name_sa, My.Settings.pas_sa, My.Settings.Company_db, False))
                                             ' CnServer gets the same server connection as
                                             ' serverCn.
                                             My.Settings.CnServer = My.Settings.serverCn
                                         End Sub)
        ' A caller that showed the form with ShowDialog sees OK only here; Cancel closes without
        ' saving.
        DialogResult = DialogResult.OK
        Close()
    End Sub

    Private Sub BtnCancel_Click(sender As Object, e As EventArgs) Handles BtnCancel.Click
        Close()
    End Sub
End Class
