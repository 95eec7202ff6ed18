<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UcGeneralHistoryChecklist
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
        Me.ChecklistLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.Section4 = New System.Windows.Forms.TableLayoutPanel()
        Me.Title4 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelHpPastConditions = New DevExpress.XtraEditors.LabelControl()
        Me.HpPastConditions = New DevExpress.XtraEditors.CheckedListBoxControl()
        Me.Section5 = New System.Windows.Forms.TableLayoutPanel()
        Me.Title5 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelHpSurgeryAdmissionStatus = New DevExpress.XtraEditors.LabelControl()
        Me.HpSurgeryAdmissionStatus = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelHpSurgeryAdmissionDate = New DevExpress.XtraEditors.LabelControl()
        Me.HpSurgeryAdmissionDate = New DevExpress.XtraEditors.DateEdit()
        Me.LabelHpSurgicalComplications = New DevExpress.XtraEditors.LabelControl()
        Me.HpSurgicalComplications = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelHpSurgicalComplicationDetails = New DevExpress.XtraEditors.LabelControl()
        Me.HpSurgicalComplicationDetails = New DevExpress.XtraEditors.MemoEdit()
        Me.Section6 = New System.Windows.Forms.TableLayoutPanel()
        Me.Title6 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelHpMedicationStatus = New DevExpress.XtraEditors.LabelControl()
        Me.HpMedicationStatus = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelHpAllergyTypes = New DevExpress.XtraEditors.LabelControl()
        Me.HpAllergyTypes = New DevExpress.XtraEditors.CheckedListBoxControl()
        Me.LabelHpAllergyReaction = New DevExpress.XtraEditors.LabelControl()
        Me.HpAllergyReaction = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelHpAllergySeverity = New DevExpress.XtraEditors.LabelControl()
        Me.HpAllergySeverity = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.Section7 = New System.Windows.Forms.TableLayoutPanel()
        Me.Title7 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelHpFamilyConditions = New DevExpress.XtraEditors.LabelControl()
        Me.HpFamilyConditions = New DevExpress.XtraEditors.CheckedListBoxControl()
        Me.Section8 = New System.Windows.Forms.TableLayoutPanel()
        Me.Title8 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelHpSmokingAmountPerDay = New DevExpress.XtraEditors.LabelControl()
        Me.HpSmokingAmountPerDay = New DevExpress.XtraEditors.SpinEdit()
        Me.LabelHpSmokingYears = New DevExpress.XtraEditors.LabelControl()
        Me.HpSmokingYears = New DevExpress.XtraEditors.SpinEdit()
        Me.LabelHpSmokingPackYears = New DevExpress.XtraEditors.LabelControl()
        Me.HpSmokingPackYears = New DevExpress.XtraEditors.SpinEdit()
        Me.LabelHpDrugUse = New DevExpress.XtraEditors.LabelControl()
        Me.HpDrugUse = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelHpDrugUseDetails = New DevExpress.XtraEditors.LabelControl()
        Me.HpDrugUseDetails = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelHpExposure = New DevExpress.XtraEditors.LabelControl()
        Me.HpExposure = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelHpExposureDetails = New DevExpress.XtraEditors.LabelControl()
        Me.HpExposureDetails = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelHpLivingSupport = New DevExpress.XtraEditors.LabelControl()
        Me.HpLivingSupport = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelHpSocialOther = New DevExpress.XtraEditors.LabelControl()
        Me.HpSocialOther = New DevExpress.XtraEditors.MemoEdit()
        CType(Me.HpPastConditions, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.HpSurgeryAdmissionStatus.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.HpSurgeryAdmissionDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.HpSurgeryAdmissionDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.HpSurgicalComplications.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.HpSurgicalComplicationDetails.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.HpMedicationStatus.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.HpAllergyTypes, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.HpAllergyReaction.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.HpAllergySeverity.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.HpFamilyConditions, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.HpSmokingAmountPerDay.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.HpSmokingYears.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.HpSmokingPackYears.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.HpDrugUse.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.HpDrugUseDetails.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.HpExposure.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.HpExposureDetails.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.HpLivingSupport.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.HpSocialOther.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ChecklistLayout.SuspendLayout()
        Me.Section4.SuspendLayout()
        Me.Section5.SuspendLayout()
        Me.Section6.SuspendLayout()
        Me.Section7.SuspendLayout()
        Me.Section8.SuspendLayout()
        Me.SuspendLayout()
        '
        'ChecklistLayout
        '
        Me.ChecklistLayout.AutoSize = True
        Me.ChecklistLayout.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ChecklistLayout.ColumnCount = 1
        Me.ChecklistLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ChecklistLayout.Dock = System.Windows.Forms.DockStyle.Top
        Me.ChecklistLayout.GrowStyle = System.Windows.Forms.TableLayoutPanelGrowStyle.FixedSize
        Me.ChecklistLayout.Name = "ChecklistLayout"
        Me.ChecklistLayout.Padding = New System.Windows.Forms.Padding(8)
        Me.ChecklistLayout.MinimumSize = New System.Drawing.Size(700, 0)
        Me.ChecklistLayout.RowCount = 5
        Me.ChecklistLayout.Size = New System.Drawing.Size(1100, 0)
        Me.ChecklistLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        '
        'Section4
        '
        Me.ChecklistLayout.Controls.Add(Me.Section4, 0, 0)
        Me.Section4.AutoSize = True
        Me.Section4.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Section4.ColumnCount = 2
        Me.Section4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.Section4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.Section4.Dock = System.Windows.Forms.DockStyle.Top
        Me.Section4.GrowStyle = System.Windows.Forms.TableLayoutPanelGrowStyle.FixedSize
        Me.Section4.Margin = New System.Windows.Forms.Padding(0, 0, 0, 12)
        Me.Section4.Name = "Section4"
        Me.Section4.RowCount = 3
        Me.Section4.TabIndex = 0
        Me.Section4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.Section4.Controls.Add(Me.Title4, 0, 0)
        Me.Section4.SetColumnSpan(Me.Title4, 2)
        Me.Title4.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.Title4.Appearance.Options.UseFont = True
        Me.Title4.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.Title4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Title4.Margin = New System.Windows.Forms.Padding(6, 8, 6, 8)
        Me.Title4.Name = "Title4"
        Me.Title4.Text = "4. Past medical history"
        Me.Section4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.Section4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 210.0!))
        Me.Section4.Controls.Add(Me.LabelHpPastConditions, 0, 1)
        Me.Section4.Controls.Add(Me.HpPastConditions, 0, 2)
        Me.Section4.SetColumnSpan(Me.LabelHpPastConditions, 2)
        Me.Section4.SetColumnSpan(Me.HpPastConditions, 2)
        Me.LabelHpPastConditions.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelHpPastConditions.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelHpPastConditions.Appearance.Options.UseTextOptions = True
        Me.LabelHpPastConditions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelHpPastConditions.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelHpPastConditions.Name = "LabelHpPastConditions"
        Me.LabelHpPastConditions.Text = "Past conditions"
        Me.LabelHpPastConditions.TabIndex = 0
        Me.HpPastConditions.Name = "HpPastConditions"
        Me.HpPastConditions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HpPastConditions.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.HpPastConditions.Size = New System.Drawing.Size(500, 202)
        Me.HpPastConditions.TabIndex = 1
        Me.HpPastConditions.CheckOnClick = True
        Me.HpPastConditions.MultiColumn = True
        Me.HpPastConditions.ColumnWidth = 235
        Me.HpPastConditions.ItemHeight = 24
        Me.HpPastConditions.SelectionMode = System.Windows.Forms.SelectionMode.One
        Me.HpPastConditions.Items.AddRange(New DevExpress.XtraEditors.Controls.CheckedListBoxItem() {New DevExpress.XtraEditors.Controls.CheckedListBoxItem("None known", System.Windows.Forms.CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("HTN", System.Windows.Forms.CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("DM", System.Windows.Forms.CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("IHD/Heart disease", System.Windows.Forms.CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Heart failure", System.Windows.Forms.CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Asthma/COPD", System.Windows.Forms.CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("CKD", System.Windows.Forms.CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Liver disease", System.Windows.Forms.CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Stroke/TIA", System.Windows.Forms.CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Epilepsy", System.Windows.Forms.CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("TB", System.Windows.Forms.CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Autoimmune disease", System.Windows.Forms.CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Psychiatric illness", System.Windows.Forms.CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Previous cancer", System.Windows.Forms.CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Other", System.Windows.Forms.CheckState.Unchecked)})
        '
        'Section5
        '
        Me.ChecklistLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.ChecklistLayout.Controls.Add(Me.Section5, 0, 1)
        Me.Section5.AutoSize = True
        Me.Section5.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Section5.ColumnCount = 2
        Me.Section5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.Section5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.Section5.Dock = System.Windows.Forms.DockStyle.Top
        Me.Section5.GrowStyle = System.Windows.Forms.TableLayoutPanelGrowStyle.FixedSize
        Me.Section5.Margin = New System.Windows.Forms.Padding(0, 0, 0, 12)
        Me.Section5.Name = "Section5"
        Me.Section5.RowCount = 5
        Me.Section5.TabIndex = 1
        Me.Section5.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.Section5.Controls.Add(Me.Title5, 0, 0)
        Me.Section5.SetColumnSpan(Me.Title5, 2)
        Me.Title5.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.Title5.Appearance.Options.UseFont = True
        Me.Title5.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.Title5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Title5.Margin = New System.Windows.Forms.Padding(6, 8, 6, 8)
        Me.Title5.Name = "Title5"
        Me.Title5.Text = "5. Surgical and admission history"
        Me.Section5.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.Section5.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 36.0!))
        Me.Section5.Controls.Add(Me.LabelHpSurgeryAdmissionStatus, 0, 1)
        Me.Section5.Controls.Add(Me.HpSurgeryAdmissionStatus, 0, 2)
        Me.LabelHpSurgeryAdmissionStatus.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelHpSurgeryAdmissionStatus.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelHpSurgeryAdmissionStatus.Appearance.Options.UseTextOptions = True
        Me.LabelHpSurgeryAdmissionStatus.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelHpSurgeryAdmissionStatus.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelHpSurgeryAdmissionStatus.Name = "LabelHpSurgeryAdmissionStatus"
        Me.LabelHpSurgeryAdmissionStatus.Text = "Surgery / admission status"
        Me.LabelHpSurgeryAdmissionStatus.TabIndex = 0
        Me.HpSurgeryAdmissionStatus.Name = "HpSurgeryAdmissionStatus"
        Me.HpSurgeryAdmissionStatus.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HpSurgeryAdmissionStatus.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.HpSurgeryAdmissionStatus.Size = New System.Drawing.Size(500, 28)
        Me.HpSurgeryAdmissionStatus.TabIndex = 1
        Me.HpSurgeryAdmissionStatus.EditValue = Nothing
        Me.HpSurgeryAdmissionStatus.Properties.NullText = ""
        Me.HpSurgeryAdmissionStatus.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.HpSurgeryAdmissionStatus.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.HpSurgeryAdmissionStatus.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear)})
        Me.HpSurgeryAdmissionStatus.Properties.Items.AddRange(New Object() {"None", "Previous surgery/admission"})
        Me.Section5.Controls.Add(Me.LabelHpSurgeryAdmissionDate, 1, 1)
        Me.Section5.Controls.Add(Me.HpSurgeryAdmissionDate, 1, 2)
        Me.LabelHpSurgeryAdmissionDate.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelHpSurgeryAdmissionDate.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelHpSurgeryAdmissionDate.Appearance.Options.UseTextOptions = True
        Me.LabelHpSurgeryAdmissionDate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelHpSurgeryAdmissionDate.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelHpSurgeryAdmissionDate.Name = "LabelHpSurgeryAdmissionDate"
        Me.LabelHpSurgeryAdmissionDate.Text = "Surgery / admission date"
        Me.LabelHpSurgeryAdmissionDate.TabIndex = 2
        Me.HpSurgeryAdmissionDate.Name = "HpSurgeryAdmissionDate"
        Me.HpSurgeryAdmissionDate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HpSurgeryAdmissionDate.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.HpSurgeryAdmissionDate.Size = New System.Drawing.Size(500, 28)
        Me.HpSurgeryAdmissionDate.TabIndex = 3
        Me.HpSurgeryAdmissionDate.EditValue = Nothing
        Me.HpSurgeryAdmissionDate.Properties.NullText = ""
        Me.HpSurgeryAdmissionDate.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.HpSurgeryAdmissionDate.Properties.Mask.EditMask = "yyyy-MM-dd"
        Me.HpSurgeryAdmissionDate.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.HpSurgeryAdmissionDate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear)})
        Me.HpSurgeryAdmissionDate.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.Section5.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.Section5.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 60.0!))
        Me.Section5.Controls.Add(Me.LabelHpSurgicalComplications, 0, 3)
        Me.Section5.Controls.Add(Me.HpSurgicalComplications, 0, 4)
        Me.LabelHpSurgicalComplications.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelHpSurgicalComplications.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelHpSurgicalComplications.Appearance.Options.UseTextOptions = True
        Me.LabelHpSurgicalComplications.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelHpSurgicalComplications.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelHpSurgicalComplications.Name = "LabelHpSurgicalComplications"
        Me.LabelHpSurgicalComplications.Text = "Surgical complications"
        Me.LabelHpSurgicalComplications.TabIndex = 4
        Me.HpSurgicalComplications.Name = "HpSurgicalComplications"
        Me.HpSurgicalComplications.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HpSurgicalComplications.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.HpSurgicalComplications.Size = New System.Drawing.Size(500, 28)
        Me.HpSurgicalComplications.TabIndex = 5
        Me.HpSurgicalComplications.EditValue = Nothing
        Me.HpSurgicalComplications.Properties.NullText = ""
        Me.HpSurgicalComplications.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.HpSurgicalComplications.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.HpSurgicalComplications.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear)})
        Me.HpSurgicalComplications.Properties.Items.AddRange(New Object() {"No", "Yes"})
        Me.Section5.Controls.Add(Me.LabelHpSurgicalComplicationDetails, 1, 3)
        Me.Section5.Controls.Add(Me.HpSurgicalComplicationDetails, 1, 4)
        Me.LabelHpSurgicalComplicationDetails.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelHpSurgicalComplicationDetails.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelHpSurgicalComplicationDetails.Appearance.Options.UseTextOptions = True
        Me.LabelHpSurgicalComplicationDetails.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelHpSurgicalComplicationDetails.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelHpSurgicalComplicationDetails.Name = "LabelHpSurgicalComplicationDetails"
        Me.LabelHpSurgicalComplicationDetails.Text = "Surgical complication details"
        Me.LabelHpSurgicalComplicationDetails.TabIndex = 6
        Me.HpSurgicalComplicationDetails.Name = "HpSurgicalComplicationDetails"
        Me.HpSurgicalComplicationDetails.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HpSurgicalComplicationDetails.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.HpSurgicalComplicationDetails.Size = New System.Drawing.Size(500, 52)
        Me.HpSurgicalComplicationDetails.TabIndex = 7
        Me.HpSurgicalComplicationDetails.EditValue = Nothing
        Me.HpSurgicalComplicationDetails.Properties.NullText = ""
        Me.HpSurgicalComplicationDetails.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        '
        'Section6
        '
        Me.ChecklistLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.ChecklistLayout.Controls.Add(Me.Section6, 0, 2)
        Me.Section6.AutoSize = True
        Me.Section6.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Section6.ColumnCount = 2
        Me.Section6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.Section6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.Section6.Dock = System.Windows.Forms.DockStyle.Top
        Me.Section6.GrowStyle = System.Windows.Forms.TableLayoutPanelGrowStyle.FixedSize
        Me.Section6.Margin = New System.Windows.Forms.Padding(0, 0, 0, 12)
        Me.Section6.Name = "Section6"
        Me.Section6.RowCount = 5
        Me.Section6.TabIndex = 2
        Me.Section6.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.Section6.Controls.Add(Me.Title6, 0, 0)
        Me.Section6.SetColumnSpan(Me.Title6, 2)
        Me.Title6.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.Title6.Appearance.Options.UseFont = True
        Me.Title6.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.Title6.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Title6.Margin = New System.Windows.Forms.Padding(6, 8, 6, 8)
        Me.Title6.Name = "Title6"
        Me.Title6.Text = "6. Medications and allergies"
        Me.Section6.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.Section6.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 66.0!))
        Me.Section6.Controls.Add(Me.LabelHpMedicationStatus, 0, 1)
        Me.Section6.Controls.Add(Me.HpMedicationStatus, 0, 2)
        Me.LabelHpMedicationStatus.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelHpMedicationStatus.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelHpMedicationStatus.Appearance.Options.UseTextOptions = True
        Me.LabelHpMedicationStatus.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelHpMedicationStatus.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelHpMedicationStatus.Name = "LabelHpMedicationStatus"
        Me.LabelHpMedicationStatus.Text = "Current medication status"
        Me.LabelHpMedicationStatus.TabIndex = 0
        Me.HpMedicationStatus.Name = "HpMedicationStatus"
        Me.HpMedicationStatus.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HpMedicationStatus.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.HpMedicationStatus.Size = New System.Drawing.Size(500, 28)
        Me.HpMedicationStatus.TabIndex = 1
        Me.HpMedicationStatus.EditValue = Nothing
        Me.HpMedicationStatus.Properties.NullText = ""
        Me.HpMedicationStatus.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.HpMedicationStatus.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.HpMedicationStatus.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear)})
        Me.HpMedicationStatus.Properties.Items.AddRange(New Object() {"None", "Yes"})
        Me.Section6.Controls.Add(Me.LabelHpAllergyTypes, 1, 1)
        Me.Section6.Controls.Add(Me.HpAllergyTypes, 1, 2)
        Me.LabelHpAllergyTypes.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelHpAllergyTypes.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelHpAllergyTypes.Appearance.Options.UseTextOptions = True
        Me.LabelHpAllergyTypes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelHpAllergyTypes.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelHpAllergyTypes.Name = "LabelHpAllergyTypes"
        Me.LabelHpAllergyTypes.Text = "Allergy types"
        Me.LabelHpAllergyTypes.TabIndex = 2
        Me.HpAllergyTypes.Name = "HpAllergyTypes"
        Me.HpAllergyTypes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HpAllergyTypes.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.HpAllergyTypes.Size = New System.Drawing.Size(500, 58)
        Me.HpAllergyTypes.TabIndex = 3
        Me.HpAllergyTypes.CheckOnClick = True
        Me.HpAllergyTypes.MultiColumn = True
        Me.HpAllergyTypes.ColumnWidth = 235
        Me.HpAllergyTypes.ItemHeight = 24
        Me.HpAllergyTypes.SelectionMode = System.Windows.Forms.SelectionMode.One
        Me.HpAllergyTypes.Items.AddRange(New DevExpress.XtraEditors.Controls.CheckedListBoxItem() {New DevExpress.XtraEditors.Controls.CheckedListBoxItem("NKDA", System.Windows.Forms.CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Drug", System.Windows.Forms.CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Other", System.Windows.Forms.CheckState.Unchecked)})
        '
        'LabelHpAllergyReaction
        '
        Me.Section6.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.Section6.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 60.0!))
        Me.Section6.Controls.Add(Me.LabelHpAllergyReaction, 0, 3)
        Me.Section6.Controls.Add(Me.HpAllergyReaction, 0, 4)
        Me.LabelHpAllergyReaction.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelHpAllergyReaction.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelHpAllergyReaction.Appearance.Options.UseTextOptions = True
        Me.LabelHpAllergyReaction.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelHpAllergyReaction.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelHpAllergyReaction.Name = "LabelHpAllergyReaction"
        Me.LabelHpAllergyReaction.Text = "Allergy reaction"
        Me.LabelHpAllergyReaction.TabIndex = 4
        Me.HpAllergyReaction.Name = "HpAllergyReaction"
        Me.HpAllergyReaction.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HpAllergyReaction.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.HpAllergyReaction.Size = New System.Drawing.Size(500, 52)
        Me.HpAllergyReaction.TabIndex = 5
        Me.HpAllergyReaction.EditValue = Nothing
        Me.HpAllergyReaction.Properties.NullText = ""
        Me.HpAllergyReaction.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.Section6.Controls.Add(Me.LabelHpAllergySeverity, 1, 3)
        Me.Section6.Controls.Add(Me.HpAllergySeverity, 1, 4)
        Me.LabelHpAllergySeverity.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelHpAllergySeverity.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelHpAllergySeverity.Appearance.Options.UseTextOptions = True
        Me.LabelHpAllergySeverity.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelHpAllergySeverity.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelHpAllergySeverity.Name = "LabelHpAllergySeverity"
        Me.LabelHpAllergySeverity.Text = "Allergy severity"
        Me.LabelHpAllergySeverity.TabIndex = 6
        Me.HpAllergySeverity.Name = "HpAllergySeverity"
        Me.HpAllergySeverity.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HpAllergySeverity.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.HpAllergySeverity.Size = New System.Drawing.Size(500, 28)
        Me.HpAllergySeverity.TabIndex = 7
        Me.HpAllergySeverity.EditValue = Nothing
        Me.HpAllergySeverity.Properties.NullText = ""
        Me.HpAllergySeverity.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.HpAllergySeverity.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.HpAllergySeverity.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear)})
        Me.HpAllergySeverity.Properties.Items.AddRange(New Object() {"Mild", "Severe"})
        '
        'Section7
        '
        Me.ChecklistLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.ChecklistLayout.Controls.Add(Me.Section7, 0, 3)
        Me.Section7.AutoSize = True
        Me.Section7.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Section7.ColumnCount = 2
        Me.Section7.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.Section7.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.Section7.Dock = System.Windows.Forms.DockStyle.Top
        Me.Section7.GrowStyle = System.Windows.Forms.TableLayoutPanelGrowStyle.FixedSize
        Me.Section7.Margin = New System.Windows.Forms.Padding(0, 0, 0, 12)
        Me.Section7.Name = "Section7"
        Me.Section7.RowCount = 3
        Me.Section7.TabIndex = 3
        Me.Section7.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.Section7.Controls.Add(Me.Title7, 0, 0)
        Me.Section7.SetColumnSpan(Me.Title7, 2)
        Me.Title7.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.Title7.Appearance.Options.UseFont = True
        Me.Title7.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.Title7.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Title7.Margin = New System.Windows.Forms.Padding(6, 8, 6, 8)
        Me.Title7.Name = "Title7"
        Me.Title7.Text = "7. Family history"
        Me.Section7.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.Section7.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 114.0!))
        Me.Section7.Controls.Add(Me.LabelHpFamilyConditions, 0, 1)
        Me.Section7.Controls.Add(Me.HpFamilyConditions, 0, 2)
        Me.Section7.SetColumnSpan(Me.LabelHpFamilyConditions, 2)
        Me.Section7.SetColumnSpan(Me.HpFamilyConditions, 2)
        Me.LabelHpFamilyConditions.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelHpFamilyConditions.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelHpFamilyConditions.Appearance.Options.UseTextOptions = True
        Me.LabelHpFamilyConditions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelHpFamilyConditions.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelHpFamilyConditions.Name = "LabelHpFamilyConditions"
        Me.LabelHpFamilyConditions.Text = "Family conditions"
        Me.LabelHpFamilyConditions.TabIndex = 0
        Me.HpFamilyConditions.Name = "HpFamilyConditions"
        Me.HpFamilyConditions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HpFamilyConditions.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.HpFamilyConditions.Size = New System.Drawing.Size(500, 106)
        Me.HpFamilyConditions.TabIndex = 1
        Me.HpFamilyConditions.CheckOnClick = True
        Me.HpFamilyConditions.MultiColumn = True
        Me.HpFamilyConditions.ColumnWidth = 235
        Me.HpFamilyConditions.ItemHeight = 24
        Me.HpFamilyConditions.SelectionMode = System.Windows.Forms.SelectionMode.One
        Me.HpFamilyConditions.Items.AddRange(New DevExpress.XtraEditors.Controls.CheckedListBoxItem() {New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Unremarkable", System.Windows.Forms.CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("HTN", System.Windows.Forms.CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("DM", System.Windows.Forms.CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Heart disease", System.Windows.Forms.CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Stroke", System.Windows.Forms.CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Cancer", System.Windows.Forms.CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Hereditary disease", System.Windows.Forms.CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Other", System.Windows.Forms.CheckState.Unchecked)})
        '
        'Section8
        '
        Me.ChecklistLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.ChecklistLayout.Controls.Add(Me.Section8, 0, 4)
        Me.Section8.AutoSize = True
        Me.Section8.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Section8.ColumnCount = 2
        Me.Section8.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.Section8.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.Section8.Dock = System.Windows.Forms.DockStyle.Top
        Me.Section8.GrowStyle = System.Windows.Forms.TableLayoutPanelGrowStyle.FixedSize
        Me.Section8.Margin = New System.Windows.Forms.Padding(0, 0, 0, 12)
        Me.Section8.Name = "Section8"
        Me.Section8.RowCount = 11
        Me.Section8.TabIndex = 4
        Me.Section8.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.Section8.Controls.Add(Me.Title8, 0, 0)
        Me.Section8.SetColumnSpan(Me.Title8, 2)
        Me.Title8.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.Title8.Appearance.Options.UseFont = True
        Me.Title8.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.Title8.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Title8.Margin = New System.Windows.Forms.Padding(6, 8, 6, 8)
        Me.Title8.Name = "Title8"
        Me.Title8.Text = "8. Personal and social history"
        Me.Section8.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.Section8.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 36.0!))
        Me.Section8.Controls.Add(Me.LabelHpSmokingAmountPerDay, 0, 1)
        Me.Section8.Controls.Add(Me.HpSmokingAmountPerDay, 0, 2)
        Me.LabelHpSmokingAmountPerDay.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelHpSmokingAmountPerDay.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelHpSmokingAmountPerDay.Appearance.Options.UseTextOptions = True
        Me.LabelHpSmokingAmountPerDay.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelHpSmokingAmountPerDay.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelHpSmokingAmountPerDay.Name = "LabelHpSmokingAmountPerDay"
        Me.LabelHpSmokingAmountPerDay.Text = "Smoking amount per day"
        Me.LabelHpSmokingAmountPerDay.TabIndex = 0
        Me.HpSmokingAmountPerDay.Name = "HpSmokingAmountPerDay"
        Me.HpSmokingAmountPerDay.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HpSmokingAmountPerDay.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.HpSmokingAmountPerDay.Size = New System.Drawing.Size(500, 28)
        Me.HpSmokingAmountPerDay.TabIndex = 1
        Me.HpSmokingAmountPerDay.EditValue = Nothing
        Me.HpSmokingAmountPerDay.Properties.NullText = ""
        Me.HpSmokingAmountPerDay.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.HpSmokingAmountPerDay.Properties.IsFloatValue = True
        Me.HpSmokingAmountPerDay.Properties.Mask.EditMask = "0.##"
        Me.HpSmokingAmountPerDay.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.HpSmokingAmountPerDay.Properties.MinValue = Global.System.Decimal.Zero
        Me.HpSmokingAmountPerDay.Properties.MaxValue = Global.System.Decimal.MaxValue
        Me.HpSmokingAmountPerDay.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear)})
        Me.Section8.Controls.Add(Me.LabelHpSmokingYears, 1, 1)
        Me.Section8.Controls.Add(Me.HpSmokingYears, 1, 2)
        Me.LabelHpSmokingYears.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelHpSmokingYears.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelHpSmokingYears.Appearance.Options.UseTextOptions = True
        Me.LabelHpSmokingYears.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelHpSmokingYears.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelHpSmokingYears.Name = "LabelHpSmokingYears"
        Me.LabelHpSmokingYears.Text = "Smoking years"
        Me.LabelHpSmokingYears.TabIndex = 2
        Me.HpSmokingYears.Name = "HpSmokingYears"
        Me.HpSmokingYears.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HpSmokingYears.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.HpSmokingYears.Size = New System.Drawing.Size(500, 28)
        Me.HpSmokingYears.TabIndex = 3
        Me.HpSmokingYears.EditValue = Nothing
        Me.HpSmokingYears.Properties.NullText = ""
        Me.HpSmokingYears.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.HpSmokingYears.Properties.IsFloatValue = True
        Me.HpSmokingYears.Properties.Mask.EditMask = "0.##"
        Me.HpSmokingYears.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.HpSmokingYears.Properties.MinValue = Global.System.Decimal.Zero
        Me.HpSmokingYears.Properties.MaxValue = Global.System.Decimal.MaxValue
        Me.HpSmokingYears.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear)})
        Me.Section8.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.Section8.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 36.0!))
        Me.Section8.Controls.Add(Me.LabelHpSmokingPackYears, 0, 3)
        Me.Section8.Controls.Add(Me.HpSmokingPackYears, 0, 4)
        Me.LabelHpSmokingPackYears.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelHpSmokingPackYears.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelHpSmokingPackYears.Appearance.Options.UseTextOptions = True
        Me.LabelHpSmokingPackYears.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelHpSmokingPackYears.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelHpSmokingPackYears.Name = "LabelHpSmokingPackYears"
        Me.LabelHpSmokingPackYears.Text = "Smoking pack-years"
        Me.LabelHpSmokingPackYears.TabIndex = 4
        Me.HpSmokingPackYears.Name = "HpSmokingPackYears"
        Me.HpSmokingPackYears.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HpSmokingPackYears.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.HpSmokingPackYears.Size = New System.Drawing.Size(500, 28)
        Me.HpSmokingPackYears.TabIndex = 5
        Me.HpSmokingPackYears.EditValue = Nothing
        Me.HpSmokingPackYears.Properties.NullText = ""
        Me.HpSmokingPackYears.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.HpSmokingPackYears.Properties.IsFloatValue = True
        Me.HpSmokingPackYears.Properties.Mask.EditMask = "0.##"
        Me.HpSmokingPackYears.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.HpSmokingPackYears.Properties.MinValue = Global.System.Decimal.Zero
        Me.HpSmokingPackYears.Properties.MaxValue = Global.System.Decimal.MaxValue
        Me.HpSmokingPackYears.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear)})
        Me.Section8.Controls.Add(Me.LabelHpDrugUse, 1, 3)
        Me.Section8.Controls.Add(Me.HpDrugUse, 1, 4)
        Me.LabelHpDrugUse.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelHpDrugUse.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelHpDrugUse.Appearance.Options.UseTextOptions = True
        Me.LabelHpDrugUse.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelHpDrugUse.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelHpDrugUse.Name = "LabelHpDrugUse"
        Me.LabelHpDrugUse.Text = "Drug use"
        Me.LabelHpDrugUse.TabIndex = 6
        Me.HpDrugUse.Name = "HpDrugUse"
        Me.HpDrugUse.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HpDrugUse.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.HpDrugUse.Size = New System.Drawing.Size(500, 28)
        Me.HpDrugUse.TabIndex = 7
        Me.HpDrugUse.EditValue = Nothing
        Me.HpDrugUse.Properties.NullText = ""
        Me.HpDrugUse.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.HpDrugUse.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.HpDrugUse.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear)})
        Me.HpDrugUse.Properties.Items.AddRange(New Object() {"No", "Yes"})
        Me.Section8.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.Section8.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 60.0!))
        Me.Section8.Controls.Add(Me.LabelHpDrugUseDetails, 0, 5)
        Me.Section8.Controls.Add(Me.HpDrugUseDetails, 0, 6)
        Me.LabelHpDrugUseDetails.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelHpDrugUseDetails.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelHpDrugUseDetails.Appearance.Options.UseTextOptions = True
        Me.LabelHpDrugUseDetails.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelHpDrugUseDetails.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelHpDrugUseDetails.Name = "LabelHpDrugUseDetails"
        Me.LabelHpDrugUseDetails.Text = "Drug use details"
        Me.LabelHpDrugUseDetails.TabIndex = 8
        Me.HpDrugUseDetails.Name = "HpDrugUseDetails"
        Me.HpDrugUseDetails.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HpDrugUseDetails.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.HpDrugUseDetails.Size = New System.Drawing.Size(500, 52)
        Me.HpDrugUseDetails.TabIndex = 9
        Me.HpDrugUseDetails.EditValue = Nothing
        Me.HpDrugUseDetails.Properties.NullText = ""
        Me.HpDrugUseDetails.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.Section8.Controls.Add(Me.LabelHpExposure, 1, 5)
        Me.Section8.Controls.Add(Me.HpExposure, 1, 6)
        Me.LabelHpExposure.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelHpExposure.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelHpExposure.Appearance.Options.UseTextOptions = True
        Me.LabelHpExposure.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelHpExposure.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelHpExposure.Name = "LabelHpExposure"
        Me.LabelHpExposure.Text = "Occupational / environmental exposure"
        Me.LabelHpExposure.TabIndex = 10
        Me.HpExposure.Name = "HpExposure"
        Me.HpExposure.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HpExposure.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.HpExposure.Size = New System.Drawing.Size(500, 28)
        Me.HpExposure.TabIndex = 11
        Me.HpExposure.EditValue = Nothing
        Me.HpExposure.Properties.NullText = ""
        Me.HpExposure.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.HpExposure.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.HpExposure.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear)})
        Me.HpExposure.Properties.Items.AddRange(New Object() {"No", "Yes"})
        Me.Section8.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.Section8.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 60.0!))
        Me.Section8.Controls.Add(Me.LabelHpExposureDetails, 0, 7)
        Me.Section8.Controls.Add(Me.HpExposureDetails, 0, 8)
        Me.LabelHpExposureDetails.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelHpExposureDetails.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelHpExposureDetails.Appearance.Options.UseTextOptions = True
        Me.LabelHpExposureDetails.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelHpExposureDetails.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelHpExposureDetails.Name = "LabelHpExposureDetails"
        Me.LabelHpExposureDetails.Text = "Exposure details"
        Me.LabelHpExposureDetails.TabIndex = 12
        Me.HpExposureDetails.Name = "HpExposureDetails"
        Me.HpExposureDetails.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HpExposureDetails.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.HpExposureDetails.Size = New System.Drawing.Size(500, 52)
        Me.HpExposureDetails.TabIndex = 13
        Me.HpExposureDetails.EditValue = Nothing
        Me.HpExposureDetails.Properties.NullText = ""
        Me.HpExposureDetails.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.Section8.Controls.Add(Me.LabelHpLivingSupport, 1, 7)
        Me.Section8.Controls.Add(Me.HpLivingSupport, 1, 8)
        Me.LabelHpLivingSupport.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelHpLivingSupport.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelHpLivingSupport.Appearance.Options.UseTextOptions = True
        Me.LabelHpLivingSupport.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelHpLivingSupport.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelHpLivingSupport.Name = "LabelHpLivingSupport"
        Me.LabelHpLivingSupport.Text = "Living / support"
        Me.LabelHpLivingSupport.TabIndex = 14
        Me.HpLivingSupport.Name = "HpLivingSupport"
        Me.HpLivingSupport.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HpLivingSupport.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.HpLivingSupport.Size = New System.Drawing.Size(500, 28)
        Me.HpLivingSupport.TabIndex = 15
        Me.HpLivingSupport.EditValue = Nothing
        Me.HpLivingSupport.Properties.NullText = ""
        Me.HpLivingSupport.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.HpLivingSupport.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.HpLivingSupport.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear)})
        Me.HpLivingSupport.Properties.Items.AddRange(New Object() {"Independent", "With family", "Caregiver needed"})
        Me.Section8.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.Section8.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 60.0!))
        Me.Section8.Controls.Add(Me.LabelHpSocialOther, 0, 9)
        Me.Section8.Controls.Add(Me.HpSocialOther, 0, 10)
        Me.Section8.SetColumnSpan(Me.LabelHpSocialOther, 2)
        Me.Section8.SetColumnSpan(Me.HpSocialOther, 2)
        Me.LabelHpSocialOther.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelHpSocialOther.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelHpSocialOther.Appearance.Options.UseTextOptions = True
        Me.LabelHpSocialOther.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelHpSocialOther.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelHpSocialOther.Name = "LabelHpSocialOther"
        Me.LabelHpSocialOther.Text = "Other social history"
        Me.LabelHpSocialOther.TabIndex = 16
        Me.HpSocialOther.Name = "HpSocialOther"
        Me.HpSocialOther.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HpSocialOther.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.HpSocialOther.Size = New System.Drawing.Size(500, 52)
        Me.HpSocialOther.TabIndex = 17
        Me.HpSocialOther.EditValue = Nothing
        Me.HpSocialOther.Properties.NullText = ""
        Me.HpSocialOther.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        '
        'UcGeneralHistoryChecklist
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = False
        Me.AutoSize = True
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Dock = System.Windows.Forms.DockStyle.Top
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.Name = "UcGeneralHistoryChecklist"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Size = New System.Drawing.Size(1100, 100)
        Me.Controls.Add(Me.ChecklistLayout)
        CType(Me.HpPastConditions, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.HpSurgeryAdmissionStatus.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.HpSurgeryAdmissionDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.HpSurgeryAdmissionDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.HpSurgicalComplications.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.HpSurgicalComplicationDetails.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.HpMedicationStatus.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.HpAllergyTypes, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.HpAllergyReaction.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.HpAllergySeverity.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.HpFamilyConditions, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.HpSmokingAmountPerDay.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.HpSmokingYears.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.HpSmokingPackYears.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.HpDrugUse.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.HpDrugUseDetails.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.HpExposure.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.HpExposureDetails.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.HpLivingSupport.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.HpSocialOther.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Section4.ResumeLayout(False)
        Me.Section4.PerformLayout()
        Me.Section5.ResumeLayout(False)
        Me.Section5.PerformLayout()
        Me.Section6.ResumeLayout(False)
        Me.Section6.PerformLayout()
        Me.Section7.ResumeLayout(False)
        Me.Section7.PerformLayout()
        Me.Section8.ResumeLayout(False)
        Me.Section8.PerformLayout()
        Me.ChecklistLayout.ResumeLayout(False)
        Me.ChecklistLayout.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents ChecklistLayout As TableLayoutPanel
    Friend WithEvents Section4 As TableLayoutPanel
    Friend WithEvents Title4 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelHpPastConditions As DevExpress.XtraEditors.LabelControl
    Friend WithEvents HpPastConditions As DevExpress.XtraEditors.CheckedListBoxControl
    Friend WithEvents Section5 As TableLayoutPanel
    Friend WithEvents Title5 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelHpSurgeryAdmissionStatus As DevExpress.XtraEditors.LabelControl
    Friend WithEvents HpSurgeryAdmissionStatus As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelHpSurgeryAdmissionDate As DevExpress.XtraEditors.LabelControl
    Friend WithEvents HpSurgeryAdmissionDate As DevExpress.XtraEditors.DateEdit
    Friend WithEvents LabelHpSurgicalComplications As DevExpress.XtraEditors.LabelControl
    Friend WithEvents HpSurgicalComplications As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelHpSurgicalComplicationDetails As DevExpress.XtraEditors.LabelControl
    Friend WithEvents HpSurgicalComplicationDetails As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents Section6 As TableLayoutPanel
    Friend WithEvents Title6 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelHpMedicationStatus As DevExpress.XtraEditors.LabelControl
    Friend WithEvents HpMedicationStatus As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelHpAllergyTypes As DevExpress.XtraEditors.LabelControl
    Friend WithEvents HpAllergyTypes As DevExpress.XtraEditors.CheckedListBoxControl
    Friend WithEvents LabelHpAllergyReaction As DevExpress.XtraEditors.LabelControl
    Friend WithEvents HpAllergyReaction As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelHpAllergySeverity As DevExpress.XtraEditors.LabelControl
    Friend WithEvents HpAllergySeverity As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents Section7 As TableLayoutPanel
    Friend WithEvents Title7 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelHpFamilyConditions As DevExpress.XtraEditors.LabelControl
    Friend WithEvents HpFamilyConditions As DevExpress.XtraEditors.CheckedListBoxControl
    Friend WithEvents Section8 As TableLayoutPanel
    Friend WithEvents Title8 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelHpSmokingAmountPerDay As DevExpress.XtraEditors.LabelControl
    Friend WithEvents HpSmokingAmountPerDay As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents LabelHpSmokingYears As DevExpress.XtraEditors.LabelControl
    Friend WithEvents HpSmokingYears As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents LabelHpSmokingPackYears As DevExpress.XtraEditors.LabelControl
    Friend WithEvents HpSmokingPackYears As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents LabelHpDrugUse As DevExpress.XtraEditors.LabelControl
    Friend WithEvents HpDrugUse As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelHpDrugUseDetails As DevExpress.XtraEditors.LabelControl
    Friend WithEvents HpDrugUseDetails As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelHpExposure As DevExpress.XtraEditors.LabelControl
    Friend WithEvents HpExposure As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelHpExposureDetails As DevExpress.XtraEditors.LabelControl
    Friend WithEvents HpExposureDetails As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelHpLivingSupport As DevExpress.XtraEditors.LabelControl
    Friend WithEvents HpLivingSupport As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelHpSocialOther As DevExpress.XtraEditors.LabelControl
    Friend WithEvents HpSocialOther As DevExpress.XtraEditors.MemoEdit

End Class
