<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmAttachmentPreview
    Inherits DevExpress.XtraEditors.XtraForm

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PreviewPanel As DevExpress.XtraEditors.PanelControl
    Friend WithEvents Commands As TableLayoutPanel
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmAttachmentPreview))
        HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        PreviewPanel = New DevExpress.XtraEditors.PanelControl()
        Commands = New TableLayoutPanel()
        SuspendLayout()
        Commands.SuspendLayout()
        CType(PreviewPanel, System.ComponentModel.ISupportInitialize).BeginInit()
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
        HeaderLabel.Text = "معاينة المرفق"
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
        DescriptionLabel.Text = "للقراءة فقط؛ Esc للإغلاق."
        ' 
        ' PreviewPanel
        ' 
        PreviewPanel.Name = "PreviewPanel"
        PreviewPanel.Dock = DockStyle.Fill
        PreviewPanel.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        PreviewPanel.Padding = New Padding(6, 2, 6, 2)
        ' 
        ' Commands
        ' 
        Commands.Name = "Commands"
        Commands.Dock = DockStyle.Bottom
        Commands.Height = 49
        Commands.Padding = New Padding(2, 4, 2, 4)
        Commands.ColumnCount = 1
        Commands.RowCount = 1
        Commands.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100F))
        Commands.RowStyles.Add(New RowStyle(SizeType.Percent, 100F))
        resources.ApplyResources(Me, "$this")
        ' 
        ' FrmAttachmentPreview
        ' 
        Controls.Add(PreviewPanel)
        Controls.Add(Commands)
        Controls.Add(DescriptionLabel)
        Controls.Add(HeaderLabel)
        AutoScaleDimensions = New SizeF(7F, 15F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(1000, 680)
        MinimumSize = New Size(640, 440)
        IconOptions.Image = My.Resources.Resources.OS_png
        KeyPreview = True
        Name = "FrmAttachmentPreview"
        RightToLeft = RightToLeft.Yes
        RightToLeftLayout = True
        StartPosition = FormStartPosition.CenterParent
        ShowInTaskbar = False
        Text = "المستشفى | معاينة المرفق"
        CType(PreviewPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Commands.ResumeLayout(False)
        ResumeLayout(False)

    End Sub

End Class
