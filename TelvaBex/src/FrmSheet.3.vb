' Shared helpers give FrmSheet's controls a common look: bold group captions, right-aligned
' labels, fill-docked editors and icon-only buttons. Each Configure routine sets the name and
' layout of the control it is passed and returns nothing. LoadSvg builds an SVG image from a
' string resource, while ConfigureIconCommand loads a ready-made SvgImage object from the
' resources.
Imports System.Drawing
Imports System.Windows.Forms
Imports DevExpress.Utils
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports System.ComponentModel
Imports DevExpress.XtraLayout

Partial Class FrmSheet
    Inherits DevExpress.XtraEditors.XtraForm


    Private Shared Function LoadSvg(resources As System.ComponentModel.ComponentResourceManager, key As String) As DevExpress.Utils.Svg.SvgImage
        ' The resource string is encoded as UTF-8 bytes and parsed from a memory stream, so the
        ' key must name a string resource holding SVG markup.
        Return DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString(key))))
    End Function

    Private Shared Sub ConfigureGroup(group As DevExpress.XtraEditors.GroupControl, name As String, caption As String)
        group.Name = name
        group.Text = caption
        group.Padding = New Padding(2)
        group.AppearanceCaption.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        ' Without UseFont the caption font assigned above is ignored.
        group.AppearanceCaption.Options.UseFont = True

    End Sub

    Private Shared Sub ConfigureLabel(label As DevExpress.XtraEditors.LabelControl, name As String, text As String)
        label.Name = name
        label.Text = text
        label.Dock = System.Windows.Forms.DockStyle.Fill
        label.Margin = New Padding(3)
        ' Horizontal auto-size widens the label to fit its text, and Far alignment pushes the text
        ' toward the editor beside it.
        label.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        label.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        label.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        label.Appearance.Options.UseTextOptions = True
    End Sub

    Private Shared Sub ConfigureEditor(editor As DevExpress.XtraEditors.BaseEdit, name As String)
        editor.Name = name
        editor.Dock = System.Windows.Forms.DockStyle.Fill
        editor.Margin = New Padding(3, 4, 3, 4)
        ' Only editors derived from TextEdit get the fixed height and centred text; other BaseEdit
        ' types keep just the name, dock and margin.
        Dim textEditor = TryCast(editor, DevExpress.XtraEditors.TextEdit)
        If textEditor IsNot Nothing Then
            ' Turning off AutoHeight lets Dock Fill set the editor's height.
            textEditor.Properties.AutoHeight = False
            textEditor.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            textEditor.Properties.Appearance.Options.UseTextOptions = True
        End If
    End Sub


    Private Shared Sub ConfigureIconCommand(button As DevExpress.XtraEditors.SimpleButton,
                                            name As String,
                                            hint As String,
                                            resources As System.ComponentModel.ComponentResourceManager)
        button.Name = name
        button.AccessibleName = hint
        button.ToolTip = hint
        button.Dock = System.Windows.Forms.DockStyle.Right
        button.Size = New System.Drawing.Size(51, 41)
        button.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        button.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        ' The image key comes from the control name, so "btnSave" reads
        ' "btnSave.ImageOptions.SvgImage". Renaming a button without renaming its resource breaks
        ' this lookup.
        button.ImageOptions.SvgImage = CType(resources.GetObject(name & ".ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        button.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        button.TabStop = False

    End Sub

End Class
