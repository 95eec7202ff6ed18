<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmPortableRestore
    Inherits DevExpress.XtraEditors.XtraForm

    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmPortableRestore))
        Me.restoreLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.target = New DevExpress.XtraEditors.LabelControl()
        Me.file = New DevExpress.XtraEditors.TextEdit()
        Me.password = New DevExpress.XtraEditors.TextEdit()
        Me.passwordLabel = New DevExpress.XtraEditors.LabelControl()
        Me.fileLabel = New DevExpress.XtraEditors.LabelControl()
        Me.status = New DevExpress.XtraEditors.LabelControl()
        Me.choose = New DevExpress.XtraEditors.SimpleButton()
        Me.run = New DevExpress.XtraEditors.SimpleButton()
        Me.SuspendLayout()
        '
        'restoreLayout
        '
        Me.restoreLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.restoreLayout.Padding = New System.Windows.Forms.Padding(16)
        Me.restoreLayout.ColumnCount = 2
        Me.restoreLayout.RowCount = 5
        Me.restoreLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 145.0!))
        Me.restoreLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.restoreLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 48.0!))
        Me.restoreLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 44.0!))
        Me.restoreLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 44.0!))
        Me.restoreLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.restoreLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 44.0!))
        '
        'target
        '
        Me.target.Dock = System.Windows.Forms.DockStyle.Fill
        Me.target.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.target.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.target.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.target.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'file
        '
        Me.file.Dock = System.Windows.Forms.DockStyle.Fill
        Me.file.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.file.Properties.ReadOnly = True
        Me.file.Properties.AutoHeight = False
        Me.file.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        '
        'password
        '
        Me.password.Dock = System.Windows.Forms.DockStyle.Fill
        Me.password.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.password.Properties.UseSystemPasswordChar = True
        Me.password.Properties.AutoHeight = False
        Me.password.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        '
        'passwordLabel
        '
        Me.passwordLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.passwordLabel.Text = "كلمة المرور"
        Me.passwordLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.passwordLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        '
        'fileLabel
        '
        Me.fileLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.fileLabel.Text = "ملف النسخة"
        Me.fileLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.fileLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        '
        'status
        '
        Me.status.Dock = System.Windows.Forms.DockStyle.Fill
        Me.status.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.status.Text = "اكتب كلمة المرور ثم اختر النسخة لاستعادتها مباشرة."
        Me.status.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.status.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.status.Appearance.Options.UseForeColor = False
        '
        'choose
        '
        Me.choose.Text = "اختيار النسخة واستعادتها"
        Me.choose.Dock = System.Windows.Forms.DockStyle.Fill
        Me.choose.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.choose.ImageOptions.SvgImage = CType(resources.GetObject("chooseIcon"), DevExpress.Utils.Svg.SvgImage)
        Me.choose.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.RightCenter
        '
        'run
        '
        Me.run.Text = "استعادة النسخة"
        Me.run.Dock = System.Windows.Forms.DockStyle.Fill
        Me.run.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.run.ImageOptions.SvgImage = CType(resources.GetObject("restoreIcon"), DevExpress.Utils.Svg.SvgImage)
        Me.run.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.RightCenter
        Me.run.Visible = False
        '
        'form
        '
        Me.restoreLayout.Controls.Add(Me.target, 0, 0)
        Me.restoreLayout.SetColumnSpan(Me.target, 2)
        Me.restoreLayout.Controls.Add(Me.fileLabel, 0, 1)
        Me.restoreLayout.Controls.Add(Me.file, 1, 1)
        Me.restoreLayout.Controls.Add(Me.passwordLabel, 0, 2)
        Me.restoreLayout.Controls.Add(Me.password, 1, 2)
        Me.restoreLayout.Controls.Add(Me.status, 0, 3)
        Me.restoreLayout.SetColumnSpan(Me.status, 2)
        Me.restoreLayout.Controls.Add(Me.choose, 0, 4)
        Me.restoreLayout.SetColumnSpan(Me.choose, 2)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(640, 300)
        Me.MinimumSize = New System.Drawing.Size(600, 300)
        Me.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.Text = "استعادة نسخة احتياطية"
        Me.Controls.Add(Me.run)
        Me.Controls.Add(Me.restoreLayout)
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents restoreLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents target As DevExpress.XtraEditors.LabelControl
    Friend WithEvents file As DevExpress.XtraEditors.TextEdit
    Friend WithEvents password As DevExpress.XtraEditors.TextEdit
    Friend WithEvents passwordLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents fileLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents status As DevExpress.XtraEditors.LabelControl
    Friend WithEvents choose As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents run As DevExpress.XtraEditors.SimpleButton
End Class
