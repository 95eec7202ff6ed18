<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmSilaStudioTemplates
    Inherits DevExpress.XtraEditors.XtraForm

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmSilaStudioTemplates))
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.TemplateOptions = New System.Windows.Forms.TableLayoutPanel()
        Me.TemplateLabel = New DevExpress.XtraEditors.LabelControl()
        Me.TemplateBox = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.RevisionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.RevisionBox = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.GuideBox = New DevExpress.XtraEditors.MemoEdit()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Commands = New System.Windows.Forms.FlowLayoutPanel()
        Me.DesignButton = New DevExpress.XtraEditors.SimpleButton()
        Me.PreviewButton = New DevExpress.XtraEditors.SimpleButton()
        Me.RestoreButton = New DevExpress.XtraEditors.SimpleButton()
        Me.RefreshButton = New DevExpress.XtraEditors.SimpleButton()
        Me.CloseButton = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.TemplateBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RevisionBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GuideBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TemplateOptions.SuspendLayout()
        Me.Commands.SuspendLayout()
        Me.SuspendLayout()
        Me.HeaderLabel.Name = "HeaderLabel"
        Me.DescriptionLabel.Name = "DescriptionLabel"
        Me.TemplateOptions.Name = "TemplateOptions"
        Me.TemplateLabel.Name = "TemplateLabel"
        Me.TemplateBox.Name = "TemplateBox"
        Me.RevisionLabel.Name = "RevisionLabel"
        Me.RevisionBox.Name = "RevisionBox"
        Me.GuideBox.Name = "GuideBox"
        Me.StatusLabel.Name = "StatusLabel"
        Me.Commands.Name = "Commands"
        Me.DesignButton.Name = "DesignButton"
        Me.PreviewButton.Name = "PreviewButton"
        Me.RestoreButton.Name = "RestoreButton"
        Me.RefreshButton.Name = "RefreshButton"
        Me.CloseButton.Name = "CloseButton"
        '
        'HeaderLabel
        '
        Me.HeaderLabel.Text = "قوالب المستندات"
        Me.HeaderLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.HeaderLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.HeaderLabel.Appearance.Options.UseTextOptions = True
        Me.HeaderLabel.Height = 34
        Me.HeaderLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.HeaderLabel.Appearance.Options.UseFont = True
        Me.HeaderLabel.Padding = New System.Windows.Forms.Padding(10, 0, 10, 0)
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Text = "شكل طباعة كل دفتر (الفاتورة، السند، القيد…): صمّمه، وعاينه قبل الحفظ، واسترجع أي إصدار سابق."
        Me.DescriptionLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.DescriptionLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.DescriptionLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.DescriptionLabel.Appearance.Options.UseTextOptions = True
        Me.DescriptionLabel.Height = 36
        Me.DescriptionLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.DescriptionLabel.Padding = New System.Windows.Forms.Padding(10, 0, 10, 0)
        '
        'TemplateOptions
        '
        Me.TemplateOptions.Dock = System.Windows.Forms.DockStyle.Top
        Me.TemplateOptions.Height = 44
        Me.TemplateOptions.Padding = New System.Windows.Forms.Padding(6, 2, 6, 2)
        Me.TemplateOptions.ColumnCount = 4
        Me.TemplateOptions.RowCount = 1
        Me.TemplateOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 95.0!))
        Me.TemplateOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 70.0!))
        Me.TemplateOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 85.0!))
        Me.TemplateOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 30.0!))
        Me.TemplateOptions.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 36.0!))
        '
        'TemplateLabel
        '
        Me.TemplateLabel.Text = "قالب الدفتر"
        Me.TemplateLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.TemplateLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TemplateLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TemplateLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.TemplateLabel.Appearance.Options.UseTextOptions = True
        '
        'TemplateBox
        '
        Me.TemplateBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TemplateBox.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.TemplateBox.Properties.AutoHeight = False
        Me.TemplateBox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.TemplateBox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.TemplateBox.Properties.NullValuePrompt = "اختر الدفتر"
        '
        'RevisionLabel
        '
        Me.RevisionLabel.Text = "الإصدار"
        Me.RevisionLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.RevisionLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RevisionLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.RevisionLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.RevisionLabel.Appearance.Options.UseTextOptions = True
        '
        'RevisionBox
        '
        Me.RevisionBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RevisionBox.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.RevisionBox.Properties.AutoHeight = False
        Me.RevisionBox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.RevisionBox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.TemplateOptions.Controls.Add(Me.TemplateLabel, 0, 0)
        Me.TemplateOptions.Controls.Add(Me.TemplateBox, 1, 0)
        Me.TemplateOptions.Controls.Add(Me.RevisionLabel, 2, 0)
        Me.TemplateOptions.Controls.Add(Me.RevisionBox, 3, 0)
        '
        'GuideBox
        '
        Me.GuideBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GuideBox.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.GuideBox.Properties.ReadOnly = True
        Me.GuideBox.TabStop = False
        Me.GuideBox.Text = "1. اختر الدفتر من «قالب الدفتر»." & vbCrLf & "2. اضغط «المصمم الكامل» لتعديل شكل الطباعة؛ يعرض المصمم آخر مستند من الدفتر إن وُجد." & vbCrLf & "3. «معاينة PDF» تعرض القالب المحفوظ على مستند حقيقي قبل أن تطبع منه." & vbCrLf & "4. كل حفظ يصنع إصدارًا جديدًا؛ «استعادة إصدار» تعيد الإصدار المختار دون حذف ما بعده."
        '
        'StatusLabel
        '
        Me.StatusLabel.Text = ""
        Me.StatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.StatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StatusLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.StatusLabel.Appearance.Options.UseTextOptions = True
        Me.StatusLabel.Height = 34
        Me.StatusLabel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.StatusLabel.Padding = New System.Windows.Forms.Padding(10, 0, 10, 0)
        '
        'DesignButton
        '
        Me.DesignButton.Text = "المصمم الكامل"
        Me.DesignButton.ToolTip = "فتح مصمم سيلا لقالب الدفتر المختار"
        Me.DesignButton.AccessibleName = "المصمم الكامل"
        Me.DesignButton.Size = New System.Drawing.Size(140, 41)
        Me.DesignButton.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.DesignButton.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.DesignButton.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.DesignButton.Appearance.Options.UseFont = True
        Me.DesignButton.ImageOptions.SvgImage = CType(resources.GetObject("DesignButton.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.DesignButton.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.DesignButton.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        '
        'PreviewButton
        '
        Me.PreviewButton.Text = "معاينة PDF"
        Me.PreviewButton.ToolTip = "معاينة القالب المحفوظ على مستند حقيقي"
        Me.PreviewButton.AccessibleName = "معاينة PDF"
        Me.PreviewButton.Size = New System.Drawing.Size(140, 41)
        Me.PreviewButton.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.PreviewButton.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.PreviewButton.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.PreviewButton.Appearance.Options.UseFont = True
        Me.PreviewButton.ImageOptions.SvgImage = CType(resources.GetObject("PreviewButton.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.PreviewButton.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.PreviewButton.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        '
        'RestoreButton
        '
        Me.RestoreButton.Text = "استعادة إصدار"
        Me.RestoreButton.ToolTip = "إعادة الإصدار المختار في إصدار جديد"
        Me.RestoreButton.AccessibleName = "استعادة إصدار"
        Me.RestoreButton.Size = New System.Drawing.Size(140, 41)
        Me.RestoreButton.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.RestoreButton.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.RestoreButton.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.RestoreButton.Appearance.Options.UseFont = True
        Me.RestoreButton.ImageOptions.SvgImage = CType(resources.GetObject("RestoreButton.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.RestoreButton.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.RestoreButton.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        '
        'RefreshButton
        '
        Me.RefreshButton.Text = "تحديث"
        Me.RefreshButton.ToolTip = "إعادة قراءة القوالب وإصداراتها"
        Me.RefreshButton.AccessibleName = "تحديث"
        Me.RefreshButton.Size = New System.Drawing.Size(140, 41)
        Me.RefreshButton.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.RefreshButton.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.RefreshButton.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.RefreshButton.Appearance.Options.UseFont = True
        Me.RefreshButton.ImageOptions.SvgImage = CType(resources.GetObject("RefreshButton.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.RefreshButton.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.RefreshButton.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        '
        'CloseButton
        '
        Me.CloseButton.Text = "إغلاق"
        Me.CloseButton.ToolTip = "إغلاق"
        Me.CloseButton.AccessibleName = "إغلاق"
        Me.CloseButton.Size = New System.Drawing.Size(140, 41)
        Me.CloseButton.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.CloseButton.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.CloseButton.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.CloseButton.Appearance.Options.UseFont = True
        Me.CloseButton.ImageOptions.SvgImage = CType(resources.GetObject("CloseButton.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.CloseButton.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.CloseButton.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.CloseButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        '
        'Commands
        '
        Me.Commands.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Commands.Height = 49
        Me.Commands.Padding = New System.Windows.Forms.Padding(4)
        Me.Commands.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.Commands.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Commands.WrapContents = False
        Me.Commands.AutoScroll = True
        Me.Commands.Controls.Add(Me.DesignButton)
        Me.Commands.Controls.Add(Me.PreviewButton)
        Me.Commands.Controls.Add(Me.RestoreButton)
        Me.Commands.Controls.Add(Me.RefreshButton)
        Me.Commands.Controls.Add(Me.CloseButton)
        '
        'FrmSilaStudioTemplates
        '
        Me.Controls.Add(Me.GuideBox)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.TemplateOptions)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.Text = "التقارير | قوالب المستندات"
        Me.CancelButton = Me.CloseButton
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.IconOptions.Image = My.Resources.OS_png
        Me.ClientSize = New System.Drawing.Size(760, 400)
        Me.MinimumSize = New System.Drawing.Size(760, 400)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Name = "FrmSilaStudioTemplates"
        CType(Me.TemplateBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RevisionBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GuideBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TemplateOptions.ResumeLayout(False)
        Me.Commands.ResumeLayout(False)
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TemplateOptions As TableLayoutPanel
    Friend WithEvents TemplateLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TemplateBox As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents RevisionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents RevisionBox As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents GuideBox As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Commands As FlowLayoutPanel
    Friend WithEvents DesignButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents PreviewButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents RestoreButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents RefreshButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents CloseButton As DevExpress.XtraEditors.SimpleButton

End Class
