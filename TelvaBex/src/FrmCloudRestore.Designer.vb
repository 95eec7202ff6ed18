<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmCloudRestore
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmCloudRestore))
        Me.restoreLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.target = New DevExpress.XtraEditors.LabelControl()
        Me.fileName = New DevExpress.XtraEditors.TextEdit()
        Me.choose = New DevExpress.XtraEditors.SimpleButton()
        Me.preview = New DevExpress.XtraEditors.LabelControl()
        Me.status = New DevExpress.XtraEditors.LabelControl()
        Me.progress = New DevExpress.XtraEditors.ProgressBarControl()
        Me.run = New DevExpress.XtraEditors.SimpleButton()
        Me.confirm = New DevExpress.XtraEditors.SimpleButton()
        Me.SuspendLayout()
        '
        'restoreLayout
        '
        Me.restoreLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.restoreLayout.Padding = New System.Windows.Forms.Padding(16)
        Me.restoreLayout.ColumnCount = 2
        Me.restoreLayout.RowCount = 6
        Me.restoreLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 160.0!))
        Me.restoreLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.restoreLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 48.0!))
        Me.restoreLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 44.0!))
        Me.restoreLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.restoreLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 66.0!))
        Me.restoreLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 28.0!))
        Me.restoreLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 46.0!))
        '
        'target
        '
        Me.target.Name = "target"
        Me.target.Dock = System.Windows.Forms.DockStyle.Fill
        Me.target.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.target.Appearance.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Bold)
        Me.target.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.target.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.target.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'fileName
        '
        Me.fileName.Name = "fileName"
        Me.fileName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.fileName.Properties.ReadOnly = True
        Me.fileName.Properties.AutoHeight = False
        Me.fileName.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.fileName.RightToLeft = System.Windows.Forms.RightToLeft.No
        '
        'choose
        '
        Me.choose.Name = "choose"
        Me.choose.Text = "اختيار النسخة"
        Me.choose.Dock = System.Windows.Forms.DockStyle.Fill
        Me.choose.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.choose.ImageOptions.SvgImage = CType(resources.GetObject("chooseIcon"), DevExpress.Utils.Svg.SvgImage)
        Me.choose.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.RightCenter
        '
        'preview
        '
        Me.preview.Name = "preview"
        Me.preview.Dock = System.Windows.Forms.DockStyle.Fill
        Me.preview.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.preview.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!)
        Me.preview.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.preview.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.preview.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'status
        '
        Me.status.Name = "status"
        Me.status.Text = "اختر نسخة العميل لاستعادتها في الشركة الحالية."
        Me.status.Dock = System.Windows.Forms.DockStyle.Fill
        Me.status.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.status.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.status.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.status.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.status.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'progress
        '
        Me.progress.Name = "progress"
        Me.progress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.progress.Properties.ShowTitle = True
        '
        'run
        '
        Me.run.Name = "run"
        Me.run.Text = "متابعة الاستعادة"
        Me.run.Dock = System.Windows.Forms.DockStyle.Fill
        Me.run.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.run.ImageOptions.SvgImage = CType(resources.GetObject("runIcon"), DevExpress.Utils.Svg.SvgImage)
        Me.run.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.RightCenter
        '
        'confirm
        '
        Me.confirm.Name = "confirm"
        Me.confirm.Text = "استعادة النسخة"
        Me.confirm.Enabled = False
        Me.confirm.Dock = System.Windows.Forms.DockStyle.Fill
        Me.confirm.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.confirm.ImageOptions.SvgImage = CType(resources.GetObject("restoreIcon"), DevExpress.Utils.Svg.SvgImage)
        Me.confirm.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.RightCenter
        '
        'restoreLayout
        '
        Me.restoreLayout.Controls.Add(Me.target, 0, 0)
        Me.restoreLayout.SetColumnSpan(Me.target, 2)
        Me.restoreLayout.Controls.Add(Me.choose, 0, 1)
        Me.restoreLayout.Controls.Add(Me.fileName, 1, 1)
        Me.restoreLayout.Controls.Add(Me.preview, 0, 2)
        Me.restoreLayout.SetColumnSpan(Me.preview, 2)
        Me.restoreLayout.Controls.Add(Me.status, 0, 3)
        Me.restoreLayout.SetColumnSpan(Me.status, 2)
        Me.restoreLayout.Controls.Add(Me.progress, 0, 4)
        Me.restoreLayout.SetColumnSpan(Me.progress, 2)
        Me.restoreLayout.Controls.Add(Me.run, 0, 5)
        Me.restoreLayout.Controls.Add(Me.confirm, 1, 5)
        '
        'FrmCloudRestore
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(700, 420)
        Me.MinimumSize = New System.Drawing.Size(650, 430)
        Me.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.Text = "سيلا ERP — استعادة نسخة من الجهاز"
        Me.Controls.Add(Me.restoreLayout)
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents restoreLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents target As DevExpress.XtraEditors.LabelControl
    Friend WithEvents fileName As DevExpress.XtraEditors.TextEdit
    Friend WithEvents choose As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents preview As DevExpress.XtraEditors.LabelControl
    Friend WithEvents status As DevExpress.XtraEditors.LabelControl
    Friend WithEvents progress As DevExpress.XtraEditors.ProgressBarControl
    Friend WithEvents run As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents confirm As DevExpress.XtraEditors.SimpleButton
End Class
