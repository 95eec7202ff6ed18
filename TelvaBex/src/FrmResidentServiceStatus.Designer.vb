<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmResidentServiceStatus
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmResidentServiceStatus))
        Me.StatusMemo = New DevExpress.XtraEditors.MemoEdit()
        Me.Footer = New DevExpress.XtraEditors.PanelControl()
        Me.BtnRetry = New DevExpress.XtraEditors.SimpleButton()
        Me.StatusTimer = New System.Windows.Forms.Timer(Me.components)
        CType(Me.StatusMemo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Footer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Footer.SuspendLayout()
        Me.SuspendLayout()
        '
        'StatusMemo
        '
        Me.StatusMemo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.StatusMemo.Properties.ReadOnly = True
        Me.StatusMemo.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!)
        Me.StatusMemo.Properties.Appearance.Options.UseFont = True
        Me.StatusMemo.Name = "StatusMemo"
        '
        'Footer
        '
        Me.Footer.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Footer.Size = New System.Drawing.Size(760, 45)
        Me.Footer.Controls.Add(Me.BtnRetry)
        '
        'BtnRetry
        '
        Me.BtnRetry.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnRetry.Size = New System.Drawing.Size(51, 41)
        Me.BtnRetry.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnRetry.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopLeft
        Me.BtnRetry.ImageOptions.SvgImage = CType(resources.GetObject("BarUpdate.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnRetry.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnRetry.ToolTip = "إعادة محاولة تشغيل الخدمات بعد تصحيح السبب"
        Me.BtnRetry.Name = "BtnRetry"
        '
        'StatusTimer
        '
        Me.StatusTimer.Interval = 2000
        Me.StatusTimer.Enabled = True
        '
        'FrmResidentServiceStatus
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.ClientSize = New System.Drawing.Size(760, 440)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Controls.Add(Me.StatusMemo)
        Me.Controls.Add(Me.Footer)
        Me.IconOptions.Image = Global.TelvaBex.My.Resources.Resources.OS_png
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "حالة خدمات الجهاز الرئيسي"
        CType(Me.StatusMemo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Footer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Footer.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents StatusMemo As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents Footer As DevExpress.XtraEditors.PanelControl
    Friend WithEvents BtnRetry As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents StatusTimer As System.Windows.Forms.Timer
End Class
