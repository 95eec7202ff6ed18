' The home's buttons and shortcut surfaces pass their requests on through the home's own events.
Partial Public Class UcSilaWorkspaceHome

    ''' <summary>
    ''' Removes the theme-change subscription on disposal so the shared default look-and-feel, which
    ''' outlives this control, stops calling WorkspaceThemeChanged on a disposed instance; the
    ''' scroll coordinator is disposed along with it.
    ''' </summary>
    Private Sub UcSilaWorkspaceHome_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        RemoveHandler DevExpress.LookAndFeel.UserLookAndFeel.Default.StyleChanged, AddressOf WorkspaceThemeChanged
        If _scrollCoordinator IsNot Nothing Then _scrollCoordinator.Dispose()
    End Sub

    Private Sub btnAssistant_Click(sender As Object, e As EventArgs) Handles btnAssistant.Click
        RaiseEvent AssistantRequested()
    End Sub

    Private Sub btnNotifications_Click(sender As Object, e As EventArgs) Handles btnNotifications.Click
        RaiseEvent NotificationRequested()
    End Sub

    Private Sub btnWarnings_Click(sender As Object, e As EventArgs) Handles btnWarnings.Click
        RaiseEvent WarningRequested()
    End Sub

    ''' <summary>
    ''' Both shortcut surfaces share this handler, and a Nothing shortcut is dropped rather than
    ''' passed on to the host.
    ''' </summary>
    Private Sub ShortcutSurface_ShortcutRequested(shortcut As SilaWorkspaceShortcutDefinition) Handles shortcutRibbonSurface.ShortcutRequested, groupShortcutSurface.ShortcutRequested
        If shortcut IsNot Nothing Then RaiseEvent ShortcutRequested(shortcut)
    End Sub

    ''' <summary>
    ''' Order changes are taken only from the ribbon surface, and the key list is forwarded
    ''' unchanged.
    ''' </summary>
    Private Sub shortcutRibbonSurface_ShortcutOrderChanged(orderedTargetKeys As IEnumerable(Of String)) Handles shortcutRibbonSurface.ShortcutOrderChanged
        RaiseEvent ShortcutOrderChanged(orderedTargetKeys)
    End Sub

End Class
