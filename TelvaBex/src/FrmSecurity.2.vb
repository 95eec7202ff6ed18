Partial Class FrmSecurity
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Adds a fixed 38 to the total passed in, so rows totalling 120 give a group height of 158.
    ''' </summary>
    Private Shared Function GroupHeight(rowsTotal As Integer) As Integer
        Return 38 + rowsTotal
    End Function

    Private Shared Sub ConfigureGroup(group As DevExpress.XtraEditors.GroupControl, name As String, caption As String)
        group.Name = name
        group.Text = caption
        group.Padding = New System.Windows.Forms.Padding(2)
        group.AppearanceCaption.Font = New System.Drawing.Font("Segoe UI", 9.5F, System.Drawing.FontStyle.Bold)
        ' UseFont must be set for the assigned bold caption font to take effect instead of the
        ' default appearance font.
        group.AppearanceCaption.Options.UseFont = True
    End Sub

    Private Shared Sub ConfigureCaption(label As DevExpress.XtraEditors.LabelControl, name As String, caption As String)
        label.Name = name
        label.Text = caption
        label.Dock = System.Windows.Forms.DockStyle.Fill
        ' Turning off auto-size lets the Fill dock size the label to its cell, so the right
        ' alignment lines captions up against their editors.
        label.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        label.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        label.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ' Without UseTextOptions the horizontal and vertical alignments set above are ignored.
        label.Appearance.Options.UseTextOptions = True
    End Sub

    Private Shared Sub ConfigureEditor(editor As DevExpress.XtraEditors.BaseEdit, name As String)
        editor.Name = name
        editor.Dock = System.Windows.Forms.DockStyle.Fill
        ' Checks get the same 3,4 margin in ConfigureCheck, so editors and check boxes line up
        ' vertically.
        editor.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
    End Sub

    Private Shared Sub ConfigureCheck(check As DevExpress.XtraEditors.CheckEdit, name As String, caption As String, tabIndex As Integer)
        check.Name = name
        check.Dock = System.Windows.Forms.DockStyle.Fill
        check.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        ' A CheckEdit's caption is set through Properties.Caption rather than Text, and this
        ' helper also assigns the tab order.
        check.Properties.Caption = caption
        check.TabIndex = tabIndex
    End Sub

    Private Shared Sub ConfigurePage(page As DevExpress.XtraTab.XtraTabPage, name As String, caption As String, iconKey As String, resources As System.ComponentModel.ComponentResourceManager)
        page.Name = name
        page.Text = caption
        page.Padding = New System.Windows.Forms.Padding(4)
        ' The page icon comes from LoadSecuritySvg using the caller's resource manager and key,
        ' drawn at 18 by 18.
        page.ImageOptions.SvgImage = LoadSecuritySvg(resources, iconKey)
        page.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
    End Sub

    Private Shared Sub ConfigureCommand(button As DevExpress.XtraEditors.SimpleButton, name As String, caption As String, hint As String, iconKey As String, resources As System.ComponentModel.ComponentResourceManager, width As Integer)
        button.Name = name
        button.AccessibleName = caption
        button.Text = caption
        button.ToolTip = hint
        ' Height is fixed at 41 while each caller chooses the width, so command buttons in a row
        ' share one height.
        button.Size = New System.Drawing.Size(width, 41)
        button.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        button.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        button.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5F)
        button.Appearance.Options.UseFont = True
        button.ImageOptions.SvgImage = LoadSecuritySvg(resources, iconKey)
        button.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        ' The 20 by 20 icon sits to the left of the caption text.
        button.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
    End Sub
End Class
