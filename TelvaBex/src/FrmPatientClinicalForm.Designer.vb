<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmPatientClinicalForm
    Inherits DevExpress.XtraEditors.XtraForm

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents FormsHost As UcPatientClinicalForm
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        FormsHost = New UcPatientClinicalForm()
        SuspendLayout()
        ' 
        ' HeaderLabel
        ' 
        HeaderLabel.Name = "HeaderLabel"
        HeaderLabel.Dock = DockStyle.Top
        HeaderLabel.Height = 34
        HeaderLabel.Padding = New Padding(10, 6, 10, 0)
        HeaderLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        HeaderLabel.Appearance.Font = New Font("Segoe UI", 11F, FontStyle.Bold)
        HeaderLabel.Appearance.Options.UseFont = True
        HeaderLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        HeaderLabel.Appearance.Options.UseTextOptions = True
        HeaderLabel.Text = "النماذج الطبية"
        ' 
        ' DescriptionLabel
        ' 
        DescriptionLabel.Name = "DescriptionLabel"
        DescriptionLabel.Dock = DockStyle.Top
        DescriptionLabel.Height = 26
        DescriptionLabel.Padding = New Padding(10, 0, 10, 4)
        DescriptionLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        DescriptionLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        DescriptionLabel.Appearance.Options.UseTextOptions = True
        DescriptionLabel.Text = "اختر النموذج ثم «جديد» أو افتح نسخة محفوظة؛ «حفظ» يحفظ نسخة جديدة."
        ' 
        ' FormsHost
        ' 
        FormsHost.Name = "FormsHost"
        FormsHost.Dock = DockStyle.Fill
        Controls.Add(FormsHost)
        Controls.Add(DescriptionLabel)
        Controls.Add(HeaderLabel)
        ' 
        ' FrmPatientClinicalForm
        ' 
        Font = New Font("Segoe UI", 9F)
        AutoScaleDimensions = New SizeF(7F, 15F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(1100, 700)
        MinimumSize = New Size(900, 560)
        IconOptions.Image = My.Resources.Resources.OS_png
        KeyPreview = True
        Name = "FrmPatientClinicalForm"
        RightToLeft = RightToLeft.Yes
        RightToLeftLayout = True
        StartPosition = FormStartPosition.CenterParent
        ShowInTaskbar = False
        Text = "المستشفى | النماذج الطبية"
        ResumeLayout(False)

    End Sub

End Class
