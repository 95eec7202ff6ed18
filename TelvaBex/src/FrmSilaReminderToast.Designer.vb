<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmSilaReminderToast
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            RemoveHandler DevExpress.LookAndFeel.UserLookAndFeel.Default.StyleChanged, AddressOf ThemeChanged

            If components IsNot Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmSilaReminderToast))
        Me.hideTimer = New System.Windows.Forms.Timer(Me.components)
        Me.fadeTimer = New System.Windows.Forms.Timer(Me.components)
        Me.cardPanel = New DevExpress.XtraEditors.PanelControl()
        Me.toastLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.picNotificationIcon = New DevExpress.XtraEditors.PictureEdit()
        Me.pnlText = New DevExpress.XtraEditors.PanelControl()
        Me.textLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.lblTitle = New DevExpress.XtraEditors.LabelControl()
        Me.lblMessage = New DevExpress.XtraEditors.LabelControl()
        Me.detailsLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.lblDetails = New DevExpress.XtraEditors.LabelControl()
        Me.lblTime = New DevExpress.XtraEditors.LabelControl()
        Me.btnClose = New DevExpress.XtraEditors.SimpleButton()
        Me.Commands = New System.Windows.Forms.FlowLayoutPanel()
        Me.btnOpen = New DevExpress.XtraEditors.SimpleButton()
        Me.btnSnooze = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.cardPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cardPanel.SuspendLayout()
        Me.toastLayout.SuspendLayout()
        CType(Me.picNotificationIcon.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pnlText, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlText.SuspendLayout()
        Me.textLayout.SuspendLayout()
        Me.detailsLayout.SuspendLayout()
        Me.Commands.SuspendLayout()
        Me.SuspendLayout()
        '
        'hideTimer
        '
        Me.hideTimer.Interval = 15000
        '
        'fadeTimer
        '
        Me.fadeTimer.Interval = 50
        '
        'cardPanel
        '
        Me.cardPanel.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple
        Me.cardPanel.Controls.Add(Me.toastLayout)
        Me.cardPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cardPanel.Location = New System.Drawing.Point(0, 0)
        Me.cardPanel.Name = "cardPanel"
        Me.cardPanel.Padding = New System.Windows.Forms.Padding(10)
        Me.cardPanel.Size = New System.Drawing.Size(380, 168)
        Me.cardPanel.TabIndex = 0
        '
        'toastLayout
        '
        Me.toastLayout.BackColor = System.Drawing.Color.Transparent
        Me.toastLayout.ColumnCount = 3
        Me.toastLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 48.0!))
        Me.toastLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.toastLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 28.0!))
        Me.toastLayout.Controls.Add(Me.picNotificationIcon, 0, 0)
        Me.toastLayout.Controls.Add(Me.pnlText, 1, 0)
        Me.toastLayout.Controls.Add(Me.btnClose, 2, 0)
        Me.toastLayout.Controls.Add(Me.Commands, 0, 1)
        Me.toastLayout.SetColumnSpan(Me.Commands, 3)
        Me.toastLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.toastLayout.Location = New System.Drawing.Point(12, 12)
        Me.toastLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.toastLayout.Name = "toastLayout"
        Me.toastLayout.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.toastLayout.RowCount = 2
        Me.toastLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.toastLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 38.0!))
        Me.toastLayout.Size = New System.Drawing.Size(356, 144)
        Me.toastLayout.TabIndex = 0
        '
        'picNotificationIcon
        '
        Me.picNotificationIcon.Dock = System.Windows.Forms.DockStyle.Fill
        Me.picNotificationIcon.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(CType(resources.GetObject("NotificationSvg"), String))))
        Me.picNotificationIcon.Margin = New System.Windows.Forms.Padding(4, 24, 4, 24)
        Me.picNotificationIcon.Name = "picNotificationIcon"
        Me.picNotificationIcon.Properties.AllowFocused = False
        Me.picNotificationIcon.Properties.AllowScrollOnMouseWheel = DevExpress.Utils.DefaultBoolean.[False]
        Me.picNotificationIcon.Properties.AllowZoom = DevExpress.Utils.DefaultBoolean.[False]
        Me.picNotificationIcon.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.picNotificationIcon.Properties.ShowEditMenuItem = DevExpress.Utils.DefaultBoolean.[False]
        Me.picNotificationIcon.Properties.ShowMenu = False
        Me.picNotificationIcon.Properties.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Squeeze
        Me.picNotificationIcon.Size = New System.Drawing.Size(40, 58)
        Me.picNotificationIcon.TabIndex = 0
        '
        'pnlText
        '
        Me.pnlText.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlText.Controls.Add(Me.textLayout)
        Me.pnlText.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlText.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlText.Name = "pnlText"
        Me.pnlText.Padding = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.pnlText.Size = New System.Drawing.Size(280, 106)
        Me.pnlText.TabIndex = 1
        '
        'textLayout
        '
        Me.textLayout.BackColor = System.Drawing.Color.Transparent
        Me.textLayout.ColumnCount = 1
        Me.textLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.textLayout.Controls.Add(Me.lblTitle, 0, 0)
        Me.textLayout.Controls.Add(Me.lblMessage, 0, 1)
        Me.textLayout.Controls.Add(Me.detailsLayout, 0, 2)
        Me.textLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.textLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.textLayout.Name = "textLayout"
        Me.textLayout.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.textLayout.RowCount = 3
        Me.textLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        Me.textLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.textLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        Me.textLayout.Size = New System.Drawing.Size(268, 106)
        Me.textLayout.TabIndex = 0
        '
        'lblTitle
        '
        Me.lblTitle.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        Me.lblTitle.Appearance.Options.UseFont = True
        Me.lblTitle.Appearance.Options.UseTextOptions = True
        Me.lblTitle.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.lblTitle.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblTitle.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        Me.lblTitle.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.lblTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblTitle.Margin = New System.Windows.Forms.Padding(0)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.TabIndex = 0
        Me.lblTitle.Text = "تذكير"
        '
        'lblMessage
        '
        Me.lblMessage.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.lblMessage.Appearance.Options.UseFont = True
        Me.lblMessage.Appearance.Options.UseTextOptions = True
        Me.lblMessage.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.lblMessage.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        Me.lblMessage.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblMessage.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.lblMessage.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.lblMessage.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblMessage.Margin = New System.Windows.Forms.Padding(0)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.TabIndex = 1
        Me.lblMessage.Text = "ملاحظة التذكير"
        '
        'detailsLayout
        '
        Me.detailsLayout.BackColor = System.Drawing.Color.Transparent
        Me.detailsLayout.ColumnCount = 2
        Me.detailsLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.detailsLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 120.0!))
        Me.detailsLayout.Controls.Add(Me.lblDetails, 0, 0)
        Me.detailsLayout.Controls.Add(Me.lblTime, 1, 0)
        Me.detailsLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.detailsLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.detailsLayout.Name = "detailsLayout"
        Me.detailsLayout.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.detailsLayout.RowCount = 1
        Me.detailsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        '
        'lblDetails
        '
        Me.lblDetails.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.lblDetails.Appearance.Options.UseFont = True
        Me.lblDetails.Appearance.Options.UseTextOptions = True
        Me.lblDetails.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.lblDetails.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblDetails.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        Me.lblDetails.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.lblDetails.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblDetails.Margin = New System.Windows.Forms.Padding(0)
        Me.lblDetails.Name = "lblDetails"
        Me.lblDetails.Text = "1 من 1"
        '
        'lblTime
        '
        Me.lblTime.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        Me.lblTime.Appearance.Options.UseFont = True
        Me.lblTime.Appearance.Options.UseTextOptions = True
        Me.lblTime.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.lblTime.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblTime.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.lblTime.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblTime.Margin = New System.Windows.Forms.Padding(0)
        Me.lblTime.Name = "lblTime"
        Me.lblTime.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblTime.Text = "2026-10-15 09:00"
        '
        'btnClose
        '
        Me.btnClose.AllowFocus = False
        Me.btnClose.Dock = System.Windows.Forms.DockStyle.Top
        Me.btnClose.Margin = New System.Windows.Forms.Padding(0)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(CType(resources.GetObject("DismissSvg"), String))))
        Me.btnClose.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.btnClose.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        Me.btnClose.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btnClose.Size = New System.Drawing.Size(28, 28)
        Me.btnClose.TabIndex = 2
        Me.btnClose.Text = ""
        Me.btnClose.ToolTip = "إغلاق العرض فقط؛ يبقى التذكير في المركز"
        '
        'Commands
        '
        Me.Commands.BackColor = System.Drawing.Color.Transparent
        Me.Commands.Controls.Add(Me.btnOpen)
        Me.Commands.Controls.Add(Me.btnSnooze)
        Me.Commands.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Commands.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.Commands.Margin = New System.Windows.Forms.Padding(0)
        Me.Commands.Name = "Commands"
        Me.Commands.Padding = New System.Windows.Forms.Padding(0, 4, 0, 0)
        Me.Commands.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.Commands.WrapContents = False
        '
        'btnOpen
        '
        Me.btnOpen.AllowFocus = False
        Me.btnOpen.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(CType(resources.GetObject("OpenSvg"), String))))
        Me.btnOpen.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.btnOpen.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.RightCenter
        Me.btnOpen.Margin = New System.Windows.Forms.Padding(0, 0, 6, 0)
        Me.btnOpen.Name = "btnOpen"
        Me.btnOpen.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btnOpen.Size = New System.Drawing.Size(96, 30)
        Me.btnOpen.TabIndex = 3
        Me.btnOpen.Text = "فتح"
        Me.btnOpen.ToolTip = "فتح المستند أو مركز التنبيهات"
        '
        'btnSnooze
        '
        Me.btnSnooze.AllowFocus = False
        Me.btnSnooze.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(CType(resources.GetObject("SnoozeSvg"), String))))
        Me.btnSnooze.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.btnSnooze.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.RightCenter
        Me.btnSnooze.Margin = New System.Windows.Forms.Padding(0, 0, 6, 0)
        Me.btnSnooze.Name = "btnSnooze"
        Me.btnSnooze.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btnSnooze.Size = New System.Drawing.Size(120, 30)
        Me.btnSnooze.TabIndex = 4
        Me.btnSnooze.Text = "تأجيل 10 د"
        Me.btnSnooze.ToolTip = "ذكّرني بعد 10 دقائق"
        '
        'FrmSilaReminderToast
        '
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(380, 168)
        Me.Controls.Add(Me.cardPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.Name = "FrmSilaReminderToast"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "تذكير"
        Me.TopMost = True
        CType(Me.cardPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cardPanel.ResumeLayout(False)
        Me.toastLayout.ResumeLayout(False)
        CType(Me.picNotificationIcon.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pnlText, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlText.ResumeLayout(False)
        Me.textLayout.ResumeLayout(False)
        Me.detailsLayout.ResumeLayout(False)
        Me.Commands.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents hideTimer As System.Windows.Forms.Timer
    Friend WithEvents fadeTimer As System.Windows.Forms.Timer
    Friend WithEvents cardPanel As DevExpress.XtraEditors.PanelControl
    Friend WithEvents toastLayout As TableLayoutPanel
    Friend WithEvents picNotificationIcon As DevExpress.XtraEditors.PictureEdit
    Friend WithEvents pnlText As DevExpress.XtraEditors.PanelControl
    Friend WithEvents textLayout As TableLayoutPanel
    Friend WithEvents lblTitle As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblMessage As DevExpress.XtraEditors.LabelControl
    Friend WithEvents detailsLayout As TableLayoutPanel
    Friend WithEvents lblDetails As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblTime As DevExpress.XtraEditors.LabelControl
    Friend WithEvents btnClose As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents Commands As FlowLayoutPanel
    Friend WithEvents btnOpen As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnSnooze As DevExpress.XtraEditors.SimpleButton
End Class
