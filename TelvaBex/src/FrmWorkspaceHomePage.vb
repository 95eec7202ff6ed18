' Hosts one home control that is moved in and out of pnlHomeHost, and keeps the form's background
' and panel colours in step with the DevExpress skin. The constructor hooks the global
' style-changed event and applies the theme once, and Disposed unhooks it. A user close is
' cancelled until PrepareForWorkspaceShutdown has been called.
Partial Public Class FrmWorkspaceHomePage

    Private _allowClose As Boolean

    Public Sub New()
        InitializeComponent()

        ' The default look-and-feel is shared, so its event keeps this form referenced until the
        ' Disposed handler removes it.
        AddHandler DevExpress.LookAndFeel.UserLookAndFeel.Default.StyleChanged, AddressOf WorkspaceThemeChanged
        ApplyWorkspaceTheme()
    End Sub

    Private Sub WorkspaceThemeChanged(sender As Object, e As EventArgs)
        ApplyWorkspaceTheme()
    End Sub

    Private Sub ApplyWorkspaceTheme()
        Me.Appearance.BackColor = VelratoWorkspaceThemeHelper.ControlColor
        Me.Appearance.Options.UseBackColor = True
        VelratoWorkspaceThemeHelper.ApplyPanel(pnlHomeHost, False, False)
    End Sub

    Friend Sub AttachHomeControl(homeControl As Control)
        ' Returns early when the control is already hosted here, so repeated calls do not reorder
        ' it.
        If homeControl Is Nothing OrElse homeControl.IsDisposed OrElse homeControl.Parent Is pnlHomeHost Then Exit Sub

        If homeControl.Parent IsNot Nothing Then
            homeControl.Parent.Controls.Remove(homeControl)
        End If

        homeControl.Dock = DockStyle.Fill
        pnlHomeHost.Controls.Add(homeControl)
        homeControl.BringToFront()
    End Sub

    Friend Sub DetachHomeControl(targetParent As Control)
        If targetParent Is Nothing OrElse targetParent.IsDisposed OrElse pnlHomeHost.Controls.Count = 0 Then Exit Sub

        ' Takes the first child only, so this relies on the panel holding just the attached home
        ' control.
        Dim homeControl = pnlHomeHost.Controls(0)
        pnlHomeHost.Controls.Remove(homeControl)
        homeControl.Dock = DockStyle.Fill
        targetParent.Controls.Add(homeControl)
        homeControl.BringToFront()
    End Sub

    Friend Sub PrepareForWorkspaceShutdown()
        _allowClose = True
    End Sub

    Private Sub FrmWorkspaceHomePage_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Only user-initiated closes are blocked; closes for other reasons, such as application
        ' exit, still go through.
        If Not _allowClose AndAlso e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
        End If
    End Sub

    Private Sub FrmWorkspaceHomePage_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        RemoveHandler DevExpress.LookAndFeel.UserLookAndFeel.Default.StyleChanged, AddressOf WorkspaceThemeChanged
    End Sub

End Class
