<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmMedicalDiagnostics
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmEsal))
        Me.SummaryLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Details = New DevExpress.XtraEditors.MemoEdit()
        Me.Footer = New DevExpress.XtraEditors.PanelControl()
        Me.BtnCopy = New DevExpress.XtraEditors.SimpleButton()
        Me.SuspendLayout()
        CType(Me.Details.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Footer, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'SummaryLabel
        '
        Me.SummaryLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.SummaryLabel.Height = 54
        Me.SummaryLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.SummaryLabel.Padding = New System.Windows.Forms.Padding(8)
        Me.SummaryLabel.Appearance.Options.UseTextOptions = True
        Me.SummaryLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.SummaryLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'Details
        '
        Me.Details.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Details.Properties.ReadOnly = True
        Me.Details.RightToLeft = System.Windows.Forms.RightToLeft.No
        '
        'Footer
        '
        Me.Footer.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Footer.Height = 49
        '
        'BtnCopy
        '
        Me.BtnCopy.Size = New System.Drawing.Size(150, 41)
        Me.BtnCopy.Location = New System.Drawing.Point(4, 4)
        Me.BtnCopy.Text = "نسخ التفاصيل"
        Me.BtnCopy.ToolTip = "نسخ تفاصيل التشخيص"
        Me.BtnCopy.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnCopy.ImageOptions.SvgImage = CType(resources.GetObject("BtnCopyEsal.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnCopy.ImageOptions.SvgImageSize = New System.Drawing.Size(22, 22)
        Me.BtnCopy.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.Footer.Controls.Add(Me.BtnCopy)
        '
        'FrmMedicalDiagnostics
        '
        Me.Controls.Add(Me.Details)
        Me.Controls.Add(Me.SummaryLabel)
        Me.Controls.Add(Me.Footer)
        Me.Name = "FrmMedicalDiagnostics"
        Me.Text = "تفاصيل جاهزية النظام الطبي"
        Me.ClientSize = New System.Drawing.Size(700, 390)
        Me.MinimumSize = New System.Drawing.Size(480, 300)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.KeyPreview = True
        Me.MinimizeBox = False
        CType(Me.Details.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Footer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents SummaryLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Details As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents Footer As DevExpress.XtraEditors.PanelControl
    Friend WithEvents BtnCopy As DevExpress.XtraEditors.SimpleButton
End Class
