<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UcSpecialtyCardiorespiratory
    Inherits DevExpress.XtraEditors.XtraUserControl

    'USERCONTROL overrides dispose to clean up the component list.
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
        Me.SpecialtyLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.GroupLayout0 = New System.Windows.Forms.TableLayoutPanel()
        Me.GroupTitle0 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelSpCardiorespiratoryBreathlessnessContext = New DevExpress.XtraEditors.LabelControl()
        Me.SpCardiorespiratoryBreathlessnessContext = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelSpCardiorespiratoryBreathlessnessDetails = New DevExpress.XtraEditors.LabelControl()
        Me.SpCardiorespiratoryBreathlessnessDetails = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpCardiorespiratoryChestSymptoms = New DevExpress.XtraEditors.LabelControl()
        Me.SpCardiorespiratoryChestSymptoms = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpCardiorespiratoryExerciseDistanceM = New DevExpress.XtraEditors.LabelControl()
        Me.SpCardiorespiratoryExerciseDistanceM = New DevExpress.XtraEditors.SpinEdit()
        Me.LabelSpCardiorespiratoryPositionSleepSymptoms = New DevExpress.XtraEditors.LabelControl()
        Me.SpCardiorespiratoryPositionSleepSymptoms = New DevExpress.XtraEditors.MemoEdit()
        Me.GroupLayout1 = New System.Windows.Forms.TableLayoutPanel()
        Me.GroupTitle1 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelSpCardiorespiratoryCoughSputum = New DevExpress.XtraEditors.LabelControl()
        Me.SpCardiorespiratoryCoughSputum = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpCardiorespiratoryOxygenDevice = New DevExpress.XtraEditors.LabelControl()
        Me.SpCardiorespiratoryOxygenDevice = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelSpCardiorespiratoryOxygenFlowLMin = New DevExpress.XtraEditors.LabelControl()
        Me.SpCardiorespiratoryOxygenFlowLMin = New DevExpress.XtraEditors.SpinEdit()
        Me.LabelSpCardiorespiratoryEcgReview = New DevExpress.XtraEditors.LabelControl()
        Me.SpCardiorespiratoryEcgReview = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpCardiorespiratoryEchoReview = New DevExpress.XtraEditors.LabelControl()
        Me.SpCardiorespiratoryEchoReview = New DevExpress.XtraEditors.MemoEdit()
        Me.GroupLayout2 = New System.Windows.Forms.TableLayoutPanel()
        Me.GroupTitle2 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelSpCardiorespiratoryLungFunctionReview = New DevExpress.XtraEditors.LabelControl()
        Me.SpCardiorespiratoryLungFunctionReview = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpCardiorespiratoryThoracicImaging = New DevExpress.XtraEditors.LabelControl()
        Me.SpCardiorespiratoryThoracicImaging = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpCardiorespiratoryTherapyResponse = New DevExpress.XtraEditors.LabelControl()
        Me.SpCardiorespiratoryTherapyResponse = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpCardiorespiratoryMonitoringPlan = New DevExpress.XtraEditors.LabelControl()
        Me.SpCardiorespiratoryMonitoringPlan = New DevExpress.XtraEditors.MemoEdit()
        CType(Me.SpCardiorespiratoryBreathlessnessContext.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpCardiorespiratoryBreathlessnessDetails.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpCardiorespiratoryChestSymptoms.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpCardiorespiratoryExerciseDistanceM.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpCardiorespiratoryPositionSleepSymptoms.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpCardiorespiratoryCoughSputum.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpCardiorespiratoryOxygenDevice.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpCardiorespiratoryOxygenFlowLMin.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpCardiorespiratoryEcgReview.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpCardiorespiratoryEchoReview.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpCardiorespiratoryLungFunctionReview.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpCardiorespiratoryThoracicImaging.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpCardiorespiratoryTherapyResponse.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpCardiorespiratoryMonitoringPlan.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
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
        '
        'GroupLayout0
        '
        Me.SpecialtyLayout.Controls.Add(Me.GroupLayout0, 0, 0)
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
        Me.GroupTitle0.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.GroupTitle0.Appearance.Options.UseTextOptions = True
        Me.GroupTitle0.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.GroupTitle0.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupTitle0.Margin = New System.Windows.Forms.Padding(6, 8, 6, 8)
        Me.GroupTitle0.Name = "GroupTitle0"
        Me.GroupTitle0.Text = "Cardiorespiratory - Symptoms and functional tolerance"
        Me.GroupLayout0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        '
        'LabelSpCardiorespiratoryBreathlessnessContext
        '
        Me.GroupLayout0.Controls.Add(Me.LabelSpCardiorespiratoryBreathlessnessContext, 0, 1)
        Me.GroupLayout0.Controls.Add(Me.SpCardiorespiratoryBreathlessnessContext, 0, 2)
        Me.LabelSpCardiorespiratoryBreathlessnessContext.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpCardiorespiratoryBreathlessnessContext.Appearance.Options.UseFont = True
        Me.LabelSpCardiorespiratoryBreathlessnessContext.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LabelSpCardiorespiratoryBreathlessnessContext.Appearance.Options.UseTextOptions = True
        Me.LabelSpCardiorespiratoryBreathlessnessContext.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpCardiorespiratoryBreathlessnessContext.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpCardiorespiratoryBreathlessnessContext.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpCardiorespiratoryBreathlessnessContext.Name = "LabelSpCardiorespiratoryBreathlessnessContext"
        Me.LabelSpCardiorespiratoryBreathlessnessContext.Text = "Breathlessness context"
        Me.LabelSpCardiorespiratoryBreathlessnessContext.TabIndex = 0
        '
        'SpCardiorespiratoryBreathlessnessContext
        '
        Me.SpCardiorespiratoryBreathlessnessContext.Name = "SpCardiorespiratoryBreathlessnessContext"
        Me.SpCardiorespiratoryBreathlessnessContext.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpCardiorespiratoryBreathlessnessContext.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpCardiorespiratoryBreathlessnessContext.Size = New System.Drawing.Size(500, 28)
        Me.SpCardiorespiratoryBreathlessnessContext.TabIndex = 1
        Me.SpCardiorespiratoryBreathlessnessContext.EditValue = Nothing
        Me.SpCardiorespiratoryBreathlessnessContext.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpCardiorespiratoryBreathlessnessContext.Properties.Appearance.Options.UseFont = True
        Me.SpCardiorespiratoryBreathlessnessContext.Properties.NullText = ""
        Me.SpCardiorespiratoryBreathlessnessContext.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.SpCardiorespiratoryBreathlessnessContext.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.DropDown), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.SpCardiorespiratoryBreathlessnessContext.Properties.Buttons(1).ToolTip = "Clear value"
        Me.SpCardiorespiratoryBreathlessnessContext.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.SpCardiorespiratoryBreathlessnessContext.Properties.Items.AddRange(New Object() {"At rest", "On exertion", "Both", "Other"})
        Me.GroupLayout0.Controls.Add(Me.LabelSpCardiorespiratoryBreathlessnessDetails, 1, 1)
        Me.GroupLayout0.Controls.Add(Me.SpCardiorespiratoryBreathlessnessDetails, 1, 2)
        Me.LabelSpCardiorespiratoryBreathlessnessDetails.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpCardiorespiratoryBreathlessnessDetails.Appearance.Options.UseFont = True
        Me.LabelSpCardiorespiratoryBreathlessnessDetails.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LabelSpCardiorespiratoryBreathlessnessDetails.Appearance.Options.UseTextOptions = True
        Me.LabelSpCardiorespiratoryBreathlessnessDetails.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpCardiorespiratoryBreathlessnessDetails.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpCardiorespiratoryBreathlessnessDetails.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpCardiorespiratoryBreathlessnessDetails.Name = "LabelSpCardiorespiratoryBreathlessnessDetails"
        Me.LabelSpCardiorespiratoryBreathlessnessDetails.Text = "Breathlessness pattern / progression"
        Me.LabelSpCardiorespiratoryBreathlessnessDetails.TabIndex = 2
        '
        'SpCardiorespiratoryBreathlessnessDetails
        '
        Me.SpCardiorespiratoryBreathlessnessDetails.Name = "SpCardiorespiratoryBreathlessnessDetails"
        Me.SpCardiorespiratoryBreathlessnessDetails.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpCardiorespiratoryBreathlessnessDetails.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpCardiorespiratoryBreathlessnessDetails.Size = New System.Drawing.Size(500, 60)
        Me.SpCardiorespiratoryBreathlessnessDetails.TabIndex = 3
        Me.SpCardiorespiratoryBreathlessnessDetails.EditValue = Nothing
        Me.SpCardiorespiratoryBreathlessnessDetails.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpCardiorespiratoryBreathlessnessDetails.Properties.Appearance.Options.UseFont = True
        Me.SpCardiorespiratoryBreathlessnessDetails.Properties.NullText = ""
        Me.SpCardiorespiratoryBreathlessnessDetails.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.GroupLayout0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        '
        'LabelSpCardiorespiratoryChestSymptoms
        '
        Me.GroupLayout0.Controls.Add(Me.LabelSpCardiorespiratoryChestSymptoms, 0, 3)
        Me.GroupLayout0.Controls.Add(Me.SpCardiorespiratoryChestSymptoms, 0, 4)
        Me.LabelSpCardiorespiratoryChestSymptoms.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpCardiorespiratoryChestSymptoms.Appearance.Options.UseFont = True
        Me.LabelSpCardiorespiratoryChestSymptoms.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LabelSpCardiorespiratoryChestSymptoms.Appearance.Options.UseTextOptions = True
        Me.LabelSpCardiorespiratoryChestSymptoms.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpCardiorespiratoryChestSymptoms.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpCardiorespiratoryChestSymptoms.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpCardiorespiratoryChestSymptoms.Name = "LabelSpCardiorespiratoryChestSymptoms"
        Me.LabelSpCardiorespiratoryChestSymptoms.Text = "Chest symptom details"
        Me.LabelSpCardiorespiratoryChestSymptoms.TabIndex = 4
        '
        'SpCardiorespiratoryChestSymptoms
        '
        Me.SpCardiorespiratoryChestSymptoms.Name = "SpCardiorespiratoryChestSymptoms"
        Me.SpCardiorespiratoryChestSymptoms.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpCardiorespiratoryChestSymptoms.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpCardiorespiratoryChestSymptoms.Size = New System.Drawing.Size(500, 60)
        Me.SpCardiorespiratoryChestSymptoms.TabIndex = 5
        Me.SpCardiorespiratoryChestSymptoms.EditValue = Nothing
        Me.SpCardiorespiratoryChestSymptoms.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpCardiorespiratoryChestSymptoms.Properties.Appearance.Options.UseFont = True
        Me.SpCardiorespiratoryChestSymptoms.Properties.NullText = ""
        Me.SpCardiorespiratoryChestSymptoms.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.GroupLayout0.Controls.Add(Me.LabelSpCardiorespiratoryExerciseDistanceM, 1, 3)
        Me.GroupLayout0.Controls.Add(Me.SpCardiorespiratoryExerciseDistanceM, 1, 4)
        Me.LabelSpCardiorespiratoryExerciseDistanceM.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpCardiorespiratoryExerciseDistanceM.Appearance.Options.UseFont = True
        Me.LabelSpCardiorespiratoryExerciseDistanceM.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LabelSpCardiorespiratoryExerciseDistanceM.Appearance.Options.UseTextOptions = True
        Me.LabelSpCardiorespiratoryExerciseDistanceM.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpCardiorespiratoryExerciseDistanceM.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpCardiorespiratoryExerciseDistanceM.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpCardiorespiratoryExerciseDistanceM.Name = "LabelSpCardiorespiratoryExerciseDistanceM"
        Me.LabelSpCardiorespiratoryExerciseDistanceM.Text = "Reported exercise distance (m)"
        Me.LabelSpCardiorespiratoryExerciseDistanceM.TabIndex = 6
        '
        'SpCardiorespiratoryExerciseDistanceM
        '
        Me.SpCardiorespiratoryExerciseDistanceM.Name = "SpCardiorespiratoryExerciseDistanceM"
        Me.SpCardiorespiratoryExerciseDistanceM.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpCardiorespiratoryExerciseDistanceM.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpCardiorespiratoryExerciseDistanceM.Size = New System.Drawing.Size(500, 28)
        Me.SpCardiorespiratoryExerciseDistanceM.TabIndex = 7
        Me.SpCardiorespiratoryExerciseDistanceM.EditValue = Nothing
        Me.SpCardiorespiratoryExerciseDistanceM.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpCardiorespiratoryExerciseDistanceM.Properties.Appearance.Options.UseFont = True
        Me.SpCardiorespiratoryExerciseDistanceM.Properties.NullText = ""
        Me.SpCardiorespiratoryExerciseDistanceM.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.SpCardiorespiratoryExerciseDistanceM.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.DropDown), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.SpCardiorespiratoryExerciseDistanceM.Properties.Buttons(1).ToolTip = "Clear value"
        Me.SpCardiorespiratoryExerciseDistanceM.Properties.IsFloatValue = True
        Me.SpCardiorespiratoryExerciseDistanceM.Properties.Mask.EditMask = "0.##"
        Me.SpCardiorespiratoryExerciseDistanceM.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.SpCardiorespiratoryExerciseDistanceM.Properties.MinValue = 0D
        Me.SpCardiorespiratoryExerciseDistanceM.Properties.MaxValue = New Decimal(New Integer() {-1, -1, -1, 0})
        Me.GroupLayout0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        Me.GroupLayout0.Controls.Add(Me.LabelSpCardiorespiratoryPositionSleepSymptoms, 0, 5)
        Me.GroupLayout0.Controls.Add(Me.SpCardiorespiratoryPositionSleepSymptoms, 0, 6)
        Me.GroupLayout0.SetColumnSpan(Me.LabelSpCardiorespiratoryPositionSleepSymptoms, 2)
        Me.GroupLayout0.SetColumnSpan(Me.SpCardiorespiratoryPositionSleepSymptoms, 2)
        Me.LabelSpCardiorespiratoryPositionSleepSymptoms.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpCardiorespiratoryPositionSleepSymptoms.Appearance.Options.UseFont = True
        Me.LabelSpCardiorespiratoryPositionSleepSymptoms.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LabelSpCardiorespiratoryPositionSleepSymptoms.Appearance.Options.UseTextOptions = True
        Me.LabelSpCardiorespiratoryPositionSleepSymptoms.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpCardiorespiratoryPositionSleepSymptoms.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpCardiorespiratoryPositionSleepSymptoms.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpCardiorespiratoryPositionSleepSymptoms.Name = "LabelSpCardiorespiratoryPositionSleepSymptoms"
        Me.LabelSpCardiorespiratoryPositionSleepSymptoms.Text = "Position-related / sleep symptoms"
        Me.LabelSpCardiorespiratoryPositionSleepSymptoms.TabIndex = 8
        '
        'SpCardiorespiratoryPositionSleepSymptoms
        '
        Me.SpCardiorespiratoryPositionSleepSymptoms.Name = "SpCardiorespiratoryPositionSleepSymptoms"
        Me.SpCardiorespiratoryPositionSleepSymptoms.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpCardiorespiratoryPositionSleepSymptoms.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpCardiorespiratoryPositionSleepSymptoms.Size = New System.Drawing.Size(500, 60)
        Me.SpCardiorespiratoryPositionSleepSymptoms.TabIndex = 9
        Me.SpCardiorespiratoryPositionSleepSymptoms.EditValue = Nothing
        Me.SpCardiorespiratoryPositionSleepSymptoms.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpCardiorespiratoryPositionSleepSymptoms.Properties.Appearance.Options.UseFont = True
        Me.SpCardiorespiratoryPositionSleepSymptoms.Properties.NullText = ""
        Me.SpCardiorespiratoryPositionSleepSymptoms.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        '
        'SpecialtyLayout
        '
        Me.SpecialtyLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        '
        'GroupLayout1
        '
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
        Me.GroupTitle1.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.GroupTitle1.Appearance.Options.UseTextOptions = True
        Me.GroupTitle1.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.GroupTitle1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupTitle1.Margin = New System.Windows.Forms.Padding(6, 8, 6, 8)
        Me.GroupTitle1.Name = "GroupTitle1"
        Me.GroupTitle1.Text = "Respiratory support and cardiac tests"
        Me.GroupLayout1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        '
        'LabelSpCardiorespiratoryCoughSputum
        '
        Me.GroupLayout1.Controls.Add(Me.LabelSpCardiorespiratoryCoughSputum, 0, 1)
        Me.GroupLayout1.Controls.Add(Me.SpCardiorespiratoryCoughSputum, 0, 2)
        Me.LabelSpCardiorespiratoryCoughSputum.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpCardiorespiratoryCoughSputum.Appearance.Options.UseFont = True
        Me.LabelSpCardiorespiratoryCoughSputum.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LabelSpCardiorespiratoryCoughSputum.Appearance.Options.UseTextOptions = True
        Me.LabelSpCardiorespiratoryCoughSputum.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpCardiorespiratoryCoughSputum.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpCardiorespiratoryCoughSputum.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpCardiorespiratoryCoughSputum.Name = "LabelSpCardiorespiratoryCoughSputum"
        Me.LabelSpCardiorespiratoryCoughSputum.Text = "Cough / sputum details"
        Me.LabelSpCardiorespiratoryCoughSputum.TabIndex = 0
        '
        'SpCardiorespiratoryCoughSputum
        '
        Me.SpCardiorespiratoryCoughSputum.Name = "SpCardiorespiratoryCoughSputum"
        Me.SpCardiorespiratoryCoughSputum.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpCardiorespiratoryCoughSputum.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpCardiorespiratoryCoughSputum.Size = New System.Drawing.Size(500, 60)
        Me.SpCardiorespiratoryCoughSputum.TabIndex = 1
        Me.SpCardiorespiratoryCoughSputum.EditValue = Nothing
        Me.SpCardiorespiratoryCoughSputum.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpCardiorespiratoryCoughSputum.Properties.Appearance.Options.UseFont = True
        Me.SpCardiorespiratoryCoughSputum.Properties.NullText = ""
        Me.SpCardiorespiratoryCoughSputum.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.GroupLayout1.Controls.Add(Me.LabelSpCardiorespiratoryOxygenDevice, 1, 1)
        Me.GroupLayout1.Controls.Add(Me.SpCardiorespiratoryOxygenDevice, 1, 2)
        Me.LabelSpCardiorespiratoryOxygenDevice.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpCardiorespiratoryOxygenDevice.Appearance.Options.UseFont = True
        Me.LabelSpCardiorespiratoryOxygenDevice.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LabelSpCardiorespiratoryOxygenDevice.Appearance.Options.UseTextOptions = True
        Me.LabelSpCardiorespiratoryOxygenDevice.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpCardiorespiratoryOxygenDevice.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpCardiorespiratoryOxygenDevice.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpCardiorespiratoryOxygenDevice.Name = "LabelSpCardiorespiratoryOxygenDevice"
        Me.LabelSpCardiorespiratoryOxygenDevice.Text = "Oxygen delivery"
        Me.LabelSpCardiorespiratoryOxygenDevice.TabIndex = 2
        '
        'SpCardiorespiratoryOxygenDevice
        '
        Me.SpCardiorespiratoryOxygenDevice.Name = "SpCardiorespiratoryOxygenDevice"
        Me.SpCardiorespiratoryOxygenDevice.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpCardiorespiratoryOxygenDevice.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpCardiorespiratoryOxygenDevice.Size = New System.Drawing.Size(500, 28)
        Me.SpCardiorespiratoryOxygenDevice.TabIndex = 3
        Me.SpCardiorespiratoryOxygenDevice.EditValue = Nothing
        Me.SpCardiorespiratoryOxygenDevice.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpCardiorespiratoryOxygenDevice.Properties.Appearance.Options.UseFont = True
        Me.SpCardiorespiratoryOxygenDevice.Properties.NullText = ""
        Me.SpCardiorespiratoryOxygenDevice.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.SpCardiorespiratoryOxygenDevice.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.DropDown), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.SpCardiorespiratoryOxygenDevice.Properties.Buttons(1).ToolTip = "Clear value"
        Me.SpCardiorespiratoryOxygenDevice.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.SpCardiorespiratoryOxygenDevice.Properties.Items.AddRange(New Object() {"Room air", "Nasal cannula", "Face mask", "Other"})
        Me.GroupLayout1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        Me.GroupLayout1.Controls.Add(Me.LabelSpCardiorespiratoryOxygenFlowLMin, 0, 3)
        Me.GroupLayout1.Controls.Add(Me.SpCardiorespiratoryOxygenFlowLMin, 0, 4)
        Me.LabelSpCardiorespiratoryOxygenFlowLMin.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpCardiorespiratoryOxygenFlowLMin.Appearance.Options.UseFont = True
        Me.LabelSpCardiorespiratoryOxygenFlowLMin.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LabelSpCardiorespiratoryOxygenFlowLMin.Appearance.Options.UseTextOptions = True
        Me.LabelSpCardiorespiratoryOxygenFlowLMin.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpCardiorespiratoryOxygenFlowLMin.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpCardiorespiratoryOxygenFlowLMin.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpCardiorespiratoryOxygenFlowLMin.Name = "LabelSpCardiorespiratoryOxygenFlowLMin"
        Me.LabelSpCardiorespiratoryOxygenFlowLMin.Text = "Recorded oxygen flow (L/min)"
        Me.LabelSpCardiorespiratoryOxygenFlowLMin.TabIndex = 4
        '
        'SpCardiorespiratoryOxygenFlowLMin
        '
        Me.SpCardiorespiratoryOxygenFlowLMin.Name = "SpCardiorespiratoryOxygenFlowLMin"
        Me.SpCardiorespiratoryOxygenFlowLMin.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpCardiorespiratoryOxygenFlowLMin.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpCardiorespiratoryOxygenFlowLMin.Size = New System.Drawing.Size(500, 28)
        Me.SpCardiorespiratoryOxygenFlowLMin.TabIndex = 5
        Me.SpCardiorespiratoryOxygenFlowLMin.EditValue = Nothing
        Me.SpCardiorespiratoryOxygenFlowLMin.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpCardiorespiratoryOxygenFlowLMin.Properties.Appearance.Options.UseFont = True
        Me.SpCardiorespiratoryOxygenFlowLMin.Properties.NullText = ""
        Me.SpCardiorespiratoryOxygenFlowLMin.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.SpCardiorespiratoryOxygenFlowLMin.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.DropDown), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.SpCardiorespiratoryOxygenFlowLMin.Properties.Buttons(1).ToolTip = "Clear value"
        Me.SpCardiorespiratoryOxygenFlowLMin.Properties.IsFloatValue = True
        Me.SpCardiorespiratoryOxygenFlowLMin.Properties.Mask.EditMask = "0.##"
        Me.SpCardiorespiratoryOxygenFlowLMin.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.SpCardiorespiratoryOxygenFlowLMin.Properties.MinValue = 0D
        Me.SpCardiorespiratoryOxygenFlowLMin.Properties.MaxValue = New Decimal(New Integer() {-1, -1, -1, 0})
        Me.GroupLayout1.Controls.Add(Me.LabelSpCardiorespiratoryEcgReview, 1, 3)
        Me.GroupLayout1.Controls.Add(Me.SpCardiorespiratoryEcgReview, 1, 4)
        Me.LabelSpCardiorespiratoryEcgReview.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpCardiorespiratoryEcgReview.Appearance.Options.UseFont = True
        Me.LabelSpCardiorespiratoryEcgReview.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LabelSpCardiorespiratoryEcgReview.Appearance.Options.UseTextOptions = True
        Me.LabelSpCardiorespiratoryEcgReview.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpCardiorespiratoryEcgReview.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpCardiorespiratoryEcgReview.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpCardiorespiratoryEcgReview.Name = "LabelSpCardiorespiratoryEcgReview"
        Me.LabelSpCardiorespiratoryEcgReview.Text = "ECG review"
        Me.LabelSpCardiorespiratoryEcgReview.TabIndex = 6
        '
        'SpCardiorespiratoryEcgReview
        '
        Me.SpCardiorespiratoryEcgReview.Name = "SpCardiorespiratoryEcgReview"
        Me.SpCardiorespiratoryEcgReview.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpCardiorespiratoryEcgReview.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpCardiorespiratoryEcgReview.Size = New System.Drawing.Size(500, 60)
        Me.SpCardiorespiratoryEcgReview.TabIndex = 7
        Me.SpCardiorespiratoryEcgReview.EditValue = Nothing
        Me.SpCardiorespiratoryEcgReview.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpCardiorespiratoryEcgReview.Properties.Appearance.Options.UseFont = True
        Me.SpCardiorespiratoryEcgReview.Properties.NullText = ""
        Me.SpCardiorespiratoryEcgReview.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.GroupLayout1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        Me.GroupLayout1.Controls.Add(Me.LabelSpCardiorespiratoryEchoReview, 0, 5)
        Me.GroupLayout1.Controls.Add(Me.SpCardiorespiratoryEchoReview, 0, 6)
        Me.GroupLayout1.SetColumnSpan(Me.LabelSpCardiorespiratoryEchoReview, 2)
        Me.GroupLayout1.SetColumnSpan(Me.SpCardiorespiratoryEchoReview, 2)
        Me.LabelSpCardiorespiratoryEchoReview.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpCardiorespiratoryEchoReview.Appearance.Options.UseFont = True
        Me.LabelSpCardiorespiratoryEchoReview.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LabelSpCardiorespiratoryEchoReview.Appearance.Options.UseTextOptions = True
        Me.LabelSpCardiorespiratoryEchoReview.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpCardiorespiratoryEchoReview.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpCardiorespiratoryEchoReview.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpCardiorespiratoryEchoReview.Name = "LabelSpCardiorespiratoryEchoReview"
        Me.LabelSpCardiorespiratoryEchoReview.Text = "Echocardiography review"
        Me.LabelSpCardiorespiratoryEchoReview.TabIndex = 8
        '
        'SpCardiorespiratoryEchoReview
        '
        Me.SpCardiorespiratoryEchoReview.Name = "SpCardiorespiratoryEchoReview"
        Me.SpCardiorespiratoryEchoReview.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpCardiorespiratoryEchoReview.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpCardiorespiratoryEchoReview.Size = New System.Drawing.Size(500, 60)
        Me.SpCardiorespiratoryEchoReview.TabIndex = 9
        Me.SpCardiorespiratoryEchoReview.EditValue = Nothing
        Me.SpCardiorespiratoryEchoReview.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpCardiorespiratoryEchoReview.Properties.Appearance.Options.UseFont = True
        Me.SpCardiorespiratoryEchoReview.Properties.NullText = ""
        Me.SpCardiorespiratoryEchoReview.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        '
        'SpecialtyLayout
        '
        Me.SpecialtyLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        '
        'GroupLayout2
        '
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
        Me.GroupLayout2.RowCount = 5
        Me.GroupLayout2.TabIndex = 2
        Me.GroupLayout2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        '
        'GroupTitle2
        '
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
        Me.GroupTitle2.Text = "Investigation and monitoring"
        Me.GroupLayout2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        '
        'LabelSpCardiorespiratoryLungFunctionReview
        '
        Me.GroupLayout2.Controls.Add(Me.LabelSpCardiorespiratoryLungFunctionReview, 0, 1)
        Me.GroupLayout2.Controls.Add(Me.SpCardiorespiratoryLungFunctionReview, 0, 2)
        Me.LabelSpCardiorespiratoryLungFunctionReview.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpCardiorespiratoryLungFunctionReview.Appearance.Options.UseFont = True
        Me.LabelSpCardiorespiratoryLungFunctionReview.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LabelSpCardiorespiratoryLungFunctionReview.Appearance.Options.UseTextOptions = True
        Me.LabelSpCardiorespiratoryLungFunctionReview.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpCardiorespiratoryLungFunctionReview.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpCardiorespiratoryLungFunctionReview.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpCardiorespiratoryLungFunctionReview.Name = "LabelSpCardiorespiratoryLungFunctionReview"
        Me.LabelSpCardiorespiratoryLungFunctionReview.Text = "Lung function review"
        Me.LabelSpCardiorespiratoryLungFunctionReview.TabIndex = 0
        '
        'SpCardiorespiratoryLungFunctionReview
        '
        Me.SpCardiorespiratoryLungFunctionReview.Name = "SpCardiorespiratoryLungFunctionReview"
        Me.SpCardiorespiratoryLungFunctionReview.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpCardiorespiratoryLungFunctionReview.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpCardiorespiratoryLungFunctionReview.Size = New System.Drawing.Size(500, 60)
        Me.SpCardiorespiratoryLungFunctionReview.TabIndex = 1
        Me.SpCardiorespiratoryLungFunctionReview.EditValue = Nothing
        Me.SpCardiorespiratoryLungFunctionReview.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpCardiorespiratoryLungFunctionReview.Properties.Appearance.Options.UseFont = True
        Me.SpCardiorespiratoryLungFunctionReview.Properties.NullText = ""
        Me.SpCardiorespiratoryLungFunctionReview.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.GroupLayout2.Controls.Add(Me.LabelSpCardiorespiratoryThoracicImaging, 1, 1)
        Me.GroupLayout2.Controls.Add(Me.SpCardiorespiratoryThoracicImaging, 1, 2)
        Me.LabelSpCardiorespiratoryThoracicImaging.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpCardiorespiratoryThoracicImaging.Appearance.Options.UseFont = True
        Me.LabelSpCardiorespiratoryThoracicImaging.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LabelSpCardiorespiratoryThoracicImaging.Appearance.Options.UseTextOptions = True
        Me.LabelSpCardiorespiratoryThoracicImaging.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpCardiorespiratoryThoracicImaging.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpCardiorespiratoryThoracicImaging.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpCardiorespiratoryThoracicImaging.Name = "LabelSpCardiorespiratoryThoracicImaging"
        Me.LabelSpCardiorespiratoryThoracicImaging.Text = "Thoracic imaging review"
        Me.LabelSpCardiorespiratoryThoracicImaging.TabIndex = 2
        '
        'SpCardiorespiratoryThoracicImaging
        '
        Me.SpCardiorespiratoryThoracicImaging.Name = "SpCardiorespiratoryThoracicImaging"
        Me.SpCardiorespiratoryThoracicImaging.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpCardiorespiratoryThoracicImaging.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpCardiorespiratoryThoracicImaging.Size = New System.Drawing.Size(500, 60)
        Me.SpCardiorespiratoryThoracicImaging.TabIndex = 3
        Me.SpCardiorespiratoryThoracicImaging.EditValue = Nothing
        Me.SpCardiorespiratoryThoracicImaging.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpCardiorespiratoryThoracicImaging.Properties.Appearance.Options.UseFont = True
        Me.SpCardiorespiratoryThoracicImaging.Properties.NullText = ""
        Me.SpCardiorespiratoryThoracicImaging.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.GroupLayout2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        Me.GroupLayout2.Controls.Add(Me.LabelSpCardiorespiratoryTherapyResponse, 0, 3)
        Me.GroupLayout2.Controls.Add(Me.SpCardiorespiratoryTherapyResponse, 0, 4)
        Me.LabelSpCardiorespiratoryTherapyResponse.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpCardiorespiratoryTherapyResponse.Appearance.Options.UseFont = True
        Me.LabelSpCardiorespiratoryTherapyResponse.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LabelSpCardiorespiratoryTherapyResponse.Appearance.Options.UseTextOptions = True
        Me.LabelSpCardiorespiratoryTherapyResponse.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpCardiorespiratoryTherapyResponse.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpCardiorespiratoryTherapyResponse.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpCardiorespiratoryTherapyResponse.Name = "LabelSpCardiorespiratoryTherapyResponse"
        Me.LabelSpCardiorespiratoryTherapyResponse.Text = "Response to recorded therapy"
        Me.LabelSpCardiorespiratoryTherapyResponse.TabIndex = 4
        '
        'SpCardiorespiratoryTherapyResponse
        '
        Me.SpCardiorespiratoryTherapyResponse.Name = "SpCardiorespiratoryTherapyResponse"
        Me.SpCardiorespiratoryTherapyResponse.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpCardiorespiratoryTherapyResponse.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpCardiorespiratoryTherapyResponse.Size = New System.Drawing.Size(500, 60)
        Me.SpCardiorespiratoryTherapyResponse.TabIndex = 5
        Me.SpCardiorespiratoryTherapyResponse.EditValue = Nothing
        Me.SpCardiorespiratoryTherapyResponse.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpCardiorespiratoryTherapyResponse.Properties.Appearance.Options.UseFont = True
        Me.SpCardiorespiratoryTherapyResponse.Properties.NullText = ""
        Me.SpCardiorespiratoryTherapyResponse.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.GroupLayout2.Controls.Add(Me.LabelSpCardiorespiratoryMonitoringPlan, 1, 3)
        Me.GroupLayout2.Controls.Add(Me.SpCardiorespiratoryMonitoringPlan, 1, 4)
        Me.LabelSpCardiorespiratoryMonitoringPlan.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpCardiorespiratoryMonitoringPlan.Appearance.Options.UseFont = True
        Me.LabelSpCardiorespiratoryMonitoringPlan.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LabelSpCardiorespiratoryMonitoringPlan.Appearance.Options.UseTextOptions = True
        Me.LabelSpCardiorespiratoryMonitoringPlan.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpCardiorespiratoryMonitoringPlan.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpCardiorespiratoryMonitoringPlan.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpCardiorespiratoryMonitoringPlan.Name = "LabelSpCardiorespiratoryMonitoringPlan"
        Me.LabelSpCardiorespiratoryMonitoringPlan.Text = "Cardiorespiratory monitoring plan"
        Me.LabelSpCardiorespiratoryMonitoringPlan.TabIndex = 6
        '
        'SpCardiorespiratoryMonitoringPlan
        '
        Me.SpCardiorespiratoryMonitoringPlan.Name = "SpCardiorespiratoryMonitoringPlan"
        Me.SpCardiorespiratoryMonitoringPlan.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpCardiorespiratoryMonitoringPlan.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpCardiorespiratoryMonitoringPlan.Size = New System.Drawing.Size(500, 60)
        Me.SpCardiorespiratoryMonitoringPlan.TabIndex = 7
        Me.SpCardiorespiratoryMonitoringPlan.EditValue = Nothing
        Me.SpCardiorespiratoryMonitoringPlan.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpCardiorespiratoryMonitoringPlan.Properties.Appearance.Options.UseFont = True
        Me.SpCardiorespiratoryMonitoringPlan.Properties.NullText = ""
        Me.SpCardiorespiratoryMonitoringPlan.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        '
        'UcSpecialtyCardiorespiratory
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.AutoSize = False
        Me.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.Name = "UcSpecialtyCardiorespiratory"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Size = New System.Drawing.Size(1100, 620)
        Me.Controls.Add(Me.SpecialtyLayout)
        CType(Me.SpCardiorespiratoryBreathlessnessContext.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpCardiorespiratoryBreathlessnessDetails.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpCardiorespiratoryChestSymptoms.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpCardiorespiratoryExerciseDistanceM.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpCardiorespiratoryPositionSleepSymptoms.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpCardiorespiratoryCoughSputum.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpCardiorespiratoryOxygenDevice.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpCardiorespiratoryOxygenFlowLMin.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpCardiorespiratoryEcgReview.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpCardiorespiratoryEchoReview.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpCardiorespiratoryLungFunctionReview.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpCardiorespiratoryThoracicImaging.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpCardiorespiratoryTherapyResponse.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpCardiorespiratoryMonitoringPlan.Properties, System.ComponentModel.ISupportInitialize).EndInit()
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
    Friend WithEvents LabelSpCardiorespiratoryBreathlessnessContext As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpCardiorespiratoryBreathlessnessContext As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelSpCardiorespiratoryBreathlessnessDetails As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpCardiorespiratoryBreathlessnessDetails As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpCardiorespiratoryChestSymptoms As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpCardiorespiratoryChestSymptoms As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpCardiorespiratoryExerciseDistanceM As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpCardiorespiratoryExerciseDistanceM As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents LabelSpCardiorespiratoryPositionSleepSymptoms As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpCardiorespiratoryPositionSleepSymptoms As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents GroupLayout1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents GroupTitle1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelSpCardiorespiratoryCoughSputum As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpCardiorespiratoryCoughSputum As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpCardiorespiratoryOxygenDevice As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpCardiorespiratoryOxygenDevice As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelSpCardiorespiratoryOxygenFlowLMin As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpCardiorespiratoryOxygenFlowLMin As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents LabelSpCardiorespiratoryEcgReview As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpCardiorespiratoryEcgReview As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpCardiorespiratoryEchoReview As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpCardiorespiratoryEchoReview As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents GroupLayout2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents GroupTitle2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelSpCardiorespiratoryLungFunctionReview As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpCardiorespiratoryLungFunctionReview As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpCardiorespiratoryThoracicImaging As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpCardiorespiratoryThoracicImaging As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpCardiorespiratoryTherapyResponse As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpCardiorespiratoryTherapyResponse As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpCardiorespiratoryMonitoringPlan As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpCardiorespiratoryMonitoringPlan As DevExpress.XtraEditors.MemoEdit

End Class
