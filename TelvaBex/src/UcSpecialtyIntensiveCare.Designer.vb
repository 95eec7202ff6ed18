<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UcSpecialtyIntensiveCare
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
        Me.SpecialtyLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.GroupLayout0 = New System.Windows.Forms.TableLayoutPanel()
        Me.GroupTitle0 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelSpIntensiveCareAdmissionReason = New DevExpress.XtraEditors.LabelControl()
        Me.SpIntensiveCareAdmissionReason = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpIntensiveCareSupportGoals = New DevExpress.XtraEditors.LabelControl()
        Me.SpIntensiveCareSupportGoals = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpIntensiveCareAirwayDevice = New DevExpress.XtraEditors.LabelControl()
        Me.SpIntensiveCareAirwayDevice = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelSpIntensiveCareRespiratorySupport = New DevExpress.XtraEditors.LabelControl()
        Me.SpIntensiveCareRespiratorySupport = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelSpIntensiveCareVentilatorMode = New DevExpress.XtraEditors.LabelControl()
        Me.SpIntensiveCareVentilatorMode = New DevExpress.XtraEditors.MemoEdit()
        Me.GroupLayout1 = New System.Windows.Forms.TableLayoutPanel()
        Me.GroupTitle1 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelSpIntensiveCareInspiredOxygenPercent = New DevExpress.XtraEditors.LabelControl()
        Me.SpIntensiveCareInspiredOxygenPercent = New DevExpress.XtraEditors.SpinEdit()
        Me.LabelSpIntensiveCarePeepCmH2O = New DevExpress.XtraEditors.LabelControl()
        Me.SpIntensiveCarePeepCmH2O = New DevExpress.XtraEditors.SpinEdit()
        Me.LabelSpIntensiveCareCirculatorySupport = New DevExpress.XtraEditors.LabelControl()
        Me.SpIntensiveCareCirculatorySupport = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpIntensiveCareFluidInputMl = New DevExpress.XtraEditors.LabelControl()
        Me.SpIntensiveCareFluidInputMl = New DevExpress.XtraEditors.SpinEdit()
        Me.LabelSpIntensiveCareFluidOutputMl = New DevExpress.XtraEditors.LabelControl()
        Me.SpIntensiveCareFluidOutputMl = New DevExpress.XtraEditors.SpinEdit()
        Me.GroupLayout2 = New System.Windows.Forms.TableLayoutPanel()
        Me.GroupTitle2 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelSpIntensiveCareFluidIntervalHours = New DevExpress.XtraEditors.LabelControl()
        Me.SpIntensiveCareFluidIntervalHours = New DevExpress.XtraEditors.SpinEdit()
        Me.LabelSpIntensiveCareNeurologicalSedationReview = New DevExpress.XtraEditors.LabelControl()
        Me.SpIntensiveCareNeurologicalSedationReview = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpIntensiveCareOrganSupportNutrition = New DevExpress.XtraEditors.LabelControl()
        Me.SpIntensiveCareOrganSupportNutrition = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpIntensiveCareDevicesInfectionReview = New DevExpress.XtraEditors.LabelControl()
        Me.SpIntensiveCareDevicesInfectionReview = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpIntensiveCareDailyPlanHandover = New DevExpress.XtraEditors.LabelControl()
        Me.SpIntensiveCareDailyPlanHandover = New DevExpress.XtraEditors.MemoEdit()
        CType(Me.SpIntensiveCareAdmissionReason.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpIntensiveCareSupportGoals.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpIntensiveCareAirwayDevice.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpIntensiveCareRespiratorySupport.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpIntensiveCareVentilatorMode.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpIntensiveCareInspiredOxygenPercent.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpIntensiveCarePeepCmH2O.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpIntensiveCareCirculatorySupport.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpIntensiveCareFluidInputMl.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpIntensiveCareFluidOutputMl.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpIntensiveCareFluidIntervalHours.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpIntensiveCareNeurologicalSedationReview.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpIntensiveCareOrganSupportNutrition.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpIntensiveCareDevicesInfectionReview.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpIntensiveCareDailyPlanHandover.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.GroupTitle0.Text = "Intensive care - Critical care context and support"
        Me.GroupLayout0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        Me.GroupLayout0.Controls.Add(Me.LabelSpIntensiveCareAdmissionReason, 0, 1)
        Me.GroupLayout0.Controls.Add(Me.SpIntensiveCareAdmissionReason, 0, 2)
        Me.LabelSpIntensiveCareAdmissionReason.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpIntensiveCareAdmissionReason.Appearance.Options.UseFont = True
        Me.LabelSpIntensiveCareAdmissionReason.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LabelSpIntensiveCareAdmissionReason.Appearance.Options.UseTextOptions = True
        Me.LabelSpIntensiveCareAdmissionReason.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpIntensiveCareAdmissionReason.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpIntensiveCareAdmissionReason.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpIntensiveCareAdmissionReason.Name = "LabelSpIntensiveCareAdmissionReason"
        Me.LabelSpIntensiveCareAdmissionReason.Text = "Reason for critical care"
        Me.LabelSpIntensiveCareAdmissionReason.TabIndex = 0
        Me.SpIntensiveCareAdmissionReason.Name = "SpIntensiveCareAdmissionReason"
        Me.SpIntensiveCareAdmissionReason.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpIntensiveCareAdmissionReason.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpIntensiveCareAdmissionReason.Size = New System.Drawing.Size(500, 60)
        Me.SpIntensiveCareAdmissionReason.TabIndex = 1
        Me.SpIntensiveCareAdmissionReason.EditValue = Nothing
        Me.SpIntensiveCareAdmissionReason.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpIntensiveCareAdmissionReason.Properties.Appearance.Options.UseFont = True
        Me.SpIntensiveCareAdmissionReason.Properties.NullText = ""
        Me.SpIntensiveCareAdmissionReason.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.GroupLayout0.Controls.Add(Me.LabelSpIntensiveCareSupportGoals, 1, 1)
        Me.GroupLayout0.Controls.Add(Me.SpIntensiveCareSupportGoals, 1, 2)
        Me.LabelSpIntensiveCareSupportGoals.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpIntensiveCareSupportGoals.Appearance.Options.UseFont = True
        Me.LabelSpIntensiveCareSupportGoals.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LabelSpIntensiveCareSupportGoals.Appearance.Options.UseTextOptions = True
        Me.LabelSpIntensiveCareSupportGoals.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpIntensiveCareSupportGoals.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpIntensiveCareSupportGoals.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpIntensiveCareSupportGoals.Name = "LabelSpIntensiveCareSupportGoals"
        Me.LabelSpIntensiveCareSupportGoals.Text = "Documented support goals / care discussion"
        Me.LabelSpIntensiveCareSupportGoals.TabIndex = 2
        Me.SpIntensiveCareSupportGoals.Name = "SpIntensiveCareSupportGoals"
        Me.SpIntensiveCareSupportGoals.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpIntensiveCareSupportGoals.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpIntensiveCareSupportGoals.Size = New System.Drawing.Size(500, 60)
        Me.SpIntensiveCareSupportGoals.TabIndex = 3
        Me.SpIntensiveCareSupportGoals.EditValue = Nothing
        Me.SpIntensiveCareSupportGoals.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpIntensiveCareSupportGoals.Properties.Appearance.Options.UseFont = True
        Me.SpIntensiveCareSupportGoals.Properties.NullText = ""
        Me.SpIntensiveCareSupportGoals.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.GroupLayout0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 36.0!))
        Me.GroupLayout0.Controls.Add(Me.LabelSpIntensiveCareAirwayDevice, 0, 3)
        Me.GroupLayout0.Controls.Add(Me.SpIntensiveCareAirwayDevice, 0, 4)
        Me.LabelSpIntensiveCareAirwayDevice.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpIntensiveCareAirwayDevice.Appearance.Options.UseFont = True
        Me.LabelSpIntensiveCareAirwayDevice.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LabelSpIntensiveCareAirwayDevice.Appearance.Options.UseTextOptions = True
        Me.LabelSpIntensiveCareAirwayDevice.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpIntensiveCareAirwayDevice.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpIntensiveCareAirwayDevice.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpIntensiveCareAirwayDevice.Name = "LabelSpIntensiveCareAirwayDevice"
        Me.LabelSpIntensiveCareAirwayDevice.Text = "Airway device"
        Me.LabelSpIntensiveCareAirwayDevice.TabIndex = 4
        Me.SpIntensiveCareAirwayDevice.Name = "SpIntensiveCareAirwayDevice"
        Me.SpIntensiveCareAirwayDevice.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpIntensiveCareAirwayDevice.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpIntensiveCareAirwayDevice.Size = New System.Drawing.Size(500, 28)
        Me.SpIntensiveCareAirwayDevice.TabIndex = 5
        Me.SpIntensiveCareAirwayDevice.EditValue = Nothing
        Me.SpIntensiveCareAirwayDevice.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpIntensiveCareAirwayDevice.Properties.Appearance.Options.UseFont = True
        Me.SpIntensiveCareAirwayDevice.Properties.NullText = ""
        Me.SpIntensiveCareAirwayDevice.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.SpIntensiveCareAirwayDevice.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear)})
        Me.SpIntensiveCareAirwayDevice.Properties.Buttons(1).ToolTip = "Clear value"
        Me.SpIntensiveCareAirwayDevice.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.SpIntensiveCareAirwayDevice.Properties.Items.AddRange(New Object() {"None", "Endotracheal tube", "Tracheostomy", "Other"})
        Me.GroupLayout0.Controls.Add(Me.LabelSpIntensiveCareRespiratorySupport, 1, 3)
        Me.GroupLayout0.Controls.Add(Me.SpIntensiveCareRespiratorySupport, 1, 4)
        Me.LabelSpIntensiveCareRespiratorySupport.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpIntensiveCareRespiratorySupport.Appearance.Options.UseFont = True
        Me.LabelSpIntensiveCareRespiratorySupport.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LabelSpIntensiveCareRespiratorySupport.Appearance.Options.UseTextOptions = True
        Me.LabelSpIntensiveCareRespiratorySupport.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpIntensiveCareRespiratorySupport.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpIntensiveCareRespiratorySupport.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpIntensiveCareRespiratorySupport.Name = "LabelSpIntensiveCareRespiratorySupport"
        Me.LabelSpIntensiveCareRespiratorySupport.Text = "Respiratory support"
        Me.LabelSpIntensiveCareRespiratorySupport.TabIndex = 6
        Me.SpIntensiveCareRespiratorySupport.Name = "SpIntensiveCareRespiratorySupport"
        Me.SpIntensiveCareRespiratorySupport.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpIntensiveCareRespiratorySupport.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpIntensiveCareRespiratorySupport.Size = New System.Drawing.Size(500, 28)
        Me.SpIntensiveCareRespiratorySupport.TabIndex = 7
        Me.SpIntensiveCareRespiratorySupport.EditValue = Nothing
        Me.SpIntensiveCareRespiratorySupport.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpIntensiveCareRespiratorySupport.Properties.Appearance.Options.UseFont = True
        Me.SpIntensiveCareRespiratorySupport.Properties.NullText = ""
        Me.SpIntensiveCareRespiratorySupport.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.SpIntensiveCareRespiratorySupport.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear)})
        Me.SpIntensiveCareRespiratorySupport.Properties.Buttons(1).ToolTip = "Clear value"
        Me.SpIntensiveCareRespiratorySupport.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.SpIntensiveCareRespiratorySupport.Properties.Items.AddRange(New Object() {"Spontaneous breathing", "Oxygen therapy", "Noninvasive ventilation", "Invasive ventilation", "Other"})
        Me.GroupLayout0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        Me.GroupLayout0.Controls.Add(Me.LabelSpIntensiveCareVentilatorMode, 0, 5)
        Me.GroupLayout0.Controls.Add(Me.SpIntensiveCareVentilatorMode, 0, 6)
        Me.GroupLayout0.SetColumnSpan(Me.LabelSpIntensiveCareVentilatorMode, 2)
        Me.GroupLayout0.SetColumnSpan(Me.SpIntensiveCareVentilatorMode, 2)
        Me.LabelSpIntensiveCareVentilatorMode.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpIntensiveCareVentilatorMode.Appearance.Options.UseFont = True
        Me.LabelSpIntensiveCareVentilatorMode.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LabelSpIntensiveCareVentilatorMode.Appearance.Options.UseTextOptions = True
        Me.LabelSpIntensiveCareVentilatorMode.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpIntensiveCareVentilatorMode.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpIntensiveCareVentilatorMode.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpIntensiveCareVentilatorMode.Name = "LabelSpIntensiveCareVentilatorMode"
        Me.LabelSpIntensiveCareVentilatorMode.Text = "Recorded ventilator mode"
        Me.LabelSpIntensiveCareVentilatorMode.TabIndex = 8
        Me.SpIntensiveCareVentilatorMode.Name = "SpIntensiveCareVentilatorMode"
        Me.SpIntensiveCareVentilatorMode.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpIntensiveCareVentilatorMode.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpIntensiveCareVentilatorMode.Size = New System.Drawing.Size(500, 60)
        Me.SpIntensiveCareVentilatorMode.TabIndex = 9
        Me.SpIntensiveCareVentilatorMode.EditValue = Nothing
        Me.SpIntensiveCareVentilatorMode.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpIntensiveCareVentilatorMode.Properties.Appearance.Options.UseFont = True
        Me.SpIntensiveCareVentilatorMode.Properties.NullText = ""
        Me.SpIntensiveCareVentilatorMode.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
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
        Me.GroupTitle1.Text = "Settings and fluid record"
        Me.GroupLayout1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 36.0!))
        Me.GroupLayout1.Controls.Add(Me.LabelSpIntensiveCareInspiredOxygenPercent, 0, 1)
        Me.GroupLayout1.Controls.Add(Me.SpIntensiveCareInspiredOxygenPercent, 0, 2)
        Me.LabelSpIntensiveCareInspiredOxygenPercent.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpIntensiveCareInspiredOxygenPercent.Appearance.Options.UseFont = True
        Me.LabelSpIntensiveCareInspiredOxygenPercent.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LabelSpIntensiveCareInspiredOxygenPercent.Appearance.Options.UseTextOptions = True
        Me.LabelSpIntensiveCareInspiredOxygenPercent.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpIntensiveCareInspiredOxygenPercent.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpIntensiveCareInspiredOxygenPercent.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpIntensiveCareInspiredOxygenPercent.Name = "LabelSpIntensiveCareInspiredOxygenPercent"
        Me.LabelSpIntensiveCareInspiredOxygenPercent.Text = "Recorded inspired oxygen (%)"
        Me.LabelSpIntensiveCareInspiredOxygenPercent.TabIndex = 0
        Me.SpIntensiveCareInspiredOxygenPercent.Name = "SpIntensiveCareInspiredOxygenPercent"
        Me.SpIntensiveCareInspiredOxygenPercent.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpIntensiveCareInspiredOxygenPercent.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpIntensiveCareInspiredOxygenPercent.Size = New System.Drawing.Size(500, 28)
        Me.SpIntensiveCareInspiredOxygenPercent.TabIndex = 1
        Me.SpIntensiveCareInspiredOxygenPercent.EditValue = Nothing
        Me.SpIntensiveCareInspiredOxygenPercent.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpIntensiveCareInspiredOxygenPercent.Properties.Appearance.Options.UseFont = True
        Me.SpIntensiveCareInspiredOxygenPercent.Properties.NullText = ""
        Me.SpIntensiveCareInspiredOxygenPercent.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.SpIntensiveCareInspiredOxygenPercent.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear)})
        Me.SpIntensiveCareInspiredOxygenPercent.Properties.Buttons(1).ToolTip = "Clear value"
        Me.SpIntensiveCareInspiredOxygenPercent.Properties.IsFloatValue = True
        CType(Me.SpIntensiveCareInspiredOxygenPercent.Properties, DevExpress.XtraEditors.Repository.RepositoryItemSpinEdit).Mask.EditMask = "0.##"
        CType(Me.SpIntensiveCareInspiredOxygenPercent.Properties, DevExpress.XtraEditors.Repository.RepositoryItemSpinEdit).Mask.UseMaskAsDisplayFormat = True
        Me.SpIntensiveCareInspiredOxygenPercent.Properties.MinValue = CType(0D, Decimal)
        Me.SpIntensiveCareInspiredOxygenPercent.Properties.MaxValue = CType(100D, Decimal)
        Me.GroupLayout1.Controls.Add(Me.LabelSpIntensiveCarePeepCmH2O, 1, 1)
        Me.GroupLayout1.Controls.Add(Me.SpIntensiveCarePeepCmH2O, 1, 2)
        Me.LabelSpIntensiveCarePeepCmH2O.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpIntensiveCarePeepCmH2O.Appearance.Options.UseFont = True
        Me.LabelSpIntensiveCarePeepCmH2O.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LabelSpIntensiveCarePeepCmH2O.Appearance.Options.UseTextOptions = True
        Me.LabelSpIntensiveCarePeepCmH2O.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpIntensiveCarePeepCmH2O.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpIntensiveCarePeepCmH2O.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpIntensiveCarePeepCmH2O.Name = "LabelSpIntensiveCarePeepCmH2O"
        Me.LabelSpIntensiveCarePeepCmH2O.Text = "Recorded PEEP (cmH2O)"
        Me.LabelSpIntensiveCarePeepCmH2O.TabIndex = 2
        Me.SpIntensiveCarePeepCmH2O.Name = "SpIntensiveCarePeepCmH2O"
        Me.SpIntensiveCarePeepCmH2O.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpIntensiveCarePeepCmH2O.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpIntensiveCarePeepCmH2O.Size = New System.Drawing.Size(500, 28)
        Me.SpIntensiveCarePeepCmH2O.TabIndex = 3
        Me.SpIntensiveCarePeepCmH2O.EditValue = Nothing
        Me.SpIntensiveCarePeepCmH2O.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpIntensiveCarePeepCmH2O.Properties.Appearance.Options.UseFont = True
        Me.SpIntensiveCarePeepCmH2O.Properties.NullText = ""
        Me.SpIntensiveCarePeepCmH2O.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.SpIntensiveCarePeepCmH2O.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear)})
        Me.SpIntensiveCarePeepCmH2O.Properties.Buttons(1).ToolTip = "Clear value"
        Me.SpIntensiveCarePeepCmH2O.Properties.IsFloatValue = True
        CType(Me.SpIntensiveCarePeepCmH2O.Properties, DevExpress.XtraEditors.Repository.RepositoryItemSpinEdit).Mask.EditMask = "0.##"
        CType(Me.SpIntensiveCarePeepCmH2O.Properties, DevExpress.XtraEditors.Repository.RepositoryItemSpinEdit).Mask.UseMaskAsDisplayFormat = True
        Me.SpIntensiveCarePeepCmH2O.Properties.MinValue = CType(0D, Decimal)
        Me.SpIntensiveCarePeepCmH2O.Properties.MaxValue = Decimal.MaxValue
        Me.GroupLayout1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        Me.GroupLayout1.Controls.Add(Me.LabelSpIntensiveCareCirculatorySupport, 0, 3)
        Me.GroupLayout1.Controls.Add(Me.SpIntensiveCareCirculatorySupport, 0, 4)
        Me.LabelSpIntensiveCareCirculatorySupport.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpIntensiveCareCirculatorySupport.Appearance.Options.UseFont = True
        Me.LabelSpIntensiveCareCirculatorySupport.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LabelSpIntensiveCareCirculatorySupport.Appearance.Options.UseTextOptions = True
        Me.LabelSpIntensiveCareCirculatorySupport.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpIntensiveCareCirculatorySupport.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpIntensiveCareCirculatorySupport.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpIntensiveCareCirculatorySupport.Name = "LabelSpIntensiveCareCirculatorySupport"
        Me.LabelSpIntensiveCareCirculatorySupport.Text = "Circulatory support / medicines"
        Me.LabelSpIntensiveCareCirculatorySupport.TabIndex = 4
        Me.SpIntensiveCareCirculatorySupport.Name = "SpIntensiveCareCirculatorySupport"
        Me.SpIntensiveCareCirculatorySupport.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpIntensiveCareCirculatorySupport.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpIntensiveCareCirculatorySupport.Size = New System.Drawing.Size(500, 60)
        Me.SpIntensiveCareCirculatorySupport.TabIndex = 5
        Me.SpIntensiveCareCirculatorySupport.EditValue = Nothing
        Me.SpIntensiveCareCirculatorySupport.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpIntensiveCareCirculatorySupport.Properties.Appearance.Options.UseFont = True
        Me.SpIntensiveCareCirculatorySupport.Properties.NullText = ""
        Me.SpIntensiveCareCirculatorySupport.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.GroupLayout1.Controls.Add(Me.LabelSpIntensiveCareFluidInputMl, 1, 3)
        Me.GroupLayout1.Controls.Add(Me.SpIntensiveCareFluidInputMl, 1, 4)
        Me.LabelSpIntensiveCareFluidInputMl.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpIntensiveCareFluidInputMl.Appearance.Options.UseFont = True
        Me.LabelSpIntensiveCareFluidInputMl.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LabelSpIntensiveCareFluidInputMl.Appearance.Options.UseTextOptions = True
        Me.LabelSpIntensiveCareFluidInputMl.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpIntensiveCareFluidInputMl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpIntensiveCareFluidInputMl.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpIntensiveCareFluidInputMl.Name = "LabelSpIntensiveCareFluidInputMl"
        Me.LabelSpIntensiveCareFluidInputMl.Text = "Fluid input during interval (mL)"
        Me.LabelSpIntensiveCareFluidInputMl.TabIndex = 6
        Me.SpIntensiveCareFluidInputMl.Name = "SpIntensiveCareFluidInputMl"
        Me.SpIntensiveCareFluidInputMl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpIntensiveCareFluidInputMl.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpIntensiveCareFluidInputMl.Size = New System.Drawing.Size(500, 28)
        Me.SpIntensiveCareFluidInputMl.TabIndex = 7
        Me.SpIntensiveCareFluidInputMl.EditValue = Nothing
        Me.SpIntensiveCareFluidInputMl.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpIntensiveCareFluidInputMl.Properties.Appearance.Options.UseFont = True
        Me.SpIntensiveCareFluidInputMl.Properties.NullText = ""
        Me.SpIntensiveCareFluidInputMl.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.SpIntensiveCareFluidInputMl.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear)})
        Me.SpIntensiveCareFluidInputMl.Properties.Buttons(1).ToolTip = "Clear value"
        Me.SpIntensiveCareFluidInputMl.Properties.IsFloatValue = True
        CType(Me.SpIntensiveCareFluidInputMl.Properties, DevExpress.XtraEditors.Repository.RepositoryItemSpinEdit).Mask.EditMask = "0.##"
        CType(Me.SpIntensiveCareFluidInputMl.Properties, DevExpress.XtraEditors.Repository.RepositoryItemSpinEdit).Mask.UseMaskAsDisplayFormat = True
        Me.SpIntensiveCareFluidInputMl.Properties.MinValue = CType(0D, Decimal)
        Me.SpIntensiveCareFluidInputMl.Properties.MaxValue = Decimal.MaxValue
        Me.GroupLayout1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 36.0!))
        Me.GroupLayout1.Controls.Add(Me.LabelSpIntensiveCareFluidOutputMl, 0, 5)
        Me.GroupLayout1.Controls.Add(Me.SpIntensiveCareFluidOutputMl, 0, 6)
        Me.GroupLayout1.SetColumnSpan(Me.LabelSpIntensiveCareFluidOutputMl, 2)
        Me.GroupLayout1.SetColumnSpan(Me.SpIntensiveCareFluidOutputMl, 2)
        Me.LabelSpIntensiveCareFluidOutputMl.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpIntensiveCareFluidOutputMl.Appearance.Options.UseFont = True
        Me.LabelSpIntensiveCareFluidOutputMl.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LabelSpIntensiveCareFluidOutputMl.Appearance.Options.UseTextOptions = True
        Me.LabelSpIntensiveCareFluidOutputMl.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpIntensiveCareFluidOutputMl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpIntensiveCareFluidOutputMl.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpIntensiveCareFluidOutputMl.Name = "LabelSpIntensiveCareFluidOutputMl"
        Me.LabelSpIntensiveCareFluidOutputMl.Text = "Fluid output during interval (mL)"
        Me.LabelSpIntensiveCareFluidOutputMl.TabIndex = 8
        Me.SpIntensiveCareFluidOutputMl.Name = "SpIntensiveCareFluidOutputMl"
        Me.SpIntensiveCareFluidOutputMl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpIntensiveCareFluidOutputMl.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpIntensiveCareFluidOutputMl.Size = New System.Drawing.Size(500, 28)
        Me.SpIntensiveCareFluidOutputMl.TabIndex = 9
        Me.SpIntensiveCareFluidOutputMl.EditValue = Nothing
        Me.SpIntensiveCareFluidOutputMl.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpIntensiveCareFluidOutputMl.Properties.Appearance.Options.UseFont = True
        Me.SpIntensiveCareFluidOutputMl.Properties.NullText = ""
        Me.SpIntensiveCareFluidOutputMl.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.SpIntensiveCareFluidOutputMl.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear)})
        Me.SpIntensiveCareFluidOutputMl.Properties.Buttons(1).ToolTip = "Clear value"
        Me.SpIntensiveCareFluidOutputMl.Properties.IsFloatValue = True
        CType(Me.SpIntensiveCareFluidOutputMl.Properties, DevExpress.XtraEditors.Repository.RepositoryItemSpinEdit).Mask.EditMask = "0.##"
        CType(Me.SpIntensiveCareFluidOutputMl.Properties, DevExpress.XtraEditors.Repository.RepositoryItemSpinEdit).Mask.UseMaskAsDisplayFormat = True
        Me.SpIntensiveCareFluidOutputMl.Properties.MinValue = CType(0D, Decimal)
        Me.SpIntensiveCareFluidOutputMl.Properties.MaxValue = Decimal.MaxValue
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
        Me.GroupTitle2.Text = "Daily multidisciplinary review"
        Me.GroupLayout2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        Me.GroupLayout2.Controls.Add(Me.LabelSpIntensiveCareFluidIntervalHours, 0, 1)
        Me.GroupLayout2.Controls.Add(Me.SpIntensiveCareFluidIntervalHours, 0, 2)
        Me.LabelSpIntensiveCareFluidIntervalHours.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpIntensiveCareFluidIntervalHours.Appearance.Options.UseFont = True
        Me.LabelSpIntensiveCareFluidIntervalHours.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LabelSpIntensiveCareFluidIntervalHours.Appearance.Options.UseTextOptions = True
        Me.LabelSpIntensiveCareFluidIntervalHours.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpIntensiveCareFluidIntervalHours.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpIntensiveCareFluidIntervalHours.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpIntensiveCareFluidIntervalHours.Name = "LabelSpIntensiveCareFluidIntervalHours"
        Me.LabelSpIntensiveCareFluidIntervalHours.Text = "Fluid recording interval (hours)"
        Me.LabelSpIntensiveCareFluidIntervalHours.TabIndex = 0
        Me.SpIntensiveCareFluidIntervalHours.Name = "SpIntensiveCareFluidIntervalHours"
        Me.SpIntensiveCareFluidIntervalHours.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpIntensiveCareFluidIntervalHours.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpIntensiveCareFluidIntervalHours.Size = New System.Drawing.Size(500, 28)
        Me.SpIntensiveCareFluidIntervalHours.TabIndex = 1
        Me.SpIntensiveCareFluidIntervalHours.EditValue = Nothing
        Me.SpIntensiveCareFluidIntervalHours.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpIntensiveCareFluidIntervalHours.Properties.Appearance.Options.UseFont = True
        Me.SpIntensiveCareFluidIntervalHours.Properties.NullText = ""
        Me.SpIntensiveCareFluidIntervalHours.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.SpIntensiveCareFluidIntervalHours.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear)})
        Me.SpIntensiveCareFluidIntervalHours.Properties.Buttons(1).ToolTip = "Clear value"
        Me.SpIntensiveCareFluidIntervalHours.Properties.IsFloatValue = True
        CType(Me.SpIntensiveCareFluidIntervalHours.Properties, DevExpress.XtraEditors.Repository.RepositoryItemSpinEdit).Mask.EditMask = "0.##"
        CType(Me.SpIntensiveCareFluidIntervalHours.Properties, DevExpress.XtraEditors.Repository.RepositoryItemSpinEdit).Mask.UseMaskAsDisplayFormat = True
        Me.SpIntensiveCareFluidIntervalHours.Properties.MinValue = CType(0.01D, Decimal)
        Me.SpIntensiveCareFluidIntervalHours.Properties.MaxValue = Decimal.MaxValue
        Me.GroupLayout2.Controls.Add(Me.LabelSpIntensiveCareNeurologicalSedationReview, 1, 1)
        Me.GroupLayout2.Controls.Add(Me.SpIntensiveCareNeurologicalSedationReview, 1, 2)
        Me.LabelSpIntensiveCareNeurologicalSedationReview.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpIntensiveCareNeurologicalSedationReview.Appearance.Options.UseFont = True
        Me.LabelSpIntensiveCareNeurologicalSedationReview.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LabelSpIntensiveCareNeurologicalSedationReview.Appearance.Options.UseTextOptions = True
        Me.LabelSpIntensiveCareNeurologicalSedationReview.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpIntensiveCareNeurologicalSedationReview.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpIntensiveCareNeurologicalSedationReview.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpIntensiveCareNeurologicalSedationReview.Name = "LabelSpIntensiveCareNeurologicalSedationReview"
        Me.LabelSpIntensiveCareNeurologicalSedationReview.Text = "Neurological / sedation review"
        Me.LabelSpIntensiveCareNeurologicalSedationReview.TabIndex = 2
        Me.SpIntensiveCareNeurologicalSedationReview.Name = "SpIntensiveCareNeurologicalSedationReview"
        Me.SpIntensiveCareNeurologicalSedationReview.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpIntensiveCareNeurologicalSedationReview.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpIntensiveCareNeurologicalSedationReview.Size = New System.Drawing.Size(500, 60)
        Me.SpIntensiveCareNeurologicalSedationReview.TabIndex = 3
        Me.SpIntensiveCareNeurologicalSedationReview.EditValue = Nothing
        Me.SpIntensiveCareNeurologicalSedationReview.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpIntensiveCareNeurologicalSedationReview.Properties.Appearance.Options.UseFont = True
        Me.SpIntensiveCareNeurologicalSedationReview.Properties.NullText = ""
        Me.SpIntensiveCareNeurologicalSedationReview.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.GroupLayout2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        Me.GroupLayout2.Controls.Add(Me.LabelSpIntensiveCareOrganSupportNutrition, 0, 3)
        Me.GroupLayout2.Controls.Add(Me.SpIntensiveCareOrganSupportNutrition, 0, 4)
        Me.LabelSpIntensiveCareOrganSupportNutrition.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpIntensiveCareOrganSupportNutrition.Appearance.Options.UseFont = True
        Me.LabelSpIntensiveCareOrganSupportNutrition.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LabelSpIntensiveCareOrganSupportNutrition.Appearance.Options.UseTextOptions = True
        Me.LabelSpIntensiveCareOrganSupportNutrition.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpIntensiveCareOrganSupportNutrition.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpIntensiveCareOrganSupportNutrition.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpIntensiveCareOrganSupportNutrition.Name = "LabelSpIntensiveCareOrganSupportNutrition"
        Me.LabelSpIntensiveCareOrganSupportNutrition.Text = "Other organ support / nutrition"
        Me.LabelSpIntensiveCareOrganSupportNutrition.TabIndex = 4
        Me.SpIntensiveCareOrganSupportNutrition.Name = "SpIntensiveCareOrganSupportNutrition"
        Me.SpIntensiveCareOrganSupportNutrition.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpIntensiveCareOrganSupportNutrition.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpIntensiveCareOrganSupportNutrition.Size = New System.Drawing.Size(500, 60)
        Me.SpIntensiveCareOrganSupportNutrition.TabIndex = 5
        Me.SpIntensiveCareOrganSupportNutrition.EditValue = Nothing
        Me.SpIntensiveCareOrganSupportNutrition.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpIntensiveCareOrganSupportNutrition.Properties.Appearance.Options.UseFont = True
        Me.SpIntensiveCareOrganSupportNutrition.Properties.NullText = ""
        Me.SpIntensiveCareOrganSupportNutrition.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.GroupLayout2.Controls.Add(Me.LabelSpIntensiveCareDevicesInfectionReview, 1, 3)
        Me.GroupLayout2.Controls.Add(Me.SpIntensiveCareDevicesInfectionReview, 1, 4)
        Me.LabelSpIntensiveCareDevicesInfectionReview.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpIntensiveCareDevicesInfectionReview.Appearance.Options.UseFont = True
        Me.LabelSpIntensiveCareDevicesInfectionReview.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LabelSpIntensiveCareDevicesInfectionReview.Appearance.Options.UseTextOptions = True
        Me.LabelSpIntensiveCareDevicesInfectionReview.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpIntensiveCareDevicesInfectionReview.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpIntensiveCareDevicesInfectionReview.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpIntensiveCareDevicesInfectionReview.Name = "LabelSpIntensiveCareDevicesInfectionReview"
        Me.LabelSpIntensiveCareDevicesInfectionReview.Text = "Lines / devices / infection review"
        Me.LabelSpIntensiveCareDevicesInfectionReview.TabIndex = 6
        Me.SpIntensiveCareDevicesInfectionReview.Name = "SpIntensiveCareDevicesInfectionReview"
        Me.SpIntensiveCareDevicesInfectionReview.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpIntensiveCareDevicesInfectionReview.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpIntensiveCareDevicesInfectionReview.Size = New System.Drawing.Size(500, 60)
        Me.SpIntensiveCareDevicesInfectionReview.TabIndex = 7
        Me.SpIntensiveCareDevicesInfectionReview.EditValue = Nothing
        Me.SpIntensiveCareDevicesInfectionReview.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpIntensiveCareDevicesInfectionReview.Properties.Appearance.Options.UseFont = True
        Me.SpIntensiveCareDevicesInfectionReview.Properties.NullText = ""
        Me.SpIntensiveCareDevicesInfectionReview.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.GroupLayout2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        Me.GroupLayout2.Controls.Add(Me.LabelSpIntensiveCareDailyPlanHandover, 0, 5)
        Me.GroupLayout2.Controls.Add(Me.SpIntensiveCareDailyPlanHandover, 0, 6)
        Me.GroupLayout2.SetColumnSpan(Me.LabelSpIntensiveCareDailyPlanHandover, 2)
        Me.GroupLayout2.SetColumnSpan(Me.SpIntensiveCareDailyPlanHandover, 2)
        Me.LabelSpIntensiveCareDailyPlanHandover.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpIntensiveCareDailyPlanHandover.Appearance.Options.UseFont = True
        Me.LabelSpIntensiveCareDailyPlanHandover.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LabelSpIntensiveCareDailyPlanHandover.Appearance.Options.UseTextOptions = True
        Me.LabelSpIntensiveCareDailyPlanHandover.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpIntensiveCareDailyPlanHandover.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpIntensiveCareDailyPlanHandover.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpIntensiveCareDailyPlanHandover.Name = "LabelSpIntensiveCareDailyPlanHandover"
        Me.LabelSpIntensiveCareDailyPlanHandover.Text = "Daily plan / multidisciplinary handover"
        Me.LabelSpIntensiveCareDailyPlanHandover.TabIndex = 8
        Me.SpIntensiveCareDailyPlanHandover.Name = "SpIntensiveCareDailyPlanHandover"
        Me.SpIntensiveCareDailyPlanHandover.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpIntensiveCareDailyPlanHandover.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpIntensiveCareDailyPlanHandover.Size = New System.Drawing.Size(500, 60)
        Me.SpIntensiveCareDailyPlanHandover.TabIndex = 9
        Me.SpIntensiveCareDailyPlanHandover.EditValue = Nothing
        Me.SpIntensiveCareDailyPlanHandover.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpIntensiveCareDailyPlanHandover.Properties.Appearance.Options.UseFont = True
        Me.SpIntensiveCareDailyPlanHandover.Properties.NullText = ""
        Me.SpIntensiveCareDailyPlanHandover.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        '
        'UcSpecialtyIntensiveCare
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.AutoSize = False
        Me.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.Name = "UcSpecialtyIntensiveCare"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Size = New System.Drawing.Size(1100, 620)
        Me.Controls.Add(Me.SpecialtyLayout)
        CType(Me.SpIntensiveCareAdmissionReason.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpIntensiveCareSupportGoals.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpIntensiveCareAirwayDevice.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpIntensiveCareRespiratorySupport.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpIntensiveCareVentilatorMode.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpIntensiveCareInspiredOxygenPercent.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpIntensiveCarePeepCmH2O.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpIntensiveCareCirculatorySupport.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpIntensiveCareFluidInputMl.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpIntensiveCareFluidOutputMl.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpIntensiveCareFluidIntervalHours.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpIntensiveCareNeurologicalSedationReview.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpIntensiveCareOrganSupportNutrition.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpIntensiveCareDevicesInfectionReview.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpIntensiveCareDailyPlanHandover.Properties, System.ComponentModel.ISupportInitialize).EndInit()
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
    Friend WithEvents LabelSpIntensiveCareAdmissionReason As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpIntensiveCareAdmissionReason As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpIntensiveCareSupportGoals As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpIntensiveCareSupportGoals As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpIntensiveCareAirwayDevice As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpIntensiveCareAirwayDevice As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelSpIntensiveCareRespiratorySupport As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpIntensiveCareRespiratorySupport As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelSpIntensiveCareVentilatorMode As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpIntensiveCareVentilatorMode As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents GroupLayout1 As TableLayoutPanel
    Friend WithEvents GroupTitle1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelSpIntensiveCareInspiredOxygenPercent As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpIntensiveCareInspiredOxygenPercent As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents LabelSpIntensiveCarePeepCmH2O As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpIntensiveCarePeepCmH2O As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents LabelSpIntensiveCareCirculatorySupport As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpIntensiveCareCirculatorySupport As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpIntensiveCareFluidInputMl As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpIntensiveCareFluidInputMl As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents LabelSpIntensiveCareFluidOutputMl As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpIntensiveCareFluidOutputMl As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents GroupLayout2 As TableLayoutPanel
    Friend WithEvents GroupTitle2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelSpIntensiveCareFluidIntervalHours As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpIntensiveCareFluidIntervalHours As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents LabelSpIntensiveCareNeurologicalSedationReview As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpIntensiveCareNeurologicalSedationReview As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpIntensiveCareOrganSupportNutrition As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpIntensiveCareOrganSupportNutrition As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpIntensiveCareDevicesInfectionReview As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpIntensiveCareDevicesInfectionReview As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpIntensiveCareDailyPlanHandover As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpIntensiveCareDailyPlanHandover As DevExpress.XtraEditors.MemoEdit
End Class
