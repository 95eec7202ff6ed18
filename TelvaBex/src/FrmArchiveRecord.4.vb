' Gives a command button one uniform setup: name, caption, tooltip, fixed size, light paint style
' and a resource-loaded SVG icon.
Partial Class FrmArchiveRecord
    Inherits DevExpress.XtraEditors.XtraForm

    Private Shared Sub ConfigureCommand(button As DevExpress.XtraEditors.SimpleButton, name As String, caption As String, hint As String, iconKey As String, resources As System.ComponentModel.ComponentResourceManager)
        button.Name = name
        button.AccessibleName = caption
        button.Text = caption
        button.ToolTip = hint
        button.Size = New Size(118, 41)
        button.Margin = New Padding(2, 0, 2, 0)
        button.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        button.Appearance.Font = New Font("Segoe UI", 9.5F)
        button.Appearance.Options.UseFont = True
        ' The resource under iconKey is SVG text, which is UTF-8 encoded and parsed from memory; a
        ' missing key returns Nothing, and GetBytes then throws.
        button.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString(iconKey))))
        button.ImageOptions.SvgImageSize = New Size(20, 20)
        button.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopRight
    End Sub
End Class
