<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UcSpecialtyRadiology
    Inherits DevExpress.XtraEditors.XtraUserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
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
        SpecialtyLayout = New TableLayoutPanel()
        GroupLayout0 = New TableLayoutPanel()
        GroupTitle0 = New DevExpress.XtraEditors.LabelControl()
        LabelSpRadiologyModality = New DevExpress.XtraEditors.LabelControl()
        SpRadiologyModality = New DevExpress.XtraEditors.ComboBoxEdit()
        LabelSpRadiologyStudyDate = New DevExpress.XtraEditors.LabelControl()
        SpRadiologyStudyDate = New DevExpress.XtraEditors.DateEdit()
        LabelSpRadiologyRegionLaterality = New DevExpress.XtraEditors.LabelControl()
        SpRadiologyRegionLaterality = New DevExpress.XtraEditors.MemoEdit()
        LabelSpRadiologyClinicalQuestion = New DevExpress.XtraEditors.LabelControl()
        SpRadiologyClinicalQuestion = New DevExpress.XtraEditors.MemoEdit()
        LabelSpRadiologyComparisonDate = New DevExpress.XtraEditors.LabelControl()
        SpRadiologyComparisonDate = New DevExpress.XtraEditors.DateEdit()
        GroupLayout1 = New TableLayoutPanel()
        GroupTitle1 = New DevExpress.XtraEditors.LabelControl()
        LabelSpRadiologyComparisonDetails = New DevExpress.XtraEditors.LabelControl()
        SpRadiologyComparisonDetails = New DevExpress.XtraEditors.MemoEdit()
        LabelSpRadiologyTechniqueLimitations = New DevExpress.XtraEditors.LabelControl()
        SpRadiologyTechniqueLimitations = New DevExpress.XtraEditors.MemoEdit()
        LabelSpRadiologyContrastUse = New DevExpress.XtraEditors.LabelControl()
        SpRadiologyContrastUse = New DevExpress.XtraEditors.ComboBoxEdit()
        LabelSpRadiologyContrastDetails = New DevExpress.XtraEditors.LabelControl()
        SpRadiologyContrastDetails = New DevExpress.XtraEditors.MemoEdit()
        LabelSpRadiologyFindings = New DevExpress.XtraEditors.LabelControl()
        SpRadiologyFindings = New DevExpress.XtraEditors.MemoEdit()
        GroupLayout2 = New TableLayoutPanel()
        GroupTitle2 = New DevExpress.XtraEditors.LabelControl()
        LabelSpRadiologyMeasuredFindingMm = New DevExpress.XtraEditors.LabelControl()
        SpRadiologyMeasuredFindingMm = New DevExpress.XtraEditors.SpinEdit()
        LabelSpRadiologyInterpretation = New DevExpress.XtraEditors.LabelControl()
        SpRadiologyInterpretation = New DevExpress.XtraEditors.MemoEdit()
        LabelSpRadiologyFollowUpRecommendation = New DevExpress.XtraEditors.LabelControl()
        SpRadiologyFollowUpRecommendation = New DevExpress.XtraEditors.MemoEdit()
        LabelSpRadiologyCommunicationDetails = New DevExpress.XtraEditors.LabelControl()
        SpRadiologyCommunicationDetails = New DevExpress.XtraEditors.MemoEdit()
        LabelSpRadiologyCommunicationDate = New DevExpress.XtraEditors.LabelControl()
        SpRadiologyCommunicationDate = New DevExpress.XtraEditors.DateEdit()
        CType(SpRadiologyModality.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(SpRadiologyStudyDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(SpRadiologyStudyDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(SpRadiologyRegionLaterality.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(SpRadiologyClinicalQuestion.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(SpRadiologyComparisonDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(SpRadiologyComparisonDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(SpRadiologyComparisonDetails.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(SpRadiologyTechniqueLimitations.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(SpRadiologyContrastUse.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(SpRadiologyContrastDetails.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(SpRadiologyFindings.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(SpRadiologyMeasuredFindingMm.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(SpRadiologyInterpretation.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(SpRadiologyFollowUpRecommendation.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(SpRadiologyCommunicationDetails.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(SpRadiologyCommunicationDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(SpRadiologyCommunicationDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        SpecialtyLayout.SuspendLayout()
        GroupLayout0.SuspendLayout()
        GroupLayout1.SuspendLayout()
        GroupLayout2.SuspendLayout()
        SuspendLayout()
        ' 
        ' SpecialtyLayout
        ' 
        SpecialtyLayout.AutoSize = True
        SpecialtyLayout.AutoSizeMode = AutoSizeMode.GrowAndShrink
        SpecialtyLayout.ColumnCount = 1
        SpecialtyLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100F))
        SpecialtyLayout.Dock = DockStyle.Top
        SpecialtyLayout.GrowStyle = TableLayoutPanelGrowStyle.FixedSize
        SpecialtyLayout.Name = "SpecialtyLayout"
        SpecialtyLayout.Padding = New Padding(8)
        SpecialtyLayout.MinimumSize = New Size(700, 0)
        SpecialtyLayout.RowCount = 3
        SpecialtyLayout.Size = New Size(1100, 0)
        SpecialtyLayout.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        SpecialtyLayout.Controls.Add(GroupLayout0, 0, 0)
        ' 
        ' GroupLayout0
        ' 
        GroupLayout0.AutoSize = True
        GroupLayout0.AutoSizeMode = AutoSizeMode.GrowAndShrink
        GroupLayout0.ColumnCount = 2
        GroupLayout0.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50F))
        GroupLayout0.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50F))
        GroupLayout0.Dock = DockStyle.Top
        GroupLayout0.GrowStyle = TableLayoutPanelGrowStyle.FixedSize
        GroupLayout0.Margin = New Padding(0, 0, 0, 12)
        GroupLayout0.Name = "GroupLayout0"
        GroupLayout0.RowCount = 7
        GroupLayout0.TabIndex = 0
        GroupLayout0.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        GroupLayout0.Controls.Add(GroupTitle0, 0, 0)
        GroupLayout0.SetColumnSpan(GroupTitle0, 2)
        ' 
        ' GroupTitle0
        ' 
        GroupTitle0.Appearance.Font = New Font("Segoe UI", 10F, FontStyle.Bold)
        GroupTitle0.Appearance.Options.UseFont = True
        GroupTitle0.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        GroupTitle0.Appearance.Options.UseTextOptions = True
        GroupTitle0.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        GroupTitle0.Dock = DockStyle.Fill
        GroupTitle0.Margin = New Padding(6, 8, 6, 8)
        GroupTitle0.Name = "GroupTitle0"
        GroupTitle0.Text = "Radiology - Study context and comparison"
        ' 
        ' GroupLayout0
        ' 
        GroupLayout0.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        GroupLayout0.RowStyles.Add(New RowStyle(SizeType.Absolute, 36F))
        GroupLayout0.Controls.Add(LabelSpRadiologyModality, 0, 1)
        GroupLayout0.Controls.Add(SpRadiologyModality, 0, 2)
        ' 
        ' LabelSpRadiologyModality
        ' 
        LabelSpRadiologyModality.Appearance.Font = New Font("Segoe UI", 9F, FontStyle.Regular)
        LabelSpRadiologyModality.Appearance.Options.UseFont = True
        LabelSpRadiologyModality.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LabelSpRadiologyModality.Appearance.Options.UseTextOptions = True
        LabelSpRadiologyModality.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        LabelSpRadiologyModality.Dock = DockStyle.Fill
        LabelSpRadiologyModality.Margin = New Padding(6, 5, 6, 3)
        LabelSpRadiologyModality.Name = "LabelSpRadiologyModality"
        LabelSpRadiologyModality.Text = "Imaging modality"
        LabelSpRadiologyModality.TabIndex = 0
        ' 
        ' SpRadiologyModality
        ' 
        SpRadiologyModality.Name = "SpRadiologyModality"
        SpRadiologyModality.Dock = DockStyle.Fill
        SpRadiologyModality.Margin = New Padding(6, 0, 6, 8)
        SpRadiologyModality.Size = New Size(500, 28)
        SpRadiologyModality.TabIndex = 1
        SpRadiologyModality.EditValue = Nothing
        CType(SpRadiologyModality.Properties, DevExpress.XtraEditors.Repository.RepositoryItem).Appearance.Font = New Font("Segoe UI", 9F, FontStyle.Regular)
        CType(SpRadiologyModality.Properties, DevExpress.XtraEditors.Repository.RepositoryItem).Appearance.Options.UseFont = True
        CType(SpRadiologyModality.Properties, DevExpress.XtraEditors.Repository.RepositoryItem).NullText = ""
        CType(SpRadiologyModality.Properties, DevExpress.XtraEditors.Repository.RepositoryItemTextEdit).AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        CType(SpRadiologyModality.Properties, DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit).Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear)})
        CType(SpRadiologyModality.Properties, DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit).Buttons(1).ToolTip = "Clear value"
        CType(SpRadiologyModality.Properties, DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit).TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        SpRadiologyModality.Properties.Items.AddRange(New Object() {"X-ray", "CT", "MRI", "Ultrasound", "Mammography", "Fluoroscopy", "Image-guided procedure", "Other"})
        ' 
        ' GroupLayout0
        ' 
        GroupLayout0.Controls.Add(LabelSpRadiologyStudyDate, 1, 1)
        GroupLayout0.Controls.Add(SpRadiologyStudyDate, 1, 2)
        ' 
        ' LabelSpRadiologyStudyDate
        ' 
        LabelSpRadiologyStudyDate.Appearance.Font = New Font("Segoe UI", 9F, FontStyle.Regular)
        LabelSpRadiologyStudyDate.Appearance.Options.UseFont = True
        LabelSpRadiologyStudyDate.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LabelSpRadiologyStudyDate.Appearance.Options.UseTextOptions = True
        LabelSpRadiologyStudyDate.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        LabelSpRadiologyStudyDate.Dock = DockStyle.Fill
        LabelSpRadiologyStudyDate.Margin = New Padding(6, 5, 6, 3)
        LabelSpRadiologyStudyDate.Name = "LabelSpRadiologyStudyDate"
        LabelSpRadiologyStudyDate.Text = "Study date"
        LabelSpRadiologyStudyDate.TabIndex = 2
        ' 
        ' SpRadiologyStudyDate
        ' 
        SpRadiologyStudyDate.Name = "SpRadiologyStudyDate"
        SpRadiologyStudyDate.Dock = DockStyle.Fill
        SpRadiologyStudyDate.Margin = New Padding(6, 0, 6, 8)
        SpRadiologyStudyDate.Size = New Size(500, 28)
        SpRadiologyStudyDate.TabIndex = 3
        SpRadiologyStudyDate.EditValue = Nothing
        CType(SpRadiologyStudyDate.Properties, DevExpress.XtraEditors.Repository.RepositoryItem).Appearance.Font = New Font("Segoe UI", 9F, FontStyle.Regular)
        CType(SpRadiologyStudyDate.Properties, DevExpress.XtraEditors.Repository.RepositoryItem).Appearance.Options.UseFont = True
        CType(SpRadiologyStudyDate.Properties, DevExpress.XtraEditors.Repository.RepositoryItem).NullText = ""
        CType(SpRadiologyStudyDate.Properties, DevExpress.XtraEditors.Repository.RepositoryItemTextEdit).AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        CType(SpRadiologyStudyDate.Properties, DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit).Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear)})
        CType(SpRadiologyStudyDate.Properties, DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit).Buttons(1).ToolTip = "Clear value"
        CType(SpRadiologyStudyDate.Properties, DevExpress.XtraEditors.Repository.RepositoryItemTextEdit).Mask.EditMask = "yyyy-MM-dd"
        CType(SpRadiologyStudyDate.Properties, DevExpress.XtraEditors.Repository.RepositoryItemTextEdit).Mask.UseMaskAsDisplayFormat = True
        CType(SpRadiologyStudyDate.Properties.CalendarTimeProperties, DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit).Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        ' 
        ' GroupLayout0
        ' 
        GroupLayout0.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        GroupLayout0.RowStyles.Add(New RowStyle(SizeType.Absolute, 68F))
        GroupLayout0.Controls.Add(LabelSpRadiologyRegionLaterality, 0, 3)
        GroupLayout0.Controls.Add(SpRadiologyRegionLaterality, 0, 4)
        ' 
        ' LabelSpRadiologyRegionLaterality
        ' 
        LabelSpRadiologyRegionLaterality.Appearance.Font = New Font("Segoe UI", 9F, FontStyle.Regular)
        LabelSpRadiologyRegionLaterality.Appearance.Options.UseFont = True
        LabelSpRadiologyRegionLaterality.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LabelSpRadiologyRegionLaterality.Appearance.Options.UseTextOptions = True
        LabelSpRadiologyRegionLaterality.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        LabelSpRadiologyRegionLaterality.Dock = DockStyle.Fill
        LabelSpRadiologyRegionLaterality.Margin = New Padding(6, 5, 6, 3)
        LabelSpRadiologyRegionLaterality.Name = "LabelSpRadiologyRegionLaterality"
        LabelSpRadiologyRegionLaterality.Text = "Region / laterality"
        LabelSpRadiologyRegionLaterality.TabIndex = 4
        ' 
        ' SpRadiologyRegionLaterality
        ' 
        SpRadiologyRegionLaterality.Name = "SpRadiologyRegionLaterality"
        SpRadiologyRegionLaterality.Dock = DockStyle.Fill
        SpRadiologyRegionLaterality.Margin = New Padding(6, 0, 6, 8)
        SpRadiologyRegionLaterality.Size = New Size(500, 60)
        SpRadiologyRegionLaterality.TabIndex = 5
        SpRadiologyRegionLaterality.EditValue = Nothing
        CType(SpRadiologyRegionLaterality.Properties, DevExpress.XtraEditors.Repository.RepositoryItem).Appearance.Font = New Font("Segoe UI", 9F, FontStyle.Regular)
        CType(SpRadiologyRegionLaterality.Properties, DevExpress.XtraEditors.Repository.RepositoryItem).Appearance.Options.UseFont = True
        CType(SpRadiologyRegionLaterality.Properties, DevExpress.XtraEditors.Repository.RepositoryItem).NullText = ""
        CType(SpRadiologyRegionLaterality.Properties, DevExpress.XtraEditors.Repository.RepositoryItemTextEdit).AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        ' 
        ' GroupLayout0
        ' 
        GroupLayout0.Controls.Add(LabelSpRadiologyClinicalQuestion, 1, 3)
        GroupLayout0.Controls.Add(SpRadiologyClinicalQuestion, 1, 4)
        ' 
        ' LabelSpRadiologyClinicalQuestion
        ' 
        LabelSpRadiologyClinicalQuestion.Appearance.Font = New Font("Segoe UI", 9F, FontStyle.Regular)
        LabelSpRadiologyClinicalQuestion.Appearance.Options.UseFont = True
        LabelSpRadiologyClinicalQuestion.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LabelSpRadiologyClinicalQuestion.Appearance.Options.UseTextOptions = True
        LabelSpRadiologyClinicalQuestion.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        LabelSpRadiologyClinicalQuestion.Dock = DockStyle.Fill
        LabelSpRadiologyClinicalQuestion.Margin = New Padding(6, 5, 6, 3)
        LabelSpRadiologyClinicalQuestion.Name = "LabelSpRadiologyClinicalQuestion"
        LabelSpRadiologyClinicalQuestion.Text = "Clinical question"
        LabelSpRadiologyClinicalQuestion.TabIndex = 6
        ' 
        ' SpRadiologyClinicalQuestion
        ' 
        SpRadiologyClinicalQuestion.Name = "SpRadiologyClinicalQuestion"
        SpRadiologyClinicalQuestion.Dock = DockStyle.Fill
        SpRadiologyClinicalQuestion.Margin = New Padding(6, 0, 6, 8)
        SpRadiologyClinicalQuestion.Size = New Size(500, 60)
        SpRadiologyClinicalQuestion.TabIndex = 7
        SpRadiologyClinicalQuestion.EditValue = Nothing
        CType(SpRadiologyClinicalQuestion.Properties, DevExpress.XtraEditors.Repository.RepositoryItem).Appearance.Font = New Font("Segoe UI", 9F, FontStyle.Regular)
        CType(SpRadiologyClinicalQuestion.Properties, DevExpress.XtraEditors.Repository.RepositoryItem).Appearance.Options.UseFont = True
        CType(SpRadiologyClinicalQuestion.Properties, DevExpress.XtraEditors.Repository.RepositoryItem).NullText = ""
        CType(SpRadiologyClinicalQuestion.Properties, DevExpress.XtraEditors.Repository.RepositoryItemTextEdit).AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        ' 
        ' GroupLayout0
        ' 
        GroupLayout0.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        GroupLayout0.RowStyles.Add(New RowStyle(SizeType.Absolute, 36F))
        GroupLayout0.Controls.Add(LabelSpRadiologyComparisonDate, 0, 5)
        GroupLayout0.Controls.Add(SpRadiologyComparisonDate, 0, 6)
        GroupLayout0.SetColumnSpan(LabelSpRadiologyComparisonDate, 2)
        GroupLayout0.SetColumnSpan(SpRadiologyComparisonDate, 2)
        ' 
        ' LabelSpRadiologyComparisonDate
        ' 
        LabelSpRadiologyComparisonDate.Appearance.Font = New Font("Segoe UI", 9F, FontStyle.Regular)
        LabelSpRadiologyComparisonDate.Appearance.Options.UseFont = True
        LabelSpRadiologyComparisonDate.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LabelSpRadiologyComparisonDate.Appearance.Options.UseTextOptions = True
        LabelSpRadiologyComparisonDate.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        LabelSpRadiologyComparisonDate.Dock = DockStyle.Fill
        LabelSpRadiologyComparisonDate.Margin = New Padding(6, 5, 6, 3)
        LabelSpRadiologyComparisonDate.Name = "LabelSpRadiologyComparisonDate"
        LabelSpRadiologyComparisonDate.Text = "Comparison study date"
        LabelSpRadiologyComparisonDate.TabIndex = 8
        ' 
        ' SpRadiologyComparisonDate
        ' 
        SpRadiologyComparisonDate.Name = "SpRadiologyComparisonDate"
        SpRadiologyComparisonDate.Dock = DockStyle.Fill
        SpRadiologyComparisonDate.Margin = New Padding(6, 0, 6, 8)
        SpRadiologyComparisonDate.Size = New Size(500, 28)
        SpRadiologyComparisonDate.TabIndex = 9
        SpRadiologyComparisonDate.EditValue = Nothing
        CType(SpRadiologyComparisonDate.Properties, DevExpress.XtraEditors.Repository.RepositoryItem).Appearance.Font = New Font("Segoe UI", 9F, FontStyle.Regular)
        CType(SpRadiologyComparisonDate.Properties, DevExpress.XtraEditors.Repository.RepositoryItem).Appearance.Options.UseFont = True
        CType(SpRadiologyComparisonDate.Properties, DevExpress.XtraEditors.Repository.RepositoryItem).NullText = ""
        CType(SpRadiologyComparisonDate.Properties, DevExpress.XtraEditors.Repository.RepositoryItemTextEdit).AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        CType(SpRadiologyComparisonDate.Properties, DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit).Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear)})
        CType(SpRadiologyComparisonDate.Properties, DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit).Buttons(1).ToolTip = "Clear value"
        CType(SpRadiologyComparisonDate.Properties, DevExpress.XtraEditors.Repository.RepositoryItemTextEdit).Mask.EditMask = "yyyy-MM-dd"
        CType(SpRadiologyComparisonDate.Properties, DevExpress.XtraEditors.Repository.RepositoryItemTextEdit).Mask.UseMaskAsDisplayFormat = True
        CType(SpRadiologyComparisonDate.Properties.CalendarTimeProperties, DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit).Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        ' 
        ' SpecialtyLayout
        ' 
        SpecialtyLayout.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        SpecialtyLayout.Controls.Add(GroupLayout1, 0, 1)
        ' 
        ' GroupLayout1
        ' 
        GroupLayout1.AutoSize = True
        GroupLayout1.AutoSizeMode = AutoSizeMode.GrowAndShrink
        GroupLayout1.ColumnCount = 2
        GroupLayout1.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50F))
        GroupLayout1.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50F))
        GroupLayout1.Dock = DockStyle.Top
        GroupLayout1.GrowStyle = TableLayoutPanelGrowStyle.FixedSize
        GroupLayout1.Margin = New Padding(0, 0, 0, 12)
        GroupLayout1.Name = "GroupLayout1"
        GroupLayout1.RowCount = 7
        GroupLayout1.TabIndex = 1
        GroupLayout1.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        GroupLayout1.Controls.Add(GroupTitle1, 0, 0)
        GroupLayout1.SetColumnSpan(GroupTitle1, 2)
        ' 
        ' GroupTitle1
        ' 
        GroupTitle1.Appearance.Font = New Font("Segoe UI", 10F, FontStyle.Bold)
        GroupTitle1.Appearance.Options.UseFont = True
        GroupTitle1.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        GroupTitle1.Appearance.Options.UseTextOptions = True
        GroupTitle1.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        GroupTitle1.Dock = DockStyle.Fill
        GroupTitle1.Margin = New Padding(6, 8, 6, 8)
        GroupTitle1.Name = "GroupTitle1"
        GroupTitle1.Text = "Technique and findings"
        ' 
        ' GroupLayout1
        ' 
        GroupLayout1.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        GroupLayout1.RowStyles.Add(New RowStyle(SizeType.Absolute, 68F))
        GroupLayout1.Controls.Add(LabelSpRadiologyComparisonDetails, 0, 1)
        GroupLayout1.Controls.Add(SpRadiologyComparisonDetails, 0, 2)
        ' 
        ' LabelSpRadiologyComparisonDetails
        ' 
        LabelSpRadiologyComparisonDetails.Appearance.Font = New Font("Segoe UI", 9F, FontStyle.Regular)
        LabelSpRadiologyComparisonDetails.Appearance.Options.UseFont = True
        LabelSpRadiologyComparisonDetails.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LabelSpRadiologyComparisonDetails.Appearance.Options.UseTextOptions = True
        LabelSpRadiologyComparisonDetails.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        LabelSpRadiologyComparisonDetails.Dock = DockStyle.Fill
        LabelSpRadiologyComparisonDetails.Margin = New Padding(6, 5, 6, 3)
        LabelSpRadiologyComparisonDetails.Name = "LabelSpRadiologyComparisonDetails"
        LabelSpRadiologyComparisonDetails.Text = "Comparison studies / availability"
        LabelSpRadiologyComparisonDetails.TabIndex = 0
        ' 
        ' SpRadiologyComparisonDetails
        ' 
        SpRadiologyComparisonDetails.Name = "SpRadiologyComparisonDetails"
        SpRadiologyComparisonDetails.Dock = DockStyle.Fill
        SpRadiologyComparisonDetails.Margin = New Padding(6, 0, 6, 8)
        SpRadiologyComparisonDetails.Size = New Size(500, 60)
        SpRadiologyComparisonDetails.TabIndex = 1
        SpRadiologyComparisonDetails.EditValue = Nothing
        CType(SpRadiologyComparisonDetails.Properties, DevExpress.XtraEditors.Repository.RepositoryItem).Appearance.Font = New Font("Segoe UI", 9F, FontStyle.Regular)
        CType(SpRadiologyComparisonDetails.Properties, DevExpress.XtraEditors.Repository.RepositoryItem).Appearance.Options.UseFont = True
        CType(SpRadiologyComparisonDetails.Properties, DevExpress.XtraEditors.Repository.RepositoryItem).NullText = ""
        CType(SpRadiologyComparisonDetails.Properties, DevExpress.XtraEditors.Repository.RepositoryItemTextEdit).AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        ' 
        ' GroupLayout1
        ' 
        GroupLayout1.Controls.Add(LabelSpRadiologyTechniqueLimitations, 1, 1)
        GroupLayout1.Controls.Add(SpRadiologyTechniqueLimitations, 1, 2)
        ' 
        ' LabelSpRadiologyTechniqueLimitations
        ' 
        LabelSpRadiologyTechniqueLimitations.Appearance.Font = New Font("Segoe UI", 9F, FontStyle.Regular)
        LabelSpRadiologyTechniqueLimitations.Appearance.Options.UseFont = True
        LabelSpRadiologyTechniqueLimitations.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LabelSpRadiologyTechniqueLimitations.Appearance.Options.UseTextOptions = True
        LabelSpRadiologyTechniqueLimitations.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        LabelSpRadiologyTechniqueLimitations.Dock = DockStyle.Fill
        LabelSpRadiologyTechniqueLimitations.Margin = New Padding(6, 5, 6, 3)
        LabelSpRadiologyTechniqueLimitations.Name = "LabelSpRadiologyTechniqueLimitations"
        LabelSpRadiologyTechniqueLimitations.Text = "Technique / study limitations"
        LabelSpRadiologyTechniqueLimitations.TabIndex = 2
        ' 
        ' SpRadiologyTechniqueLimitations
        ' 
        SpRadiologyTechniqueLimitations.Name = "SpRadiologyTechniqueLimitations"
        SpRadiologyTechniqueLimitations.Dock = DockStyle.Fill
        SpRadiologyTechniqueLimitations.Margin = New Padding(6, 0, 6, 8)
        SpRadiologyTechniqueLimitations.Size = New Size(500, 60)
        SpRadiologyTechniqueLimitations.TabIndex = 3
        SpRadiologyTechniqueLimitations.EditValue = Nothing
        CType(SpRadiologyTechniqueLimitations.Properties, DevExpress.XtraEditors.Repository.RepositoryItem).Appearance.Font = New Font("Segoe UI", 9F, FontStyle.Regular)
        CType(SpRadiologyTechniqueLimitations.Properties, DevExpress.XtraEditors.Repository.RepositoryItem).Appearance.Options.UseFont = True
        CType(SpRadiologyTechniqueLimitations.Properties, DevExpress.XtraEditors.Repository.RepositoryItem).NullText = ""
        CType(SpRadiologyTechniqueLimitations.Properties, DevExpress.XtraEditors.Repository.RepositoryItemTextEdit).AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        ' 
        ' GroupLayout1
        ' 
        GroupLayout1.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        GroupLayout1.RowStyles.Add(New RowStyle(SizeType.Absolute, 68F))
        GroupLayout1.Controls.Add(LabelSpRadiologyContrastUse, 0, 3)
        GroupLayout1.Controls.Add(SpRadiologyContrastUse, 0, 4)
        ' 
        ' LabelSpRadiologyContrastUse
        ' 
        LabelSpRadiologyContrastUse.Appearance.Font = New Font("Segoe UI", 9F, FontStyle.Regular)
        LabelSpRadiologyContrastUse.Appearance.Options.UseFont = True
        LabelSpRadiologyContrastUse.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LabelSpRadiologyContrastUse.Appearance.Options.UseTextOptions = True
        LabelSpRadiologyContrastUse.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        LabelSpRadiologyContrastUse.Dock = DockStyle.Fill
        LabelSpRadiologyContrastUse.Margin = New Padding(6, 5, 6, 3)
        LabelSpRadiologyContrastUse.Name = "LabelSpRadiologyContrastUse"
        LabelSpRadiologyContrastUse.Text = "Contrast use"
        LabelSpRadiologyContrastUse.TabIndex = 4
        ' 
        ' SpRadiologyContrastUse
        ' 
        SpRadiologyContrastUse.Name = "SpRadiologyContrastUse"
        SpRadiologyContrastUse.Dock = DockStyle.Fill
        SpRadiologyContrastUse.Margin = New Padding(6, 0, 6, 8)
        SpRadiologyContrastUse.Size = New Size(500, 28)
        SpRadiologyContrastUse.TabIndex = 5
        SpRadiologyContrastUse.EditValue = Nothing
        CType(SpRadiologyContrastUse.Properties, DevExpress.XtraEditors.Repository.RepositoryItem).Appearance.Font = New Font("Segoe UI", 9F, FontStyle.Regular)
        CType(SpRadiologyContrastUse.Properties, DevExpress.XtraEditors.Repository.RepositoryItem).Appearance.Options.UseFont = True
        CType(SpRadiologyContrastUse.Properties, DevExpress.XtraEditors.Repository.RepositoryItem).NullText = ""
        CType(SpRadiologyContrastUse.Properties, DevExpress.XtraEditors.Repository.RepositoryItemTextEdit).AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        CType(SpRadiologyContrastUse.Properties, DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit).Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear)})
        CType(SpRadiologyContrastUse.Properties, DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit).Buttons(1).ToolTip = "Clear value"
        CType(SpRadiologyContrastUse.Properties, DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit).TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        SpRadiologyContrastUse.Properties.Items.AddRange(New Object() {"Without contrast", "With contrast", "Not applicable", "Other"})
        ' 
        ' GroupLayout1
        ' 
        GroupLayout1.Controls.Add(LabelSpRadiologyContrastDetails, 1, 3)
        GroupLayout1.Controls.Add(SpRadiologyContrastDetails, 1, 4)
        ' 
        ' LabelSpRadiologyContrastDetails
        ' 
        LabelSpRadiologyContrastDetails.Appearance.Font = New Font("Segoe UI", 9F, FontStyle.Regular)
        LabelSpRadiologyContrastDetails.Appearance.Options.UseFont = True
        LabelSpRadiologyContrastDetails.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LabelSpRadiologyContrastDetails.Appearance.Options.UseTextOptions = True
        LabelSpRadiologyContrastDetails.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        LabelSpRadiologyContrastDetails.Dock = DockStyle.Fill
        LabelSpRadiologyContrastDetails.Margin = New Padding(6, 5, 6, 3)
        LabelSpRadiologyContrastDetails.Name = "LabelSpRadiologyContrastDetails"
        LabelSpRadiologyContrastDetails.Text = "Contrast agent / route / amount / events"
        LabelSpRadiologyContrastDetails.TabIndex = 6
        ' 
        ' SpRadiologyContrastDetails
        ' 
        SpRadiologyContrastDetails.Name = "SpRadiologyContrastDetails"
        SpRadiologyContrastDetails.Dock = DockStyle.Fill
        SpRadiologyContrastDetails.Margin = New Padding(6, 0, 6, 8)
        SpRadiologyContrastDetails.Size = New Size(500, 60)
        SpRadiologyContrastDetails.TabIndex = 7
        SpRadiologyContrastDetails.EditValue = Nothing
        CType(SpRadiologyContrastDetails.Properties, DevExpress.XtraEditors.Repository.RepositoryItem).Appearance.Font = New Font("Segoe UI", 9F, FontStyle.Regular)
        CType(SpRadiologyContrastDetails.Properties, DevExpress.XtraEditors.Repository.RepositoryItem).Appearance.Options.UseFont = True
        CType(SpRadiologyContrastDetails.Properties, DevExpress.XtraEditors.Repository.RepositoryItem).NullText = ""
        CType(SpRadiologyContrastDetails.Properties, DevExpress.XtraEditors.Repository.RepositoryItemTextEdit).AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        ' 
        ' GroupLayout1
        ' 
        GroupLayout1.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        GroupLayout1.RowStyles.Add(New RowStyle(SizeType.Absolute, 68F))
        GroupLayout1.Controls.Add(LabelSpRadiologyFindings, 0, 5)
        GroupLayout1.Controls.Add(SpRadiologyFindings, 0, 6)
        GroupLayout1.SetColumnSpan(LabelSpRadiologyFindings, 2)
        GroupLayout1.SetColumnSpan(SpRadiologyFindings, 2)
        ' 
        ' LabelSpRadiologyFindings
        ' 
        LabelSpRadiologyFindings.Appearance.Font = New Font("Segoe UI", 9F, FontStyle.Regular)
        LabelSpRadiologyFindings.Appearance.Options.UseFont = True
        LabelSpRadiologyFindings.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LabelSpRadiologyFindings.Appearance.Options.UseTextOptions = True
        LabelSpRadiologyFindings.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        LabelSpRadiologyFindings.Dock = DockStyle.Fill
        LabelSpRadiologyFindings.Margin = New Padding(6, 5, 6, 3)
        LabelSpRadiologyFindings.Name = "LabelSpRadiologyFindings"
        LabelSpRadiologyFindings.Text = "Imaging findings"
        LabelSpRadiologyFindings.TabIndex = 8
        ' 
        ' SpRadiologyFindings
        ' 
        SpRadiologyFindings.Name = "SpRadiologyFindings"
        SpRadiologyFindings.Dock = DockStyle.Fill
        SpRadiologyFindings.Margin = New Padding(6, 0, 6, 8)
        SpRadiologyFindings.Size = New Size(500, 60)
        SpRadiologyFindings.TabIndex = 9
        SpRadiologyFindings.EditValue = Nothing
        CType(SpRadiologyFindings.Properties, DevExpress.XtraEditors.Repository.RepositoryItem).Appearance.Font = New Font("Segoe UI", 9F, FontStyle.Regular)
        CType(SpRadiologyFindings.Properties, DevExpress.XtraEditors.Repository.RepositoryItem).Appearance.Options.UseFont = True
        CType(SpRadiologyFindings.Properties, DevExpress.XtraEditors.Repository.RepositoryItem).NullText = ""
        CType(SpRadiologyFindings.Properties, DevExpress.XtraEditors.Repository.RepositoryItemTextEdit).AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        ' 
        ' SpecialtyLayout
        ' 
        SpecialtyLayout.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        SpecialtyLayout.Controls.Add(GroupLayout2, 0, 2)
        ' 
        ' GroupLayout2
        ' 
        GroupLayout2.AutoSize = True
        GroupLayout2.AutoSizeMode = AutoSizeMode.GrowAndShrink
        GroupLayout2.ColumnCount = 2
        GroupLayout2.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50F))
        GroupLayout2.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50F))
        GroupLayout2.Dock = DockStyle.Top
        GroupLayout2.GrowStyle = TableLayoutPanelGrowStyle.FixedSize
        GroupLayout2.Margin = New Padding(0, 0, 0, 12)
        GroupLayout2.Name = "GroupLayout2"
        GroupLayout2.RowCount = 7
        GroupLayout2.TabIndex = 2
        GroupLayout2.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        GroupLayout2.Controls.Add(GroupTitle2, 0, 0)
        GroupLayout2.SetColumnSpan(GroupTitle2, 2)
        ' 
        ' GroupTitle2
        ' 
        GroupTitle2.Appearance.Font = New Font("Segoe UI", 10F, FontStyle.Bold)
        GroupTitle2.Appearance.Options.UseFont = True
        GroupTitle2.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        GroupTitle2.Appearance.Options.UseTextOptions = True
        GroupTitle2.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        GroupTitle2.Dock = DockStyle.Fill
        GroupTitle2.Margin = New Padding(6, 8, 6, 8)
        GroupTitle2.Name = "GroupTitle2"
        GroupTitle2.Text = "Interpretation and communication"
        ' 
        ' GroupLayout2
        ' 
        GroupLayout2.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        GroupLayout2.RowStyles.Add(New RowStyle(SizeType.Absolute, 68F))
        GroupLayout2.Controls.Add(LabelSpRadiologyMeasuredFindingMm, 0, 1)
        GroupLayout2.Controls.Add(SpRadiologyMeasuredFindingMm, 0, 2)
        ' 
        ' LabelSpRadiologyMeasuredFindingMm
        ' 
        LabelSpRadiologyMeasuredFindingMm.Appearance.Font = New Font("Segoe UI", 9F, FontStyle.Regular)
        LabelSpRadiologyMeasuredFindingMm.Appearance.Options.UseFont = True
        LabelSpRadiologyMeasuredFindingMm.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LabelSpRadiologyMeasuredFindingMm.Appearance.Options.UseTextOptions = True
        LabelSpRadiologyMeasuredFindingMm.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        LabelSpRadiologyMeasuredFindingMm.Dock = DockStyle.Fill
        LabelSpRadiologyMeasuredFindingMm.Margin = New Padding(6, 5, 6, 3)
        LabelSpRadiologyMeasuredFindingMm.Name = "LabelSpRadiologyMeasuredFindingMm"
        LabelSpRadiologyMeasuredFindingMm.Text = "Selected finding measurement (mm)"
        LabelSpRadiologyMeasuredFindingMm.TabIndex = 0
        ' 
        ' SpRadiologyMeasuredFindingMm
        ' 
        SpRadiologyMeasuredFindingMm.Name = "SpRadiologyMeasuredFindingMm"
        SpRadiologyMeasuredFindingMm.Dock = DockStyle.Fill
        SpRadiologyMeasuredFindingMm.Margin = New Padding(6, 0, 6, 8)
        SpRadiologyMeasuredFindingMm.Size = New Size(500, 28)
        SpRadiologyMeasuredFindingMm.TabIndex = 1
        SpRadiologyMeasuredFindingMm.EditValue = Nothing
        CType(SpRadiologyMeasuredFindingMm.Properties, DevExpress.XtraEditors.Repository.RepositoryItem).Appearance.Font = New Font("Segoe UI", 9F, FontStyle.Regular)
        CType(SpRadiologyMeasuredFindingMm.Properties, DevExpress.XtraEditors.Repository.RepositoryItem).Appearance.Options.UseFont = True
        CType(SpRadiologyMeasuredFindingMm.Properties, DevExpress.XtraEditors.Repository.RepositoryItem).NullText = ""
        CType(SpRadiologyMeasuredFindingMm.Properties, DevExpress.XtraEditors.Repository.RepositoryItemTextEdit).AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        CType(SpRadiologyMeasuredFindingMm.Properties, DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit).Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear)})
        CType(SpRadiologyMeasuredFindingMm.Properties, DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit).Buttons(1).ToolTip = "Clear value"
        SpRadiologyMeasuredFindingMm.Properties.IsFloatValue = True
        CType(SpRadiologyMeasuredFindingMm.Properties, DevExpress.XtraEditors.Repository.RepositoryItemTextEdit).Mask.EditMask = "0.##"
        CType(SpRadiologyMeasuredFindingMm.Properties, DevExpress.XtraEditors.Repository.RepositoryItemTextEdit).Mask.UseMaskAsDisplayFormat = True
        SpRadiologyMeasuredFindingMm.Properties.MinValue = 0D
        SpRadiologyMeasuredFindingMm.Properties.MaxValue = Decimal.MaxValue
        ' 
        ' GroupLayout2
        ' 
        GroupLayout2.Controls.Add(LabelSpRadiologyInterpretation, 1, 1)
        GroupLayout2.Controls.Add(SpRadiologyInterpretation, 1, 2)
        ' 
        ' LabelSpRadiologyInterpretation
        ' 
        LabelSpRadiologyInterpretation.Appearance.Font = New Font("Segoe UI", 9F, FontStyle.Regular)
        LabelSpRadiologyInterpretation.Appearance.Options.UseFont = True
        LabelSpRadiologyInterpretation.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LabelSpRadiologyInterpretation.Appearance.Options.UseTextOptions = True
        LabelSpRadiologyInterpretation.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        LabelSpRadiologyInterpretation.Dock = DockStyle.Fill
        LabelSpRadiologyInterpretation.Margin = New Padding(6, 5, 6, 3)
        LabelSpRadiologyInterpretation.Name = "LabelSpRadiologyInterpretation"
        LabelSpRadiologyInterpretation.Text = "Radiologist interpretation"
        LabelSpRadiologyInterpretation.TabIndex = 2
        ' 
        ' SpRadiologyInterpretation
        ' 
        SpRadiologyInterpretation.Name = "SpRadiologyInterpretation"
        SpRadiologyInterpretation.Dock = DockStyle.Fill
        SpRadiologyInterpretation.Margin = New Padding(6, 0, 6, 8)
        SpRadiologyInterpretation.Size = New Size(500, 60)
        SpRadiologyInterpretation.TabIndex = 3
        SpRadiologyInterpretation.EditValue = Nothing
        CType(SpRadiologyInterpretation.Properties, DevExpress.XtraEditors.Repository.RepositoryItem).Appearance.Font = New Font("Segoe UI", 9F, FontStyle.Regular)
        CType(SpRadiologyInterpretation.Properties, DevExpress.XtraEditors.Repository.RepositoryItem).Appearance.Options.UseFont = True
        CType(SpRadiologyInterpretation.Properties, DevExpress.XtraEditors.Repository.RepositoryItem).NullText = ""
        CType(SpRadiologyInterpretation.Properties, DevExpress.XtraEditors.Repository.RepositoryItemTextEdit).AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        ' 
        ' GroupLayout2
        ' 
        GroupLayout2.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        GroupLayout2.RowStyles.Add(New RowStyle(SizeType.Absolute, 68F))
        GroupLayout2.Controls.Add(LabelSpRadiologyFollowUpRecommendation, 0, 3)
        GroupLayout2.Controls.Add(SpRadiologyFollowUpRecommendation, 0, 4)
        ' 
        ' LabelSpRadiologyFollowUpRecommendation
        ' 
        LabelSpRadiologyFollowUpRecommendation.Appearance.Font = New Font("Segoe UI", 9F, FontStyle.Regular)
        LabelSpRadiologyFollowUpRecommendation.Appearance.Options.UseFont = True
        LabelSpRadiologyFollowUpRecommendation.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LabelSpRadiologyFollowUpRecommendation.Appearance.Options.UseTextOptions = True
        LabelSpRadiologyFollowUpRecommendation.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        LabelSpRadiologyFollowUpRecommendation.Dock = DockStyle.Fill
        LabelSpRadiologyFollowUpRecommendation.Margin = New Padding(6, 5, 6, 3)
        LabelSpRadiologyFollowUpRecommendation.Name = "LabelSpRadiologyFollowUpRecommendation"
        LabelSpRadiologyFollowUpRecommendation.Text = "Radiologist follow-up recommendation"
        LabelSpRadiologyFollowUpRecommendation.TabIndex = 4
        ' 
        ' SpRadiologyFollowUpRecommendation
        ' 
        SpRadiologyFollowUpRecommendation.Name = "SpRadiologyFollowUpRecommendation"
        SpRadiologyFollowUpRecommendation.Dock = DockStyle.Fill
        SpRadiologyFollowUpRecommendation.Margin = New Padding(6, 0, 6, 8)
        SpRadiologyFollowUpRecommendation.Size = New Size(500, 60)
        SpRadiologyFollowUpRecommendation.TabIndex = 5
        SpRadiologyFollowUpRecommendation.EditValue = Nothing
        CType(SpRadiologyFollowUpRecommendation.Properties, DevExpress.XtraEditors.Repository.RepositoryItem).Appearance.Font = New Font("Segoe UI", 9F, FontStyle.Regular)
        CType(SpRadiologyFollowUpRecommendation.Properties, DevExpress.XtraEditors.Repository.RepositoryItem).Appearance.Options.UseFont = True
        CType(SpRadiologyFollowUpRecommendation.Properties, DevExpress.XtraEditors.Repository.RepositoryItem).NullText = ""
        CType(SpRadiologyFollowUpRecommendation.Properties, DevExpress.XtraEditors.Repository.RepositoryItemTextEdit).AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        ' 
        ' GroupLayout2
        ' 
        GroupLayout2.Controls.Add(LabelSpRadiologyCommunicationDetails, 1, 3)
        GroupLayout2.Controls.Add(SpRadiologyCommunicationDetails, 1, 4)
        ' 
        ' LabelSpRadiologyCommunicationDetails
        ' 
        LabelSpRadiologyCommunicationDetails.Appearance.Font = New Font("Segoe UI", 9F, FontStyle.Regular)
        LabelSpRadiologyCommunicationDetails.Appearance.Options.UseFont = True
        LabelSpRadiologyCommunicationDetails.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LabelSpRadiologyCommunicationDetails.Appearance.Options.UseTextOptions = True
        LabelSpRadiologyCommunicationDetails.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        LabelSpRadiologyCommunicationDetails.Dock = DockStyle.Fill
        LabelSpRadiologyCommunicationDetails.Margin = New Padding(6, 5, 6, 3)
        LabelSpRadiologyCommunicationDetails.Name = "LabelSpRadiologyCommunicationDetails"
        LabelSpRadiologyCommunicationDetails.Text = "Communication recipient / time / content"
        LabelSpRadiologyCommunicationDetails.TabIndex = 6
        ' 
        ' SpRadiologyCommunicationDetails
        ' 
        SpRadiologyCommunicationDetails.Name = "SpRadiologyCommunicationDetails"
        SpRadiologyCommunicationDetails.Dock = DockStyle.Fill
        SpRadiologyCommunicationDetails.Margin = New Padding(6, 0, 6, 8)
        SpRadiologyCommunicationDetails.Size = New Size(500, 60)
        SpRadiologyCommunicationDetails.TabIndex = 7
        SpRadiologyCommunicationDetails.EditValue = Nothing
        CType(SpRadiologyCommunicationDetails.Properties, DevExpress.XtraEditors.Repository.RepositoryItem).Appearance.Font = New Font("Segoe UI", 9F, FontStyle.Regular)
        CType(SpRadiologyCommunicationDetails.Properties, DevExpress.XtraEditors.Repository.RepositoryItem).Appearance.Options.UseFont = True
        CType(SpRadiologyCommunicationDetails.Properties, DevExpress.XtraEditors.Repository.RepositoryItem).NullText = ""
        CType(SpRadiologyCommunicationDetails.Properties, DevExpress.XtraEditors.Repository.RepositoryItemTextEdit).AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        ' 
        ' GroupLayout2
        ' 
        GroupLayout2.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        GroupLayout2.RowStyles.Add(New RowStyle(SizeType.Absolute, 36F))
        GroupLayout2.Controls.Add(LabelSpRadiologyCommunicationDate, 0, 5)
        GroupLayout2.Controls.Add(SpRadiologyCommunicationDate, 0, 6)
        GroupLayout2.SetColumnSpan(LabelSpRadiologyCommunicationDate, 2)
        GroupLayout2.SetColumnSpan(SpRadiologyCommunicationDate, 2)
        ' 
        ' LabelSpRadiologyCommunicationDate
        ' 
        LabelSpRadiologyCommunicationDate.Appearance.Font = New Font("Segoe UI", 9F, FontStyle.Regular)
        LabelSpRadiologyCommunicationDate.Appearance.Options.UseFont = True
        LabelSpRadiologyCommunicationDate.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LabelSpRadiologyCommunicationDate.Appearance.Options.UseTextOptions = True
        LabelSpRadiologyCommunicationDate.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        LabelSpRadiologyCommunicationDate.Dock = DockStyle.Fill
        LabelSpRadiologyCommunicationDate.Margin = New Padding(6, 5, 6, 3)
        LabelSpRadiologyCommunicationDate.Name = "LabelSpRadiologyCommunicationDate"
        LabelSpRadiologyCommunicationDate.Text = "Communication date"
        LabelSpRadiologyCommunicationDate.TabIndex = 8
        ' 
        ' SpRadiologyCommunicationDate
        ' 
        SpRadiologyCommunicationDate.Name = "SpRadiologyCommunicationDate"
        SpRadiologyCommunicationDate.Dock = DockStyle.Fill
        SpRadiologyCommunicationDate.Margin = New Padding(6, 0, 6, 8)
        SpRadiologyCommunicationDate.Size = New Size(500, 28)
        SpRadiologyCommunicationDate.TabIndex = 9
        SpRadiologyCommunicationDate.EditValue = Nothing
        CType(SpRadiologyCommunicationDate.Properties, DevExpress.XtraEditors.Repository.RepositoryItem).Appearance.Font = New Font("Segoe UI", 9F, FontStyle.Regular)
        CType(SpRadiologyCommunicationDate.Properties, DevExpress.XtraEditors.Repository.RepositoryItem).Appearance.Options.UseFont = True
        CType(SpRadiologyCommunicationDate.Properties, DevExpress.XtraEditors.Repository.RepositoryItem).NullText = ""
        CType(SpRadiologyCommunicationDate.Properties, DevExpress.XtraEditors.Repository.RepositoryItemTextEdit).AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        CType(SpRadiologyCommunicationDate.Properties, DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit).Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear)})
        CType(SpRadiologyCommunicationDate.Properties, DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit).Buttons(1).ToolTip = "Clear value"
        CType(SpRadiologyCommunicationDate.Properties, DevExpress.XtraEditors.Repository.RepositoryItemTextEdit).Mask.EditMask = "yyyy-MM-dd"
        CType(SpRadiologyCommunicationDate.Properties, DevExpress.XtraEditors.Repository.RepositoryItemTextEdit).Mask.UseMaskAsDisplayFormat = True
        CType(SpRadiologyCommunicationDate.Properties.CalendarTimeProperties, DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit).Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        ' 
        ' UcSpecialtyRadiology
        ' 
        AutoScaleDimensions = New SizeF(7F, 15F)
        AutoScaleMode = AutoScaleMode.Font
        AutoScroll = True
        AutoSize = False
        Dock = DockStyle.Fill
        Font = New Font("Segoe UI", 9F, FontStyle.Regular)
        Name = "UcSpecialtyRadiology"
        RightToLeft = System.Windows.Forms.RightToLeft.No
        Size = New Size(1100, 620)
        Controls.Add(SpecialtyLayout)
        CType(SpRadiologyModality.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(SpRadiologyStudyDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(SpRadiologyStudyDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(SpRadiologyRegionLaterality.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(SpRadiologyClinicalQuestion.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(SpRadiologyComparisonDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(SpRadiologyComparisonDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(SpRadiologyComparisonDetails.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(SpRadiologyTechniqueLimitations.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(SpRadiologyContrastUse.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(SpRadiologyContrastDetails.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(SpRadiologyFindings.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(SpRadiologyMeasuredFindingMm.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(SpRadiologyInterpretation.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(SpRadiologyFollowUpRecommendation.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(SpRadiologyCommunicationDetails.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(SpRadiologyCommunicationDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(SpRadiologyCommunicationDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        GroupLayout0.ResumeLayout(False)
        GroupLayout0.PerformLayout()
        GroupLayout1.ResumeLayout(False)
        GroupLayout1.PerformLayout()
        GroupLayout2.ResumeLayout(False)
        GroupLayout2.PerformLayout()
        SpecialtyLayout.ResumeLayout(False)
        SpecialtyLayout.PerformLayout()
        ResumeLayout(False)
        PerformLayout()
    End Sub

    Friend WithEvents SpecialtyLayout As TableLayoutPanel
    Friend WithEvents GroupLayout0 As TableLayoutPanel
    Friend WithEvents GroupTitle0 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelSpRadiologyModality As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpRadiologyModality As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelSpRadiologyStudyDate As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpRadiologyStudyDate As DevExpress.XtraEditors.DateEdit
    Friend WithEvents LabelSpRadiologyRegionLaterality As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpRadiologyRegionLaterality As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpRadiologyClinicalQuestion As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpRadiologyClinicalQuestion As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpRadiologyComparisonDate As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpRadiologyComparisonDate As DevExpress.XtraEditors.DateEdit
    Friend WithEvents GroupLayout1 As TableLayoutPanel
    Friend WithEvents GroupTitle1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelSpRadiologyComparisonDetails As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpRadiologyComparisonDetails As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpRadiologyTechniqueLimitations As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpRadiologyTechniqueLimitations As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpRadiologyContrastUse As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpRadiologyContrastUse As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelSpRadiologyContrastDetails As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpRadiologyContrastDetails As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpRadiologyFindings As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpRadiologyFindings As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents GroupLayout2 As TableLayoutPanel
    Friend WithEvents GroupTitle2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelSpRadiologyMeasuredFindingMm As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpRadiologyMeasuredFindingMm As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents LabelSpRadiologyInterpretation As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpRadiologyInterpretation As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpRadiologyFollowUpRecommendation As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpRadiologyFollowUpRecommendation As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpRadiologyCommunicationDetails As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpRadiologyCommunicationDetails As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpRadiologyCommunicationDate As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpRadiologyCommunicationDate As DevExpress.XtraEditors.DateEdit
End Class
