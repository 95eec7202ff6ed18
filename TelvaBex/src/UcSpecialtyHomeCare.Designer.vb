<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class UcSpecialtyHomeCare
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
        Me.LabelSpHomeCareVisitDate = New DevExpress.XtraEditors.LabelControl()
        Me.SpHomeCareVisitDate = New DevExpress.XtraEditors.DateEdit()
        Me.LabelSpHomeCareVisitSetting = New DevExpress.XtraEditors.LabelControl()
        Me.SpHomeCareVisitSetting = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelSpHomeCareVisitPurpose = New DevExpress.XtraEditors.LabelControl()
        Me.SpHomeCareVisitPurpose = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpHomeCareCaregiverContact = New DevExpress.XtraEditors.LabelControl()
        Me.SpHomeCareCaregiverContact = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpHomeCareEnvironmentSafety = New DevExpress.XtraEditors.LabelControl()
        Me.SpHomeCareEnvironmentSafety = New DevExpress.XtraEditors.MemoEdit()
        Me.GroupLayout1 = New System.Windows.Forms.TableLayoutPanel()
        Me.GroupTitle1 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelSpHomeCareDailyLivingNeeds = New DevExpress.XtraEditors.LabelControl()
        Me.SpHomeCareDailyLivingNeeds = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpHomeCareCurrentConcerns = New DevExpress.XtraEditors.LabelControl()
        Me.SpHomeCareCurrentConcerns = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpHomeCareMedicationReviewActions = New DevExpress.XtraEditors.LabelControl()
        Me.SpHomeCareMedicationReviewActions = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpHomeCareWoundDeviceCare = New DevExpress.XtraEditors.LabelControl()
        Me.SpHomeCareWoundDeviceCare = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpHomeCareSupportEquipment = New DevExpress.XtraEditors.LabelControl()
        Me.SpHomeCareSupportEquipment = New DevExpress.XtraEditors.MemoEdit()
        Me.GroupLayout2 = New System.Windows.Forms.TableLayoutPanel()
        Me.GroupTitle2 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelSpHomeCareCareDelivered = New DevExpress.XtraEditors.LabelControl()
        Me.SpHomeCareCareDelivered = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpHomeCarePatientCaregiverResponse = New DevExpress.XtraEditors.LabelControl()
        Me.SpHomeCarePatientCaregiverResponse = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpHomeCareEscalationDestination = New DevExpress.XtraEditors.LabelControl()
        Me.SpHomeCareEscalationDestination = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpHomeCareHandoverInstructions = New DevExpress.XtraEditors.LabelControl()
        Me.SpHomeCareHandoverInstructions = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpHomeCareNextVisitDate = New DevExpress.XtraEditors.LabelControl()
        Me.SpHomeCareNextVisitDate = New DevExpress.XtraEditors.DateEdit()
        CType(Me.SpHomeCareVisitDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpHomeCareVisitDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpHomeCareVisitSetting.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpHomeCareVisitPurpose.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpHomeCareCaregiverContact.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpHomeCareEnvironmentSafety.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpHomeCareDailyLivingNeeds.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpHomeCareCurrentConcerns.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpHomeCareMedicationReviewActions.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpHomeCareWoundDeviceCare.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpHomeCareSupportEquipment.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpHomeCareCareDelivered.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpHomeCarePatientCaregiverResponse.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpHomeCareEscalationDestination.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpHomeCareHandoverInstructions.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpHomeCareNextVisitDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpHomeCareNextVisitDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.GroupTitle0.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.GroupTitle0.Appearance.Options.UseTextOptions = True
        Me.GroupTitle0.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.GroupTitle0.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupTitle0.Margin = New System.Windows.Forms.Padding(6, 8, 6, 8)
        Me.GroupTitle0.Name = "GroupTitle0"
        Me.GroupTitle0.Text = "Home and transport care - Visit context and support"
        Me.GroupLayout0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 36.0!))
        Me.GroupLayout0.Controls.Add(Me.LabelSpHomeCareVisitDate, 0, 1)
        Me.GroupLayout0.Controls.Add(Me.SpHomeCareVisitDate, 0, 2)
        Me.LabelSpHomeCareVisitDate.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpHomeCareVisitDate.Appearance.Options.UseFont = True
        Me.LabelSpHomeCareVisitDate.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpHomeCareVisitDate.Appearance.Options.UseTextOptions = True
        Me.LabelSpHomeCareVisitDate.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpHomeCareVisitDate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpHomeCareVisitDate.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpHomeCareVisitDate.Name = "LabelSpHomeCareVisitDate"
        Me.LabelSpHomeCareVisitDate.Text = "Home / transport care date"
        Me.LabelSpHomeCareVisitDate.TabIndex = 0
        Me.SpHomeCareVisitDate.Name = "SpHomeCareVisitDate"
        Me.SpHomeCareVisitDate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpHomeCareVisitDate.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpHomeCareVisitDate.Size = New System.Drawing.Size(500, 28)
        Me.SpHomeCareVisitDate.TabIndex = 1
        Me.SpHomeCareVisitDate.EditValue = Nothing
        Me.SpHomeCareVisitDate.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpHomeCareVisitDate.Properties.Appearance.Options.UseFont = True
        Me.SpHomeCareVisitDate.Properties.NullText = ""
        Me.SpHomeCareVisitDate.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Dim buttonspècialty0 As New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear)
        buttonspècialty0.ToolTip = "Clear value"
        Me.SpHomeCareVisitDate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), buttonspècialty0})
        Me.SpHomeCareVisitDate.Properties.Mask.EditMask = "yyyy-MM-dd"
        Me.SpHomeCareVisitDate.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.SpHomeCareVisitDate.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.GroupLayout0.Controls.Add(Me.LabelSpHomeCareVisitSetting, 1, 1)
        Me.GroupLayout0.Controls.Add(Me.SpHomeCareVisitSetting, 1, 2)
        Me.LabelSpHomeCareVisitSetting.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpHomeCareVisitSetting.Appearance.Options.UseFont = True
        Me.LabelSpHomeCareVisitSetting.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpHomeCareVisitSetting.Appearance.Options.UseTextOptions = True
        Me.LabelSpHomeCareVisitSetting.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpHomeCareVisitSetting.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpHomeCareVisitSetting.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpHomeCareVisitSetting.Name = "LabelSpHomeCareVisitSetting"
        Me.LabelSpHomeCareVisitSetting.Text = "Care setting"
        Me.LabelSpHomeCareVisitSetting.TabIndex = 2
        Me.SpHomeCareVisitSetting.Name = "SpHomeCareVisitSetting"
        Me.SpHomeCareVisitSetting.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpHomeCareVisitSetting.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpHomeCareVisitSetting.Size = New System.Drawing.Size(500, 28)
        Me.SpHomeCareVisitSetting.TabIndex = 3
        Me.SpHomeCareVisitSetting.EditValue = Nothing
        Me.SpHomeCareVisitSetting.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpHomeCareVisitSetting.Properties.Appearance.Options.UseFont = True
        Me.SpHomeCareVisitSetting.Properties.NullText = ""
        Me.SpHomeCareVisitSetting.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Dim buttonspècialty1 As New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear)
        buttonspècialty1.ToolTip = "Clear value"
        Me.SpHomeCareVisitSetting.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), buttonspècialty1})
        Me.SpHomeCareVisitSetting.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.SpHomeCareVisitSetting.Properties.Items.AddRange(New Object() {"Home", "Residential facility", "During transport", "Other"})
        Me.GroupLayout0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        Me.GroupLayout0.Controls.Add(Me.LabelSpHomeCareVisitPurpose, 0, 3)
        Me.GroupLayout0.Controls.Add(Me.SpHomeCareVisitPurpose, 0, 4)
        Me.LabelSpHomeCareVisitPurpose.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpHomeCareVisitPurpose.Appearance.Options.UseFont = True
        Me.LabelSpHomeCareVisitPurpose.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpHomeCareVisitPurpose.Appearance.Options.UseTextOptions = True
        Me.LabelSpHomeCareVisitPurpose.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpHomeCareVisitPurpose.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpHomeCareVisitPurpose.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpHomeCareVisitPurpose.Name = "LabelSpHomeCareVisitPurpose"
        Me.LabelSpHomeCareVisitPurpose.Text = "Purpose of visit / transport"
        Me.LabelSpHomeCareVisitPurpose.TabIndex = 4
        Me.SpHomeCareVisitPurpose.Name = "SpHomeCareVisitPurpose"
        Me.SpHomeCareVisitPurpose.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpHomeCareVisitPurpose.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpHomeCareVisitPurpose.Size = New System.Drawing.Size(500, 60)
        Me.SpHomeCareVisitPurpose.TabIndex = 5
        Me.SpHomeCareVisitPurpose.EditValue = Nothing
        Me.SpHomeCareVisitPurpose.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpHomeCareVisitPurpose.Properties.Appearance.Options.UseFont = True
        Me.SpHomeCareVisitPurpose.Properties.NullText = ""
        Me.SpHomeCareVisitPurpose.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.GroupLayout0.Controls.Add(Me.LabelSpHomeCareCaregiverContact, 1, 3)
        Me.GroupLayout0.Controls.Add(Me.SpHomeCareCaregiverContact, 1, 4)
        Me.LabelSpHomeCareCaregiverContact.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpHomeCareCaregiverContact.Appearance.Options.UseFont = True
        Me.LabelSpHomeCareCaregiverContact.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpHomeCareCaregiverContact.Appearance.Options.UseTextOptions = True
        Me.LabelSpHomeCareCaregiverContact.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpHomeCareCaregiverContact.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpHomeCareCaregiverContact.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpHomeCareCaregiverContact.Name = "LabelSpHomeCareCaregiverContact"
        Me.LabelSpHomeCareCaregiverContact.Text = "Caregiver contact / involvement"
        Me.LabelSpHomeCareCaregiverContact.TabIndex = 6
        Me.SpHomeCareCaregiverContact.Name = "SpHomeCareCaregiverContact"
        Me.SpHomeCareCaregiverContact.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpHomeCareCaregiverContact.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpHomeCareCaregiverContact.Size = New System.Drawing.Size(500, 60)
        Me.SpHomeCareCaregiverContact.TabIndex = 7
        Me.SpHomeCareCaregiverContact.EditValue = Nothing
        Me.SpHomeCareCaregiverContact.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpHomeCareCaregiverContact.Properties.Appearance.Options.UseFont = True
        Me.SpHomeCareCaregiverContact.Properties.NullText = ""
        Me.SpHomeCareCaregiverContact.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.GroupLayout0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        Me.GroupLayout0.Controls.Add(Me.LabelSpHomeCareEnvironmentSafety, 0, 5)
        Me.GroupLayout0.Controls.Add(Me.SpHomeCareEnvironmentSafety, 0, 6)
        Me.GroupLayout0.SetColumnSpan(Me.LabelSpHomeCareEnvironmentSafety, 2)
        Me.GroupLayout0.SetColumnSpan(Me.SpHomeCareEnvironmentSafety, 2)
        Me.LabelSpHomeCareEnvironmentSafety.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpHomeCareEnvironmentSafety.Appearance.Options.UseFont = True
        Me.LabelSpHomeCareEnvironmentSafety.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpHomeCareEnvironmentSafety.Appearance.Options.UseTextOptions = True
        Me.LabelSpHomeCareEnvironmentSafety.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpHomeCareEnvironmentSafety.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpHomeCareEnvironmentSafety.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpHomeCareEnvironmentSafety.Name = "LabelSpHomeCareEnvironmentSafety"
        Me.LabelSpHomeCareEnvironmentSafety.Text = "Observed environmental safety concerns"
        Me.LabelSpHomeCareEnvironmentSafety.TabIndex = 8
        Me.SpHomeCareEnvironmentSafety.Name = "SpHomeCareEnvironmentSafety"
        Me.SpHomeCareEnvironmentSafety.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpHomeCareEnvironmentSafety.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpHomeCareEnvironmentSafety.Size = New System.Drawing.Size(500, 60)
        Me.SpHomeCareEnvironmentSafety.TabIndex = 9
        Me.SpHomeCareEnvironmentSafety.EditValue = Nothing
        Me.SpHomeCareEnvironmentSafety.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpHomeCareEnvironmentSafety.Properties.Appearance.Options.UseFont = True
        Me.SpHomeCareEnvironmentSafety.Properties.NullText = ""
        Me.SpHomeCareEnvironmentSafety.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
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
        Me.GroupTitle1.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.GroupTitle1.Appearance.Options.UseTextOptions = True
        Me.GroupTitle1.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.GroupTitle1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupTitle1.Margin = New System.Windows.Forms.Padding(6, 8, 6, 8)
        Me.GroupTitle1.Name = "GroupTitle1"
        Me.GroupTitle1.Text = "Care needs and review"
        Me.GroupLayout1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        Me.GroupLayout1.Controls.Add(Me.LabelSpHomeCareDailyLivingNeeds, 0, 1)
        Me.GroupLayout1.Controls.Add(Me.SpHomeCareDailyLivingNeeds, 0, 2)
        Me.LabelSpHomeCareDailyLivingNeeds.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpHomeCareDailyLivingNeeds.Appearance.Options.UseFont = True
        Me.LabelSpHomeCareDailyLivingNeeds.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpHomeCareDailyLivingNeeds.Appearance.Options.UseTextOptions = True
        Me.LabelSpHomeCareDailyLivingNeeds.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpHomeCareDailyLivingNeeds.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpHomeCareDailyLivingNeeds.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpHomeCareDailyLivingNeeds.Name = "LabelSpHomeCareDailyLivingNeeds"
        Me.LabelSpHomeCareDailyLivingNeeds.Text = "Daily living assistance required"
        Me.LabelSpHomeCareDailyLivingNeeds.TabIndex = 0
        Me.SpHomeCareDailyLivingNeeds.Name = "SpHomeCareDailyLivingNeeds"
        Me.SpHomeCareDailyLivingNeeds.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpHomeCareDailyLivingNeeds.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpHomeCareDailyLivingNeeds.Size = New System.Drawing.Size(500, 60)
        Me.SpHomeCareDailyLivingNeeds.TabIndex = 1
        Me.SpHomeCareDailyLivingNeeds.EditValue = Nothing
        Me.SpHomeCareDailyLivingNeeds.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpHomeCareDailyLivingNeeds.Properties.Appearance.Options.UseFont = True
        Me.SpHomeCareDailyLivingNeeds.Properties.NullText = ""
        Me.SpHomeCareDailyLivingNeeds.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.GroupLayout1.Controls.Add(Me.LabelSpHomeCareCurrentConcerns, 1, 1)
        Me.GroupLayout1.Controls.Add(Me.SpHomeCareCurrentConcerns, 1, 2)
        Me.LabelSpHomeCareCurrentConcerns.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpHomeCareCurrentConcerns.Appearance.Options.UseFont = True
        Me.LabelSpHomeCareCurrentConcerns.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpHomeCareCurrentConcerns.Appearance.Options.UseTextOptions = True
        Me.LabelSpHomeCareCurrentConcerns.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpHomeCareCurrentConcerns.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpHomeCareCurrentConcerns.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpHomeCareCurrentConcerns.Name = "LabelSpHomeCareCurrentConcerns"
        Me.LabelSpHomeCareCurrentConcerns.Text = "Current concerns / changes since last visit"
        Me.LabelSpHomeCareCurrentConcerns.TabIndex = 2
        Me.SpHomeCareCurrentConcerns.Name = "SpHomeCareCurrentConcerns"
        Me.SpHomeCareCurrentConcerns.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpHomeCareCurrentConcerns.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpHomeCareCurrentConcerns.Size = New System.Drawing.Size(500, 60)
        Me.SpHomeCareCurrentConcerns.TabIndex = 3
        Me.SpHomeCareCurrentConcerns.EditValue = Nothing
        Me.SpHomeCareCurrentConcerns.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpHomeCareCurrentConcerns.Properties.Appearance.Options.UseFont = True
        Me.SpHomeCareCurrentConcerns.Properties.NullText = ""
        Me.SpHomeCareCurrentConcerns.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.GroupLayout1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        Me.GroupLayout1.Controls.Add(Me.LabelSpHomeCareMedicationReviewActions, 0, 3)
        Me.GroupLayout1.Controls.Add(Me.SpHomeCareMedicationReviewActions, 0, 4)
        Me.LabelSpHomeCareMedicationReviewActions.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpHomeCareMedicationReviewActions.Appearance.Options.UseFont = True
        Me.LabelSpHomeCareMedicationReviewActions.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpHomeCareMedicationReviewActions.Appearance.Options.UseTextOptions = True
        Me.LabelSpHomeCareMedicationReviewActions.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpHomeCareMedicationReviewActions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpHomeCareMedicationReviewActions.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpHomeCareMedicationReviewActions.Name = "LabelSpHomeCareMedicationReviewActions"
        Me.LabelSpHomeCareMedicationReviewActions.Text = "Medication review actions"
        Me.LabelSpHomeCareMedicationReviewActions.TabIndex = 4
        Me.SpHomeCareMedicationReviewActions.Name = "SpHomeCareMedicationReviewActions"
        Me.SpHomeCareMedicationReviewActions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpHomeCareMedicationReviewActions.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpHomeCareMedicationReviewActions.Size = New System.Drawing.Size(500, 60)
        Me.SpHomeCareMedicationReviewActions.TabIndex = 5
        Me.SpHomeCareMedicationReviewActions.EditValue = Nothing
        Me.SpHomeCareMedicationReviewActions.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpHomeCareMedicationReviewActions.Properties.Appearance.Options.UseFont = True
        Me.SpHomeCareMedicationReviewActions.Properties.NullText = ""
        Me.SpHomeCareMedicationReviewActions.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.GroupLayout1.Controls.Add(Me.LabelSpHomeCareWoundDeviceCare, 1, 3)
        Me.GroupLayout1.Controls.Add(Me.SpHomeCareWoundDeviceCare, 1, 4)
        Me.LabelSpHomeCareWoundDeviceCare.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpHomeCareWoundDeviceCare.Appearance.Options.UseFont = True
        Me.LabelSpHomeCareWoundDeviceCare.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpHomeCareWoundDeviceCare.Appearance.Options.UseTextOptions = True
        Me.LabelSpHomeCareWoundDeviceCare.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpHomeCareWoundDeviceCare.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpHomeCareWoundDeviceCare.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpHomeCareWoundDeviceCare.Name = "LabelSpHomeCareWoundDeviceCare"
        Me.LabelSpHomeCareWoundDeviceCare.Text = "Wound / device care needs"
        Me.LabelSpHomeCareWoundDeviceCare.TabIndex = 6
        Me.SpHomeCareWoundDeviceCare.Name = "SpHomeCareWoundDeviceCare"
        Me.SpHomeCareWoundDeviceCare.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpHomeCareWoundDeviceCare.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpHomeCareWoundDeviceCare.Size = New System.Drawing.Size(500, 60)
        Me.SpHomeCareWoundDeviceCare.TabIndex = 7
        Me.SpHomeCareWoundDeviceCare.EditValue = Nothing
        Me.SpHomeCareWoundDeviceCare.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpHomeCareWoundDeviceCare.Properties.Appearance.Options.UseFont = True
        Me.SpHomeCareWoundDeviceCare.Properties.NullText = ""
        Me.SpHomeCareWoundDeviceCare.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.GroupLayout1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        Me.GroupLayout1.Controls.Add(Me.LabelSpHomeCareSupportEquipment, 0, 5)
        Me.GroupLayout1.Controls.Add(Me.SpHomeCareSupportEquipment, 0, 6)
        Me.GroupLayout1.SetColumnSpan(Me.LabelSpHomeCareSupportEquipment, 2)
        Me.GroupLayout1.SetColumnSpan(Me.SpHomeCareSupportEquipment, 2)
        Me.LabelSpHomeCareSupportEquipment.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpHomeCareSupportEquipment.Appearance.Options.UseFont = True
        Me.LabelSpHomeCareSupportEquipment.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpHomeCareSupportEquipment.Appearance.Options.UseTextOptions = True
        Me.LabelSpHomeCareSupportEquipment.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpHomeCareSupportEquipment.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpHomeCareSupportEquipment.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpHomeCareSupportEquipment.Name = "LabelSpHomeCareSupportEquipment"
        Me.LabelSpHomeCareSupportEquipment.Text = "Support equipment / availability"
        Me.LabelSpHomeCareSupportEquipment.TabIndex = 8
        Me.SpHomeCareSupportEquipment.Name = "SpHomeCareSupportEquipment"
        Me.SpHomeCareSupportEquipment.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpHomeCareSupportEquipment.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpHomeCareSupportEquipment.Size = New System.Drawing.Size(500, 60)
        Me.SpHomeCareSupportEquipment.TabIndex = 9
        Me.SpHomeCareSupportEquipment.EditValue = Nothing
        Me.SpHomeCareSupportEquipment.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpHomeCareSupportEquipment.Properties.Appearance.Options.UseFont = True
        Me.SpHomeCareSupportEquipment.Properties.NullText = ""
        Me.SpHomeCareSupportEquipment.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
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
        Me.GroupTitle2.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.GroupTitle2.Appearance.Options.UseTextOptions = True
        Me.GroupTitle2.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.GroupTitle2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupTitle2.Margin = New System.Windows.Forms.Padding(6, 8, 6, 8)
        Me.GroupTitle2.Name = "GroupTitle2"
        Me.GroupTitle2.Text = "Care delivery and continuity"
        Me.GroupLayout2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        Me.GroupLayout2.Controls.Add(Me.LabelSpHomeCareCareDelivered, 0, 1)
        Me.GroupLayout2.Controls.Add(Me.SpHomeCareCareDelivered, 0, 2)
        Me.LabelSpHomeCareCareDelivered.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpHomeCareCareDelivered.Appearance.Options.UseFont = True
        Me.LabelSpHomeCareCareDelivered.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpHomeCareCareDelivered.Appearance.Options.UseTextOptions = True
        Me.LabelSpHomeCareCareDelivered.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpHomeCareCareDelivered.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpHomeCareCareDelivered.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpHomeCareCareDelivered.Name = "LabelSpHomeCareCareDelivered"
        Me.LabelSpHomeCareCareDelivered.Text = "Care actually delivered"
        Me.LabelSpHomeCareCareDelivered.TabIndex = 0
        Me.SpHomeCareCareDelivered.Name = "SpHomeCareCareDelivered"
        Me.SpHomeCareCareDelivered.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpHomeCareCareDelivered.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpHomeCareCareDelivered.Size = New System.Drawing.Size(500, 60)
        Me.SpHomeCareCareDelivered.TabIndex = 1
        Me.SpHomeCareCareDelivered.EditValue = Nothing
        Me.SpHomeCareCareDelivered.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpHomeCareCareDelivered.Properties.Appearance.Options.UseFont = True
        Me.SpHomeCareCareDelivered.Properties.NullText = ""
        Me.SpHomeCareCareDelivered.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.GroupLayout2.Controls.Add(Me.LabelSpHomeCarePatientCaregiverResponse, 1, 1)
        Me.GroupLayout2.Controls.Add(Me.SpHomeCarePatientCaregiverResponse, 1, 2)
        Me.LabelSpHomeCarePatientCaregiverResponse.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpHomeCarePatientCaregiverResponse.Appearance.Options.UseFont = True
        Me.LabelSpHomeCarePatientCaregiverResponse.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpHomeCarePatientCaregiverResponse.Appearance.Options.UseTextOptions = True
        Me.LabelSpHomeCarePatientCaregiverResponse.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpHomeCarePatientCaregiverResponse.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpHomeCarePatientCaregiverResponse.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpHomeCarePatientCaregiverResponse.Name = "LabelSpHomeCarePatientCaregiverResponse"
        Me.LabelSpHomeCarePatientCaregiverResponse.Text = "Patient / caregiver response"
        Me.LabelSpHomeCarePatientCaregiverResponse.TabIndex = 2
        Me.SpHomeCarePatientCaregiverResponse.Name = "SpHomeCarePatientCaregiverResponse"
        Me.SpHomeCarePatientCaregiverResponse.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpHomeCarePatientCaregiverResponse.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpHomeCarePatientCaregiverResponse.Size = New System.Drawing.Size(500, 60)
        Me.SpHomeCarePatientCaregiverResponse.TabIndex = 3
        Me.SpHomeCarePatientCaregiverResponse.EditValue = Nothing
        Me.SpHomeCarePatientCaregiverResponse.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpHomeCarePatientCaregiverResponse.Properties.Appearance.Options.UseFont = True
        Me.SpHomeCarePatientCaregiverResponse.Properties.NullText = ""
        Me.SpHomeCarePatientCaregiverResponse.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.GroupLayout2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        Me.GroupLayout2.Controls.Add(Me.LabelSpHomeCareEscalationDestination, 0, 3)
        Me.GroupLayout2.Controls.Add(Me.SpHomeCareEscalationDestination, 0, 4)
        Me.LabelSpHomeCareEscalationDestination.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpHomeCareEscalationDestination.Appearance.Options.UseFont = True
        Me.LabelSpHomeCareEscalationDestination.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpHomeCareEscalationDestination.Appearance.Options.UseTextOptions = True
        Me.LabelSpHomeCareEscalationDestination.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpHomeCareEscalationDestination.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpHomeCareEscalationDestination.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpHomeCareEscalationDestination.Name = "LabelSpHomeCareEscalationDestination"
        Me.LabelSpHomeCareEscalationDestination.Text = "Escalation / transfer destination"
        Me.LabelSpHomeCareEscalationDestination.TabIndex = 4
        Me.SpHomeCareEscalationDestination.Name = "SpHomeCareEscalationDestination"
        Me.SpHomeCareEscalationDestination.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpHomeCareEscalationDestination.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpHomeCareEscalationDestination.Size = New System.Drawing.Size(500, 60)
        Me.SpHomeCareEscalationDestination.TabIndex = 5
        Me.SpHomeCareEscalationDestination.EditValue = Nothing
        Me.SpHomeCareEscalationDestination.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpHomeCareEscalationDestination.Properties.Appearance.Options.UseFont = True
        Me.SpHomeCareEscalationDestination.Properties.NullText = ""
        Me.SpHomeCareEscalationDestination.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.GroupLayout2.Controls.Add(Me.LabelSpHomeCareHandoverInstructions, 1, 3)
        Me.GroupLayout2.Controls.Add(Me.SpHomeCareHandoverInstructions, 1, 4)
        Me.LabelSpHomeCareHandoverInstructions.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpHomeCareHandoverInstructions.Appearance.Options.UseFont = True
        Me.LabelSpHomeCareHandoverInstructions.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpHomeCareHandoverInstructions.Appearance.Options.UseTextOptions = True
        Me.LabelSpHomeCareHandoverInstructions.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpHomeCareHandoverInstructions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpHomeCareHandoverInstructions.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpHomeCareHandoverInstructions.Name = "LabelSpHomeCareHandoverInstructions"
        Me.LabelSpHomeCareHandoverInstructions.Text = "Handover / caregiver instructions"
        Me.LabelSpHomeCareHandoverInstructions.TabIndex = 6
        Me.SpHomeCareHandoverInstructions.Name = "SpHomeCareHandoverInstructions"
        Me.SpHomeCareHandoverInstructions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpHomeCareHandoverInstructions.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpHomeCareHandoverInstructions.Size = New System.Drawing.Size(500, 60)
        Me.SpHomeCareHandoverInstructions.TabIndex = 7
        Me.SpHomeCareHandoverInstructions.EditValue = Nothing
        Me.SpHomeCareHandoverInstructions.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpHomeCareHandoverInstructions.Properties.Appearance.Options.UseFont = True
        Me.SpHomeCareHandoverInstructions.Properties.NullText = ""
        Me.SpHomeCareHandoverInstructions.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.GroupLayout2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 36.0!))
        Me.GroupLayout2.Controls.Add(Me.LabelSpHomeCareNextVisitDate, 0, 5)
        Me.GroupLayout2.Controls.Add(Me.SpHomeCareNextVisitDate, 0, 6)
        Me.GroupLayout2.SetColumnSpan(Me.LabelSpHomeCareNextVisitDate, 2)
        Me.GroupLayout2.SetColumnSpan(Me.SpHomeCareNextVisitDate, 2)
        Me.LabelSpHomeCareNextVisitDate.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpHomeCareNextVisitDate.Appearance.Options.UseFont = True
        Me.LabelSpHomeCareNextVisitDate.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpHomeCareNextVisitDate.Appearance.Options.UseTextOptions = True
        Me.LabelSpHomeCareNextVisitDate.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpHomeCareNextVisitDate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpHomeCareNextVisitDate.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpHomeCareNextVisitDate.Name = "LabelSpHomeCareNextVisitDate"
        Me.LabelSpHomeCareNextVisitDate.Text = "Next planned visit date"
        Me.LabelSpHomeCareNextVisitDate.TabIndex = 8
        Me.SpHomeCareNextVisitDate.Name = "SpHomeCareNextVisitDate"
        Me.SpHomeCareNextVisitDate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpHomeCareNextVisitDate.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpHomeCareNextVisitDate.Size = New System.Drawing.Size(500, 28)
        Me.SpHomeCareNextVisitDate.TabIndex = 9
        Me.SpHomeCareNextVisitDate.EditValue = Nothing
        Me.SpHomeCareNextVisitDate.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpHomeCareNextVisitDate.Properties.Appearance.Options.UseFont = True
        Me.SpHomeCareNextVisitDate.Properties.NullText = ""
        Me.SpHomeCareNextVisitDate.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Dim buttonspècialty19 As New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear)
        buttonspècialty19.ToolTip = "Clear value"
        Me.SpHomeCareNextVisitDate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), buttonspècialty19})
        Me.SpHomeCareNextVisitDate.Properties.Mask.EditMask = "yyyy-MM-dd"
        Me.SpHomeCareNextVisitDate.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.SpHomeCareNextVisitDate.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        '
        'UcSpecialtyHomeCare
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.AutoSize = False
        Me.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.Name = "UcSpecialtyHomeCare"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Size = New System.Drawing.Size(1100, 620)
        Me.Controls.Add(Me.SpecialtyLayout)
        CType(Me.SpHomeCareVisitDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpHomeCareVisitDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpHomeCareVisitSetting.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpHomeCareVisitPurpose.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpHomeCareCaregiverContact.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpHomeCareEnvironmentSafety.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpHomeCareDailyLivingNeeds.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpHomeCareCurrentConcerns.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpHomeCareMedicationReviewActions.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpHomeCareWoundDeviceCare.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpHomeCareSupportEquipment.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpHomeCareCareDelivered.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpHomeCarePatientCaregiverResponse.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpHomeCareEscalationDestination.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpHomeCareHandoverInstructions.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpHomeCareNextVisitDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpHomeCareNextVisitDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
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
    Friend WithEvents LabelSpHomeCareVisitDate As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpHomeCareVisitDate As DevExpress.XtraEditors.DateEdit
    Friend WithEvents LabelSpHomeCareVisitSetting As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpHomeCareVisitSetting As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelSpHomeCareVisitPurpose As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpHomeCareVisitPurpose As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpHomeCareCaregiverContact As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpHomeCareCaregiverContact As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpHomeCareEnvironmentSafety As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpHomeCareEnvironmentSafety As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents GroupLayout1 As TableLayoutPanel
    Friend WithEvents GroupTitle1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelSpHomeCareDailyLivingNeeds As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpHomeCareDailyLivingNeeds As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpHomeCareCurrentConcerns As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpHomeCareCurrentConcerns As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpHomeCareMedicationReviewActions As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpHomeCareMedicationReviewActions As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpHomeCareWoundDeviceCare As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpHomeCareWoundDeviceCare As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpHomeCareSupportEquipment As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpHomeCareSupportEquipment As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents GroupLayout2 As TableLayoutPanel
    Friend WithEvents GroupTitle2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelSpHomeCareCareDelivered As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpHomeCareCareDelivered As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpHomeCarePatientCaregiverResponse As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpHomeCarePatientCaregiverResponse As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpHomeCareEscalationDestination As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpHomeCareEscalationDestination As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpHomeCareHandoverInstructions As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpHomeCareHandoverInstructions As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpHomeCareNextVisitDate As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpHomeCareNextVisitDate As DevExpress.XtraEditors.DateEdit
End Class
