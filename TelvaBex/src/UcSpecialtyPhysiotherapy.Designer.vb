<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class UcSpecialtyPhysiotherapy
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
        Me.LabelSpPhysiotherapyReferralReason = New DevExpress.XtraEditors.LabelControl()
        Me.SpPhysiotherapyReferralReason = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpPhysiotherapyTargetActivity = New DevExpress.XtraEditors.LabelControl()
        Me.SpPhysiotherapyTargetActivity = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpPhysiotherapyPatientGoals = New DevExpress.XtraEditors.LabelControl()
        Me.SpPhysiotherapyPatientGoals = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpPhysiotherapyPrecautions = New DevExpress.XtraEditors.LabelControl()
        Me.SpPhysiotherapyPrecautions = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpPhysiotherapyMobilityAid = New DevExpress.XtraEditors.LabelControl()
        Me.SpPhysiotherapyMobilityAid = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.GroupLayout1 = New System.Windows.Forms.TableLayoutPanel()
        Me.GroupTitle1 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelSpPhysiotherapyMovementAssessed = New DevExpress.XtraEditors.LabelControl()
        Me.SpPhysiotherapyMovementAssessed = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpPhysiotherapyRangeOfMotionDegrees = New DevExpress.XtraEditors.LabelControl()
        Me.SpPhysiotherapyRangeOfMotionDegrees = New DevExpress.XtraEditors.SpinEdit()
        Me.LabelSpPhysiotherapyLaterality = New DevExpress.XtraEditors.LabelControl()
        Me.SpPhysiotherapyLaterality = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelSpPhysiotherapyMusclePerformance = New DevExpress.XtraEditors.LabelControl()
        Me.SpPhysiotherapyMusclePerformance = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpPhysiotherapyBalanceTransfers = New DevExpress.XtraEditors.LabelControl()
        Me.SpPhysiotherapyBalanceTransfers = New DevExpress.XtraEditors.MemoEdit()
        Me.GroupLayout2 = New System.Windows.Forms.TableLayoutPanel()
        Me.GroupTitle2 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelSpPhysiotherapyWalkingDistanceM = New DevExpress.XtraEditors.LabelControl()
        Me.SpPhysiotherapyWalkingDistanceM = New DevExpress.XtraEditors.SpinEdit()
        Me.LabelSpPhysiotherapySessionMinutes = New DevExpress.XtraEditors.LabelControl()
        Me.SpPhysiotherapySessionMinutes = New DevExpress.XtraEditors.SpinEdit()
        Me.LabelSpPhysiotherapyInterventionsDelivered = New DevExpress.XtraEditors.LabelControl()
        Me.SpPhysiotherapyInterventionsDelivered = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpPhysiotherapyResponseHomeProgramme = New DevExpress.XtraEditors.LabelControl()
        Me.SpPhysiotherapyResponseHomeProgramme = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpPhysiotherapyReviewDate = New DevExpress.XtraEditors.LabelControl()
        Me.SpPhysiotherapyReviewDate = New DevExpress.XtraEditors.DateEdit()
        CType(Me.SpPhysiotherapyReferralReason.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpPhysiotherapyTargetActivity.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpPhysiotherapyPatientGoals.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpPhysiotherapyPrecautions.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpPhysiotherapyMobilityAid.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpPhysiotherapyMovementAssessed.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpPhysiotherapyRangeOfMotionDegrees.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpPhysiotherapyLaterality.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpPhysiotherapyMusclePerformance.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpPhysiotherapyBalanceTransfers.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpPhysiotherapyWalkingDistanceM.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpPhysiotherapySessionMinutes.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpPhysiotherapyInterventionsDelivered.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpPhysiotherapyResponseHomeProgramme.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpPhysiotherapyReviewDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpPhysiotherapyReviewDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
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
        '
        'GroupTitle0
        '
        Me.GroupLayout0.Controls.Add(Me.GroupTitle0, 0, 0)
        Me.GroupLayout0.SetColumnSpan(Me.GroupTitle0, 2)
        Me.GroupTitle0.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.GroupTitle0.Appearance.Options.UseFont = True
        Me.GroupTitle0.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.GroupTitle0.Appearance.Options.UseTextOptions = True
        Me.GroupTitle0.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.GroupTitle0.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupTitle0.Margin = New System.Windows.Forms.Padding(6, 8, 6, 8)
        Me.GroupTitle0.Name = "GroupTitle0"
        Me.GroupTitle0.Text = "Physiotherapy - Referral and rehabilitation goals"
        Me.GroupLayout0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        '
        'LabelSpPhysiotherapyReferralReason
        '
        Me.GroupLayout0.Controls.Add(Me.LabelSpPhysiotherapyReferralReason, 0, 1)
        Me.GroupLayout0.Controls.Add(Me.SpPhysiotherapyReferralReason, 0, 2)
        Me.LabelSpPhysiotherapyReferralReason.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpPhysiotherapyReferralReason.Appearance.Options.UseFont = True
        Me.LabelSpPhysiotherapyReferralReason.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpPhysiotherapyReferralReason.Appearance.Options.UseTextOptions = True
        Me.LabelSpPhysiotherapyReferralReason.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpPhysiotherapyReferralReason.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpPhysiotherapyReferralReason.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpPhysiotherapyReferralReason.Name = "LabelSpPhysiotherapyReferralReason"
        Me.LabelSpPhysiotherapyReferralReason.Text = "Reason for physiotherapy referral"
        Me.LabelSpPhysiotherapyReferralReason.TabIndex = 0
        '
        'SpPhysiotherapyReferralReason
        '
        Me.SpPhysiotherapyReferralReason.Name = "SpPhysiotherapyReferralReason"
        Me.SpPhysiotherapyReferralReason.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpPhysiotherapyReferralReason.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpPhysiotherapyReferralReason.Size = New System.Drawing.Size(500, 60)
        Me.SpPhysiotherapyReferralReason.TabIndex = 1
        Me.SpPhysiotherapyReferralReason.EditValue = Nothing
        Me.SpPhysiotherapyReferralReason.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpPhysiotherapyReferralReason.Properties.Appearance.Options.UseFont = True
        Me.SpPhysiotherapyReferralReason.Properties.NullText = ""
        Me.SpPhysiotherapyReferralReason.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        '
        'LabelSpPhysiotherapyTargetActivity
        '
        Me.GroupLayout0.Controls.Add(Me.LabelSpPhysiotherapyTargetActivity, 1, 1)
        Me.GroupLayout0.Controls.Add(Me.SpPhysiotherapyTargetActivity, 1, 2)
        Me.LabelSpPhysiotherapyTargetActivity.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpPhysiotherapyTargetActivity.Appearance.Options.UseFont = True
        Me.LabelSpPhysiotherapyTargetActivity.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpPhysiotherapyTargetActivity.Appearance.Options.UseTextOptions = True
        Me.LabelSpPhysiotherapyTargetActivity.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpPhysiotherapyTargetActivity.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpPhysiotherapyTargetActivity.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpPhysiotherapyTargetActivity.Name = "LabelSpPhysiotherapyTargetActivity"
        Me.LabelSpPhysiotherapyTargetActivity.Text = "Activity limited / baseline ability"
        Me.LabelSpPhysiotherapyTargetActivity.TabIndex = 2
        '
        'SpPhysiotherapyTargetActivity
        '
        Me.SpPhysiotherapyTargetActivity.Name = "SpPhysiotherapyTargetActivity"
        Me.SpPhysiotherapyTargetActivity.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpPhysiotherapyTargetActivity.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpPhysiotherapyTargetActivity.Size = New System.Drawing.Size(500, 60)
        Me.SpPhysiotherapyTargetActivity.TabIndex = 3
        Me.SpPhysiotherapyTargetActivity.EditValue = Nothing
        Me.SpPhysiotherapyTargetActivity.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpPhysiotherapyTargetActivity.Properties.Appearance.Options.UseFont = True
        Me.SpPhysiotherapyTargetActivity.Properties.NullText = ""
        Me.SpPhysiotherapyTargetActivity.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        '
        'LabelSpPhysiotherapyPatientGoals
        '
        Me.GroupLayout0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        Me.GroupLayout0.Controls.Add(Me.LabelSpPhysiotherapyPatientGoals, 0, 3)
        Me.GroupLayout0.Controls.Add(Me.SpPhysiotherapyPatientGoals, 0, 4)
        Me.LabelSpPhysiotherapyPatientGoals.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpPhysiotherapyPatientGoals.Appearance.Options.UseFont = True
        Me.LabelSpPhysiotherapyPatientGoals.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpPhysiotherapyPatientGoals.Appearance.Options.UseTextOptions = True
        Me.LabelSpPhysiotherapyPatientGoals.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpPhysiotherapyPatientGoals.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpPhysiotherapyPatientGoals.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpPhysiotherapyPatientGoals.Name = "LabelSpPhysiotherapyPatientGoals"
        Me.LabelSpPhysiotherapyPatientGoals.Text = "Patient rehabilitation goals"
        Me.LabelSpPhysiotherapyPatientGoals.TabIndex = 4
        '
        'SpPhysiotherapyPatientGoals
        '
        Me.SpPhysiotherapyPatientGoals.Name = "SpPhysiotherapyPatientGoals"
        Me.SpPhysiotherapyPatientGoals.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpPhysiotherapyPatientGoals.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpPhysiotherapyPatientGoals.Size = New System.Drawing.Size(500, 60)
        Me.SpPhysiotherapyPatientGoals.TabIndex = 5
        Me.SpPhysiotherapyPatientGoals.EditValue = Nothing
        Me.SpPhysiotherapyPatientGoals.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpPhysiotherapyPatientGoals.Properties.Appearance.Options.UseFont = True
        Me.SpPhysiotherapyPatientGoals.Properties.NullText = ""
        Me.SpPhysiotherapyPatientGoals.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        '
        'LabelSpPhysiotherapyPrecautions
        '
        Me.GroupLayout0.Controls.Add(Me.LabelSpPhysiotherapyPrecautions, 1, 3)
        Me.GroupLayout0.Controls.Add(Me.SpPhysiotherapyPrecautions, 1, 4)
        Me.LabelSpPhysiotherapyPrecautions.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpPhysiotherapyPrecautions.Appearance.Options.UseFont = True
        Me.LabelSpPhysiotherapyPrecautions.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpPhysiotherapyPrecautions.Appearance.Options.UseTextOptions = True
        Me.LabelSpPhysiotherapyPrecautions.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpPhysiotherapyPrecautions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpPhysiotherapyPrecautions.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpPhysiotherapyPrecautions.Name = "LabelSpPhysiotherapyPrecautions"
        Me.LabelSpPhysiotherapyPrecautions.Text = "Documented precautions / restrictions"
        Me.LabelSpPhysiotherapyPrecautions.TabIndex = 6
        '
        'SpPhysiotherapyPrecautions
        '
        Me.SpPhysiotherapyPrecautions.Name = "SpPhysiotherapyPrecautions"
        Me.SpPhysiotherapyPrecautions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpPhysiotherapyPrecautions.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpPhysiotherapyPrecautions.Size = New System.Drawing.Size(500, 60)
        Me.SpPhysiotherapyPrecautions.TabIndex = 7
        Me.SpPhysiotherapyPrecautions.EditValue = Nothing
        Me.SpPhysiotherapyPrecautions.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpPhysiotherapyPrecautions.Properties.Appearance.Options.UseFont = True
        Me.SpPhysiotherapyPrecautions.Properties.NullText = ""
        Me.SpPhysiotherapyPrecautions.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        '
        'LabelSpPhysiotherapyMobilityAid
        '
        Me.GroupLayout0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 36.0!))
        Me.GroupLayout0.Controls.Add(Me.LabelSpPhysiotherapyMobilityAid, 0, 5)
        Me.GroupLayout0.Controls.Add(Me.SpPhysiotherapyMobilityAid, 0, 6)
        Me.GroupLayout0.SetColumnSpan(Me.LabelSpPhysiotherapyMobilityAid, 2)
        Me.GroupLayout0.SetColumnSpan(Me.SpPhysiotherapyMobilityAid, 2)
        Me.LabelSpPhysiotherapyMobilityAid.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpPhysiotherapyMobilityAid.Appearance.Options.UseFont = True
        Me.LabelSpPhysiotherapyMobilityAid.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpPhysiotherapyMobilityAid.Appearance.Options.UseTextOptions = True
        Me.LabelSpPhysiotherapyMobilityAid.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpPhysiotherapyMobilityAid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpPhysiotherapyMobilityAid.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpPhysiotherapyMobilityAid.Name = "LabelSpPhysiotherapyMobilityAid"
        Me.LabelSpPhysiotherapyMobilityAid.Text = "Mobility aid used"
        Me.LabelSpPhysiotherapyMobilityAid.TabIndex = 8
        '
        'SpPhysiotherapyMobilityAid
        '
        Me.SpPhysiotherapyMobilityAid.Name = "SpPhysiotherapyMobilityAid"
        Me.SpPhysiotherapyMobilityAid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpPhysiotherapyMobilityAid.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpPhysiotherapyMobilityAid.Size = New System.Drawing.Size(500, 28)
        Me.SpPhysiotherapyMobilityAid.TabIndex = 9
        Me.SpPhysiotherapyMobilityAid.EditValue = Nothing
        Me.SpPhysiotherapyMobilityAid.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpPhysiotherapyMobilityAid.Properties.Appearance.Options.UseFont = True
        Me.SpPhysiotherapyMobilityAid.Properties.NullText = ""
        Me.SpPhysiotherapyMobilityAid.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.SpPhysiotherapyMobilityAid.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(CType((DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), DevExpress.XtraEditors.Controls.ButtonPredefines)), New DevExpress.XtraEditors.Controls.EditorButton(CType((DevExpress.XtraEditors.Controls.ButtonPredefines.Clear), DevExpress.XtraEditors.Controls.ButtonPredefines))})
        Me.SpPhysiotherapyMobilityAid.Properties.Buttons(1).ToolTip = "Clear value"
        Me.SpPhysiotherapyMobilityAid.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.SpPhysiotherapyMobilityAid.Properties.Items.AddRange(New Object() {"None", "Cane", "Crutches", "Walker", "Wheelchair", "Other"})
        '
        'GroupLayout1
        '
        Me.SpecialtyLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.SpecialtyLayout.Controls.Add(Me.GroupLayout1, 0, 1)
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
        '
        'GroupTitle1
        '
        Me.GroupLayout1.Controls.Add(Me.GroupTitle1, 0, 0)
        Me.GroupLayout1.SetColumnSpan(Me.GroupTitle1, 2)
        Me.GroupTitle1.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.GroupTitle1.Appearance.Options.UseFont = True
        Me.GroupTitle1.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.GroupTitle1.Appearance.Options.UseTextOptions = True
        Me.GroupTitle1.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.GroupTitle1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupTitle1.Margin = New System.Windows.Forms.Padding(6, 8, 6, 8)
        Me.GroupTitle1.Name = "GroupTitle1"
        Me.GroupTitle1.Text = "Movement and functional examination"
        Me.GroupLayout1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        '
        'LabelSpPhysiotherapyMovementAssessed
        '
        Me.GroupLayout1.Controls.Add(Me.LabelSpPhysiotherapyMovementAssessed, 0, 1)
        Me.GroupLayout1.Controls.Add(Me.SpPhysiotherapyMovementAssessed, 0, 2)
        Me.LabelSpPhysiotherapyMovementAssessed.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpPhysiotherapyMovementAssessed.Appearance.Options.UseFont = True
        Me.LabelSpPhysiotherapyMovementAssessed.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpPhysiotherapyMovementAssessed.Appearance.Options.UseTextOptions = True
        Me.LabelSpPhysiotherapyMovementAssessed.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpPhysiotherapyMovementAssessed.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpPhysiotherapyMovementAssessed.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpPhysiotherapyMovementAssessed.Name = "LabelSpPhysiotherapyMovementAssessed"
        Me.LabelSpPhysiotherapyMovementAssessed.Text = "Joint / movement being assessed"
        Me.LabelSpPhysiotherapyMovementAssessed.TabIndex = 0
        '
        'SpPhysiotherapyMovementAssessed
        '
        Me.SpPhysiotherapyMovementAssessed.Name = "SpPhysiotherapyMovementAssessed"
        Me.SpPhysiotherapyMovementAssessed.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpPhysiotherapyMovementAssessed.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpPhysiotherapyMovementAssessed.Size = New System.Drawing.Size(500, 60)
        Me.SpPhysiotherapyMovementAssessed.TabIndex = 1
        Me.SpPhysiotherapyMovementAssessed.EditValue = Nothing
        Me.SpPhysiotherapyMovementAssessed.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpPhysiotherapyMovementAssessed.Properties.Appearance.Options.UseFont = True
        Me.SpPhysiotherapyMovementAssessed.Properties.NullText = ""
        Me.SpPhysiotherapyMovementAssessed.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        '
        'LabelSpPhysiotherapyRangeOfMotionDegrees
        '
        Me.GroupLayout1.Controls.Add(Me.LabelSpPhysiotherapyRangeOfMotionDegrees, 1, 1)
        Me.GroupLayout1.Controls.Add(Me.SpPhysiotherapyRangeOfMotionDegrees, 1, 2)
        Me.LabelSpPhysiotherapyRangeOfMotionDegrees.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpPhysiotherapyRangeOfMotionDegrees.Appearance.Options.UseFont = True
        Me.LabelSpPhysiotherapyRangeOfMotionDegrees.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpPhysiotherapyRangeOfMotionDegrees.Appearance.Options.UseTextOptions = True
        Me.LabelSpPhysiotherapyRangeOfMotionDegrees.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpPhysiotherapyRangeOfMotionDegrees.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpPhysiotherapyRangeOfMotionDegrees.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpPhysiotherapyRangeOfMotionDegrees.Name = "LabelSpPhysiotherapyRangeOfMotionDegrees"
        Me.LabelSpPhysiotherapyRangeOfMotionDegrees.Text = "Measured movement (degrees)"
        Me.LabelSpPhysiotherapyRangeOfMotionDegrees.TabIndex = 2
        '
        'SpPhysiotherapyRangeOfMotionDegrees
        '
        Me.SpPhysiotherapyRangeOfMotionDegrees.Name = "SpPhysiotherapyRangeOfMotionDegrees"
        Me.SpPhysiotherapyRangeOfMotionDegrees.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpPhysiotherapyRangeOfMotionDegrees.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpPhysiotherapyRangeOfMotionDegrees.Size = New System.Drawing.Size(500, 28)
        Me.SpPhysiotherapyRangeOfMotionDegrees.TabIndex = 3
        Me.SpPhysiotherapyRangeOfMotionDegrees.EditValue = Nothing
        Me.SpPhysiotherapyRangeOfMotionDegrees.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpPhysiotherapyRangeOfMotionDegrees.Properties.Appearance.Options.UseFont = True
        Me.SpPhysiotherapyRangeOfMotionDegrees.Properties.NullText = ""
        Me.SpPhysiotherapyRangeOfMotionDegrees.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.SpPhysiotherapyRangeOfMotionDegrees.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(CType((DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), DevExpress.XtraEditors.Controls.ButtonPredefines)), New DevExpress.XtraEditors.Controls.EditorButton(CType((DevExpress.XtraEditors.Controls.ButtonPredefines.Clear), DevExpress.XtraEditors.Controls.ButtonPredefines))})
        Me.SpPhysiotherapyRangeOfMotionDegrees.Properties.Buttons(1).ToolTip = "Clear value"
        Me.SpPhysiotherapyRangeOfMotionDegrees.Properties.IsFloatValue = True
        Me.SpPhysiotherapyRangeOfMotionDegrees.Properties.Mask.EditMask = "0.##"
        Me.SpPhysiotherapyRangeOfMotionDegrees.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.SpPhysiotherapyRangeOfMotionDegrees.Properties.MinValue = New Decimal(New Integer() {360, 0, 0, -2147483648})
        Me.SpPhysiotherapyRangeOfMotionDegrees.Properties.MaxValue = New Decimal(New Integer() {360, 0, 0, 0})
        '
        'LabelSpPhysiotherapyLaterality
        '
        Me.GroupLayout1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        Me.GroupLayout1.Controls.Add(Me.LabelSpPhysiotherapyLaterality, 0, 3)
        Me.GroupLayout1.Controls.Add(Me.SpPhysiotherapyLaterality, 0, 4)
        Me.LabelSpPhysiotherapyLaterality.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpPhysiotherapyLaterality.Appearance.Options.UseFont = True
        Me.LabelSpPhysiotherapyLaterality.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpPhysiotherapyLaterality.Appearance.Options.UseTextOptions = True
        Me.LabelSpPhysiotherapyLaterality.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpPhysiotherapyLaterality.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpPhysiotherapyLaterality.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpPhysiotherapyLaterality.Name = "LabelSpPhysiotherapyLaterality"
        Me.LabelSpPhysiotherapyLaterality.Text = "Assessed side"
        Me.LabelSpPhysiotherapyLaterality.TabIndex = 4
        '
        'SpPhysiotherapyLaterality
        '
        Me.SpPhysiotherapyLaterality.Name = "SpPhysiotherapyLaterality"
        Me.SpPhysiotherapyLaterality.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpPhysiotherapyLaterality.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpPhysiotherapyLaterality.Size = New System.Drawing.Size(500, 28)
        Me.SpPhysiotherapyLaterality.TabIndex = 5
        Me.SpPhysiotherapyLaterality.EditValue = Nothing
        Me.SpPhysiotherapyLaterality.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpPhysiotherapyLaterality.Properties.Appearance.Options.UseFont = True
        Me.SpPhysiotherapyLaterality.Properties.NullText = ""
        Me.SpPhysiotherapyLaterality.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.SpPhysiotherapyLaterality.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(CType((DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), DevExpress.XtraEditors.Controls.ButtonPredefines)), New DevExpress.XtraEditors.Controls.EditorButton(CType((DevExpress.XtraEditors.Controls.ButtonPredefines.Clear), DevExpress.XtraEditors.Controls.ButtonPredefines))})
        Me.SpPhysiotherapyLaterality.Properties.Buttons(1).ToolTip = "Clear value"
        Me.SpPhysiotherapyLaterality.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.SpPhysiotherapyLaterality.Properties.Items.AddRange(New Object() {"Right", "Left", "Bilateral", "Midline", "Not applicable"})
        '
        'LabelSpPhysiotherapyMusclePerformance
        '
        Me.GroupLayout1.Controls.Add(Me.LabelSpPhysiotherapyMusclePerformance, 1, 3)
        Me.GroupLayout1.Controls.Add(Me.SpPhysiotherapyMusclePerformance, 1, 4)
        Me.LabelSpPhysiotherapyMusclePerformance.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpPhysiotherapyMusclePerformance.Appearance.Options.UseFont = True
        Me.LabelSpPhysiotherapyMusclePerformance.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpPhysiotherapyMusclePerformance.Appearance.Options.UseTextOptions = True
        Me.LabelSpPhysiotherapyMusclePerformance.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpPhysiotherapyMusclePerformance.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpPhysiotherapyMusclePerformance.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpPhysiotherapyMusclePerformance.Name = "LabelSpPhysiotherapyMusclePerformance"
        Me.LabelSpPhysiotherapyMusclePerformance.Text = "Muscle performance findings"
        Me.LabelSpPhysiotherapyMusclePerformance.TabIndex = 6
        '
        'SpPhysiotherapyMusclePerformance
        '
        Me.SpPhysiotherapyMusclePerformance.Name = "SpPhysiotherapyMusclePerformance"
        Me.SpPhysiotherapyMusclePerformance.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpPhysiotherapyMusclePerformance.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpPhysiotherapyMusclePerformance.Size = New System.Drawing.Size(500, 60)
        Me.SpPhysiotherapyMusclePerformance.TabIndex = 7
        Me.SpPhysiotherapyMusclePerformance.EditValue = Nothing
        Me.SpPhysiotherapyMusclePerformance.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpPhysiotherapyMusclePerformance.Properties.Appearance.Options.UseFont = True
        Me.SpPhysiotherapyMusclePerformance.Properties.NullText = ""
        Me.SpPhysiotherapyMusclePerformance.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        '
        'LabelSpPhysiotherapyBalanceTransfers
        '
        Me.GroupLayout1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        Me.GroupLayout1.Controls.Add(Me.LabelSpPhysiotherapyBalanceTransfers, 0, 5)
        Me.GroupLayout1.Controls.Add(Me.SpPhysiotherapyBalanceTransfers, 0, 6)
        Me.GroupLayout1.SetColumnSpan(Me.LabelSpPhysiotherapyBalanceTransfers, 2)
        Me.GroupLayout1.SetColumnSpan(Me.SpPhysiotherapyBalanceTransfers, 2)
        Me.LabelSpPhysiotherapyBalanceTransfers.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpPhysiotherapyBalanceTransfers.Appearance.Options.UseFont = True
        Me.LabelSpPhysiotherapyBalanceTransfers.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpPhysiotherapyBalanceTransfers.Appearance.Options.UseTextOptions = True
        Me.LabelSpPhysiotherapyBalanceTransfers.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpPhysiotherapyBalanceTransfers.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpPhysiotherapyBalanceTransfers.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpPhysiotherapyBalanceTransfers.Name = "LabelSpPhysiotherapyBalanceTransfers"
        Me.LabelSpPhysiotherapyBalanceTransfers.Text = "Balance / transfer performance"
        Me.LabelSpPhysiotherapyBalanceTransfers.TabIndex = 8
        '
        'SpPhysiotherapyBalanceTransfers
        '
        Me.SpPhysiotherapyBalanceTransfers.Name = "SpPhysiotherapyBalanceTransfers"
        Me.SpPhysiotherapyBalanceTransfers.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpPhysiotherapyBalanceTransfers.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpPhysiotherapyBalanceTransfers.Size = New System.Drawing.Size(500, 60)
        Me.SpPhysiotherapyBalanceTransfers.TabIndex = 9
        Me.SpPhysiotherapyBalanceTransfers.EditValue = Nothing
        Me.SpPhysiotherapyBalanceTransfers.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpPhysiotherapyBalanceTransfers.Properties.Appearance.Options.UseFont = True
        Me.SpPhysiotherapyBalanceTransfers.Properties.NullText = ""
        Me.SpPhysiotherapyBalanceTransfers.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        '
        'GroupLayout2
        '
        Me.SpecialtyLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.SpecialtyLayout.Controls.Add(Me.GroupLayout2, 0, 2)
        Me.GroupLayout2.AutoSize = True
        Me.GroupLayout2.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.GroupLayout2.ColumnCount = 2
        Me.GroupLayout2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.GroupLayout2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.GroupLayout2.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupLayout2.GrowStyle = System.Windows.Forms.TableLayoutPanelGrowStyle.FixedSize
        Me.GroupLayout2.Margin = New System.Windows.Forms.Padding(0, 0, 0, 12)
        Me.GroupLayout2.Name = "GroupLayout2"
        Me.GroupLayout2.RowCount = 7
        Me.GroupLayout2.TabIndex = 2
        Me.GroupLayout2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        '
        'GroupTitle2
        '
        Me.GroupLayout2.Controls.Add(Me.GroupTitle2, 0, 0)
        Me.GroupLayout2.SetColumnSpan(Me.GroupTitle2, 2)
        Me.GroupTitle2.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.GroupTitle2.Appearance.Options.UseFont = True
        Me.GroupTitle2.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.GroupTitle2.Appearance.Options.UseTextOptions = True
        Me.GroupTitle2.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.GroupTitle2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupTitle2.Margin = New System.Windows.Forms.Padding(6, 8, 6, 8)
        Me.GroupTitle2.Name = "GroupTitle2"
        Me.GroupTitle2.Text = "Session record and follow-up"
        Me.GroupLayout2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 36.0!))
        '
        'LabelSpPhysiotherapyWalkingDistanceM
        '
        Me.GroupLayout2.Controls.Add(Me.LabelSpPhysiotherapyWalkingDistanceM, 0, 1)
        Me.GroupLayout2.Controls.Add(Me.SpPhysiotherapyWalkingDistanceM, 0, 2)
        Me.LabelSpPhysiotherapyWalkingDistanceM.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpPhysiotherapyWalkingDistanceM.Appearance.Options.UseFont = True
        Me.LabelSpPhysiotherapyWalkingDistanceM.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpPhysiotherapyWalkingDistanceM.Appearance.Options.UseTextOptions = True
        Me.LabelSpPhysiotherapyWalkingDistanceM.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpPhysiotherapyWalkingDistanceM.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpPhysiotherapyWalkingDistanceM.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpPhysiotherapyWalkingDistanceM.Name = "LabelSpPhysiotherapyWalkingDistanceM"
        Me.LabelSpPhysiotherapyWalkingDistanceM.Text = "Observed walking distance (m)"
        Me.LabelSpPhysiotherapyWalkingDistanceM.TabIndex = 0
        '
        'SpPhysiotherapyWalkingDistanceM
        '
        Me.SpPhysiotherapyWalkingDistanceM.Name = "SpPhysiotherapyWalkingDistanceM"
        Me.SpPhysiotherapyWalkingDistanceM.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpPhysiotherapyWalkingDistanceM.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpPhysiotherapyWalkingDistanceM.Size = New System.Drawing.Size(500, 28)
        Me.SpPhysiotherapyWalkingDistanceM.TabIndex = 1
        Me.SpPhysiotherapyWalkingDistanceM.EditValue = Nothing
        Me.SpPhysiotherapyWalkingDistanceM.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpPhysiotherapyWalkingDistanceM.Properties.Appearance.Options.UseFont = True
        Me.SpPhysiotherapyWalkingDistanceM.Properties.NullText = ""
        Me.SpPhysiotherapyWalkingDistanceM.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.SpPhysiotherapyWalkingDistanceM.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(CType((DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), DevExpress.XtraEditors.Controls.ButtonPredefines)), New DevExpress.XtraEditors.Controls.EditorButton(CType((DevExpress.XtraEditors.Controls.ButtonPredefines.Clear), DevExpress.XtraEditors.Controls.ButtonPredefines))})
        Me.SpPhysiotherapyWalkingDistanceM.Properties.Buttons(1).ToolTip = "Clear value"
        Me.SpPhysiotherapyWalkingDistanceM.Properties.IsFloatValue = True
        Me.SpPhysiotherapyWalkingDistanceM.Properties.Mask.EditMask = "0.##"
        Me.SpPhysiotherapyWalkingDistanceM.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.SpPhysiotherapyWalkingDistanceM.Properties.MinValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.SpPhysiotherapyWalkingDistanceM.Properties.MaxValue = New Decimal(New Integer() {-1, -1, -1, 0})
        '
        'LabelSpPhysiotherapySessionMinutes
        '
        Me.GroupLayout2.Controls.Add(Me.LabelSpPhysiotherapySessionMinutes, 1, 1)
        Me.GroupLayout2.Controls.Add(Me.SpPhysiotherapySessionMinutes, 1, 2)
        Me.LabelSpPhysiotherapySessionMinutes.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpPhysiotherapySessionMinutes.Appearance.Options.UseFont = True
        Me.LabelSpPhysiotherapySessionMinutes.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpPhysiotherapySessionMinutes.Appearance.Options.UseTextOptions = True
        Me.LabelSpPhysiotherapySessionMinutes.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpPhysiotherapySessionMinutes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpPhysiotherapySessionMinutes.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpPhysiotherapySessionMinutes.Name = "LabelSpPhysiotherapySessionMinutes"
        Me.LabelSpPhysiotherapySessionMinutes.Text = "Session duration (minutes)"
        Me.LabelSpPhysiotherapySessionMinutes.TabIndex = 2
        '
        'SpPhysiotherapySessionMinutes
        '
        Me.SpPhysiotherapySessionMinutes.Name = "SpPhysiotherapySessionMinutes"
        Me.SpPhysiotherapySessionMinutes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpPhysiotherapySessionMinutes.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpPhysiotherapySessionMinutes.Size = New System.Drawing.Size(500, 28)
        Me.SpPhysiotherapySessionMinutes.TabIndex = 3
        Me.SpPhysiotherapySessionMinutes.EditValue = Nothing
        Me.SpPhysiotherapySessionMinutes.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpPhysiotherapySessionMinutes.Properties.Appearance.Options.UseFont = True
        Me.SpPhysiotherapySessionMinutes.Properties.NullText = ""
        Me.SpPhysiotherapySessionMinutes.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.SpPhysiotherapySessionMinutes.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(CType((DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), DevExpress.XtraEditors.Controls.ButtonPredefines)), New DevExpress.XtraEditors.Controls.EditorButton(CType((DevExpress.XtraEditors.Controls.ButtonPredefines.Clear), DevExpress.XtraEditors.Controls.ButtonPredefines))})
        Me.SpPhysiotherapySessionMinutes.Properties.Buttons(1).ToolTip = "Clear value"
        Me.SpPhysiotherapySessionMinutes.Properties.IsFloatValue = True
        Me.SpPhysiotherapySessionMinutes.Properties.Mask.EditMask = "0.##"
        Me.SpPhysiotherapySessionMinutes.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.SpPhysiotherapySessionMinutes.Properties.MinValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.SpPhysiotherapySessionMinutes.Properties.MaxValue = New Decimal(New Integer() {-1, -1, -1, 0})
        '
        'LabelSpPhysiotherapyInterventionsDelivered
        '
        Me.GroupLayout2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        Me.GroupLayout2.Controls.Add(Me.LabelSpPhysiotherapyInterventionsDelivered, 0, 3)
        Me.GroupLayout2.Controls.Add(Me.SpPhysiotherapyInterventionsDelivered, 0, 4)
        Me.LabelSpPhysiotherapyInterventionsDelivered.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpPhysiotherapyInterventionsDelivered.Appearance.Options.UseFont = True
        Me.LabelSpPhysiotherapyInterventionsDelivered.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpPhysiotherapyInterventionsDelivered.Appearance.Options.UseTextOptions = True
        Me.LabelSpPhysiotherapyInterventionsDelivered.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpPhysiotherapyInterventionsDelivered.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpPhysiotherapyInterventionsDelivered.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpPhysiotherapyInterventionsDelivered.Name = "LabelSpPhysiotherapyInterventionsDelivered"
        Me.LabelSpPhysiotherapyInterventionsDelivered.Text = "Interventions actually delivered"
        Me.LabelSpPhysiotherapyInterventionsDelivered.TabIndex = 4
        '
        'SpPhysiotherapyInterventionsDelivered
        '
        Me.SpPhysiotherapyInterventionsDelivered.Name = "SpPhysiotherapyInterventionsDelivered"
        Me.SpPhysiotherapyInterventionsDelivered.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpPhysiotherapyInterventionsDelivered.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpPhysiotherapyInterventionsDelivered.Size = New System.Drawing.Size(500, 60)
        Me.SpPhysiotherapyInterventionsDelivered.TabIndex = 5
        Me.SpPhysiotherapyInterventionsDelivered.EditValue = Nothing
        Me.SpPhysiotherapyInterventionsDelivered.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpPhysiotherapyInterventionsDelivered.Properties.Appearance.Options.UseFont = True
        Me.SpPhysiotherapyInterventionsDelivered.Properties.NullText = ""
        Me.SpPhysiotherapyInterventionsDelivered.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        '
        'LabelSpPhysiotherapyResponseHomeProgramme
        '
        Me.GroupLayout2.Controls.Add(Me.LabelSpPhysiotherapyResponseHomeProgramme, 1, 3)
        Me.GroupLayout2.Controls.Add(Me.SpPhysiotherapyResponseHomeProgramme, 1, 4)
        Me.LabelSpPhysiotherapyResponseHomeProgramme.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpPhysiotherapyResponseHomeProgramme.Appearance.Options.UseFont = True
        Me.LabelSpPhysiotherapyResponseHomeProgramme.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpPhysiotherapyResponseHomeProgramme.Appearance.Options.UseTextOptions = True
        Me.LabelSpPhysiotherapyResponseHomeProgramme.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpPhysiotherapyResponseHomeProgramme.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpPhysiotherapyResponseHomeProgramme.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpPhysiotherapyResponseHomeProgramme.Name = "LabelSpPhysiotherapyResponseHomeProgramme"
        Me.LabelSpPhysiotherapyResponseHomeProgramme.Text = "Session response / home programme"
        Me.LabelSpPhysiotherapyResponseHomeProgramme.TabIndex = 6
        '
        'SpPhysiotherapyResponseHomeProgramme
        '
        Me.SpPhysiotherapyResponseHomeProgramme.Name = "SpPhysiotherapyResponseHomeProgramme"
        Me.SpPhysiotherapyResponseHomeProgramme.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpPhysiotherapyResponseHomeProgramme.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpPhysiotherapyResponseHomeProgramme.Size = New System.Drawing.Size(500, 60)
        Me.SpPhysiotherapyResponseHomeProgramme.TabIndex = 7
        Me.SpPhysiotherapyResponseHomeProgramme.EditValue = Nothing
        Me.SpPhysiotherapyResponseHomeProgramme.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpPhysiotherapyResponseHomeProgramme.Properties.Appearance.Options.UseFont = True
        Me.SpPhysiotherapyResponseHomeProgramme.Properties.NullText = ""
        Me.SpPhysiotherapyResponseHomeProgramme.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        '
        'LabelSpPhysiotherapyReviewDate
        '
        Me.GroupLayout2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 36.0!))
        Me.GroupLayout2.Controls.Add(Me.LabelSpPhysiotherapyReviewDate, 0, 5)
        Me.GroupLayout2.Controls.Add(Me.SpPhysiotherapyReviewDate, 0, 6)
        Me.GroupLayout2.SetColumnSpan(Me.LabelSpPhysiotherapyReviewDate, 2)
        Me.GroupLayout2.SetColumnSpan(Me.SpPhysiotherapyReviewDate, 2)
        Me.LabelSpPhysiotherapyReviewDate.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpPhysiotherapyReviewDate.Appearance.Options.UseFont = True
        Me.LabelSpPhysiotherapyReviewDate.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpPhysiotherapyReviewDate.Appearance.Options.UseTextOptions = True
        Me.LabelSpPhysiotherapyReviewDate.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpPhysiotherapyReviewDate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpPhysiotherapyReviewDate.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpPhysiotherapyReviewDate.Name = "LabelSpPhysiotherapyReviewDate"
        Me.LabelSpPhysiotherapyReviewDate.Text = "Next physiotherapy review date"
        Me.LabelSpPhysiotherapyReviewDate.TabIndex = 8
        '
        'SpPhysiotherapyReviewDate
        '
        Me.SpPhysiotherapyReviewDate.Name = "SpPhysiotherapyReviewDate"
        Me.SpPhysiotherapyReviewDate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpPhysiotherapyReviewDate.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpPhysiotherapyReviewDate.Size = New System.Drawing.Size(500, 28)
        Me.SpPhysiotherapyReviewDate.TabIndex = 9
        Me.SpPhysiotherapyReviewDate.EditValue = Nothing
        Me.SpPhysiotherapyReviewDate.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpPhysiotherapyReviewDate.Properties.Appearance.Options.UseFont = True
        Me.SpPhysiotherapyReviewDate.Properties.NullText = ""
        Me.SpPhysiotherapyReviewDate.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.SpPhysiotherapyReviewDate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(CType((DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), DevExpress.XtraEditors.Controls.ButtonPredefines)), New DevExpress.XtraEditors.Controls.EditorButton(CType((DevExpress.XtraEditors.Controls.ButtonPredefines.Clear), DevExpress.XtraEditors.Controls.ButtonPredefines))})
        Me.SpPhysiotherapyReviewDate.Properties.Buttons(1).ToolTip = "Clear value"
        Me.SpPhysiotherapyReviewDate.Properties.Mask.EditMask = "yyyy-MM-dd"
        Me.SpPhysiotherapyReviewDate.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.SpPhysiotherapyReviewDate.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(CType((DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), DevExpress.XtraEditors.Controls.ButtonPredefines))})
        '
        'UcSpecialtyPhysiotherapy
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.AutoSize = False
        Me.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.Name = "UcSpecialtyPhysiotherapy"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Size = New System.Drawing.Size(1100, 620)
        Me.Controls.Add(Me.SpecialtyLayout)
        CType(Me.SpPhysiotherapyReferralReason.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpPhysiotherapyTargetActivity.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpPhysiotherapyPatientGoals.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpPhysiotherapyPrecautions.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpPhysiotherapyMobilityAid.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpPhysiotherapyMovementAssessed.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpPhysiotherapyRangeOfMotionDegrees.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpPhysiotherapyLaterality.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpPhysiotherapyMusclePerformance.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpPhysiotherapyBalanceTransfers.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpPhysiotherapyWalkingDistanceM.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpPhysiotherapySessionMinutes.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpPhysiotherapyInterventionsDelivered.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpPhysiotherapyResponseHomeProgramme.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpPhysiotherapyReviewDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpPhysiotherapyReviewDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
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
    Friend WithEvents LabelSpPhysiotherapyReferralReason As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpPhysiotherapyReferralReason As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpPhysiotherapyTargetActivity As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpPhysiotherapyTargetActivity As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpPhysiotherapyPatientGoals As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpPhysiotherapyPatientGoals As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpPhysiotherapyPrecautions As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpPhysiotherapyPrecautions As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpPhysiotherapyMobilityAid As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpPhysiotherapyMobilityAid As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents GroupLayout1 As TableLayoutPanel
    Friend WithEvents GroupTitle1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelSpPhysiotherapyMovementAssessed As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpPhysiotherapyMovementAssessed As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpPhysiotherapyRangeOfMotionDegrees As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpPhysiotherapyRangeOfMotionDegrees As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents LabelSpPhysiotherapyLaterality As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpPhysiotherapyLaterality As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelSpPhysiotherapyMusclePerformance As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpPhysiotherapyMusclePerformance As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpPhysiotherapyBalanceTransfers As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpPhysiotherapyBalanceTransfers As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents GroupLayout2 As TableLayoutPanel
    Friend WithEvents GroupTitle2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelSpPhysiotherapyWalkingDistanceM As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpPhysiotherapyWalkingDistanceM As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents LabelSpPhysiotherapySessionMinutes As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpPhysiotherapySessionMinutes As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents LabelSpPhysiotherapyInterventionsDelivered As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpPhysiotherapyInterventionsDelivered As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpPhysiotherapyResponseHomeProgramme As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpPhysiotherapyResponseHomeProgramme As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpPhysiotherapyReviewDate As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpPhysiotherapyReviewDate As DevExpress.XtraEditors.DateEdit
End Class
