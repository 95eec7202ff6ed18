<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmMarbleSketchNotes
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub InitializeComponent()
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.ToolPanel = New System.Windows.Forms.FlowLayoutPanel()
        Me.ActionPanel = New System.Windows.Forms.FlowLayoutPanel()
        Me.SideGap = New System.Windows.Forms.Panel()
        Me.CommandGap = New System.Windows.Forms.Panel()
        Me.BtnToolSelect = New DevExpress.XtraEditors.CheckButton()
        Me.BtnToolLine = New DevExpress.XtraEditors.CheckButton()
        Me.BtnToolFree = New DevExpress.XtraEditors.CheckButton()
        Me.BtnToolDimension = New DevExpress.XtraEditors.CheckButton()
        Me.BtnToolText = New DevExpress.XtraEditors.CheckButton()
        Me.BtnToolRectangle = New DevExpress.XtraEditors.CheckButton()
        Me.BtnToolEllipse = New DevExpress.XtraEditors.CheckButton()
        Me.BtnToolCorner = New DevExpress.XtraEditors.CheckButton()
        Me.BtnUndo = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnDelete = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnClear = New DevExpress.XtraEditors.SimpleButton()
        Me.SketchCanvas = New VelratoMarbleSketchCanvas()
        Me.SidePanel = New System.Windows.Forms.Panel()
        Me.NotesGroup = New DevExpress.XtraEditors.GroupControl()
        Me.NotesList = New DevExpress.XtraEditors.ListBoxControl()
        Me.DetailsGroup = New DevExpress.XtraEditors.GroupControl()
        Me.Details = New System.Windows.Forms.TableLayoutPanel()
        Me.TextLabel = New DevExpress.XtraEditors.LabelControl()
        Me.TextNote = New DevExpress.XtraEditors.TextEdit()
        Me.DistanceLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DistanceBox = New DevExpress.XtraEditors.SpinEdit()
        Me.RadiusLabel = New DevExpress.XtraEditors.LabelControl()
        Me.RadiusBox = New DevExpress.XtraEditors.SpinEdit()
        Me.DashedCheck = New DevExpress.XtraEditors.CheckEdit()
        Me.CommandPanel = New DevExpress.XtraEditors.PanelControl()
        Me.BtnCancel = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSave = New DevExpress.XtraEditors.SimpleButton()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        CType(Me.NotesGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.NotesGroup.SuspendLayout()
        CType(Me.NotesList, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DetailsGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DetailsGroup.SuspendLayout()
        Me.Details.SuspendLayout()
        CType(Me.TextNote.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DistanceBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RadiusBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DashedCheck.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CommandPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CommandPanel.SuspendLayout()
        Me.SidePanel.SuspendLayout()
        Me.ToolPanel.SuspendLayout()
        Me.ActionPanel.SuspendLayout()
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
        Me.HeaderLabel.Text = "ملاحظات الرسم"
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Name = "DescriptionLabel"
        Me.DescriptionLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.DescriptionLabel.Height = 24
        Me.DescriptionLabel.Padding = New System.Windows.Forms.Padding(10, 0, 10, 4)
        Me.DescriptionLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.DescriptionLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.DescriptionLabel.Appearance.Options.UseTextOptions = True
        Me.DescriptionLabel.Text = "اختر أداة ثم انقر على الرسم. اكتب الملاحظة واضغط Enter."
        '
        'ToolPanel
        '
        Me.ToolPanel.Name = "ToolPanel"
        Me.ToolPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.ToolPanel.AutoSize = True
        Me.ToolPanel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ToolPanel.WrapContents = True
        Me.ToolPanel.FlowDirection = System.Windows.Forms.FlowDirection.LeftToRight
        Me.ToolPanel.Padding = New System.Windows.Forms.Padding(7, 2, 0, 0)
        ConfigureTool(Me.BtnToolSelect, "BtnToolSelect", "تحديد", 88, "svgimages/diagramicons/pointer.svg", "اختر ملاحظة لتعديلها أو تحريكها")
        ConfigureTool(Me.BtnToolLine, "BtnToolLine", "خط", 72, "svgimages/diagramicons/connector.svg", "خط مستقيم (متقطع) بين نقطتين")
        ConfigureTool(Me.BtnToolFree, "BtnToolFree", "رسم حر", 92, "custom:free", "رسم حر بالقلم: اضغط واسحب على الرسم")
        ConfigureTool(Me.BtnToolDimension, "BtnToolDimension", "سهم قياس", 104, "custom:dimension", "خط بسهمين يبيّن مسافة أو قياسًا")
        ConfigureTool(Me.BtnToolText, "BtnToolText", "نص", 68, "svgimages/diagramicons/selecttool_texttool.svg", "كلمات مكتوبة في مكان على الرسم")
        ConfigureTool(Me.BtnToolRectangle, "BtnToolRectangle", "مستطيل", 94, "svgimages/diagramicons/shapespanel.svg", "إطار مستطيل مثل فتحة حوض")
        ConfigureTool(Me.BtnToolEllipse, "BtnToolEllipse", "دائرة", 82, "custom:ellipse", "دائرة أو شكل بيضاوي")
        ConfigureTool(Me.BtnToolCorner, "BtnToolCorner", "زاوية منحنية", 122, "custom:corner", "قصّ زاوية بشكل منحنٍ؛ انقر قرب الزاوية")
        Me.BtnToolSelect.Checked = True
        ConfigureAction(Me.BtnUndo, "BtnUndo", "تراجع", 92, "svgimages/dashboards/undo.svg", "تراجع عن آخر تغيير (Ctrl+Z)")
        ConfigureAction(Me.BtnDelete, "BtnDelete", "حذف", 82, "svgimages/dashboards/delete.svg", "حذف الملاحظة المحددة (Delete)")
        ConfigureAction(Me.BtnClear, "BtnClear", "مسح الكل", 108, "svgimages/actions/cleartablestyle.svg", "مسح كل الملاحظات (يمكن التراجع)")
        Me.ToolPanel.Controls.Add(Me.BtnToolSelect)
        Me.ToolPanel.Controls.Add(Me.BtnToolLine)
        Me.ToolPanel.Controls.Add(Me.BtnToolFree)
        Me.ToolPanel.Controls.Add(Me.BtnToolDimension)
        Me.ToolPanel.Controls.Add(Me.BtnToolText)
        Me.ToolPanel.Controls.Add(Me.BtnToolRectangle)
        Me.ToolPanel.Controls.Add(Me.BtnToolEllipse)
        Me.ToolPanel.Controls.Add(Me.BtnToolCorner)
        '
        'ActionPanel
        '
        Me.ActionPanel.Name = "ActionPanel"
        Me.ActionPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.ActionPanel.AutoSize = True
        Me.ActionPanel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ActionPanel.WrapContents = True
        Me.ActionPanel.FlowDirection = System.Windows.Forms.FlowDirection.LeftToRight
        Me.ActionPanel.Padding = New System.Windows.Forms.Padding(7, 0, 0, 4)
        Me.ActionPanel.Controls.Add(Me.BtnUndo)
        Me.ActionPanel.Controls.Add(Me.BtnDelete)
        Me.ActionPanel.Controls.Add(Me.BtnClear)
        '
        'SketchCanvas
        '
        Me.SketchCanvas.Name = "SketchCanvas"
        Me.SketchCanvas.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SketchCanvas.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.SketchCanvas.TabIndex = 0
        '
        'SidePanel
        '
        Me.SidePanel.Name = "SidePanel"
        Me.SidePanel.Dock = System.Windows.Forms.DockStyle.Right
        Me.SidePanel.Width = 320
        Me.SidePanel.Padding = New System.Windows.Forms.Padding(6, 4, 6, 4)
        '
        'SideGap
        '
        Me.SideGap.Name = "SideGap"
        Me.SideGap.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SideGap.Height = 6
        '
        'NotesGroup
        '
        ConfigureGroup(Me.NotesGroup, "NotesGroup", "الملاحظات")
        Me.NotesGroup.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'NotesList
        '
        Me.NotesList.Name = "NotesList"
        Me.NotesList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.NotesList.ItemHeight = 24
        Me.NotesList.HorizontalScrollbar = False
        Me.NotesList.TabIndex = 1
        Me.NotesGroup.Controls.Add(Me.NotesList)
        '
        'DetailsGroup
        '
        ConfigureGroup(Me.DetailsGroup, "DetailsGroup", "تفاصيل الملاحظة المحددة")
        Me.DetailsGroup.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.DetailsGroup.Height = 160
        '
        'Details
        '
        Me.Details.Name = "Details"
        Me.Details.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Details.Padding = New System.Windows.Forms.Padding(6, 4, 6, 2)
        Me.Details.ColumnCount = 2
        Me.Details.RowCount = 4
        Me.Details.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 138.0!))
        Me.Details.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        For rowIndex As Integer = 1 To 3
            Me.Details.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Next
        Me.Details.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        ConfigureLabel(Me.TextLabel, "TextLabel", "النص :")
        '
        'TextNote
        '
        Me.TextNote.Name = "TextNote"
        Me.TextNote.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextNote.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.TextNote.Properties.MaxLength = 120
        Me.TextNote.Properties.NullValuePrompt = "اكتب الملاحظة هنا"
        Me.TextNote.Properties.NullValuePromptShowForEmptyValue = True
        Me.TextNote.TabIndex = 2
        ConfigureLabel(Me.DistanceLabel, "DistanceLabel", "البعد عن الحافة (سم) :")
        ConfigureSpin(Me.DistanceBox, "DistanceBox", 3)
        ConfigureLabel(Me.RadiusLabel, "RadiusLabel", "نصف القطر (سم) :")
        ConfigureSpin(Me.RadiusBox, "RadiusBox", 4)
        '
        'DashedCheck
        '
        Me.DashedCheck.Name = "DashedCheck"
        Me.DashedCheck.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DashedCheck.Properties.Caption = "خط متقطع"
        Me.DashedCheck.TabIndex = 5
        Me.Details.Controls.Add(Me.TextLabel, 0, 0)
        Me.Details.Controls.Add(Me.TextNote, 1, 0)
        Me.Details.Controls.Add(Me.DistanceLabel, 0, 1)
        Me.Details.Controls.Add(Me.DistanceBox, 1, 1)
        Me.Details.Controls.Add(Me.RadiusLabel, 0, 2)
        Me.Details.Controls.Add(Me.RadiusBox, 1, 2)
        Me.Details.Controls.Add(Me.DashedCheck, 0, 3)
        Me.Details.SetColumnSpan(Me.DashedCheck, 2)
        Me.DetailsGroup.Controls.Add(Me.Details)
        Me.SidePanel.Controls.Add(Me.NotesGroup)
        Me.SidePanel.Controls.Add(Me.SideGap)
        Me.SidePanel.Controls.Add(Me.DetailsGroup)
        '
        'CommandPanel
        '
        Me.CommandPanel.Name = "CommandPanel"
        Me.CommandPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.CommandPanel.MinimumSize = New System.Drawing.Size(0, 54)
        Me.CommandPanel.MaximumSize = New System.Drawing.Size(0, 54)
        Me.CommandPanel.Size = New System.Drawing.Size(920, 54)
        Me.CommandPanel.Padding = New System.Windows.Forms.Padding(10, 8, 10, 8)
        '
        'CommandGap
        '
        Me.CommandGap.Name = "CommandGap"
        Me.CommandGap.Dock = System.Windows.Forms.DockStyle.Right
        Me.CommandGap.Width = 8
        '
        'BtnCancel
        '
        Me.BtnCancel.Name = "BtnCancel"
        Me.BtnCancel.Text = "إلغاء"
        Me.BtnCancel.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnCancel.Width = 110
        Me.BtnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.BtnCancel.ImageOptions.SvgImage = LoadIcon("svgimages/outlook%20inspired/cancel.svg")
        Me.BtnCancel.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.BtnCancel.TabIndex = 7
        '
        'BtnSave
        '
        Me.BtnSave.Name = "BtnSave"
        Me.BtnSave.Text = "حفظ الملاحظات"
        Me.BtnSave.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnSave.Width = 150
        Me.BtnSave.ImageOptions.SvgImage = DevExpress.Images.ImageResourceCache.Default.GetSvgImage("svgimages/diagramicons/save.svg")
        Me.BtnSave.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.BtnSave.TabIndex = 6
        Me.CommandPanel.Controls.Add(Me.BtnCancel)
        Me.CommandPanel.Controls.Add(Me.CommandGap)
        Me.CommandPanel.Controls.Add(Me.BtnSave)
        '
        'StatusLabel
        '
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.StatusLabel.Height = 28
        Me.StatusLabel.Padding = New System.Windows.Forms.Padding(10, 2, 10, 2)
        Me.StatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.StatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StatusLabel.Appearance.Options.UseTextOptions = True
        Me.StatusLabel.Text = ""
        '
        'FrmMarbleSketchNotes
        '
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(920, 600)
        Me.MinimumSize = New System.Drawing.Size(860, 520)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.KeyPreview = True
        Me.MaximizeBox = True
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.Controls.Add(Me.SketchCanvas)
        Me.Controls.Add(Me.SidePanel)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.CommandPanel)
        Me.Controls.Add(Me.ActionPanel)
        Me.Controls.Add(Me.ToolPanel)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.IconOptions.Image = My.Resources.OS_png
        Me.Name = "FrmMarbleSketchNotes"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "الرخام | ملاحظات الرسم"
        CType(Me.NotesGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.NotesGroup.ResumeLayout(False)
        CType(Me.NotesList, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DetailsGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DetailsGroup.ResumeLayout(False)
        Me.Details.ResumeLayout(False)
        CType(Me.TextNote.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DistanceBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RadiusBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DashedCheck.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CommandPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CommandPanel.ResumeLayout(False)
        Me.SidePanel.ResumeLayout(False)
        Me.ToolPanel.ResumeLayout(False)
        Me.ActionPanel.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ToolPanel As FlowLayoutPanel
    Friend WithEvents ActionPanel As FlowLayoutPanel
    Friend WithEvents SideGap As Panel
    Friend WithEvents CommandGap As Panel
    Friend WithEvents BtnToolSelect As DevExpress.XtraEditors.CheckButton
    Friend WithEvents BtnToolLine As DevExpress.XtraEditors.CheckButton
    Friend WithEvents BtnToolFree As DevExpress.XtraEditors.CheckButton
    Friend WithEvents BtnToolDimension As DevExpress.XtraEditors.CheckButton
    Friend WithEvents BtnToolText As DevExpress.XtraEditors.CheckButton
    Friend WithEvents BtnToolRectangle As DevExpress.XtraEditors.CheckButton
    Friend WithEvents BtnToolEllipse As DevExpress.XtraEditors.CheckButton
    Friend WithEvents BtnToolCorner As DevExpress.XtraEditors.CheckButton
    Friend WithEvents BtnUndo As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnDelete As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnClear As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SketchCanvas As VelratoMarbleSketchCanvas
    Friend WithEvents SidePanel As Panel
    Friend WithEvents NotesGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents NotesList As DevExpress.XtraEditors.ListBoxControl
    Friend WithEvents DetailsGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents Details As TableLayoutPanel
    Friend WithEvents TextLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TextNote As DevExpress.XtraEditors.TextEdit
    Friend WithEvents DistanceLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DistanceBox As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents RadiusLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents RadiusBox As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents DashedCheck As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents CommandPanel As DevExpress.XtraEditors.PanelControl
    Friend WithEvents BtnCancel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSave As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
End Class
