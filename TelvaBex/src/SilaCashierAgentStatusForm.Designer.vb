<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class SilaCashierAgentStatusForm
    Inherits DevExpress.XtraEditors.XtraForm

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents StatusText As DevExpress.XtraEditors.LabelControl
    Friend WithEvents RefreshTimer As System.Windows.Forms.Timer

    Private components As System.ComponentModel.IContainer
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        StatusText = New DevExpress.XtraEditors.LabelControl()
        RefreshTimer = New System.Windows.Forms.Timer(components)
        SuspendLayout()
        ' 
        ' HeaderLabel
        ' 
        HeaderLabel.Appearance.Font = New Font("Segoe UI", 12F, FontStyle.Bold)
        HeaderLabel.Appearance.Options.UseFont = True
        HeaderLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        HeaderLabel.Dock = DockStyle.Top
        HeaderLabel.Name = "HeaderLabel"
        HeaderLabel.Padding = New Padding(12, 8, 12, 0)
        HeaderLabel.Size = New Size(520, 38)
        HeaderLabel.Text = "مساعد كاشير سيلا ويب"
        ' 
        ' DescriptionLabel
        ' 
        DescriptionLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        DescriptionLabel.Dock = DockStyle.Top
        DescriptionLabel.Name = "DescriptionLabel"
        DescriptionLabel.Padding = New Padding(12, 0, 12, 6)
        DescriptionLabel.Size = New Size(520, 26)
        DescriptionLabel.Text = "يطبع فواتير سيلا ويب على طابعات هذا الجهاز، ويفتح درج النقود، ويحفظ نسخة من العمل دون اتصال."
        ' 
        ' StatusText
        ' 
        StatusText.Appearance.Options.UseTextOptions = True
        StatusText.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Top
        StatusText.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        StatusText.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        StatusText.Dock = DockStyle.Fill
        StatusText.Name = "StatusText"
        StatusText.Padding = New Padding(12, 6, 12, 12)
        StatusText.Text = ""
        ' 
        ' RefreshTimer
        ' 
        RefreshTimer.Interval = 2000
        ' 
        ' SilaCashierAgentStatusForm
        ' 
        Font = New Font("Segoe UI", 9F)
        AutoScaleDimensions = New SizeF(7F, 15F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(520, 300)
        Controls.Add(StatusText)
        Controls.Add(DescriptionLabel)
        Controls.Add(HeaderLabel)
        FormBorderStyle = FormBorderStyle.FixedDialog
        IconOptions.Image = My.Resources.Resources.OS_png
        MaximizeBox = False
        MinimizeBox = False
        Name = "SilaCashierAgentStatusForm"
        RightToLeft = RightToLeft.Yes
        RightToLeftLayout = True
        StartPosition = FormStartPosition.CenterScreen
        Text = "مساعد كاشير سيلا ويب | الحالة"
        ResumeLayout(False)
    End Sub

End Class
