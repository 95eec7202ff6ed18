<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmChartAccountDialog
    Inherits DevExpress.XtraEditors.XtraForm

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ChartAccountEditorHost As DevExpress.XtraEditors.PanelControl
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
    Private WithEvents ChartAccountCommands As FlowLayoutPanel
    Friend WithEvents SaveAccount As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SaveAndNewAccount As DevExpress.XtraEditors.SimpleButton
    Private WithEvents CancelAccount As DevExpress.XtraEditors.SimpleButton

    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmChartAccountDialog))
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.ChartAccountEditorHost = New DevExpress.XtraEditors.PanelControl()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        Me.ChartAccountCommands = New System.Windows.Forms.FlowLayoutPanel()
        Me.SaveAccount = New DevExpress.XtraEditors.SimpleButton()
        Me.SaveAndNewAccount = New DevExpress.XtraEditors.SimpleButton()
        Me.CancelAccount = New DevExpress.XtraEditors.SimpleButton()
        Me.SuspendLayout()
        Me.ChartAccountCommands.SuspendLayout()
        Me.HeaderLabel.Name = "HeaderLabel"
        Me.ChartAccountEditorHost.Name = "ChartAccountEditorHost"
        Me.StatusLabel.Name = "StatusLabel"
        Me.ChartAccountCommands.Name = "ChartAccountCommands"
        Me.SaveAccount.Name = "SaveAccount"
        Me.SaveAndNewAccount.Name = "SaveAndNewAccount"
        Me.CancelAccount.Name = "CancelAccount"
        '
        'HeaderLabel
        '
        Me.HeaderLabel.Text = "بيانات الحساب"
        Me.HeaderLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.HeaderLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderLabel.Height = 34
        Me.HeaderLabel.Padding = New System.Windows.Forms.Padding(10, 4, 10, 0)
        Me.HeaderLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.HeaderLabel.Appearance.Options.UseFont = True
        Me.HeaderLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.HeaderLabel.Appearance.Options.UseTextOptions = True
        '
        'ChartAccountEditorHost
        '
        Me.ChartAccountEditorHost.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.ChartAccountEditorHost.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ChartAccountEditorHost.Padding = New System.Windows.Forms.Padding(6, 2, 6, 2)
        '
        'StatusLabel
        '
        Me.StatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.StatusLabel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.StatusLabel.Height = 32
        Me.StatusLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.StatusLabel.Appearance.Options.UseFont = True
        Me.StatusLabel.Padding = New System.Windows.Forms.Padding(8, 2, 8, 2)
        Me.StatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StatusLabel.Appearance.Options.UseTextOptions = True
        '
        'ChartAccountCommands
        '
        Me.ChartAccountCommands.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ChartAccountCommands.Height = 49
        Me.ChartAccountCommands.Padding = New System.Windows.Forms.Padding(4)
        Me.ChartAccountCommands.WrapContents = False
        Me.ChartAccountCommands.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.ChartAccountCommands.RightToLeft = System.Windows.Forms.RightToLeft.No
        '
        'SaveAccount
        '
        Me.SaveAccount.Text = "حفظ"
        Me.SaveAccount.ToolTip = "تخزين الحساب (F10)"
        Me.SaveAccount.AccessibleName = "تخزين الحساب (F10)"
        Me.SaveAccount.Font = New System.Drawing.Font("Segoe UI", 10.5!)
        Me.SaveAccount.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.SaveAccount.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.SaveAccount.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.SaveAccount.Size = New System.Drawing.Size(136, 41)
        Me.SaveAccount.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.RightCenter
        Me.SaveAccount.ImageOptions.SvgImage = CType(resources.GetObject("SaveAccount.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.SaveAccount.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.ChartAccountCommands.Controls.Add(Me.SaveAccount)
        '
        'SaveAndNewAccount
        '
        Me.SaveAndNewAccount.Text = "حفظ وجديد"
        Me.SaveAndNewAccount.ToolTip = "حفظ الحساب ثم تجهيز حساب جديد تحت الحساب الرئيسي نفسه (Ctrl+Enter)"
        Me.SaveAndNewAccount.AccessibleName = "حفظ وجديد (Ctrl+Enter)"
        Me.SaveAndNewAccount.Font = New System.Drawing.Font("Segoe UI", 10.5!)
        Me.SaveAndNewAccount.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.SaveAndNewAccount.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.SaveAndNewAccount.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.SaveAndNewAccount.Size = New System.Drawing.Size(136, 41)
        Me.SaveAndNewAccount.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.RightCenter
        Me.SaveAndNewAccount.ImageOptions.SvgImage = CType(resources.GetObject("SaveAndNewAccount.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.SaveAndNewAccount.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.ChartAccountCommands.Controls.Add(Me.SaveAndNewAccount)
        '
        'CancelAccount
        '
        Me.CancelAccount.Text = "إغلاق"
        Me.CancelAccount.ToolTip = "إغلاق نافذة الحساب (Esc)"
        Me.CancelAccount.AccessibleName = "إغلاق نافذة الحساب (Esc)"
        Me.CancelAccount.Font = New System.Drawing.Font("Segoe UI", 10.5!)
        Me.CancelAccount.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.CancelAccount.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CancelAccount.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.CancelAccount.Size = New System.Drawing.Size(136, 41)
        Me.CancelAccount.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.RightCenter
        Me.CancelAccount.ImageOptions.SvgImage = CType(resources.GetObject("CancelAccount.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.CancelAccount.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.ChartAccountCommands.Controls.Add(Me.CancelAccount)
        Me.CancelAccount.DialogResult = System.Windows.Forms.DialogResult.Cancel
        '
        'FrmChartAccountDialog
        '
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1140, 389)
        Me.MinimumSize = New System.Drawing.Size(900, 420)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.AcceptButton = Me.SaveAccount
        Me.CancelButton = Me.CancelAccount
        Me.IconOptions.Image = My.Resources.OS_png
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.MinimizeBox = False
        Me.MaximizeBox = False
        Me.ShowInTaskbar = False
        Me.Name = "FrmChartAccountDialog"
        Me.Text = "الحسابات | بيانات الحساب"
        Me.Controls.Add(Me.ChartAccountEditorHost)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.ChartAccountCommands)
        Me.Controls.Add(Me.HeaderLabel)
        Me.ChartAccountCommands.ResumeLayout(False)
        Me.ResumeLayout(False)
    End Sub
End Class
