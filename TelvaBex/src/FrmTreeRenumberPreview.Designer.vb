Imports System.ComponentModel
Imports System.Drawing
Imports System.IO
Imports System.Text
Imports System.Windows.Forms
Imports DevExpress.Utils
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Friend NotInheritable Class FrmTreeRenumberPreview
    Inherits XtraForm

    Private EntryGroup As GroupControl
    Private HeaderLabel As LabelControl
    Private ParentSummary As LabelControl
    Private NotesPanel As Panel
    Private NotesIcon As LabelControl
    Private NotesLabel As LabelControl
    Private WithEvents NumberEdit As TextEdit
    Private WithEvents PreviewButton As SimpleButton
    Private WithEvents ConfirmButton As SimpleButton
    Private CancelAction As SimpleButton
    Private NumberLabel As LabelControl
    Private CountLabel As LabelControl
    Private ChangesGrid As GridControl
    Private ChangesView As GridView

    <DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font

        Dim resources = New ComponentResourceManager(GetType(FrmTreeRenumberPreview))
        Dim PreviewBody = New Panel()
        Dim NumberFields = New TableLayoutPanel()
        Dim PreviewCommands = New FlowLayoutPanel()
        EntryGroup = New GroupControl()
        HeaderLabel = New LabelControl()
        ParentSummary = New LabelControl()
        NotesPanel = New Panel()
        NotesIcon = New LabelControl()
        NotesLabel = New LabelControl()
        NumberLabel = New LabelControl()
        NumberEdit = New TextEdit()
        PreviewButton = New SimpleButton()
        ConfirmButton = New SimpleButton()
        CancelAction = New SimpleButton()
        CountLabel = New LabelControl()
        ChangesGrid = New GridControl()
        ChangesView = New GridView(ChangesGrid)
        SuspendLayout()
        PreviewBody.SuspendLayout()
        NumberFields.SuspendLayout()
        PreviewCommands.SuspendLayout()
        DirectCast(ChangesGrid, ISupportInitialize).BeginInit()
        DirectCast(ChangesView, ISupportInitialize).BeginInit()

        HeaderLabel.Name = "HeaderLabel"
        HeaderLabel.Text = "معاينة إعادة الترقيم"
        HeaderLabel.AutoSizeMode = LabelAutoSizeMode.None
        HeaderLabel.Dock = DockStyle.Top
        HeaderLabel.Height = 34
        HeaderLabel.Padding = New Padding(10, 6, 10, 0)
        HeaderLabel.Appearance.Font = New Font("Segoe UI", 11.0!, FontStyle.Bold)
        HeaderLabel.Appearance.Options.UseFont = True
        HeaderLabel.Appearance.TextOptions.VAlignment = VertAlignment.Center
        HeaderLabel.Appearance.Options.UseTextOptions = True

        EntryGroup.Name = "EntryGroup"
        EntryGroup.Text = "بيانات الترقيم"
        EntryGroup.Dock = DockStyle.Top
        EntryGroup.Height = 72
        EntryGroup.Padding = New Padding(2)
        EntryGroup.AppearanceCaption.Font = New Font("Segoe UI", 9.5!, FontStyle.Bold)
        EntryGroup.AppearanceCaption.Options.UseFont = True
        NumberFields.Name = "NumberFields"
        NumberFields.Dock = DockStyle.Fill
        NumberFields.ColumnCount = 2
        NumberFields.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 120.0!))
        NumberFields.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
        NumberFields.RowCount = 2
        NumberFields.RowStyles.Add(New RowStyle(SizeType.Absolute, 34.0!))
        NumberFields.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0!))

        NumberLabel.Name = "NumberLabel"
        NumberLabel.Text = "الرقم الجديد :"
        NumberLabel.AutoSizeMode = LabelAutoSizeMode.None
        NumberLabel.Dock = DockStyle.Fill
        NumberLabel.Margin = New Padding(3, 0, 3, 0)
        NumberLabel.Appearance.TextOptions.HAlignment = HorzAlignment.Far
        NumberLabel.Appearance.TextOptions.VAlignment = VertAlignment.Center
        NumberLabel.Appearance.Options.UseTextOptions = True

        NumberEdit.Name = "RequestedNumber"
        NumberEdit.Anchor = AnchorStyles.Left Or AnchorStyles.Right
        NumberEdit.Properties.AutoHeight = False
        NumberEdit.Height = 26
        NumberEdit.Properties.MaxLength = 38
        NumberEdit.Properties.Appearance.TextOptions.HAlignment = HorzAlignment.Center
        NumberEdit.Properties.Appearance.Options.UseTextOptions = True
        NumberEdit.ToolTip = "رقم الحساب الذي تبدأ منه المعاينة"
        NumberFields.Controls.Add(NumberLabel, 0, 0)
        NumberFields.Controls.Add(NumberEdit, 1, 0)
        EntryGroup.Controls.Add(NumberFields)

        ParentSummary.Name = "ParentSummary"
        ParentSummary.AutoSizeMode = LabelAutoSizeMode.Vertical
        ParentSummary.Dock = DockStyle.Top
        ParentSummary.Padding = New Padding(8, 4, 8, 4)
        ParentSummary.Appearance.TextOptions.WordWrap = WordWrap.Wrap
        ParentSummary.Appearance.Options.UseTextOptions = True
        ParentSummary.Visible = False
        NotesPanel.Name = "NotesPanel"
        NotesPanel.Dock = DockStyle.Bottom
        NotesPanel.Height = 64
        NotesPanel.Padding = New Padding(0, 4, 0, 4)
        NotesPanel.Visible = False
        NotesIcon.Name = "NotesIcon"
        NotesIcon.AutoSizeMode = LabelAutoSizeMode.None
        NotesIcon.Dock = DockStyle.Right
        NotesIcon.Width = 34
        NotesIcon.Text = ""
        NotesIcon.ImageOptions.SvgImage = LoadSvg(resources, "WarningSvg")
        NotesIcon.ImageOptions.SvgImageSize = New Size(22, 22)
        NotesIcon.ImageOptions.Alignment = ContentAlignment.TopCenter
        NotesLabel.Name = "NotesLabel"
        NotesLabel.AutoSizeMode = LabelAutoSizeMode.None
        NotesLabel.Dock = DockStyle.Fill
        NotesLabel.Appearance.TextOptions.WordWrap = WordWrap.Wrap
        NotesLabel.Appearance.TextOptions.VAlignment = VertAlignment.Top
        NotesLabel.Appearance.Options.UseTextOptions = True
        NotesPanel.Controls.Add(NotesLabel)
        NotesPanel.Controls.Add(NotesIcon)

        ChangesGrid.Name = "ChangesGrid"
        ChangesGrid.Dock = DockStyle.Fill
        ChangesGrid.MainView = ChangesView
        ChangesGrid.ViewCollection.Add(ChangesView)
        ChangesView.OptionsBehavior.Editable = False
        ChangesView.OptionsSelection.EnableAppearanceFocusedCell = False
        ChangesView.OptionsView.ShowGroupPanel = False
        ChangesView.OptionsView.ShowIndicator = False
        Dim TreeColumn = ChangesView.Columns.AddVisible("TreeName", "الحساب")
        TreeColumn.Width = 248
        TreeColumn.MinWidth = 135
        TreeColumn.AppearanceHeader.TextOptions.HAlignment = HorzAlignment.Center
        TreeColumn.AppearanceHeader.TextOptions.VAlignment = VertAlignment.Center
        TreeColumn.AppearanceHeader.Options.UseTextOptions = True
        TreeColumn.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Center
        TreeColumn.AppearanceCell.TextOptions.VAlignment = VertAlignment.Center
        TreeColumn.AppearanceCell.Options.UseTextOptions = True
        Dim OldNumberColumn = ChangesView.Columns.AddVisible("OldNumber", "الرقم الحالي")
        OldNumberColumn.Width = 168
        OldNumberColumn.MinWidth = 94
        OldNumberColumn.AppearanceHeader.TextOptions.HAlignment = HorzAlignment.Center
        OldNumberColumn.AppearanceHeader.TextOptions.VAlignment = VertAlignment.Center
        OldNumberColumn.AppearanceHeader.Options.UseTextOptions = True
        OldNumberColumn.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Center
        OldNumberColumn.AppearanceCell.TextOptions.VAlignment = VertAlignment.Center
        OldNumberColumn.AppearanceCell.Options.UseTextOptions = True
        Dim NewNumberColumn = ChangesView.Columns.AddVisible("NewNumber", "الرقم الجديد")
        NewNumberColumn.Width = 168
        NewNumberColumn.MinWidth = 94
        NewNumberColumn.AppearanceHeader.TextOptions.HAlignment = HorzAlignment.Center
        NewNumberColumn.AppearanceHeader.TextOptions.VAlignment = VertAlignment.Center
        NewNumberColumn.AppearanceHeader.Options.UseTextOptions = True
        NewNumberColumn.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Center
        NewNumberColumn.AppearanceCell.TextOptions.VAlignment = VertAlignment.Center
        NewNumberColumn.AppearanceCell.Options.UseTextOptions = True
        Dim OldLevelColumn = ChangesView.Columns.AddField("OldLevel")
        OldLevelColumn.Caption = "المستوى الحالي"
        OldLevelColumn.Width = 108
        OldLevelColumn.MinWidth = 104
        OldLevelColumn.AppearanceHeader.TextOptions.HAlignment = HorzAlignment.Center
        OldLevelColumn.AppearanceHeader.TextOptions.VAlignment = VertAlignment.Center
        OldLevelColumn.AppearanceHeader.Options.UseTextOptions = True
        OldLevelColumn.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Center
        OldLevelColumn.AppearanceCell.TextOptions.VAlignment = VertAlignment.Center
        OldLevelColumn.AppearanceCell.Options.UseTextOptions = True
        Dim NewLevelColumn = ChangesView.Columns.AddField("NewLevel")
        NewLevelColumn.Caption = "المستوى الجديد"
        NewLevelColumn.Width = 108
        NewLevelColumn.MinWidth = 104
        NewLevelColumn.AppearanceHeader.TextOptions.HAlignment = HorzAlignment.Center
        NewLevelColumn.AppearanceHeader.TextOptions.VAlignment = VertAlignment.Center
        NewLevelColumn.AppearanceHeader.Options.UseTextOptions = True
        NewLevelColumn.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Center
        NewLevelColumn.AppearanceCell.TextOptions.VAlignment = VertAlignment.Center
        NewLevelColumn.AppearanceCell.Options.UseTextOptions = True
        ChangesView.Appearance.Row.Font = New Font("Segoe UI", 10.0!)
        ChangesView.Appearance.Row.Options.UseFont = True
        ChangesView.Appearance.HeaderPanel.Font = New Font("Segoe UI", 9.5!, FontStyle.Bold)
        ChangesView.Appearance.HeaderPanel.Options.UseFont = True
        ChangesView.ColumnPanelRowHeight = 34
        ChangesView.RowHeight = 32

        PreviewBody.Name = "PreviewBody"
        PreviewBody.Dock = DockStyle.Fill
        PreviewBody.Padding = New Padding(6, 2, 6, 2)
        PreviewBody.Controls.Add(ChangesGrid)
        PreviewBody.Controls.Add(NotesPanel)
        PreviewBody.Controls.Add(ParentSummary)
        PreviewBody.Controls.Add(EntryGroup)
        CountLabel.Name = "StatusLabel"
        CountLabel.Text = "اكتب الرقم ثم اعرض المعاينة."
        CountLabel.AutoSizeMode = LabelAutoSizeMode.None
        CountLabel.Dock = DockStyle.Bottom
        CountLabel.Height = 32
        CountLabel.Padding = New Padding(10, 3, 10, 3)
        CountLabel.Appearance.TextOptions.VAlignment = VertAlignment.Center
        CountLabel.Appearance.Options.UseTextOptions = True

        PreviewCommands.Name = "PreviewCommands"
        PreviewCommands.Dock = DockStyle.Bottom
        PreviewCommands.Height = 49
        PreviewCommands.Padding = New Padding(4)
        PreviewCommands.RightToLeft = RightToLeft.No
        PreviewCommands.FlowDirection = FlowDirection.RightToLeft
        PreviewCommands.WrapContents = False

        PreviewButton.Name = "PreviewButton"
        PreviewButton.Text = "معاينة"
        PreviewButton.AccessibleName = "معاينة"
        PreviewButton.ToolTip = "عرض التغييرات المقترحة قبل اعتمادها"
        PreviewButton.Size = New Size(104, 41)
        PreviewButton.Margin = New Padding(2, 0, 2, 0)
        PreviewButton.PaintStyle = PaintStyles.Light
        PreviewButton.Appearance.Font = New Font("Segoe UI", 9.5!)
        PreviewButton.Appearance.Options.UseFont = True
        PreviewButton.ImageOptions.SvgImage = CType(resources.GetObject("PreviewSvg"), SvgImage)
        PreviewButton.ImageOptions.SvgImageSize = New Size(20, 20)
        PreviewButton.ImageOptions.ImageToTextAlignment = ImageAlignToText.RightCenter
        PreviewButton.RightToLeft = RightToLeft.No
        ConfirmButton.Name = "ConfirmButton"
        ConfirmButton.Text = "اعتماد"
        ConfirmButton.AccessibleName = "اعتماد"
        ConfirmButton.ToolTip = "اعتماد التغييرات المعروضة"
        ConfirmButton.Size = New Size(104, 41)
        ConfirmButton.Margin = New Padding(2, 0, 2, 0)
        ConfirmButton.PaintStyle = PaintStyles.Light
        ConfirmButton.Appearance.Font = New Font("Segoe UI", 9.5!)
        ConfirmButton.Appearance.Options.UseFont = True
        ConfirmButton.ImageOptions.SvgImage = CType(resources.GetObject("ApplySvg"), SvgImage)
        ConfirmButton.ImageOptions.SvgImageSize = New Size(20, 20)
        ConfirmButton.ImageOptions.ImageToTextAlignment = ImageAlignToText.RightCenter
        ConfirmButton.RightToLeft = RightToLeft.No
        CancelAction.Name = "CancelAction"
        CancelAction.Text = "إغلاق"
        CancelAction.AccessibleName = "إغلاق"
        CancelAction.ToolTip = "إغلاق المعاينة (Esc)"
        CancelAction.Size = New Size(104, 41)
        CancelAction.Margin = New Padding(2, 0, 2, 0)
        CancelAction.PaintStyle = PaintStyles.Light
        CancelAction.Appearance.Font = New Font("Segoe UI", 9.5!)
        CancelAction.Appearance.Options.UseFont = True
        CancelAction.ImageOptions.SvgImage = CType(resources.GetObject("CloseSvg"), SvgImage)
        CancelAction.ImageOptions.SvgImageSize = New Size(20, 20)
        CancelAction.ImageOptions.ImageToTextAlignment = ImageAlignToText.RightCenter
        CancelAction.RightToLeft = RightToLeft.No
        ConfirmButton.Enabled = False
        CancelAction.DialogResult = DialogResult.Cancel

        PreviewCommands.Controls.AddRange(New Control() {PreviewButton, ConfirmButton, CancelAction})
        AcceptButton = PreviewButton
        CancelButton = CancelAction
        ClientSize = New Size(822, 483)
        MinimumSize = New Size(563, 350)
        Controls.Add(PreviewBody)
        Controls.Add(CountLabel)
        Controls.Add(PreviewCommands)
        Controls.Add(HeaderLabel)
        IconOptions.Image = My.Resources.Resources.OS_png
        Name = "FrmTreeRenumberPreview"
        RightToLeft = RightToLeft.Yes
        RightToLeftLayout = True
        ShowInTaskbar = False
        MinimizeBox = False
        MaximizeBox = False
        StartPosition = FormStartPosition.CenterParent
        Text = "الحسابات | معاينة إعادة الترقيم"
        DirectCast(ChangesView, ISupportInitialize).EndInit()
        DirectCast(ChangesGrid, ISupportInitialize).EndInit()
        PreviewCommands.ResumeLayout(False)
        NumberFields.ResumeLayout(False)
        PreviewBody.ResumeLayout(False)
        ResumeLayout(False)

    End Sub

    Private Shared Function LoadSvg(resources As ComponentResourceManager, key As String) As SvgImage
        Return SvgImage.FromStream(New MemoryStream(Encoding.UTF8.GetBytes(resources.GetString(key))))
    End Function

End Class
