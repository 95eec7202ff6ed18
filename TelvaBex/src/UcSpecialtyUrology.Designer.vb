<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class UcSpecialtyUrology
    Inherits DevExpress.XtraEditors.XtraUserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.SpecialtyLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.GroupLayout0 = New System.Windows.Forms.TableLayoutPanel()
        Me.GroupTitle0 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelSpUrologySymptomPattern = New DevExpress.XtraEditors.LabelControl()
        Me.SpUrologySymptomPattern = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelSpUrologySymptomDetails = New DevExpress.XtraEditors.LabelControl()
        Me.SpUrologySymptomDetails = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpUrologyVisibleHematuria = New DevExpress.XtraEditors.LabelControl()
        Me.SpUrologyVisibleHematuria = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelSpUrologyVoidingDiary = New DevExpress.XtraEditors.LabelControl()
        Me.SpUrologyVoidingDiary = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpUrologyCatheterType = New DevExpress.XtraEditors.LabelControl()
        Me.SpUrologyCatheterType = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.GroupLayout1 = New System.Windows.Forms.TableLayoutPanel()
        Me.GroupTitle1 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelSpUrologyCatheterDetails = New DevExpress.XtraEditors.LabelControl()
        Me.SpUrologyCatheterDetails = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpUrologyResidualVolumeMl = New DevExpress.XtraEditors.LabelControl()
        Me.SpUrologyResidualVolumeMl = New DevExpress.XtraEditors.SpinEdit()
        Me.LabelSpUrologyRenalLaboratoryReview = New DevExpress.XtraEditors.LabelControl()
        Me.SpUrologyRenalLaboratoryReview = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpUrologyImagingReview = New DevExpress.XtraEditors.LabelControl()
        Me.SpUrologyImagingReview = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpUrologyGenitalExamination = New DevExpress.XtraEditors.LabelControl()
        Me.SpUrologyGenitalExamination = New DevExpress.XtraEditors.MemoEdit()
        Me.GroupLayout2 = New System.Windows.Forms.TableLayoutPanel()
        Me.GroupTitle2 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelSpUrologyProstateExamination = New DevExpress.XtraEditors.LabelControl()
        Me.SpUrologyProstateExamination = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpUrologySpecimenPlan = New DevExpress.XtraEditors.LabelControl()
        Me.SpUrologySpecimenPlan = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpUrologyProcedureDiscussion = New DevExpress.XtraEditors.LabelControl()
        Me.SpUrologyProcedureDiscussion = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpUrologyReviewDate = New DevExpress.XtraEditors.LabelControl()
        Me.SpUrologyReviewDate = New DevExpress.XtraEditors.DateEdit()
        CType(Me.SpUrologySymptomPattern.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpUrologySymptomDetails.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpUrologyVisibleHematuria.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpUrologyVoidingDiary.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpUrologyCatheterType.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpUrologyCatheterDetails.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpUrologyResidualVolumeMl.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpUrologyRenalLaboratoryReview.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpUrologyImagingReview.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpUrologyGenitalExamination.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpUrologyProstateExamination.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpUrologySpecimenPlan.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpUrologyProcedureDiscussion.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpUrologyReviewDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpUrologyReviewDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SpecialtyLayout.SuspendLayout()
        Me.GroupLayout0.SuspendLayout()
        Me.GroupLayout1.SuspendLayout()
        Me.GroupLayout2.SuspendLayout()
        Me.SuspendLayout()
        '
        'SpecialtyLayout
        '
        Me.SpecialtyLayout.AutoSize = True
        Me.SpecialtyLayout.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.SpecialtyLayout.ColumnCount = 1
        Me.SpecialtyLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.SpecialtyLayout.Dock = System.Windows.Forms.DockStyle.Top
        Me.SpecialtyLayout.GrowStyle = System.Windows.Forms.TableLayoutPanelGrowStyle.FixedSize
        Me.SpecialtyLayout.Name = "SpecialtyLayout"
        Me.SpecialtyLayout.Padding = New System.Windows.Forms.Padding(8)
        Me.SpecialtyLayout.MinimumSize = New System.Drawing.Size(700, 0)
        Me.SpecialtyLayout.RowCount = 3
        Me.SpecialtyLayout.Size = New System.Drawing.Size(1100, 0)
        Me.SpecialtyLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.SpecialtyLayout.Controls.Add(Me.GroupLayout0, 0, 0)
        '
        'GroupLayout0
        '
        Me.GroupLayout0.AutoSize = True
        Me.GroupLayout0.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.GroupLayout0.ColumnCount = 2
        Me.GroupLayout0.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.GroupLayout0.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.GroupLayout0.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupLayout0.GrowStyle = System.Windows.Forms.TableLayoutPanelGrowStyle.FixedSize
        Me.GroupLayout0.Margin = New System.Windows.Forms.Padding(0, 0, 0, 12)
        Me.GroupLayout0.Name = "GroupLayout0"
        Me.GroupLayout0.RowCount = 7
        Me.GroupLayout0.TabIndex = 0
        Me.GroupLayout0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout0.Controls.Add(Me.GroupTitle0, 0, 0)
        Me.GroupLayout0.SetColumnSpan(Me.GroupTitle0, 2)
        Me.GroupTitle0.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.GroupTitle0.Appearance.Options.UseFont = True
        Me.GroupTitle0.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.GroupTitle0.Appearance.Options.UseTextOptions = True
        Me.GroupTitle0.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.GroupTitle0.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupTitle0.Margin = New System.Windows.Forms.Padding(6, 8, 6, 8)
        Me.GroupTitle0.Name = "GroupTitle0"
        Me.GroupTitle0.Text = "Urology - Urinary presentation"
        Me.GroupLayout0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        Me.GroupLayout0.Controls.Add(Me.LabelSpUrologySymptomPattern, 0, 1)
        Me.GroupLayout0.Controls.Add(Me.SpUrologySymptomPattern, 0, 2)
        Me.LabelSpUrologySymptomPattern.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpUrologySymptomPattern.Appearance.Options.UseFont = True
        Me.LabelSpUrologySymptomPattern.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LabelSpUrologySymptomPattern.Appearance.Options.UseTextOptions = True
        Me.LabelSpUrologySymptomPattern.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpUrologySymptomPattern.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpUrologySymptomPattern.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpUrologySymptomPattern.Name = "LabelSpUrologySymptomPattern"
        Me.LabelSpUrologySymptomPattern.Text = "Urinary symptom pattern"
        Me.LabelSpUrologySymptomPattern.TabIndex = 0
        Me.SpUrologySymptomPattern.Name = "SpUrologySymptomPattern"
        Me.SpUrologySymptomPattern.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpUrologySymptomPattern.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpUrologySymptomPattern.Size = New System.Drawing.Size(500, 28)
        Me.SpUrologySymptomPattern.TabIndex = 1
        Me.SpUrologySymptomPattern.EditValue = Nothing
        Me.SpUrologySymptomPattern.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpUrologySymptomPattern.Properties.Appearance.Options.UseFont = True
        Me.SpUrologySymptomPattern.Properties.NullText = ""
        CType(Me.SpUrologySymptomPattern.Properties, DevExpress.XtraEditors.Repository.RepositoryItemTextEdit).AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        CType(Me.SpUrologySymptomPattern.Properties, DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit).Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear)})
        CType(Me.SpUrologySymptomPattern.Properties, DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit).Buttons(1).ToolTip = "Clear value"
        CType(Me.SpUrologySymptomPattern.Properties, DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit).TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.SpUrologySymptomPattern.Properties.Items.AddRange(New Object() {"Storage", "Voiding", "Mixed", "Pain or hematuria", "Other"})
        Me.GroupLayout0.Controls.Add(Me.LabelSpUrologySymptomDetails, 1, 1)
        Me.GroupLayout0.Controls.Add(Me.SpUrologySymptomDetails, 1, 2)
        Me.LabelSpUrologySymptomDetails.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpUrologySymptomDetails.Appearance.Options.UseFont = True
        Me.LabelSpUrologySymptomDetails.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LabelSpUrologySymptomDetails.Appearance.Options.UseTextOptions = True
        Me.LabelSpUrologySymptomDetails.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpUrologySymptomDetails.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpUrologySymptomDetails.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpUrologySymptomDetails.Name = "LabelSpUrologySymptomDetails"
        Me.LabelSpUrologySymptomDetails.Text = "Urinary symptoms / course"
        Me.LabelSpUrologySymptomDetails.TabIndex = 2
        Me.SpUrologySymptomDetails.Name = "SpUrologySymptomDetails"
        Me.SpUrologySymptomDetails.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpUrologySymptomDetails.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpUrologySymptomDetails.Size = New System.Drawing.Size(500, 60)
        Me.SpUrologySymptomDetails.TabIndex = 3
        Me.SpUrologySymptomDetails.EditValue = Nothing
        Me.SpUrologySymptomDetails.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpUrologySymptomDetails.Properties.Appearance.Options.UseFont = True
        Me.SpUrologySymptomDetails.Properties.NullText = ""
        CType(Me.SpUrologySymptomDetails.Properties, DevExpress.XtraEditors.Repository.RepositoryItemTextEdit).AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.GroupLayout0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        Me.GroupLayout0.Controls.Add(Me.LabelSpUrologyVisibleHematuria, 0, 3)
        Me.GroupLayout0.Controls.Add(Me.SpUrologyVisibleHematuria, 0, 4)
        Me.LabelSpUrologyVisibleHematuria.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpUrologyVisibleHematuria.Appearance.Options.UseFont = True
        Me.LabelSpUrologyVisibleHematuria.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LabelSpUrologyVisibleHematuria.Appearance.Options.UseTextOptions = True
        Me.LabelSpUrologyVisibleHematuria.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpUrologyVisibleHematuria.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpUrologyVisibleHematuria.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpUrologyVisibleHematuria.Name = "LabelSpUrologyVisibleHematuria"
        Me.LabelSpUrologyVisibleHematuria.Text = "Visible hematuria reported"
        Me.LabelSpUrologyVisibleHematuria.TabIndex = 4
        Me.SpUrologyVisibleHematuria.Name = "SpUrologyVisibleHematuria"
        Me.SpUrologyVisibleHematuria.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpUrologyVisibleHematuria.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpUrologyVisibleHematuria.Size = New System.Drawing.Size(500, 28)
        Me.SpUrologyVisibleHematuria.TabIndex = 5
        Me.SpUrologyVisibleHematuria.EditValue = Nothing
        Me.SpUrologyVisibleHematuria.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpUrologyVisibleHematuria.Properties.Appearance.Options.UseFont = True
        Me.SpUrologyVisibleHematuria.Properties.NullText = ""
        CType(Me.SpUrologyVisibleHematuria.Properties, DevExpress.XtraEditors.Repository.RepositoryItemTextEdit).AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        CType(Me.SpUrologyVisibleHematuria.Properties, DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit).Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear)})
        CType(Me.SpUrologyVisibleHematuria.Properties, DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit).Buttons(1).ToolTip = "Clear value"
        CType(Me.SpUrologyVisibleHematuria.Properties, DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit).TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.SpUrologyVisibleHematuria.Properties.Items.AddRange(New Object() {"No", "Yes", "Uncertain"})
        Me.GroupLayout0.Controls.Add(Me.LabelSpUrologyVoidingDiary, 1, 3)
        Me.GroupLayout0.Controls.Add(Me.SpUrologyVoidingDiary, 1, 4)
        Me.LabelSpUrologyVoidingDiary.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpUrologyVoidingDiary.Appearance.Options.UseFont = True
        Me.LabelSpUrologyVoidingDiary.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LabelSpUrologyVoidingDiary.Appearance.Options.UseTextOptions = True
        Me.LabelSpUrologyVoidingDiary.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpUrologyVoidingDiary.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpUrologyVoidingDiary.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpUrologyVoidingDiary.Name = "LabelSpUrologyVoidingDiary"
        Me.LabelSpUrologyVoidingDiary.Text = "Voiding diary / frequency details"
        Me.LabelSpUrologyVoidingDiary.TabIndex = 6
        Me.SpUrologyVoidingDiary.Name = "SpUrologyVoidingDiary"
        Me.SpUrologyVoidingDiary.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpUrologyVoidingDiary.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpUrologyVoidingDiary.Size = New System.Drawing.Size(500, 60)
        Me.SpUrologyVoidingDiary.TabIndex = 7
        Me.SpUrologyVoidingDiary.EditValue = Nothing
        Me.SpUrologyVoidingDiary.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpUrologyVoidingDiary.Properties.Appearance.Options.UseFont = True
        Me.SpUrologyVoidingDiary.Properties.NullText = ""
        CType(Me.SpUrologyVoidingDiary.Properties, DevExpress.XtraEditors.Repository.RepositoryItemTextEdit).AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.GroupLayout0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 36.0!))
        Me.GroupLayout0.Controls.Add(Me.LabelSpUrologyCatheterType, 0, 5)
        Me.GroupLayout0.Controls.Add(Me.SpUrologyCatheterType, 0, 6)
        Me.GroupLayout0.SetColumnSpan(Me.LabelSpUrologyCatheterType, 2)
        Me.GroupLayout0.SetColumnSpan(Me.SpUrologyCatheterType, 2)
        Me.LabelSpUrologyCatheterType.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpUrologyCatheterType.Appearance.Options.UseFont = True
        Me.LabelSpUrologyCatheterType.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LabelSpUrologyCatheterType.Appearance.Options.UseTextOptions = True
        Me.LabelSpUrologyCatheterType.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpUrologyCatheterType.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpUrologyCatheterType.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpUrologyCatheterType.Name = "LabelSpUrologyCatheterType"
        Me.LabelSpUrologyCatheterType.Text = "Urinary device"
        Me.LabelSpUrologyCatheterType.TabIndex = 8
        Me.SpUrologyCatheterType.Name = "SpUrologyCatheterType"
        Me.SpUrologyCatheterType.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpUrologyCatheterType.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpUrologyCatheterType.Size = New System.Drawing.Size(500, 28)
        Me.SpUrologyCatheterType.TabIndex = 9
        Me.SpUrologyCatheterType.EditValue = Nothing
        Me.SpUrologyCatheterType.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpUrologyCatheterType.Properties.Appearance.Options.UseFont = True
        Me.SpUrologyCatheterType.Properties.NullText = ""
        CType(Me.SpUrologyCatheterType.Properties, DevExpress.XtraEditors.Repository.RepositoryItemTextEdit).AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        CType(Me.SpUrologyCatheterType.Properties, DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit).Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear)})
        CType(Me.SpUrologyCatheterType.Properties, DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit).Buttons(1).ToolTip = "Clear value"
        CType(Me.SpUrologyCatheterType.Properties, DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit).TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.SpUrologyCatheterType.Properties.Items.AddRange(New Object() {"None", "Urethral catheter", "Suprapubic catheter", "Other"})
        Me.SpecialtyLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.SpecialtyLayout.Controls.Add(Me.GroupLayout1, 0, 1)
        '
        'GroupLayout1
        '
        Me.GroupLayout1.AutoSize = True
        Me.GroupLayout1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.GroupLayout1.ColumnCount = 2
        Me.GroupLayout1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.GroupLayout1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.GroupLayout1.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupLayout1.GrowStyle = System.Windows.Forms.TableLayoutPanelGrowStyle.FixedSize
        Me.GroupLayout1.Margin = New System.Windows.Forms.Padding(0, 0, 0, 12)
        Me.GroupLayout1.Name = "GroupLayout1"
        Me.GroupLayout1.RowCount = 7
        Me.GroupLayout1.TabIndex = 1
        Me.GroupLayout1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout1.Controls.Add(Me.GroupTitle1, 0, 0)
        Me.GroupLayout1.SetColumnSpan(Me.GroupTitle1, 2)
        Me.GroupTitle1.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.GroupTitle1.Appearance.Options.UseFont = True
        Me.GroupTitle1.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.GroupTitle1.Appearance.Options.UseTextOptions = True
        Me.GroupTitle1.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.GroupTitle1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupTitle1.Margin = New System.Windows.Forms.Padding(6, 8, 6, 8)
        Me.GroupTitle1.Name = "GroupTitle1"
        Me.GroupTitle1.Text = "Devices and investigations"
        Me.GroupLayout1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        Me.GroupLayout1.Controls.Add(Me.LabelSpUrologyCatheterDetails, 0, 1)
        Me.GroupLayout1.Controls.Add(Me.SpUrologyCatheterDetails, 0, 2)
        Me.LabelSpUrologyCatheterDetails.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpUrologyCatheterDetails.Appearance.Options.UseFont = True
        Me.LabelSpUrologyCatheterDetails.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LabelSpUrologyCatheterDetails.Appearance.Options.UseTextOptions = True
        Me.LabelSpUrologyCatheterDetails.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpUrologyCatheterDetails.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpUrologyCatheterDetails.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpUrologyCatheterDetails.Name = "LabelSpUrologyCatheterDetails"
        Me.LabelSpUrologyCatheterDetails.Text = "Catheter details / care"
        Me.LabelSpUrologyCatheterDetails.TabIndex = 0
        Me.SpUrologyCatheterDetails.Name = "SpUrologyCatheterDetails"
        Me.SpUrologyCatheterDetails.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpUrologyCatheterDetails.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpUrologyCatheterDetails.Size = New System.Drawing.Size(500, 60)
        Me.SpUrologyCatheterDetails.TabIndex = 1
        Me.SpUrologyCatheterDetails.EditValue = Nothing
        Me.SpUrologyCatheterDetails.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpUrologyCatheterDetails.Properties.Appearance.Options.UseFont = True
        Me.SpUrologyCatheterDetails.Properties.NullText = ""
        CType(Me.SpUrologyCatheterDetails.Properties, DevExpress.XtraEditors.Repository.RepositoryItemTextEdit).AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.GroupLayout1.Controls.Add(Me.LabelSpUrologyResidualVolumeMl, 1, 1)
        Me.GroupLayout1.Controls.Add(Me.SpUrologyResidualVolumeMl, 1, 2)
        Me.LabelSpUrologyResidualVolumeMl.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpUrologyResidualVolumeMl.Appearance.Options.UseFont = True
        Me.LabelSpUrologyResidualVolumeMl.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LabelSpUrologyResidualVolumeMl.Appearance.Options.UseTextOptions = True
        Me.LabelSpUrologyResidualVolumeMl.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpUrologyResidualVolumeMl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpUrologyResidualVolumeMl.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpUrologyResidualVolumeMl.Name = "LabelSpUrologyResidualVolumeMl"
        Me.LabelSpUrologyResidualVolumeMl.Text = "Measured post-void residual (mL)"
        Me.LabelSpUrologyResidualVolumeMl.TabIndex = 2
        Me.SpUrologyResidualVolumeMl.Name = "SpUrologyResidualVolumeMl"
        Me.SpUrologyResidualVolumeMl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpUrologyResidualVolumeMl.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpUrologyResidualVolumeMl.Size = New System.Drawing.Size(500, 28)
        Me.SpUrologyResidualVolumeMl.TabIndex = 3
        Me.SpUrologyResidualVolumeMl.EditValue = Nothing
        Me.SpUrologyResidualVolumeMl.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpUrologyResidualVolumeMl.Properties.Appearance.Options.UseFont = True
        Me.SpUrologyResidualVolumeMl.Properties.NullText = ""
        CType(Me.SpUrologyResidualVolumeMl.Properties, DevExpress.XtraEditors.Repository.RepositoryItemTextEdit).AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        CType(Me.SpUrologyResidualVolumeMl.Properties, DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit).Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear)})
        CType(Me.SpUrologyResidualVolumeMl.Properties, DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit).Buttons(1).ToolTip = "Clear value"
        Me.SpUrologyResidualVolumeMl.Properties.IsFloatValue = True
        CType(Me.SpUrologyResidualVolumeMl.Properties, DevExpress.XtraEditors.Repository.RepositoryItemSpinEdit).Mask.EditMask = "0.##"
        CType(Me.SpUrologyResidualVolumeMl.Properties, DevExpress.XtraEditors.Repository.RepositoryItemSpinEdit).Mask.UseMaskAsDisplayFormat = True
        Me.SpUrologyResidualVolumeMl.Properties.MinValue = Global.System.Decimal.Zero
        Me.SpUrologyResidualVolumeMl.Properties.MaxValue = New Decimal(New Integer() {-1, -1, -1, 0})
        Me.GroupLayout1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        Me.GroupLayout1.Controls.Add(Me.LabelSpUrologyRenalLaboratoryReview, 0, 3)
        Me.GroupLayout1.Controls.Add(Me.SpUrologyRenalLaboratoryReview, 0, 4)
        Me.LabelSpUrologyRenalLaboratoryReview.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpUrologyRenalLaboratoryReview.Appearance.Options.UseFont = True
        Me.LabelSpUrologyRenalLaboratoryReview.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LabelSpUrologyRenalLaboratoryReview.Appearance.Options.UseTextOptions = True
        Me.LabelSpUrologyRenalLaboratoryReview.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpUrologyRenalLaboratoryReview.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpUrologyRenalLaboratoryReview.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpUrologyRenalLaboratoryReview.Name = "LabelSpUrologyRenalLaboratoryReview"
        Me.LabelSpUrologyRenalLaboratoryReview.Text = "Renal / urine laboratory review"
        Me.LabelSpUrologyRenalLaboratoryReview.TabIndex = 4
        Me.SpUrologyRenalLaboratoryReview.Name = "SpUrologyRenalLaboratoryReview"
        Me.SpUrologyRenalLaboratoryReview.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpUrologyRenalLaboratoryReview.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpUrologyRenalLaboratoryReview.Size = New System.Drawing.Size(500, 60)
        Me.SpUrologyRenalLaboratoryReview.TabIndex = 5
        Me.SpUrologyRenalLaboratoryReview.EditValue = Nothing
        Me.SpUrologyRenalLaboratoryReview.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpUrologyRenalLaboratoryReview.Properties.Appearance.Options.UseFont = True
        Me.SpUrologyRenalLaboratoryReview.Properties.NullText = ""
        CType(Me.SpUrologyRenalLaboratoryReview.Properties, DevExpress.XtraEditors.Repository.RepositoryItemTextEdit).AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.GroupLayout1.Controls.Add(Me.LabelSpUrologyImagingReview, 1, 3)
        Me.GroupLayout1.Controls.Add(Me.SpUrologyImagingReview, 1, 4)
        Me.LabelSpUrologyImagingReview.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpUrologyImagingReview.Appearance.Options.UseFont = True
        Me.LabelSpUrologyImagingReview.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LabelSpUrologyImagingReview.Appearance.Options.UseTextOptions = True
        Me.LabelSpUrologyImagingReview.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpUrologyImagingReview.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpUrologyImagingReview.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpUrologyImagingReview.Name = "LabelSpUrologyImagingReview"
        Me.LabelSpUrologyImagingReview.Text = "Urinary tract imaging review"
        Me.LabelSpUrologyImagingReview.TabIndex = 6
        Me.SpUrologyImagingReview.Name = "SpUrologyImagingReview"
        Me.SpUrologyImagingReview.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpUrologyImagingReview.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpUrologyImagingReview.Size = New System.Drawing.Size(500, 60)
        Me.SpUrologyImagingReview.TabIndex = 7
        Me.SpUrologyImagingReview.EditValue = Nothing
        Me.SpUrologyImagingReview.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpUrologyImagingReview.Properties.Appearance.Options.UseFont = True
        Me.SpUrologyImagingReview.Properties.NullText = ""
        CType(Me.SpUrologyImagingReview.Properties, DevExpress.XtraEditors.Repository.RepositoryItemTextEdit).AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.GroupLayout1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        Me.GroupLayout1.Controls.Add(Me.LabelSpUrologyGenitalExamination, 0, 5)
        Me.GroupLayout1.Controls.Add(Me.SpUrologyGenitalExamination, 0, 6)
        Me.GroupLayout1.SetColumnSpan(Me.LabelSpUrologyGenitalExamination, 2)
        Me.GroupLayout1.SetColumnSpan(Me.SpUrologyGenitalExamination, 2)
        Me.LabelSpUrologyGenitalExamination.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpUrologyGenitalExamination.Appearance.Options.UseFont = True
        Me.LabelSpUrologyGenitalExamination.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LabelSpUrologyGenitalExamination.Appearance.Options.UseTextOptions = True
        Me.LabelSpUrologyGenitalExamination.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpUrologyGenitalExamination.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpUrologyGenitalExamination.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpUrologyGenitalExamination.Name = "LabelSpUrologyGenitalExamination"
        Me.LabelSpUrologyGenitalExamination.Text = "Genital examination details"
        Me.LabelSpUrologyGenitalExamination.TabIndex = 8
        Me.SpUrologyGenitalExamination.Name = "SpUrologyGenitalExamination"
        Me.SpUrologyGenitalExamination.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpUrologyGenitalExamination.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpUrologyGenitalExamination.Size = New System.Drawing.Size(500, 60)
        Me.SpUrologyGenitalExamination.TabIndex = 9
        Me.SpUrologyGenitalExamination.EditValue = Nothing
        Me.SpUrologyGenitalExamination.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpUrologyGenitalExamination.Properties.Appearance.Options.UseFont = True
        Me.SpUrologyGenitalExamination.Properties.NullText = ""
        CType(Me.SpUrologyGenitalExamination.Properties, DevExpress.XtraEditors.Repository.RepositoryItemTextEdit).AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.SpecialtyLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.SpecialtyLayout.Controls.Add(Me.GroupLayout2, 0, 2)
        '
        'GroupLayout2
        '
        Me.GroupLayout2.AutoSize = True
        Me.GroupLayout2.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.GroupLayout2.ColumnCount = 2
        Me.GroupLayout2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.GroupLayout2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.GroupLayout2.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupLayout2.GrowStyle = System.Windows.Forms.TableLayoutPanelGrowStyle.FixedSize
        Me.GroupLayout2.Margin = New System.Windows.Forms.Padding(0, 0, 0, 12)
        Me.GroupLayout2.Name = "GroupLayout2"
        Me.GroupLayout2.RowCount = 5
        Me.GroupLayout2.TabIndex = 2
        Me.GroupLayout2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout2.Controls.Add(Me.GroupTitle2, 0, 0)
        Me.GroupLayout2.SetColumnSpan(Me.GroupTitle2, 2)
        Me.GroupTitle2.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.GroupTitle2.Appearance.Options.UseFont = True
        Me.GroupTitle2.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.GroupTitle2.Appearance.Options.UseTextOptions = True
        Me.GroupTitle2.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.GroupTitle2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupTitle2.Margin = New System.Windows.Forms.Padding(6, 8, 6, 8)
        Me.GroupTitle2.Name = "GroupTitle2"
        Me.GroupTitle2.Text = "Specialist examination and follow-up"
        Me.GroupLayout2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        Me.GroupLayout2.Controls.Add(Me.LabelSpUrologyProstateExamination, 0, 1)
        Me.GroupLayout2.Controls.Add(Me.SpUrologyProstateExamination, 0, 2)
        Me.LabelSpUrologyProstateExamination.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpUrologyProstateExamination.Appearance.Options.UseFont = True
        Me.LabelSpUrologyProstateExamination.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LabelSpUrologyProstateExamination.Appearance.Options.UseTextOptions = True
        Me.LabelSpUrologyProstateExamination.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpUrologyProstateExamination.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpUrologyProstateExamination.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpUrologyProstateExamination.Name = "LabelSpUrologyProstateExamination"
        Me.LabelSpUrologyProstateExamination.Text = "Prostate examination details"
        Me.LabelSpUrologyProstateExamination.TabIndex = 0
        Me.SpUrologyProstateExamination.Name = "SpUrologyProstateExamination"
        Me.SpUrologyProstateExamination.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpUrologyProstateExamination.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpUrologyProstateExamination.Size = New System.Drawing.Size(500, 60)
        Me.SpUrologyProstateExamination.TabIndex = 1
        Me.SpUrologyProstateExamination.EditValue = Nothing
        Me.SpUrologyProstateExamination.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpUrologyProstateExamination.Properties.Appearance.Options.UseFont = True
        Me.SpUrologyProstateExamination.Properties.NullText = ""
        CType(Me.SpUrologyProstateExamination.Properties, DevExpress.XtraEditors.Repository.RepositoryItemTextEdit).AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.GroupLayout2.Controls.Add(Me.LabelSpUrologySpecimenPlan, 1, 1)
        Me.GroupLayout2.Controls.Add(Me.SpUrologySpecimenPlan, 1, 2)
        Me.LabelSpUrologySpecimenPlan.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpUrologySpecimenPlan.Appearance.Options.UseFont = True
        Me.LabelSpUrologySpecimenPlan.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LabelSpUrologySpecimenPlan.Appearance.Options.UseTextOptions = True
        Me.LabelSpUrologySpecimenPlan.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpUrologySpecimenPlan.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpUrologySpecimenPlan.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpUrologySpecimenPlan.Name = "LabelSpUrologySpecimenPlan"
        Me.LabelSpUrologySpecimenPlan.Text = "Urine / other specimen plan"
        Me.LabelSpUrologySpecimenPlan.TabIndex = 2
        Me.SpUrologySpecimenPlan.Name = "SpUrologySpecimenPlan"
        Me.SpUrologySpecimenPlan.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpUrologySpecimenPlan.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpUrologySpecimenPlan.Size = New System.Drawing.Size(500, 60)
        Me.SpUrologySpecimenPlan.TabIndex = 3
        Me.SpUrologySpecimenPlan.EditValue = Nothing
        Me.SpUrologySpecimenPlan.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpUrologySpecimenPlan.Properties.Appearance.Options.UseFont = True
        Me.SpUrologySpecimenPlan.Properties.NullText = ""
        CType(Me.SpUrologySpecimenPlan.Properties, DevExpress.XtraEditors.Repository.RepositoryItemTextEdit).AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.GroupLayout2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        Me.GroupLayout2.Controls.Add(Me.LabelSpUrologyProcedureDiscussion, 0, 3)
        Me.GroupLayout2.Controls.Add(Me.SpUrologyProcedureDiscussion, 0, 4)
        Me.LabelSpUrologyProcedureDiscussion.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpUrologyProcedureDiscussion.Appearance.Options.UseFont = True
        Me.LabelSpUrologyProcedureDiscussion.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LabelSpUrologyProcedureDiscussion.Appearance.Options.UseTextOptions = True
        Me.LabelSpUrologyProcedureDiscussion.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpUrologyProcedureDiscussion.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpUrologyProcedureDiscussion.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpUrologyProcedureDiscussion.Name = "LabelSpUrologyProcedureDiscussion"
        Me.LabelSpUrologyProcedureDiscussion.Text = "Urological procedure discussion"
        Me.LabelSpUrologyProcedureDiscussion.TabIndex = 4
        Me.SpUrologyProcedureDiscussion.Name = "SpUrologyProcedureDiscussion"
        Me.SpUrologyProcedureDiscussion.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpUrologyProcedureDiscussion.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpUrologyProcedureDiscussion.Size = New System.Drawing.Size(500, 60)
        Me.SpUrologyProcedureDiscussion.TabIndex = 5
        Me.SpUrologyProcedureDiscussion.EditValue = Nothing
        Me.SpUrologyProcedureDiscussion.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpUrologyProcedureDiscussion.Properties.Appearance.Options.UseFont = True
        Me.SpUrologyProcedureDiscussion.Properties.NullText = ""
        CType(Me.SpUrologyProcedureDiscussion.Properties, DevExpress.XtraEditors.Repository.RepositoryItemTextEdit).AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.GroupLayout2.Controls.Add(Me.LabelSpUrologyReviewDate, 1, 3)
        Me.GroupLayout2.Controls.Add(Me.SpUrologyReviewDate, 1, 4)
        Me.LabelSpUrologyReviewDate.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpUrologyReviewDate.Appearance.Options.UseFont = True
        Me.LabelSpUrologyReviewDate.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LabelSpUrologyReviewDate.Appearance.Options.UseTextOptions = True
        Me.LabelSpUrologyReviewDate.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpUrologyReviewDate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpUrologyReviewDate.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpUrologyReviewDate.Name = "LabelSpUrologyReviewDate"
        Me.LabelSpUrologyReviewDate.Text = "Urology review date"
        Me.LabelSpUrologyReviewDate.TabIndex = 6
        Me.SpUrologyReviewDate.Name = "SpUrologyReviewDate"
        Me.SpUrologyReviewDate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpUrologyReviewDate.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpUrologyReviewDate.Size = New System.Drawing.Size(500, 28)
        Me.SpUrologyReviewDate.TabIndex = 7
        Me.SpUrologyReviewDate.EditValue = Nothing
        Me.SpUrologyReviewDate.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpUrologyReviewDate.Properties.Appearance.Options.UseFont = True
        Me.SpUrologyReviewDate.Properties.NullText = ""
        CType(Me.SpUrologyReviewDate.Properties, DevExpress.XtraEditors.Repository.RepositoryItemTextEdit).AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        CType(Me.SpUrologyReviewDate.Properties, DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit).Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear)})
        CType(Me.SpUrologyReviewDate.Properties, DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit).Buttons(1).ToolTip = "Clear value"
        CType(Me.SpUrologyReviewDate.Properties, DevExpress.XtraEditors.Repository.RepositoryItemTextEdit).Mask.EditMask = "yyyy-MM-dd"
        CType(Me.SpUrologyReviewDate.Properties, DevExpress.XtraEditors.Repository.RepositoryItemTextEdit).Mask.UseMaskAsDisplayFormat = True
        CType(Me.SpUrologyReviewDate.Properties.CalendarTimeProperties, DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit).Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        '
        'UcSpecialtyUrology
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.AutoSize = False
        Me.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.Name = "UcSpecialtyUrology"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Size = New System.Drawing.Size(1100, 620)
        Me.Controls.Add(Me.SpecialtyLayout)
        CType(Me.SpUrologySymptomPattern.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpUrologySymptomDetails.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpUrologyVisibleHematuria.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpUrologyVoidingDiary.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpUrologyCatheterType.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpUrologyCatheterDetails.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpUrologyResidualVolumeMl.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpUrologyRenalLaboratoryReview.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpUrologyImagingReview.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpUrologyGenitalExamination.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpUrologyProstateExamination.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpUrologySpecimenPlan.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpUrologyProcedureDiscussion.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpUrologyReviewDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpUrologyReviewDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupLayout0.ResumeLayout(False)
        Me.GroupLayout0.PerformLayout()
        Me.GroupLayout1.ResumeLayout(False)
        Me.GroupLayout1.PerformLayout()
        Me.GroupLayout2.ResumeLayout(False)
        Me.GroupLayout2.PerformLayout()
        Me.SpecialtyLayout.ResumeLayout(False)
        Me.SpecialtyLayout.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents SpecialtyLayout As TableLayoutPanel
    Friend WithEvents GroupLayout0 As TableLayoutPanel
    Friend WithEvents GroupTitle0 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelSpUrologySymptomPattern As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpUrologySymptomPattern As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelSpUrologySymptomDetails As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpUrologySymptomDetails As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpUrologyVisibleHematuria As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpUrologyVisibleHematuria As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelSpUrologyVoidingDiary As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpUrologyVoidingDiary As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpUrologyCatheterType As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpUrologyCatheterType As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents GroupLayout1 As TableLayoutPanel
    Friend WithEvents GroupTitle1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelSpUrologyCatheterDetails As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpUrologyCatheterDetails As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpUrologyResidualVolumeMl As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpUrologyResidualVolumeMl As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents LabelSpUrologyRenalLaboratoryReview As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpUrologyRenalLaboratoryReview As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpUrologyImagingReview As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpUrologyImagingReview As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpUrologyGenitalExamination As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpUrologyGenitalExamination As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents GroupLayout2 As TableLayoutPanel
    Friend WithEvents GroupTitle2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelSpUrologyProstateExamination As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpUrologyProstateExamination As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpUrologySpecimenPlan As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpUrologySpecimenPlan As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpUrologyProcedureDiscussion As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpUrologyProcedureDiscussion As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpUrologyReviewDate As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpUrologyReviewDate As DevExpress.XtraEditors.DateEdit
End Class
