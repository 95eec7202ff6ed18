Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports DevExpress.Utils
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmUpdateOffer
    Inherits DevExpress.XtraEditors.XtraForm

    Friend WithEvents HeaderLabel As LabelControl
    Friend WithEvents DescriptionLabel As LabelControl
    Friend WithEvents Body As Panel
    Friend WithEvents WhatsNewGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents WhatsNewTitle As LabelControl
    Friend WithEvents HighlightsPanel As FlowLayoutPanel
    Friend WithEvents CommandPanel As PanelControl
    Friend WithEvents Commands As FlowLayoutPanel
    Friend WithEvents BtnUpdateNow As SimpleButton
    Friend WithEvents BtnLater As SimpleButton
    Friend WithEvents StatusLabel As LabelControl

    Private Sub InitializeComponent()
        Dim resources As ComponentResourceManager = New ComponentResourceManager(GetType(FrmUpdateOffer))
        Me.HeaderLabel = New LabelControl()
        Me.DescriptionLabel = New LabelControl()
        Me.Body = New Panel()
        Me.WhatsNewGroup = New DevExpress.XtraEditors.GroupControl()
        Me.WhatsNewTitle = New LabelControl()
        Me.HighlightsPanel = New FlowLayoutPanel()
        Me.CommandPanel = New PanelControl()
        Me.Commands = New FlowLayoutPanel()
        Me.BtnLater = New SimpleButton()
        Me.BtnUpdateNow = New SimpleButton()
        Me.StatusLabel = New LabelControl()
        CType(Me.WhatsNewGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.WhatsNewGroup.SuspendLayout()
        Me.HighlightsPanel.SuspendLayout()
        CType(Me.CommandPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CommandPanel.SuspendLayout()
        Me.Body.SuspendLayout()
        Me.SuspendLayout()
        '
        'HeaderLabel
        '
        Me.HeaderLabel.Name = "HeaderLabel"
        Me.HeaderLabel.Dock = DockStyle.Top
        Me.HeaderLabel.Height = 34
        Me.HeaderLabel.Padding = New Padding(10, 6, 10, 0)
        Me.HeaderLabel.AutoSizeMode = LabelAutoSizeMode.None
        Me.HeaderLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!, FontStyle.Bold)
        Me.HeaderLabel.Appearance.Options.UseFont = True
        Me.HeaderLabel.Appearance.TextOptions.VAlignment = VertAlignment.Center
        Me.HeaderLabel.Appearance.Options.UseTextOptions = True
        Me.HeaderLabel.Text = "يوجد تحديث جديد"
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Name = "DescriptionLabel"
        Me.DescriptionLabel.Dock = DockStyle.Top
        Me.DescriptionLabel.Height = 26
        Me.DescriptionLabel.Padding = New Padding(10, 0, 10, 4)
        Me.DescriptionLabel.AutoSizeMode = LabelAutoSizeMode.None
        Me.DescriptionLabel.Appearance.TextOptions.VAlignment = VertAlignment.Center
        Me.DescriptionLabel.Appearance.Options.UseTextOptions = True
        Me.DescriptionLabel.Appearance.TextOptions.HAlignment = HorzAlignment.Near
        Me.DescriptionLabel.Text = "إصدار جديد من نظام سيلا جاهز للتنزيل."
        '
        'Body
        '
        Me.Body.Name = "Body"
        Me.Body.Dock = DockStyle.Fill
        Me.Body.Padding = New Padding(6, 2, 6, 2)

        '
        'WhatsNewGroup
        '
        Me.WhatsNewGroup.Name = "WhatsNewGroup"
        Me.WhatsNewGroup.Text = "ما الجديد في هذا الإصدار"
        Me.WhatsNewGroup.Dock = DockStyle.Fill
        Me.WhatsNewGroup.Padding = New Padding(2)
        Me.WhatsNewGroup.AppearanceCaption.Font = New System.Drawing.Font("Segoe UI", 9.5!, FontStyle.Bold)
        Me.WhatsNewGroup.AppearanceCaption.Options.UseFont = True

        '
        'WhatsNewTitle
        '
        Me.WhatsNewTitle.Name = "WhatsNewTitle"
        Me.WhatsNewTitle.Dock = DockStyle.Top
        Me.WhatsNewTitle.Height = 32
        Me.WhatsNewTitle.Padding = New Padding(8, 2, 8, 0)
        Me.WhatsNewTitle.AutoSizeMode = LabelAutoSizeMode.None
        Me.WhatsNewTitle.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!, FontStyle.Bold)
        Me.WhatsNewTitle.Appearance.Options.UseFont = True
        Me.WhatsNewTitle.Appearance.TextOptions.VAlignment = VertAlignment.Center
        Me.WhatsNewTitle.Appearance.Options.UseTextOptions = True
        Me.WhatsNewTitle.Text = "تحديثات وإصلاحات"

        '
        'HighlightsPanel
        '
        Me.HighlightsPanel.Name = "HighlightsPanel"
        Me.HighlightsPanel.Dock = DockStyle.Fill
        Me.HighlightsPanel.FlowDirection = FlowDirection.TopDown
        Me.HighlightsPanel.WrapContents = False
        Me.HighlightsPanel.AutoScroll = True
        Me.HighlightsPanel.Padding = New Padding(6, 4, 6, 4)
        Me.HighlightsPanel.RightToLeft = RightToLeft.Yes

        '
        'CommandPanel
        '
        Me.CommandPanel.Name = "CommandPanel"
        Me.CommandPanel.Dock = DockStyle.Bottom
        Me.CommandPanel.Height = 49
        Me.CommandPanel.MinimumSize = New Size(0, 49)
        Me.CommandPanel.MaximumSize = New Size(0, 49)

        '
        'Commands
        '
        Me.Commands.Name = "Commands"
        Me.Commands.Dock = DockStyle.Fill
        Me.Commands.Padding = New Padding(4, 2, 4, 0)
        Me.Commands.FlowDirection = FlowDirection.RightToLeft
        Me.Commands.RightToLeft = RightToLeft.No
        Me.Commands.WrapContents = False
        Me.Commands.Controls.AddRange(New Control() {BtnUpdateNow, BtnLater})
        Me.CommandPanel.Controls.Add(Commands)

        '
        'BtnLater
        '
        ConfigureIconCommand(BtnLater, "BtnLater", "لاحقًا", "لاحقًا (Esc)", "BtnLaterSvg", resources, 90)

        '
        'BtnUpdateNow
        '
        ConfigureIconCommand(BtnUpdateNow, "BtnUpdateNow", "حدّث الآن", "حدّث الآن (Enter)", "BtnUpdateNowSvg", resources, 110)

        '
        'StatusLabel
        '
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Dock = DockStyle.Bottom
        Me.StatusLabel.Height = 32
        Me.StatusLabel.Padding = New Padding(10, 0, 10, 4)
        Me.StatusLabel.AutoSizeMode = LabelAutoSizeMode.None
        Me.StatusLabel.Appearance.TextOptions.WordWrap = WordWrap.Wrap
        Me.StatusLabel.Appearance.TextOptions.VAlignment = VertAlignment.Center
        Me.StatusLabel.Appearance.Options.UseTextOptions = True
        Me.StatusLabel.Text = "اضغط «حدّث الآن» للتنزيل، أو «لاحقًا» للتذكير غدًا."

        '
        'FrmUpdateOffer
        '
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = AutoScaleMode.Font
        Me.ClientSize = New Size(560, 360)
        Me.MinimumSize = New Size(480, 320)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.AcceptButton = BtnUpdateNow
        Me.CancelButton = BtnLater
        Me.StartPosition = FormStartPosition.CenterParent
        Me.RightToLeft = RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.Text = "يوجد تحديث جديد"

        ' Fill goes before the bottom docked surfaces so it keeps the remaining center; later additions win docking priority.
        Me.Controls.Add(Me.Body)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.CommandPanel)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)

        Me.WhatsNewGroup.Controls.Add(Me.HighlightsPanel)
        Me.WhatsNewGroup.Controls.Add(Me.WhatsNewTitle)
        Me.Body.Controls.Add(Me.WhatsNewGroup)

        CType(Me.WhatsNewGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.WhatsNewGroup.ResumeLayout(False)
        Me.HighlightsPanel.ResumeLayout(False)
        Me.HighlightsPanel.PerformLayout()
        CType(Me.CommandPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CommandPanel.ResumeLayout(False)
        Me.Body.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Private Shared Sub ConfigureIconCommand(button As SimpleButton, name As String, caption As String, hint As String, iconKey As String, resources As ComponentResourceManager, width As Integer)
        button.Name = name
        button.AccessibleName = caption
        button.ToolTip = hint
        button.Text = caption
        button.Size = New Size(width, 41)
        button.Margin = New Padding(2, 0, 2, 0)
        button.PaintStyle = PaintStyles.Light
        button.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        button.Appearance.Options.UseFont = True
        button.ImageOptions.SvgImage = LoadSvg(resources, iconKey)
        button.ImageOptions.SvgImageSize = New Size(20, 20)
        button.ImageOptions.Location = ImageLocation.MiddleRight
    End Sub

    Private Shared Function LoadSvg(resources As ComponentResourceManager, key As String) As SvgImage
        Return SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString(key))))
    End Function

End Class
