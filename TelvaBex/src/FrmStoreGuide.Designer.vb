<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmStoreGuide
    Inherits DevExpress.XtraEditors.XtraForm

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Body As System.Windows.Forms.Panel
    Friend WithEvents GuideText As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Commands As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents CopyButton As DevExpress.XtraEditors.SimpleButton

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmStoreGuide))
        components = New System.ComponentModel.Container()
        HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Body = New System.Windows.Forms.Panel()
        GuideText = New DevExpress.XtraEditors.MemoEdit()
        StatusLabel = New DevExpress.XtraEditors.LabelControl()
        Commands = New System.Windows.Forms.TableLayoutPanel()
        CopyButton = New DevExpress.XtraEditors.SimpleButton()
        DirectCast(GuideText.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Body.SuspendLayout()
        Commands.SuspendLayout()
        SuspendLayout()
        ' 
        ' HeaderLabel
        ' 
        HeaderLabel.Name = "HeaderLabel"
        HeaderLabel.Dock = System.Windows.Forms.DockStyle.Top
        HeaderLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        HeaderLabel.Height = 34
        HeaderLabel.Padding = New System.Windows.Forms.Padding(10, 0, 10, 0)
        HeaderLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 11F, System.Drawing.FontStyle.Bold)
        HeaderLabel.Appearance.Options.UseFont = True
        HeaderLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        HeaderLabel.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        HeaderLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        HeaderLabel.Appearance.Options.UseTextOptions = True
        HeaderLabel.Text = "المتجر الإلكتروني | دليل التشغيل المختصر"
        ' 
        ' DescriptionLabel
        ' 
        DescriptionLabel.Name = "DescriptionLabel"
        DescriptionLabel.Dock = System.Windows.Forms.DockStyle.Top
        DescriptionLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        DescriptionLabel.Height = 26
        DescriptionLabel.Padding = New System.Windows.Forms.Padding(10, 0, 10, 0)
        DescriptionLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        DescriptionLabel.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        DescriptionLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        DescriptionLabel.Appearance.Options.UseTextOptions = True
        DescriptionLabel.Text = "الخطوات المختصرة لتشغيل المتجر مع سيلا؛ «تهيئة المتجر» تنفذ أغلبها بثلاث خطوات."
        ' 
        ' Body
        ' 
        Body.Name = "Body"
        Body.Dock = System.Windows.Forms.DockStyle.Fill
        Body.Padding = New System.Windows.Forms.Padding(6, 2, 6, 2)
        ' 
        ' GuideText
        ' 
        GuideText.Name = "GuideText"
        GuideText.Dock = System.Windows.Forms.DockStyle.Fill
        GuideText.Properties.ReadOnly = True
        GuideText.TabStop = False
        GuideText.Properties.WordWrap = True
        GuideText.Properties.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        GuideText.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 10F)
        GuideText.Properties.Appearance.Options.UseFont = True
        Body.Controls.Add(GuideText)
        ' 
        ' StatusLabel
        ' 
        StatusLabel.Name = "StatusLabel"
        StatusLabel.Dock = System.Windows.Forms.DockStyle.Bottom
        StatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        StatusLabel.Height = 32
        StatusLabel.Padding = New System.Windows.Forms.Padding(10, 3, 10, 3)
        StatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        StatusLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        StatusLabel.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        StatusLabel.Appearance.Options.UseTextOptions = True
        StatusLabel.Text = ""
        ' 
        ' CopyButton
        ' 
        CopyButton.Name = "CopyButton"
        CopyButton.AccessibleName = "نسخ"
        CopyButton.Text = "نسخ"
        CopyButton.ToolTip = "نسخ الدليل كاملًا"
        CopyButton.Size = New System.Drawing.Size(112, 41)
        CopyButton.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        CopyButton.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        CopyButton.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5F)
        CopyButton.Appearance.Options.UseFont = True
        CopyButton.ImageOptions.SvgImage = CType(resources.GetObject("CopyButton.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        CopyButton.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        CopyButton.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        ' 
        ' Commands
        ' 
        Commands.Name = "Commands"
        Commands.Dock = System.Windows.Forms.DockStyle.Bottom
        Commands.Height = 49
        Commands.Padding = New System.Windows.Forms.Padding(4)
        Commands.ColumnCount = 2
        Commands.RowCount = 1
        Commands.ColumnStyles.Clear()
        Commands.RowStyles.Clear()
        Commands.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Commands.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F))
        Commands.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F))
        Commands.Controls.Add(CopyButton, 0, 0)
        ' 
        ' FrmStoreGuide
        ' 
        resources.ApplyResources(Me, "$this")
        AutoScaleDimensions = New System.Drawing.SizeF(7F, 15F)
        AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        ClientSize = New System.Drawing.Size(860, 640)
        MinimumSize = New System.Drawing.Size(640, 480)
        IconOptions.Image = My.Resources.Resources.OS_png
        Name = "FrmStoreGuide"
        KeyPreview = True
        MinimizeBox = False
        RightToLeft = System.Windows.Forms.RightToLeft.Yes
        RightToLeftLayout = True
        StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Text = "المتجر الإلكتروني | دليل التشغيل المختصر"
        Controls.Add(Body)
        Controls.Add(StatusLabel)
        Controls.Add(Commands)
        Controls.Add(DescriptionLabel)
        Controls.Add(HeaderLabel)
        KeyPreview = True
        DirectCast(GuideText.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Body.ResumeLayout(False)
        Commands.ResumeLayout(False)
        ResumeLayout(False)
    End Sub

End Class
