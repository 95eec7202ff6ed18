<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class SilaSaveStatusBar
    Inherits DevExpress.XtraEditors.XtraUserControl

    'UserControl overrides dispose to detach from the owner's inputs.
    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing Then DetachOwner()
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents StatusText As DevExpress.XtraEditors.LabelControl

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.StatusText = New DevExpress.XtraEditors.LabelControl()
        Me.SuspendLayout()
        '
        'StatusText
        '
        Me.StatusText.Name = "StatusText"
        Me.StatusText.Dock = System.Windows.Forms.DockStyle.Fill
        Me.StatusText.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.StatusText.Padding = New System.Windows.Forms.Padding(8, 2, 8, 2)
        Me.StatusText.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.StatusText.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StatusText.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.StatusText.Appearance.Options.UseTextOptions = True
        Me.StatusText.Text = "جاهز"
        Me.StatusText.TabStop = False
        Me.Controls.Add(Me.StatusText)
        '
        'SilaSaveStatusBar
        '
        Me.Name = "SilaSaveStatusBar"
        Me.AccessibleRole = System.Windows.Forms.AccessibleRole.StatusBar
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.Size = New System.Drawing.Size(600, 28)
        Me.MinimumSize = New System.Drawing.Size(0, 28)
        Me.TabStop = False
        Me.ResumeLayout(False)

    End Sub

End Class
