<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmVelratoProgress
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
        Me.LabelCaption = New DevExpress.XtraEditors.LabelControl()
        Me.ProgressMain = New DevExpress.XtraEditors.ProgressBarControl()
        Me.ProgressMarquee = New DevExpress.XtraEditors.MarqueeProgressBarControl()
        Me.LabelDetail = New DevExpress.XtraEditors.LabelControl()
        CType(Me.ProgressMain.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ProgressMarquee.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LabelCaption
        '
        Me.LabelCaption.Appearance.Options.UseTextOptions = True
        Me.LabelCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LabelCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LabelCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.LabelCaption.Location = New System.Drawing.Point(16, 14)
        Me.LabelCaption.Name = "LabelCaption"
        Me.LabelCaption.Size = New System.Drawing.Size(388, 22)
        Me.LabelCaption.TabIndex = 0
        Me.LabelCaption.Text = "جارٍ التنفيذ…"
        '
        'ProgressMain
        '
        Me.ProgressMain.Location = New System.Drawing.Point(16, 44)
        Me.ProgressMain.Name = "ProgressMain"
        Me.ProgressMain.Properties.ShowTitle = False
        Me.ProgressMain.Size = New System.Drawing.Size(388, 22)
        Me.ProgressMain.TabIndex = 1
        Me.ProgressMain.Visible = False
        '
        'ProgressMarquee
        '
        Me.ProgressMarquee.EditValue = 0
        Me.ProgressMarquee.Location = New System.Drawing.Point(16, 44)
        Me.ProgressMarquee.Name = "ProgressMarquee"
        Me.ProgressMarquee.Size = New System.Drawing.Size(388, 22)
        Me.ProgressMarquee.TabIndex = 2
        '
        'LabelDetail
        '
        Me.LabelDetail.Appearance.Options.UseTextOptions = True
        Me.LabelDetail.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LabelDetail.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LabelDetail.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.LabelDetail.Location = New System.Drawing.Point(16, 76)
        Me.LabelDetail.Name = "LabelDetail"
        Me.LabelDetail.Size = New System.Drawing.Size(388, 22)
        Me.LabelDetail.TabIndex = 3
        '
        'FrmVelratoProgress
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(420, 112)
        Me.ControlBox = False
        Me.Controls.Add(Me.LabelDetail)
        Me.Controls.Add(Me.ProgressMarquee)
        Me.Controls.Add(Me.ProgressMain)
        Me.Controls.Add(Me.LabelCaption)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmVelratoProgress"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "جارٍ التنفيذ"
        CType(Me.ProgressMain.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ProgressMarquee.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents LabelCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ProgressMain As DevExpress.XtraEditors.ProgressBarControl
    Friend WithEvents ProgressMarquee As DevExpress.XtraEditors.MarqueeProgressBarControl
    Friend WithEvents LabelDetail As DevExpress.XtraEditors.LabelControl
End Class
