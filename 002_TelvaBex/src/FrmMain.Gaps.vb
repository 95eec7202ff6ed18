Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors

' Ribbon commands of the main form that its pieces call by name.
Partial Public Class FrmMain

    ''' <summary>Ends the user's session after a confirmation: other screens close and the startup flow signs in again.</summary>
    Private Sub BarLogout_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarLogout.ItemClick
        If XtraMessageBox.Show(Me, "تسجيل الخروج من المستخدم الحالي؟", "تسجيل الخروج", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return
        VelratoReadOnlyDataLoader.ClearSessionCache()
        SetUserHistory(0, 0, "تسجيل الخروج", "تسجيل خروج من النظام باسم مستخدم: [ " & UserCaption & " ]  عند الساعة: " & Now & " ")
        For Each openForm As Form In Application.OpenForms.Cast(Of Form).ToList
            If openForm IsNot Me AndAlso openForm IsNot My.Forms.m_FrmChoseCombany Then openForm.Close()
        Next
        ShiftExitPromptHandled = False
        VelratoStartupCoordinator.Reauthenticate(Me)
    End Sub

    Private Sub BarActiveInfo_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarActiveInfo.ItemClick
        Using activationInfo As New frmActivationInfo()
            activationInfo.ShowDialog(Me)
        End Using
    End Sub

    Private Sub BarHelp_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarHelp.ItemClick
        ZaldaTorRuntime.Open(Me, ZaldaTorEntryPoint.MainShell, Convert.ToString(DataBaseName), SysCompanyName)
    End Sub

    Private Sub BarUpdate_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarUpdate.ItemClick
        Using check As New FrmCheckUpdate()
            check.ShowDialog(Me)
        End Using
    End Sub

    Private Sub BarWhatsApp_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarWhatsApp.ItemClick
        OpenOrActivateWhatsAppCenter(Me)
    End Sub

    ''' <summary>Opens a module's primary form in a main tab from its factory, or brings the open one forward.</summary>
    Private Sub OpenPrimaryWorkspaceForm(moduleKey As String, factory As Func(Of Form))
        OpenOrActivateWorkspaceModule(moduleKey, If(GetWorkspaceCatalogModule(moduleKey)?.Caption, moduleKey), factory)
    End Sub

    ''' <summary>Brings the open WhatsApp center forward, or opens one; a draft, when given, is put into it.</summary>
    Friend Shared Sub OpenOrActivateWhatsAppCenter(owner As IWin32Window, draft As SilaWhatsAppCenterDocumentDraft)
        Dim center = Application.OpenForms.OfType(Of FrmWhatsAppCenter)().FirstOrDefault()
        If center Is Nothing Then
            center = New FrmWhatsAppCenter()
            center.Show(owner)
        Else
            center.Activate()
        End If
        If draft IsNot Nothing Then center.ApplyIndividualDraft(draft)
    End Sub

    ''' <summary>True when a saved shortcut is the one for the current route (same key, as the save and remove paths compare them).</summary>
    Private Shared Function IsCurrentWorkspaceShortcut(currentShortcut As SilaWorkspaceShortcutDefinition, shortcut As SilaWorkspaceShortcutDefinition) As Boolean
        Return shortcut IsNot Nothing AndAlso String.Equals(shortcut.Key, currentShortcut.Key, StringComparison.Ordinal)
    End Function
End Class
