<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmVelratoReligiousToast
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmVelratoReligiousToast))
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
        CType(Me.cardPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cardPanel.SuspendLayout()
        Me.toastLayout.SuspendLayout()
        CType(Me.picNotificationIcon.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pnlText, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlText.SuspendLayout()
        Me.textLayout.SuspendLayout()
        Me.detailsLayout.SuspendLayout()
        Me.SuspendLayout()
        '
        'hideTimer
        '
        Me.hideTimer.Interval = 6500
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
        Me.cardPanel.Padding = New System.Windows.Forms.Padding(12)
        Me.cardPanel.Size = New System.Drawing.Size(360, 128)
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
        Me.toastLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.toastLayout.Location = New System.Drawing.Point(10, 10)
        Me.toastLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.toastLayout.Name = "toastLayout"
        Me.toastLayout.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.toastLayout.RowCount = 1
        Me.toastLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.toastLayout.Size = New System.Drawing.Size(332, 100)
        Me.toastLayout.TabIndex = 0
        '
        'picNotificationIcon
        '
        Me.picNotificationIcon.Dock = System.Windows.Forms.DockStyle.Fill
        Me.picNotificationIcon.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(CStr(resources.GetObject("NotificationSymbol")))))
        Me.picNotificationIcon.Location = New System.Drawing.Point(256, 0)
        Me.picNotificationIcon.Margin = New System.Windows.Forms.Padding(4, 26, 4, 26)
        Me.picNotificationIcon.Name = "picNotificationIcon"
        Me.picNotificationIcon.Properties.AllowFocused = False
        Me.picNotificationIcon.Properties.AllowScrollOnMouseWheel = DevExpress.Utils.DefaultBoolean.[False]
        Me.picNotificationIcon.Properties.AllowZoom = DevExpress.Utils.DefaultBoolean.[False]
        Me.picNotificationIcon.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.picNotificationIcon.Properties.ShowEditMenuItem = DevExpress.Utils.DefaultBoolean.[False]
        Me.picNotificationIcon.Properties.ShowMenu = False
        Me.picNotificationIcon.Properties.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Squeeze
        Me.picNotificationIcon.Size = New System.Drawing.Size(40, 48)
        Me.picNotificationIcon.TabIndex = 0
        '
        'pnlText
        '
        Me.pnlText.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlText.Controls.Add(Me.textLayout)
        Me.pnlText.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlText.Location = New System.Drawing.Point(28, 0)
        Me.pnlText.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlText.Name = "pnlText"
        Me.pnlText.Padding = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.pnlText.Size = New System.Drawing.Size(228, 72)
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
        Me.textLayout.Location = New System.Drawing.Point(6, 0)
        Me.textLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.textLayout.Name = "textLayout"
        Me.textLayout.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.textLayout.RowCount = 3
        Me.textLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        Me.textLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.textLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        Me.textLayout.Size = New System.Drawing.Size(216, 72)
        Me.textLayout.TabIndex = 0
        '
        'lblTitle
        '
        Me.lblTitle.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        Me.lblTitle.Appearance.Options.UseFont = True
        Me.lblTitle.Appearance.Options.UseTextOptions = True
        Me.lblTitle.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.lblTitle.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblTitle.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.lblTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblTitle.Location = New System.Drawing.Point(0, 0)
        Me.lblTitle.Margin = New System.Windows.Forms.Padding(0)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(216, 25)
        Me.lblTitle.TabIndex = 0
        Me.lblTitle.Text = "مواقيت الصلاة"
        '
        'lblMessage
        '
        Me.lblMessage.Appearance.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Bold)
        Me.lblMessage.Appearance.Options.UseFont = True
        Me.lblMessage.Appearance.Options.UseTextOptions = True
        Me.lblMessage.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.lblMessage.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        Me.lblMessage.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblMessage.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.lblMessage.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.lblMessage.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblMessage.Location = New System.Drawing.Point(0, 25)
        Me.lblMessage.Margin = New System.Windows.Forms.Padding(0)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(216, 47)
        Me.lblMessage.TabIndex = 1
        Me.lblMessage.Text = "دخول وقت الصلاة"
        '
        'detailsLayout
        '
        Me.detailsLayout.BackColor = System.Drawing.Color.Transparent
        Me.detailsLayout.ColumnCount = 2
        Me.detailsLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.detailsLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 72.0!))
        Me.detailsLayout.Controls.Add(Me.lblDetails, 0, 0)
        Me.detailsLayout.Controls.Add(Me.lblTime, 1, 0)
        Me.detailsLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.detailsLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.detailsLayout.Name = "detailsLayout"
        Me.detailsLayout.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.detailsLayout.RowCount = 1
        Me.detailsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.detailsLayout.Size = New System.Drawing.Size(244, 24)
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
        Me.lblDetails.Text = "مصراتة"
        '
        'lblTime
        '
        Me.lblTime.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.lblTime.Appearance.Options.UseFont = True
        Me.lblTime.Appearance.Options.UseTextOptions = True
        Me.lblTime.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblTime.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblTime.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.lblTime.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblTime.Margin = New System.Windows.Forms.Padding(0)
        Me.lblTime.Name = "lblTime"
        Me.lblTime.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblTime.Text = "4:38"
        '
        'btnClose
        '
        Me.btnClose.AllowFocus = False
        Me.btnClose.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!)
        Me.btnClose.Appearance.Options.UseFont = True
        Me.btnClose.Dock = System.Windows.Forms.DockStyle.Top
        Me.btnClose.Location = New System.Drawing.Point(0, 0)
        Me.btnClose.Margin = New System.Windows.Forms.Padding(0)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(CStr(resources.GetObject("DismissSymbol")))))
        Me.btnClose.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.btnClose.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopLeft
        Me.btnClose.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btnClose.Size = New System.Drawing.Size(28, 28)
        Me.btnClose.TabIndex = 2
        Me.btnClose.Text = ""
        Me.btnClose.ToolTip = "إغلاق"
        '
        'FrmVelratoReligiousToast
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(360, 128)
        Me.Controls.Add(Me.cardPanel)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.Name = "FrmVelratoReligiousToast"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "مواقيت الصلاة"
        Me.TopMost = True
        CType(Me.cardPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cardPanel.ResumeLayout(False)
        Me.toastLayout.ResumeLayout(False)
        CType(Me.picNotificationIcon.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pnlText, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlText.ResumeLayout(False)
        Me.textLayout.ResumeLayout(False)
        Me.detailsLayout.ResumeLayout(False)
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
End Class
