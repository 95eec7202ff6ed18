<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class UcSpecialtyNeurosurgery
    Inherits DevExpress.XtraEditors.XtraUserControl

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

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.SpecialtyLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.GroupLayout0 = New System.Windows.Forms.TableLayoutPanel()
        Me.GroupTitle0 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelSpNeurosurgeryProblemRegion = New DevExpress.XtraEditors.LabelControl()
        Me.SpNeurosurgeryProblemRegion = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelSpNeurosurgeryFocalSymptoms = New DevExpress.XtraEditors.LabelControl()
        Me.SpNeurosurgeryFocalSymptoms = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpNeurosurgeryDeficitOnsetDate = New DevExpress.XtraEditors.LabelControl()
        Me.SpNeurosurgeryDeficitOnsetDate = New DevExpress.XtraEditors.DateEdit()
        Me.LabelSpNeurosurgeryFocusedExamination = New DevExpress.XtraEditors.LabelControl()
        Me.SpNeurosurgeryFocusedExamination = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpNeurosurgeryPupilFindings = New DevExpress.XtraEditors.LabelControl()
        Me.SpNeurosurgeryPupilFindings = New DevExpress.XtraEditors.MemoEdit()
        Me.GroupLayout1 = New System.Windows.Forms.TableLayoutPanel()
        Me.GroupTitle1 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelSpNeurosurgerySpinalLevel = New DevExpress.XtraEditors.LabelControl()
        Me.SpNeurosurgerySpinalLevel = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpNeurosurgeryBladderBowelChanges = New DevExpress.XtraEditors.LabelControl()
        Me.SpNeurosurgeryBladderBowelChanges = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpNeurosurgeryMotorFindings = New DevExpress.XtraEditors.LabelControl()
        Me.SpNeurosurgeryMotorFindings = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpNeurosurgerySensoryFindings = New DevExpress.XtraEditors.LabelControl()
        Me.SpNeurosurgerySensoryFindings = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpNeurosurgeryGaitFunction = New DevExpress.XtraEditors.LabelControl()
        Me.SpNeurosurgeryGaitFunction = New DevExpress.XtraEditors.MemoEdit()
        Me.GroupLayout2 = New System.Windows.Forms.TableLayoutPanel()
        Me.GroupTitle2 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelSpNeurosurgeryImagingReview = New DevExpress.XtraEditors.LabelControl()
        Me.SpNeurosurgeryImagingReview = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpNeurosurgeryProcedureDiscussion = New DevExpress.XtraEditors.LabelControl()
        Me.SpNeurosurgeryProcedureDiscussion = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpNeurosurgeryPerioperativeConcerns = New DevExpress.XtraEditors.LabelControl()
        Me.SpNeurosurgeryPerioperativeConcerns = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpNeurosurgeryReviewDate = New DevExpress.XtraEditors.LabelControl()
        Me.SpNeurosurgeryReviewDate = New DevExpress.XtraEditors.DateEdit()
        CType(Me.SpNeurosurgeryProblemRegion.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpNeurosurgeryFocalSymptoms.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpNeurosurgeryDeficitOnsetDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpNeurosurgeryDeficitOnsetDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpNeurosurgeryFocusedExamination.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpNeurosurgeryPupilFindings.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpNeurosurgerySpinalLevel.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpNeurosurgeryBladderBowelChanges.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpNeurosurgeryMotorFindings.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpNeurosurgerySensoryFindings.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpNeurosurgeryGaitFunction.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpNeurosurgeryImagingReview.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpNeurosurgeryProcedureDiscussion.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpNeurosurgeryPerioperativeConcerns.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpNeurosurgeryReviewDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpNeurosurgeryReviewDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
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
        '
        'GroupTitle0
        '
        Me.GroupTitle0.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.GroupTitle0.Appearance.Options.UseFont = True
        Me.GroupTitle0.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.GroupTitle0.Appearance.Options.UseTextOptions = True
        Me.GroupTitle0.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.GroupTitle0.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupTitle0.Margin = New System.Windows.Forms.Padding(6, 8, 6, 8)
        Me.GroupTitle0.Name = "GroupTitle0"
        Me.GroupTitle0.Text = "Neurosurgery - Neurological presentation"
        Me.GroupLayout0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        Me.GroupLayout0.Controls.Add(Me.LabelSpNeurosurgeryProblemRegion, 0, 1)
        Me.GroupLayout0.Controls.Add(Me.SpNeurosurgeryProblemRegion, 0, 2)
        '
        'LabelSpNeurosurgeryProblemRegion
        '
        Me.LabelSpNeurosurgeryProblemRegion.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpNeurosurgeryProblemRegion.Appearance.Options.UseFont = True
        Me.LabelSpNeurosurgeryProblemRegion.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LabelSpNeurosurgeryProblemRegion.Appearance.Options.UseTextOptions = True
        Me.LabelSpNeurosurgeryProblemRegion.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpNeurosurgeryProblemRegion.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpNeurosurgeryProblemRegion.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpNeurosurgeryProblemRegion.Name = "LabelSpNeurosurgeryProblemRegion"
        Me.LabelSpNeurosurgeryProblemRegion.Text = "Problem region"
        Me.LabelSpNeurosurgeryProblemRegion.TabIndex = 0
        '
        'SpNeurosurgeryProblemRegion
        '
        Me.SpNeurosurgeryProblemRegion.Name = "SpNeurosurgeryProblemRegion"
        Me.SpNeurosurgeryProblemRegion.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpNeurosurgeryProblemRegion.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpNeurosurgeryProblemRegion.Size = New System.Drawing.Size(500, 28)
        Me.SpNeurosurgeryProblemRegion.TabIndex = 1
        Me.SpNeurosurgeryProblemRegion.EditValue = Nothing
        Me.SpNeurosurgeryProblemRegion.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpNeurosurgeryProblemRegion.Properties.Appearance.Options.UseFont = True
        Me.SpNeurosurgeryProblemRegion.Properties.NullText = ""
        Me.SpNeurosurgeryProblemRegion.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.SpNeurosurgeryProblemRegionClearButton = New DevExpress.XtraEditors.Controls.EditorButton(CType(2, DevExpress.XtraEditors.Controls.ButtonPredefines))
        Me.SpNeurosurgeryProblemRegionClearButton.ToolTip = "Clear value"
        Me.SpNeurosurgeryProblemRegion.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), Me.SpNeurosurgeryProblemRegionClearButton})
        Me.SpNeurosurgeryProblemRegion.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.SpNeurosurgeryProblemRegion.Properties.Items.AddRange(New Object() {"Cranial", "Spinal", "Peripheral nerve", "Postoperative", "Other"})
        Me.GroupLayout0.Controls.Add(Me.LabelSpNeurosurgeryFocalSymptoms, 1, 1)
        Me.GroupLayout0.Controls.Add(Me.SpNeurosurgeryFocalSymptoms, 1, 2)
        '
        'LabelSpNeurosurgeryFocalSymptoms
        '
        Me.LabelSpNeurosurgeryFocalSymptoms.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpNeurosurgeryFocalSymptoms.Appearance.Options.UseFont = True
        Me.LabelSpNeurosurgeryFocalSymptoms.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LabelSpNeurosurgeryFocalSymptoms.Appearance.Options.UseTextOptions = True
        Me.LabelSpNeurosurgeryFocalSymptoms.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpNeurosurgeryFocalSymptoms.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpNeurosurgeryFocalSymptoms.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpNeurosurgeryFocalSymptoms.Name = "LabelSpNeurosurgeryFocalSymptoms"
        Me.LabelSpNeurosurgeryFocalSymptoms.Text = "Focal symptoms / progression"
        Me.LabelSpNeurosurgeryFocalSymptoms.TabIndex = 2
        '
        'SpNeurosurgeryFocalSymptoms
        '
        Me.SpNeurosurgeryFocalSymptoms.Name = "SpNeurosurgeryFocalSymptoms"
        Me.SpNeurosurgeryFocalSymptoms.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpNeurosurgeryFocalSymptoms.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpNeurosurgeryFocalSymptoms.Size = New System.Drawing.Size(500, 60)
        Me.SpNeurosurgeryFocalSymptoms.TabIndex = 3
        Me.SpNeurosurgeryFocalSymptoms.EditValue = Nothing
        Me.SpNeurosurgeryFocalSymptoms.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpNeurosurgeryFocalSymptoms.Properties.Appearance.Options.UseFont = True
        Me.SpNeurosurgeryFocalSymptoms.Properties.NullText = ""
        Me.SpNeurosurgeryFocalSymptoms.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.GroupLayout0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        Me.GroupLayout0.Controls.Add(Me.LabelSpNeurosurgeryDeficitOnsetDate, 0, 3)
        Me.GroupLayout0.Controls.Add(Me.SpNeurosurgeryDeficitOnsetDate, 0, 4)
        '
        'LabelSpNeurosurgeryDeficitOnsetDate
        '
        Me.LabelSpNeurosurgeryDeficitOnsetDate.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpNeurosurgeryDeficitOnsetDate.Appearance.Options.UseFont = True
        Me.LabelSpNeurosurgeryDeficitOnsetDate.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LabelSpNeurosurgeryDeficitOnsetDate.Appearance.Options.UseTextOptions = True
        Me.LabelSpNeurosurgeryDeficitOnsetDate.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpNeurosurgeryDeficitOnsetDate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpNeurosurgeryDeficitOnsetDate.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpNeurosurgeryDeficitOnsetDate.Name = "LabelSpNeurosurgeryDeficitOnsetDate"
        Me.LabelSpNeurosurgeryDeficitOnsetDate.Text = "Reported deficit onset date"
        Me.LabelSpNeurosurgeryDeficitOnsetDate.TabIndex = 4
        '
        'SpNeurosurgeryDeficitOnsetDate
        '
        Me.SpNeurosurgeryDeficitOnsetDate.Name = "SpNeurosurgeryDeficitOnsetDate"
        Me.SpNeurosurgeryDeficitOnsetDate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpNeurosurgeryDeficitOnsetDate.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpNeurosurgeryDeficitOnsetDate.Size = New System.Drawing.Size(500, 28)
        Me.SpNeurosurgeryDeficitOnsetDate.TabIndex = 5
        Me.SpNeurosurgeryDeficitOnsetDate.EditValue = Nothing
        Me.SpNeurosurgeryDeficitOnsetDate.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpNeurosurgeryDeficitOnsetDate.Properties.Appearance.Options.UseFont = True
        Me.SpNeurosurgeryDeficitOnsetDate.Properties.NullText = ""
        Me.SpNeurosurgeryDeficitOnsetDate.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.SpNeurosurgeryDeficitOnsetDateClearButton = New DevExpress.XtraEditors.Controls.EditorButton(CType(2, DevExpress.XtraEditors.Controls.ButtonPredefines))
        Me.SpNeurosurgeryDeficitOnsetDateClearButton.ToolTip = "Clear value"
        Me.SpNeurosurgeryDeficitOnsetDate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), Me.SpNeurosurgeryDeficitOnsetDateClearButton})
        Me.SpNeurosurgeryDeficitOnsetDate.Properties.Mask.EditMask = "yyyy-MM-dd"
        Me.SpNeurosurgeryDeficitOnsetDate.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.SpNeurosurgeryDeficitOnsetDate.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.GroupLayout0.Controls.Add(Me.LabelSpNeurosurgeryFocusedExamination, 1, 3)
        Me.GroupLayout0.Controls.Add(Me.SpNeurosurgeryFocusedExamination, 1, 4)
        '
        'LabelSpNeurosurgeryFocusedExamination
        '
        Me.LabelSpNeurosurgeryFocusedExamination.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpNeurosurgeryFocusedExamination.Appearance.Options.UseFont = True
        Me.LabelSpNeurosurgeryFocusedExamination.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LabelSpNeurosurgeryFocusedExamination.Appearance.Options.UseTextOptions = True
        Me.LabelSpNeurosurgeryFocusedExamination.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpNeurosurgeryFocusedExamination.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpNeurosurgeryFocusedExamination.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpNeurosurgeryFocusedExamination.Name = "LabelSpNeurosurgeryFocusedExamination"
        Me.LabelSpNeurosurgeryFocusedExamination.Text = "Focused neurosurgical examination"
        Me.LabelSpNeurosurgeryFocusedExamination.TabIndex = 6
        '
        'SpNeurosurgeryFocusedExamination
        '
        Me.SpNeurosurgeryFocusedExamination.Name = "SpNeurosurgeryFocusedExamination"
        Me.SpNeurosurgeryFocusedExamination.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpNeurosurgeryFocusedExamination.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpNeurosurgeryFocusedExamination.Size = New System.Drawing.Size(500, 60)
        Me.SpNeurosurgeryFocusedExamination.TabIndex = 7
        Me.SpNeurosurgeryFocusedExamination.EditValue = Nothing
        Me.SpNeurosurgeryFocusedExamination.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpNeurosurgeryFocusedExamination.Properties.Appearance.Options.UseFont = True
        Me.SpNeurosurgeryFocusedExamination.Properties.NullText = ""
        Me.SpNeurosurgeryFocusedExamination.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.GroupLayout0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        Me.GroupLayout0.Controls.Add(Me.LabelSpNeurosurgeryPupilFindings, 0, 5)
        Me.GroupLayout0.Controls.Add(Me.SpNeurosurgeryPupilFindings, 0, 6)
        Me.GroupLayout0.SetColumnSpan(Me.LabelSpNeurosurgeryPupilFindings, 2)
        Me.GroupLayout0.SetColumnSpan(Me.SpNeurosurgeryPupilFindings, 2)
        '
        'LabelSpNeurosurgeryPupilFindings
        '
        Me.LabelSpNeurosurgeryPupilFindings.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpNeurosurgeryPupilFindings.Appearance.Options.UseFont = True
        Me.LabelSpNeurosurgeryPupilFindings.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LabelSpNeurosurgeryPupilFindings.Appearance.Options.UseTextOptions = True
        Me.LabelSpNeurosurgeryPupilFindings.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpNeurosurgeryPupilFindings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpNeurosurgeryPupilFindings.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpNeurosurgeryPupilFindings.Name = "LabelSpNeurosurgeryPupilFindings"
        Me.LabelSpNeurosurgeryPupilFindings.Text = "Pupil examination details"
        Me.LabelSpNeurosurgeryPupilFindings.TabIndex = 8
        '
        'SpNeurosurgeryPupilFindings
        '
        Me.SpNeurosurgeryPupilFindings.Name = "SpNeurosurgeryPupilFindings"
        Me.SpNeurosurgeryPupilFindings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpNeurosurgeryPupilFindings.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpNeurosurgeryPupilFindings.Size = New System.Drawing.Size(500, 60)
        Me.SpNeurosurgeryPupilFindings.TabIndex = 9
        Me.SpNeurosurgeryPupilFindings.EditValue = Nothing
        Me.SpNeurosurgeryPupilFindings.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpNeurosurgeryPupilFindings.Properties.Appearance.Options.UseFont = True
        Me.SpNeurosurgeryPupilFindings.Properties.NullText = ""
        Me.SpNeurosurgeryPupilFindings.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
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
        '
        'GroupTitle1
        '
        Me.GroupTitle1.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.GroupTitle1.Appearance.Options.UseFont = True
        Me.GroupTitle1.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.GroupTitle1.Appearance.Options.UseTextOptions = True
        Me.GroupTitle1.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.GroupTitle1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupTitle1.Margin = New System.Windows.Forms.Padding(6, 8, 6, 8)
        Me.GroupTitle1.Name = "GroupTitle1"
        Me.GroupTitle1.Text = "Focused neurological examination"
        Me.GroupLayout1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        Me.GroupLayout1.Controls.Add(Me.LabelSpNeurosurgerySpinalLevel, 0, 1)
        Me.GroupLayout1.Controls.Add(Me.SpNeurosurgerySpinalLevel, 0, 2)
        '
        'LabelSpNeurosurgerySpinalLevel
        '
        Me.LabelSpNeurosurgerySpinalLevel.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpNeurosurgerySpinalLevel.Appearance.Options.UseFont = True
        Me.LabelSpNeurosurgerySpinalLevel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LabelSpNeurosurgerySpinalLevel.Appearance.Options.UseTextOptions = True
        Me.LabelSpNeurosurgerySpinalLevel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpNeurosurgerySpinalLevel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpNeurosurgerySpinalLevel.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpNeurosurgerySpinalLevel.Name = "LabelSpNeurosurgerySpinalLevel"
        Me.LabelSpNeurosurgerySpinalLevel.Text = "Relevant spinal / nerve level"
        Me.LabelSpNeurosurgerySpinalLevel.TabIndex = 0
        '
        'SpNeurosurgerySpinalLevel
        '
        Me.SpNeurosurgerySpinalLevel.Name = "SpNeurosurgerySpinalLevel"
        Me.SpNeurosurgerySpinalLevel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpNeurosurgerySpinalLevel.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpNeurosurgerySpinalLevel.Size = New System.Drawing.Size(500, 60)
        Me.SpNeurosurgerySpinalLevel.TabIndex = 1
        Me.SpNeurosurgerySpinalLevel.EditValue = Nothing
        Me.SpNeurosurgerySpinalLevel.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpNeurosurgerySpinalLevel.Properties.Appearance.Options.UseFont = True
        Me.SpNeurosurgerySpinalLevel.Properties.NullText = ""
        Me.SpNeurosurgerySpinalLevel.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.GroupLayout1.Controls.Add(Me.LabelSpNeurosurgeryBladderBowelChanges, 1, 1)
        Me.GroupLayout1.Controls.Add(Me.SpNeurosurgeryBladderBowelChanges, 1, 2)
        '
        'LabelSpNeurosurgeryBladderBowelChanges
        '
        Me.LabelSpNeurosurgeryBladderBowelChanges.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpNeurosurgeryBladderBowelChanges.Appearance.Options.UseFont = True
        Me.LabelSpNeurosurgeryBladderBowelChanges.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LabelSpNeurosurgeryBladderBowelChanges.Appearance.Options.UseTextOptions = True
        Me.LabelSpNeurosurgeryBladderBowelChanges.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpNeurosurgeryBladderBowelChanges.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpNeurosurgeryBladderBowelChanges.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpNeurosurgeryBladderBowelChanges.Name = "LabelSpNeurosurgeryBladderBowelChanges"
        Me.LabelSpNeurosurgeryBladderBowelChanges.Text = "Bladder / bowel changes"
        Me.LabelSpNeurosurgeryBladderBowelChanges.TabIndex = 2
        '
        'SpNeurosurgeryBladderBowelChanges
        '
        Me.SpNeurosurgeryBladderBowelChanges.Name = "SpNeurosurgeryBladderBowelChanges"
        Me.SpNeurosurgeryBladderBowelChanges.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpNeurosurgeryBladderBowelChanges.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpNeurosurgeryBladderBowelChanges.Size = New System.Drawing.Size(500, 60)
        Me.SpNeurosurgeryBladderBowelChanges.TabIndex = 3
        Me.SpNeurosurgeryBladderBowelChanges.EditValue = Nothing
        Me.SpNeurosurgeryBladderBowelChanges.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpNeurosurgeryBladderBowelChanges.Properties.Appearance.Options.UseFont = True
        Me.SpNeurosurgeryBladderBowelChanges.Properties.NullText = ""
        Me.SpNeurosurgeryBladderBowelChanges.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.GroupLayout1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        Me.GroupLayout1.Controls.Add(Me.LabelSpNeurosurgeryMotorFindings, 0, 3)
        Me.GroupLayout1.Controls.Add(Me.SpNeurosurgeryMotorFindings, 0, 4)
        '
        'LabelSpNeurosurgeryMotorFindings
        '
        Me.LabelSpNeurosurgeryMotorFindings.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpNeurosurgeryMotorFindings.Appearance.Options.UseFont = True
        Me.LabelSpNeurosurgeryMotorFindings.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LabelSpNeurosurgeryMotorFindings.Appearance.Options.UseTextOptions = True
        Me.LabelSpNeurosurgeryMotorFindings.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpNeurosurgeryMotorFindings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpNeurosurgeryMotorFindings.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpNeurosurgeryMotorFindings.Name = "LabelSpNeurosurgeryMotorFindings"
        Me.LabelSpNeurosurgeryMotorFindings.Text = "Site-specific motor findings"
        Me.LabelSpNeurosurgeryMotorFindings.TabIndex = 4
        '
        'SpNeurosurgeryMotorFindings
        '
        Me.SpNeurosurgeryMotorFindings.Name = "SpNeurosurgeryMotorFindings"
        Me.SpNeurosurgeryMotorFindings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpNeurosurgeryMotorFindings.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpNeurosurgeryMotorFindings.Size = New System.Drawing.Size(500, 60)
        Me.SpNeurosurgeryMotorFindings.TabIndex = 5
        Me.SpNeurosurgeryMotorFindings.EditValue = Nothing
        Me.SpNeurosurgeryMotorFindings.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpNeurosurgeryMotorFindings.Properties.Appearance.Options.UseFont = True
        Me.SpNeurosurgeryMotorFindings.Properties.NullText = ""
        Me.SpNeurosurgeryMotorFindings.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.GroupLayout1.Controls.Add(Me.LabelSpNeurosurgerySensoryFindings, 1, 3)
        Me.GroupLayout1.Controls.Add(Me.SpNeurosurgerySensoryFindings, 1, 4)
        '
        'LabelSpNeurosurgerySensoryFindings
        '
        Me.LabelSpNeurosurgerySensoryFindings.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpNeurosurgerySensoryFindings.Appearance.Options.UseFont = True
        Me.LabelSpNeurosurgerySensoryFindings.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LabelSpNeurosurgerySensoryFindings.Appearance.Options.UseTextOptions = True
        Me.LabelSpNeurosurgerySensoryFindings.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpNeurosurgerySensoryFindings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpNeurosurgerySensoryFindings.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpNeurosurgerySensoryFindings.Name = "LabelSpNeurosurgerySensoryFindings"
        Me.LabelSpNeurosurgerySensoryFindings.Text = "Site-specific sensory findings"
        Me.LabelSpNeurosurgerySensoryFindings.TabIndex = 6
        '
        'SpNeurosurgerySensoryFindings
        '
        Me.SpNeurosurgerySensoryFindings.Name = "SpNeurosurgerySensoryFindings"
        Me.SpNeurosurgerySensoryFindings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpNeurosurgerySensoryFindings.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpNeurosurgerySensoryFindings.Size = New System.Drawing.Size(500, 60)
        Me.SpNeurosurgerySensoryFindings.TabIndex = 7
        Me.SpNeurosurgerySensoryFindings.EditValue = Nothing
        Me.SpNeurosurgerySensoryFindings.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpNeurosurgerySensoryFindings.Properties.Appearance.Options.UseFont = True
        Me.SpNeurosurgerySensoryFindings.Properties.NullText = ""
        Me.SpNeurosurgerySensoryFindings.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.GroupLayout1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        Me.GroupLayout1.Controls.Add(Me.LabelSpNeurosurgeryGaitFunction, 0, 5)
        Me.GroupLayout1.Controls.Add(Me.SpNeurosurgeryGaitFunction, 0, 6)
        Me.GroupLayout1.SetColumnSpan(Me.LabelSpNeurosurgeryGaitFunction, 2)
        Me.GroupLayout1.SetColumnSpan(Me.SpNeurosurgeryGaitFunction, 2)
        '
        'LabelSpNeurosurgeryGaitFunction
        '
        Me.LabelSpNeurosurgeryGaitFunction.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpNeurosurgeryGaitFunction.Appearance.Options.UseFont = True
        Me.LabelSpNeurosurgeryGaitFunction.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LabelSpNeurosurgeryGaitFunction.Appearance.Options.UseTextOptions = True
        Me.LabelSpNeurosurgeryGaitFunction.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpNeurosurgeryGaitFunction.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpNeurosurgeryGaitFunction.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpNeurosurgeryGaitFunction.Name = "LabelSpNeurosurgeryGaitFunction"
        Me.LabelSpNeurosurgeryGaitFunction.Text = "Gait / functional examination"
        Me.LabelSpNeurosurgeryGaitFunction.TabIndex = 8
        '
        'SpNeurosurgeryGaitFunction
        '
        Me.SpNeurosurgeryGaitFunction.Name = "SpNeurosurgeryGaitFunction"
        Me.SpNeurosurgeryGaitFunction.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpNeurosurgeryGaitFunction.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpNeurosurgeryGaitFunction.Size = New System.Drawing.Size(500, 60)
        Me.SpNeurosurgeryGaitFunction.TabIndex = 9
        Me.SpNeurosurgeryGaitFunction.EditValue = Nothing
        Me.SpNeurosurgeryGaitFunction.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpNeurosurgeryGaitFunction.Properties.Appearance.Options.UseFont = True
        Me.SpNeurosurgeryGaitFunction.Properties.NullText = ""
        Me.SpNeurosurgeryGaitFunction.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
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
        '
        'GroupTitle2
        '
        Me.GroupTitle2.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.GroupTitle2.Appearance.Options.UseFont = True
        Me.GroupTitle2.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.GroupTitle2.Appearance.Options.UseTextOptions = True
        Me.GroupTitle2.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.GroupTitle2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupTitle2.Margin = New System.Windows.Forms.Padding(6, 8, 6, 8)
        Me.GroupTitle2.Name = "GroupTitle2"
        Me.GroupTitle2.Text = "Imaging and surgical review"
        Me.GroupLayout2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        Me.GroupLayout2.Controls.Add(Me.LabelSpNeurosurgeryImagingReview, 0, 1)
        Me.GroupLayout2.Controls.Add(Me.SpNeurosurgeryImagingReview, 0, 2)
        '
        'LabelSpNeurosurgeryImagingReview
        '
        Me.LabelSpNeurosurgeryImagingReview.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpNeurosurgeryImagingReview.Appearance.Options.UseFont = True
        Me.LabelSpNeurosurgeryImagingReview.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LabelSpNeurosurgeryImagingReview.Appearance.Options.UseTextOptions = True
        Me.LabelSpNeurosurgeryImagingReview.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpNeurosurgeryImagingReview.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpNeurosurgeryImagingReview.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpNeurosurgeryImagingReview.Name = "LabelSpNeurosurgeryImagingReview"
        Me.LabelSpNeurosurgeryImagingReview.Text = "Neurosurgical imaging review"
        Me.LabelSpNeurosurgeryImagingReview.TabIndex = 0
        '
        'SpNeurosurgeryImagingReview
        '
        Me.SpNeurosurgeryImagingReview.Name = "SpNeurosurgeryImagingReview"
        Me.SpNeurosurgeryImagingReview.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpNeurosurgeryImagingReview.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpNeurosurgeryImagingReview.Size = New System.Drawing.Size(500, 60)
        Me.SpNeurosurgeryImagingReview.TabIndex = 1
        Me.SpNeurosurgeryImagingReview.EditValue = Nothing
        Me.SpNeurosurgeryImagingReview.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpNeurosurgeryImagingReview.Properties.Appearance.Options.UseFont = True
        Me.SpNeurosurgeryImagingReview.Properties.NullText = ""
        Me.SpNeurosurgeryImagingReview.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.GroupLayout2.Controls.Add(Me.LabelSpNeurosurgeryProcedureDiscussion, 1, 1)
        Me.GroupLayout2.Controls.Add(Me.SpNeurosurgeryProcedureDiscussion, 1, 2)
        '
        'LabelSpNeurosurgeryProcedureDiscussion
        '
        Me.LabelSpNeurosurgeryProcedureDiscussion.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpNeurosurgeryProcedureDiscussion.Appearance.Options.UseFont = True
        Me.LabelSpNeurosurgeryProcedureDiscussion.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LabelSpNeurosurgeryProcedureDiscussion.Appearance.Options.UseTextOptions = True
        Me.LabelSpNeurosurgeryProcedureDiscussion.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpNeurosurgeryProcedureDiscussion.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpNeurosurgeryProcedureDiscussion.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpNeurosurgeryProcedureDiscussion.Name = "LabelSpNeurosurgeryProcedureDiscussion"
        Me.LabelSpNeurosurgeryProcedureDiscussion.Text = "Procedure / alternatives discussion"
        Me.LabelSpNeurosurgeryProcedureDiscussion.TabIndex = 2
        '
        'SpNeurosurgeryProcedureDiscussion
        '
        Me.SpNeurosurgeryProcedureDiscussion.Name = "SpNeurosurgeryProcedureDiscussion"
        Me.SpNeurosurgeryProcedureDiscussion.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpNeurosurgeryProcedureDiscussion.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpNeurosurgeryProcedureDiscussion.Size = New System.Drawing.Size(500, 60)
        Me.SpNeurosurgeryProcedureDiscussion.TabIndex = 3
        Me.SpNeurosurgeryProcedureDiscussion.EditValue = Nothing
        Me.SpNeurosurgeryProcedureDiscussion.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpNeurosurgeryProcedureDiscussion.Properties.Appearance.Options.UseFont = True
        Me.SpNeurosurgeryProcedureDiscussion.Properties.NullText = ""
        Me.SpNeurosurgeryProcedureDiscussion.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.GroupLayout2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        Me.GroupLayout2.Controls.Add(Me.LabelSpNeurosurgeryPerioperativeConcerns, 0, 3)
        Me.GroupLayout2.Controls.Add(Me.SpNeurosurgeryPerioperativeConcerns, 0, 4)
        '
        'LabelSpNeurosurgeryPerioperativeConcerns
        '
        Me.LabelSpNeurosurgeryPerioperativeConcerns.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpNeurosurgeryPerioperativeConcerns.Appearance.Options.UseFont = True
        Me.LabelSpNeurosurgeryPerioperativeConcerns.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LabelSpNeurosurgeryPerioperativeConcerns.Appearance.Options.UseTextOptions = True
        Me.LabelSpNeurosurgeryPerioperativeConcerns.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpNeurosurgeryPerioperativeConcerns.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpNeurosurgeryPerioperativeConcerns.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpNeurosurgeryPerioperativeConcerns.Name = "LabelSpNeurosurgeryPerioperativeConcerns"
        Me.LabelSpNeurosurgeryPerioperativeConcerns.Text = "Neurosurgical perioperative concerns"
        Me.LabelSpNeurosurgeryPerioperativeConcerns.TabIndex = 4
        '
        'SpNeurosurgeryPerioperativeConcerns
        '
        Me.SpNeurosurgeryPerioperativeConcerns.Name = "SpNeurosurgeryPerioperativeConcerns"
        Me.SpNeurosurgeryPerioperativeConcerns.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpNeurosurgeryPerioperativeConcerns.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpNeurosurgeryPerioperativeConcerns.Size = New System.Drawing.Size(500, 60)
        Me.SpNeurosurgeryPerioperativeConcerns.TabIndex = 5
        Me.SpNeurosurgeryPerioperativeConcerns.EditValue = Nothing
        Me.SpNeurosurgeryPerioperativeConcerns.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpNeurosurgeryPerioperativeConcerns.Properties.Appearance.Options.UseFont = True
        Me.SpNeurosurgeryPerioperativeConcerns.Properties.NullText = ""
        Me.SpNeurosurgeryPerioperativeConcerns.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.GroupLayout2.Controls.Add(Me.LabelSpNeurosurgeryReviewDate, 1, 3)
        Me.GroupLayout2.Controls.Add(Me.SpNeurosurgeryReviewDate, 1, 4)
        '
        'LabelSpNeurosurgeryReviewDate
        '
        Me.LabelSpNeurosurgeryReviewDate.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpNeurosurgeryReviewDate.Appearance.Options.UseFont = True
        Me.LabelSpNeurosurgeryReviewDate.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LabelSpNeurosurgeryReviewDate.Appearance.Options.UseTextOptions = True
        Me.LabelSpNeurosurgeryReviewDate.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpNeurosurgeryReviewDate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpNeurosurgeryReviewDate.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpNeurosurgeryReviewDate.Name = "LabelSpNeurosurgeryReviewDate"
        Me.LabelSpNeurosurgeryReviewDate.Text = "Neurosurgery review date"
        Me.LabelSpNeurosurgeryReviewDate.TabIndex = 6
        '
        'SpNeurosurgeryReviewDate
        '
        Me.SpNeurosurgeryReviewDate.Name = "SpNeurosurgeryReviewDate"
        Me.SpNeurosurgeryReviewDate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpNeurosurgeryReviewDate.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpNeurosurgeryReviewDate.Size = New System.Drawing.Size(500, 28)
        Me.SpNeurosurgeryReviewDate.TabIndex = 7
        Me.SpNeurosurgeryReviewDate.EditValue = Nothing
        Me.SpNeurosurgeryReviewDate.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpNeurosurgeryReviewDate.Properties.Appearance.Options.UseFont = True
        Me.SpNeurosurgeryReviewDate.Properties.NullText = ""
        Me.SpNeurosurgeryReviewDate.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.SpNeurosurgeryReviewDateClearButton = New DevExpress.XtraEditors.Controls.EditorButton(CType(2, DevExpress.XtraEditors.Controls.ButtonPredefines))
        Me.SpNeurosurgeryReviewDateClearButton.ToolTip = "Clear value"
        Me.SpNeurosurgeryReviewDate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), Me.SpNeurosurgeryReviewDateClearButton})
        Me.SpNeurosurgeryReviewDate.Properties.Mask.EditMask = "yyyy-MM-dd"
        Me.SpNeurosurgeryReviewDate.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.SpNeurosurgeryReviewDate.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        '
        'UcSpecialtyNeurosurgery
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.AutoSize = False
        Me.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.Name = "UcSpecialtyNeurosurgery"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Size = New System.Drawing.Size(1100, 620)
        Me.Controls.Add(Me.SpecialtyLayout)
        CType(Me.SpNeurosurgeryProblemRegion.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpNeurosurgeryFocalSymptoms.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpNeurosurgeryDeficitOnsetDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpNeurosurgeryDeficitOnsetDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpNeurosurgeryFocusedExamination.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpNeurosurgeryPupilFindings.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpNeurosurgerySpinalLevel.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpNeurosurgeryBladderBowelChanges.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpNeurosurgeryMotorFindings.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpNeurosurgerySensoryFindings.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpNeurosurgeryGaitFunction.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpNeurosurgeryImagingReview.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpNeurosurgeryProcedureDiscussion.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpNeurosurgeryPerioperativeConcerns.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpNeurosurgeryReviewDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpNeurosurgeryReviewDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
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

    Friend WithEvents SpecialtyLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents GroupLayout0 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents GroupTitle0 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelSpNeurosurgeryProblemRegion As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpNeurosurgeryProblemRegion As DevExpress.XtraEditors.ComboBoxEdit
    Friend SpNeurosurgeryProblemRegionClearButton As DevExpress.XtraEditors.Controls.EditorButton
    Friend WithEvents LabelSpNeurosurgeryFocalSymptoms As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpNeurosurgeryFocalSymptoms As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpNeurosurgeryDeficitOnsetDate As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpNeurosurgeryDeficitOnsetDate As DevExpress.XtraEditors.DateEdit
    Friend SpNeurosurgeryDeficitOnsetDateClearButton As DevExpress.XtraEditors.Controls.EditorButton
    Friend WithEvents LabelSpNeurosurgeryFocusedExamination As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpNeurosurgeryFocusedExamination As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpNeurosurgeryPupilFindings As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpNeurosurgeryPupilFindings As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents GroupLayout1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents GroupTitle1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelSpNeurosurgerySpinalLevel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpNeurosurgerySpinalLevel As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpNeurosurgeryBladderBowelChanges As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpNeurosurgeryBladderBowelChanges As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpNeurosurgeryMotorFindings As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpNeurosurgeryMotorFindings As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpNeurosurgerySensoryFindings As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpNeurosurgerySensoryFindings As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpNeurosurgeryGaitFunction As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpNeurosurgeryGaitFunction As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents GroupLayout2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents GroupTitle2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelSpNeurosurgeryImagingReview As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpNeurosurgeryImagingReview As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpNeurosurgeryProcedureDiscussion As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpNeurosurgeryProcedureDiscussion As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpNeurosurgeryPerioperativeConcerns As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpNeurosurgeryPerioperativeConcerns As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpNeurosurgeryReviewDate As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpNeurosurgeryReviewDate As DevExpress.XtraEditors.DateEdit
    Friend SpNeurosurgeryReviewDateClearButton As DevExpress.XtraEditors.Controls.EditorButton
End Class
