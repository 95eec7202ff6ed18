' Handles the selector's sidebar buttons: while the cloud runtime is online, new, edit and delete
' go to the cloud creation and administration flows, and otherwise they open a modal dialog or run
' a registry command against the local company registry. After the dialog closes or the command
' runs, the new, edit, delete and server buttons reload the list with show_company; the update and
' help buttons do not. StartupSettingsUpdate copies fallback connection defaults into My.Settings,
' and LoadCompanyRegistryRows is the loader the refresh button runs on the thread pool.
Imports System.Data.SqlClient
Imports DevExpress.XtraEditors

Partial Public Class FrmChoseCombany

    ''' <summary>The connection values the selector starts from (saved, or the defaults).</summary>
    Private NotInheritable Class StartupConnectionState
        Public Defaults As SilaStartupConnectionProfile
    End Class

    ''' <summary>Writes the defaults the selector fell back to into the saved settings.</summary>
    Private NotInheritable Class StartupSettingsUpdate
        Public State As StartupConnectionState
        Public ConnectionString As String

        Public Sub Apply()
            ' Each default value goes through CleanXml before it is stored, while ConnectionString
            ' is written as given into both serverCn and CnServer.
            My.Settings.server_name = SilaSettingsStore.CleanXml(State.Defaults.ServerName)
            My.Settings.name_sa = SilaSettingsStore.CleanXml(State.Defaults.UserName)
            My.Settings.pas_sa = SilaSettingsStore.CleanXml(State.Defaults.Password)
            My.Settings.Company_db = SilaSettingsStore.CleanXml(State.Defaults.CompanyDatabase)
            My.Settings.serverCn = ConnectionString
            My.Settings.CnServer = ConnectionString
        End Sub
    End Class

    ''' <summary>Reads the company registry through the same load and failure classification as show_company.</summary>
    Private Function LoadCompanyRegistryRows(connectionString As String) As SilaCompanyRegistryLoadResult
        ' The loader is a lambda so the connection string is captured for when Load runs it;
        ' failures are classified by ClassifyCompanyRegistryFailure.
        Return SilaCompanyRegistryLoadCoordinator.Load(Function() LoadCompanyRegistryTable(connectionString),
                                                       AddressOf ClassifyCompanyRegistryFailure, Nothing)
    End Function

    Private Sub BtnNewDB_Click(sender As Object, e As EventArgs) Handles BtnNewDB.Click
        ' Online, the local new-company dialog and the reload are both skipped.
        If SilaCloudRuntime.IsOnline Then
            CreateCloudCompany()
            Return
        End If
        Using newCompany As New FrmNewCompany()
            newCompany.ShowDialog(Me)
        End Using
        ' The list is reloaded whatever the dialog returned, because its result is not checked.
        show_company()
    End Sub

    ''' <summary>Renames the focused company in the registry; online, the cloud administration does it.</summary>
    Private Sub BtnEditDB_Click(sender As Object, e As EventArgs) Handles BtnEditDB.Click
        ' The colon puts both statements on the single-line If, so Return runs only when online.
        If SilaCloudRuntime.IsOnline Then OpenCloudAdministration() : Return
        Dim databaseName = FocusedCompanySupportValue("databasename")
        ' An empty name stops before the rename dialog opens.
        If databaseName = "" Then Return
        Using editor As New Frm_UpdateNameCompany()
            editor.COMPANY.Text = FocusedCompanySupportValue("COMPANY")
            editor.databasename.Text = databaseName
            editor.txt_database.Text = databaseName
            editor.ShowDialog(Me)
        End Using
        show_company()
    End Sub

    ''' <summary>Takes the focused company off the registry; its database stays on the server. Online, the cloud administration does it.</summary>
    Private Sub BtnDeleteDB_Click(sender As Object, e As EventArgs) Handles BtnDeleteDB.Click
        If SilaCloudRuntime.IsOnline Then OpenCloudAdministration() : Return
        Dim databaseName = FocusedCompanySupportValue("databasename")
        ' OrElse skips the confirmation when the name is empty, and any answer other than Yes
        ' returns without deleting.
        If databaseName = "" OrElse XtraMessageBox.Show(Me, "حذف الشركة «" & FocusedCompanySupportValue("COMPANY") & "» من قائمة الشركات؟", "حذف الشركة",
                                                         MessageBoxButtons.YesNo, MessageBoxIcon.Warning) <> DialogResult.Yes Then Return
        Try
            Using cn As New SqlConnection(BuildCompanyRegistryConnectionString()),
                  cmd As New SqlCommand("DELETE FROM dbo.COMPANY WHERE databasename=@databasename", cn)
                cmd.Parameters.AddWithValue("@databasename", databaseName)
                cn.Open()
                cmd.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر حذف الشركة.", ex, "FrmChoseCombany.BtnDeleteDB_Click", Me, ex.Message, MessageBoxIcon.Error, "")
        End Try
        ' The list is reloaded even after a failed delete, since the Catch only reports the error.
        show_company()
    End Sub

    Private Sub BtnSQL_Click(sender As Object, e As EventArgs) Handles BtnSQL.Click
        Using connect As New FrmConnectServer()
            connect.ShowDialog(Me)
        End Using
        show_company()
    End Sub

    Private Sub BtnUpdate_Click(sender As Object, e As EventArgs) Handles BtnUpdate.Click
        ' The license loader field lets the dialog prepare the local license before it checks for
        ' updates.
        Using check As New FrmCheckUpdate() With {.PrepareLicenseForCheck = _companySelectionLicenseLoader}
            check.ShowDialog(Me)
        End Using
    End Sub

    Private Sub BtnHelp_Click(sender As Object, e As EventArgs) Handles BtnHelp.Click
        ' The flag blocks a second launch while one is running, and Finally clears it even if the
        ' launcher throws.
        If _companySelectionSupportOpening OrElse Not TryPrepareCompanySelectionSupportIdentity() Then Return
        _companySelectionSupportOpening = True
        Try
            _companySelectionSupportLauncher.Invoke(Me, ZaldaTorEntryPoint.Login, FocusedCompanySupportValue("databasename"), FocusedCompanySupportValue("COMPANY"))
        Finally
            _companySelectionSupportOpening = False
        End Try
    End Sub

    ''' <summary>Enter opens the focused company as a double-click does.</summary>
    Private Sub GridView1_KeyDown(sender As Object, e As KeyEventArgs) Handles GridView1.KeyDown
        ' DoubleClick is an Async Sub, so this returns as soon as the open reaches its first
        ' await.
        If e.KeyCode = Keys.Enter Then GridView1_DoubleClick(sender, e)
    End Sub

    ''' <summary>The cloud open's connection step: the session takes the cloud company just authorized.</summary>
    Private Function MarkSelectorCompleted() As Task
        ' No asynchronous work is done, so an already completed task is returned.
        DataBaseName = SilaCloudRuntime.SelectedDatabase
        Return Task.CompletedTask
    End Function
End Class
