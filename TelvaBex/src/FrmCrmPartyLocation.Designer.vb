<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmCrmPartyLocation
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmCrmPartyLocation))
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.EditPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.LblCoordinates = New DevExpress.XtraEditors.LabelControl()
        Me.CoordinatesEdit = New DevExpress.XtraEditors.TextEdit()
        Me.HintLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Commands = New System.Windows.Forms.FlowLayoutPanel()
        Me.BtnSave = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnCancel = New DevExpress.XtraEditors.SimpleButton()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        Me.EditPanel.SuspendLayout()
        Me.Commands.SuspendLayout()
        CType(Me.CoordinatesEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'HeaderLabel
        '
        Me.HeaderLabel.Name = "HeaderLabel"
        Me.HeaderLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderLabel.Height = 34
        Me.HeaderLabel.Padding = New System.Windows.Forms.Padding(10, 6, 10, 0)
        Me.HeaderLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.HeaderLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.HeaderLabel.Appearance.Options.UseFont = True
        Me.HeaderLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.HeaderLabel.Appearance.Options.UseTextOptions = True
        Me.HeaderLabel.Text = "تحديد موقع العميل"
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Name = "DescriptionLabel"
        Me.DescriptionLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.DescriptionLabel.Height = 26
        Me.DescriptionLabel.Padding = New System.Windows.Forms.Padding(10, 0, 10, 4)
        Me.DescriptionLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.DescriptionLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.DescriptionLabel.Appearance.Options.UseTextOptions = True
        Me.DescriptionLabel.Text = "ألصق الإحداثيات أو رابط خرائط جوجل، ثم اضغط «حفظ»."
        '
        'EditPanel
        '
        Me.EditPanel.Name = "EditPanel"
        Me.EditPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.EditPanel.Height = 104
        Me.EditPanel.Padding = New System.Windows.Forms.Padding(10, 8, 10, 2)
        Me.EditPanel.ColumnCount = 2
        Me.EditPanel.RowCount = 3
        Me.EditPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 160.0!))
        Me.EditPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.EditPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.EditPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.EditPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        '
        'LblCoordinates
        '
        Me.LblCoordinates.Name = "LblCoordinates"
        Me.LblCoordinates.Text = "الإحداثيات أو رابط الخرائط :"
        Me.LblCoordinates.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblCoordinates.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblCoordinates.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LblCoordinates.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblCoordinates.Appearance.Options.UseTextOptions = True
        '
        'CoordinatesEdit
        '
        Me.CoordinatesEdit.Name = "CoordinatesEdit"
        Me.CoordinatesEdit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CoordinatesEdit.Properties.NullValuePrompt = "32.88, 13.19 أو رابط خرائط جوجل"
        Me.CoordinatesEdit.Properties.NullValuePromptShowForEmptyValue = True
        '
        'HintLabel
        '
        Me.HintLabel.Name = "HintLabel"
        Me.HintLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HintLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.HintLabel.Appearance.ForeColor = System.Drawing.Color.Gray
        Me.HintLabel.Appearance.Options.UseForeColor = True
        Me.HintLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.HintLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.HintLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.HintLabel.Appearance.Options.UseTextOptions = True
        Me.HintLabel.Text = "الموقع يخدم إثبات الزيارة: أول وصول دقيق يلتقط الموقع تلقائيًا، وهذا الحوار لتصحيحه."
        Me.EditPanel.Controls.Add(Me.LblCoordinates, 0, 0)
        Me.EditPanel.Controls.Add(Me.CoordinatesEdit, 1, 0)
        Me.EditPanel.Controls.Add(Me.HintLabel, 1, 1)
        Me.EditPanel.SetColumnSpan(Me.HintLabel, 2)
        '
        'Commands
        '
        Me.Commands.Name = "Commands"
        Me.Commands.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Commands.Height = 49
        Me.Commands.Padding = New System.Windows.Forms.Padding(4)
        Me.Commands.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.Commands.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Commands.WrapContents = False
        '
        'BtnSave
        '
        Me.BtnSave.Name = "BtnSave"
        Me.BtnSave.AccessibleName = "حفظ"
        Me.BtnSave.Text = "حفظ"
        Me.BtnSave.ToolTip = "حفظ موقع العميل من الإحداثيات أو رابط الخرائط"
        Me.BtnSave.Size = New System.Drawing.Size(110, 41)
        Me.BtnSave.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnSave.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSave.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        Me.BtnSave.Appearance.Options.UseFont = True
        Me.BtnSave.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("BtnSaveSvg"))))
        Me.BtnSave.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnSave.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopRight
        '
        'BtnCancel
        '
        Me.BtnCancel.Name = "BtnCancel"
        Me.BtnCancel.AccessibleName = "إلغاء"
        Me.BtnCancel.Text = "إلغاء"
        Me.BtnCancel.ToolTip = "إلغاء تحديد الموقع وإغلاق الحوار"
        Me.BtnCancel.Size = New System.Drawing.Size(110, 41)
        Me.BtnCancel.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnCancel.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnCancel.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnCancel.Appearance.Options.UseFont = True
        Me.BtnCancel.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("BtnCancelSvg"))))
        Me.BtnCancel.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnCancel.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopRight
        Me.Commands.Controls.AddRange(New System.Windows.Forms.Control() {Me.BtnSave, Me.BtnCancel})
        '
        'StatusLabel
        '
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.StatusLabel.Height = 28
        Me.StatusLabel.Padding = New System.Windows.Forms.Padding(10, 3, 10, 3)
        Me.StatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.StatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StatusLabel.Appearance.Options.UseTextOptions = True
        Me.StatusLabel.Text = "..."
        '
        'FrmCrmPartyLocation
        '
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(560, 240)
        Me.MinimumSize = New System.Drawing.Size(540, 230)
        Me.Controls.Add(Me.EditPanel)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.KeyPreview = True
        Me.Name = "FrmCrmPartyLocation"
        Me.AcceptButton = Me.BtnSave
        Me.CancelButton = Me.BtnCancel
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "علاقات العملاء | تحديد موقع العميل"
        Me.EditPanel.ResumeLayout(False)
        Me.Commands.ResumeLayout(False)
        CType(Me.CoordinatesEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents EditPanel As TableLayoutPanel
    Friend WithEvents LblCoordinates As DevExpress.XtraEditors.LabelControl
    Friend WithEvents CoordinatesEdit As DevExpress.XtraEditors.TextEdit
    Friend WithEvents HintLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Commands As FlowLayoutPanel
    Friend WithEvents BtnSave As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnCancel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
End Class
