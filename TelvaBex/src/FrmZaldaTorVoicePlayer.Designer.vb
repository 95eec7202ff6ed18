<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmZaldaTorVoicePlayer
    Inherits DevExpress.XtraEditors.XtraForm

    'مطلوب من Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'ملاحظة: الإجراء التالي مطلوب بواسطة Windows Form Designer
    'يمكن تعديله باستخدام Windows Form Designer.  
    'لا تقم بتعديله باستخدام محرر التعليمات البرمجية.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.RootLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.LblFileName = New DevExpress.XtraEditors.LabelControl()
        Me.ProgressVoice = New DevExpress.XtraEditors.ProgressBarControl()
        Me.LblTime = New DevExpress.XtraEditors.LabelControl()
        Me.BtnToggle = New DevExpress.XtraEditors.SimpleButton()
        Me.RootLayout.SuspendLayout()
        CType(Me.ProgressVoice.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'RootLayout
        '
        Me.RootLayout.ColumnCount = 2
        Me.RootLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 76.0!))
        Me.RootLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.RootLayout.Controls.Add(Me.LblFileName, 0, 0)
        Me.RootLayout.SetColumnSpan(Me.LblFileName, 2)
        Me.RootLayout.Controls.Add(Me.ProgressVoice, 0, 1)
        Me.RootLayout.SetColumnSpan(Me.ProgressVoice, 2)
        Me.RootLayout.Controls.Add(Me.BtnToggle, 0, 2)
        Me.RootLayout.Controls.Add(Me.LblTime, 1, 2)
        Me.RootLayout.SetColumnSpan(Me.LblTime, 2)
        Me.RootLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RootLayout.Padding = New System.Windows.Forms.Padding(8, 6, 8, 6)
        Me.RootLayout.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RootLayout.RowCount = 3
        Me.RootLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 28.0!))
        Me.RootLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 22.0!))
        Me.RootLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        '
        'LblFileName
        '
        Me.LblFileName.Appearance.Font = New System.Drawing.Font("Segoe UI Semibold", 9.0!, System.Drawing.FontStyle.Bold)
        Me.LblFileName.Appearance.Options.UseFont = True
        Me.LblFileName.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.LblFileName.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        Me.LblFileName.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblFileName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblFileName.Name = "LblFileName"
        '
        'ProgressVoice
        '
        Me.ProgressVoice.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ProgressVoice.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.ProgressVoice.Name = "ProgressVoice"
        Me.ProgressVoice.Properties.ShowTitle = False
        '
        'BtnToggle
        '
        Me.BtnToggle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BtnToggle.Margin = New System.Windows.Forms.Padding(2)
        Me.BtnToggle.Name = "BtnToggle"
        Me.BtnToggle.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnToggle.Text = "إيقاف"
        '
        'LblTime
        '
        Me.LblTime.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.LblTime.Appearance.Options.UseFont = True
        Me.LblTime.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblTime.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblTime.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblTime.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblTime.Name = "LblTime"
        Me.LblTime.RightToLeft = System.Windows.Forms.RightToLeft.No
        '
        'FrmZaldaTorVoicePlayer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(320, 104)
        Me.Controls.Add(Me.RootLayout)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmZaldaTorVoicePlayer"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "رسالة صوتية"
        Me.TopMost = True
        Me.RootLayout.ResumeLayout(False)
        CType(Me.ProgressVoice.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents RootLayout As TableLayoutPanel
    Friend WithEvents LblFileName As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ProgressVoice As DevExpress.XtraEditors.ProgressBarControl
    Friend WithEvents LblTime As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BtnToggle As DevExpress.XtraEditors.SimpleButton
End Class
