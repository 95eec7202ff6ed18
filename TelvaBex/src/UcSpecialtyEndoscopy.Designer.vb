<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class UcSpecialtyEndoscopy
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
    Me.LabelSpEndoscopyProcedureType = New DevExpress.XtraEditors.LabelControl()
    Me.SpEndoscopyProcedureType = New DevExpress.XtraEditors.ComboBoxEdit()
    Me.LabelSpEndoscopyIndication = New DevExpress.XtraEditors.LabelControl()
    Me.SpEndoscopyIndication = New DevExpress.XtraEditors.MemoEdit()
    Me.LabelSpEndoscopyProcedureDate = New DevExpress.XtraEditors.LabelControl()
    Me.SpEndoscopyProcedureDate = New DevExpress.XtraEditors.DateEdit()
    Me.LabelSpEndoscopyConsentRecord = New DevExpress.XtraEditors.LabelControl()
    Me.SpEndoscopyConsentRecord = New DevExpress.XtraEditors.MemoEdit()
    Me.LabelSpEndoscopyPreparationAssessment = New DevExpress.XtraEditors.LabelControl()
    Me.SpEndoscopyPreparationAssessment = New DevExpress.XtraEditors.MemoEdit()
    Me.GroupLayout1 = New System.Windows.Forms.TableLayoutPanel()
    Me.GroupTitle1 = New DevExpress.XtraEditors.LabelControl()
    Me.LabelSpEndoscopySedationTechnique = New DevExpress.XtraEditors.LabelControl()
    Me.SpEndoscopySedationTechnique = New DevExpress.XtraEditors.ComboBoxEdit()
    Me.LabelSpEndoscopyMedicinesGiven = New DevExpress.XtraEditors.LabelControl()
    Me.SpEndoscopyMedicinesGiven = New DevExpress.XtraEditors.MemoEdit()
    Me.LabelSpEndoscopyExtentExamined = New DevExpress.XtraEditors.LabelControl()
    Me.SpEndoscopyExtentExamined = New DevExpress.XtraEditors.MemoEdit()
    Me.LabelSpEndoscopyFindings = New DevExpress.XtraEditors.LabelControl()
    Me.SpEndoscopyFindings = New DevExpress.XtraEditors.MemoEdit()
    Me.LabelSpEndoscopyInterventions = New DevExpress.XtraEditors.LabelControl()
    Me.SpEndoscopyInterventions = New DevExpress.XtraEditors.MemoEdit()
    Me.GroupLayout2 = New System.Windows.Forms.TableLayoutPanel()
    Me.GroupTitle2 = New DevExpress.XtraEditors.LabelControl()
    Me.LabelSpEndoscopySpecimenCount = New DevExpress.XtraEditors.LabelControl()
    Me.SpEndoscopySpecimenCount = New DevExpress.XtraEditors.SpinEdit()
    Me.LabelSpEndoscopySpecimenSites = New DevExpress.XtraEditors.LabelControl()
    Me.SpEndoscopySpecimenSites = New DevExpress.XtraEditors.MemoEdit()
    Me.LabelSpEndoscopyImmediateEvents = New DevExpress.XtraEditors.LabelControl()
    Me.SpEndoscopyImmediateEvents = New DevExpress.XtraEditors.MemoEdit()
    Me.LabelSpEndoscopyRecoveryAssessment = New DevExpress.XtraEditors.LabelControl()
    Me.SpEndoscopyRecoveryAssessment = New DevExpress.XtraEditors.MemoEdit()
    Me.LabelSpEndoscopyFollowUpAdvice = New DevExpress.XtraEditors.LabelControl()
    Me.SpEndoscopyFollowUpAdvice = New DevExpress.XtraEditors.MemoEdit()
    DirectCast(Me.SpEndoscopyProcedureType.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
    DirectCast(Me.SpEndoscopyIndication.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
    DirectCast(Me.SpEndoscopyProcedureDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
    DirectCast(Me.SpEndoscopyProcedureDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
    DirectCast(Me.SpEndoscopyConsentRecord.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
    DirectCast(Me.SpEndoscopyPreparationAssessment.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
    DirectCast(Me.SpEndoscopySedationTechnique.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
    DirectCast(Me.SpEndoscopyMedicinesGiven.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
    DirectCast(Me.SpEndoscopyExtentExamined.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
    DirectCast(Me.SpEndoscopyFindings.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
    DirectCast(Me.SpEndoscopyInterventions.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
    DirectCast(Me.SpEndoscopySpecimenCount.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
    DirectCast(Me.SpEndoscopySpecimenSites.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
    DirectCast(Me.SpEndoscopyImmediateEvents.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
    DirectCast(Me.SpEndoscopyRecoveryAssessment.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
    DirectCast(Me.SpEndoscopyFollowUpAdvice.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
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
    Me.GroupTitle0.Text = "Endoscopy - Procedure context and preparation"
    Me.GroupLayout0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
    Me.GroupLayout0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
    Me.GroupLayout0.Controls.Add(Me.LabelSpEndoscopyProcedureType, 0, 1)
    Me.GroupLayout0.Controls.Add(Me.SpEndoscopyProcedureType, 0, 2)
    Me.LabelSpEndoscopyProcedureType.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
    Me.LabelSpEndoscopyProcedureType.Appearance.Options.UseFont = True
    Me.LabelSpEndoscopyProcedureType.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
    Me.LabelSpEndoscopyProcedureType.Appearance.Options.UseTextOptions = True
    Me.LabelSpEndoscopyProcedureType.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
    Me.LabelSpEndoscopyProcedureType.Dock = System.Windows.Forms.DockStyle.Fill
    Me.LabelSpEndoscopyProcedureType.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
    Me.LabelSpEndoscopyProcedureType.Name = "LabelSpEndoscopyProcedureType"
    Me.LabelSpEndoscopyProcedureType.Text = "Endoscopy procedure type"
    Me.LabelSpEndoscopyProcedureType.TabIndex = 0
    '
    'SpEndoscopyProcedureType
    '
    Me.SpEndoscopyProcedureType.Name = "SpEndoscopyProcedureType"
    Me.SpEndoscopyProcedureType.Dock = System.Windows.Forms.DockStyle.Fill
    Me.SpEndoscopyProcedureType.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
    Me.SpEndoscopyProcedureType.Size = New System.Drawing.Size(500, 28)
    Me.SpEndoscopyProcedureType.TabIndex = 1
    Me.SpEndoscopyProcedureType.EditValue = Nothing
    Me.SpEndoscopyProcedureType.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
    Me.SpEndoscopyProcedureType.Properties.Appearance.Options.UseFont = True
    Me.SpEndoscopyProcedureType.Properties.NullText = ""
    Me.SpEndoscopyProcedureType.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
    Me.SpEndoscopyProcedureType.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
    Me.SpEndoscopyProcedureType.Properties.Buttons(1).ToolTip = "Clear value"
    Me.SpEndoscopyProcedureType.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
    Me.SpEndoscopyProcedureType.Properties.Items.AddRange(New Object() {"Upper GI", "Lower GI", "Bronchoscopy", "Cystoscopy", "Other"})
    '
    'LabelSpEndoscopyIndication
    '
    Me.GroupLayout0.Controls.Add(Me.LabelSpEndoscopyIndication, 1, 1)
    Me.GroupLayout0.Controls.Add(Me.SpEndoscopyIndication, 1, 2)
    Me.LabelSpEndoscopyIndication.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
    Me.LabelSpEndoscopyIndication.Appearance.Options.UseFont = True
    Me.LabelSpEndoscopyIndication.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
    Me.LabelSpEndoscopyIndication.Appearance.Options.UseTextOptions = True
    Me.LabelSpEndoscopyIndication.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
    Me.LabelSpEndoscopyIndication.Dock = System.Windows.Forms.DockStyle.Fill
    Me.LabelSpEndoscopyIndication.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
    Me.LabelSpEndoscopyIndication.Name = "LabelSpEndoscopyIndication"
    Me.LabelSpEndoscopyIndication.Text = "Reason for endoscopy"
    Me.LabelSpEndoscopyIndication.TabIndex = 2
    '
    'SpEndoscopyIndication
    '
    Me.SpEndoscopyIndication.Name = "SpEndoscopyIndication"
    Me.SpEndoscopyIndication.Dock = System.Windows.Forms.DockStyle.Fill
    Me.SpEndoscopyIndication.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
    Me.SpEndoscopyIndication.Size = New System.Drawing.Size(500, 60)
    Me.SpEndoscopyIndication.TabIndex = 3
    Me.SpEndoscopyIndication.EditValue = Nothing
    Me.SpEndoscopyIndication.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
    Me.SpEndoscopyIndication.Properties.Appearance.Options.UseFont = True
    Me.SpEndoscopyIndication.Properties.NullText = ""
    Me.SpEndoscopyIndication.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
    '
    'LabelSpEndoscopyProcedureDate
    '
    Me.GroupLayout0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
    Me.GroupLayout0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
    Me.GroupLayout0.Controls.Add(Me.LabelSpEndoscopyProcedureDate, 0, 3)
    Me.GroupLayout0.Controls.Add(Me.SpEndoscopyProcedureDate, 0, 4)
    Me.LabelSpEndoscopyProcedureDate.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
    Me.LabelSpEndoscopyProcedureDate.Appearance.Options.UseFont = True
    Me.LabelSpEndoscopyProcedureDate.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
    Me.LabelSpEndoscopyProcedureDate.Appearance.Options.UseTextOptions = True
    Me.LabelSpEndoscopyProcedureDate.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
    Me.LabelSpEndoscopyProcedureDate.Dock = System.Windows.Forms.DockStyle.Fill
    Me.LabelSpEndoscopyProcedureDate.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
    Me.LabelSpEndoscopyProcedureDate.Name = "LabelSpEndoscopyProcedureDate"
    Me.LabelSpEndoscopyProcedureDate.Text = "Endoscopy date"
    Me.LabelSpEndoscopyProcedureDate.TabIndex = 4
    '
    'SpEndoscopyProcedureDate
    '
    Me.SpEndoscopyProcedureDate.Name = "SpEndoscopyProcedureDate"
    Me.SpEndoscopyProcedureDate.Dock = System.Windows.Forms.DockStyle.Fill
    Me.SpEndoscopyProcedureDate.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
    Me.SpEndoscopyProcedureDate.Size = New System.Drawing.Size(500, 28)
    Me.SpEndoscopyProcedureDate.TabIndex = 5
    Me.SpEndoscopyProcedureDate.EditValue = Nothing
    Me.SpEndoscopyProcedureDate.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
    Me.SpEndoscopyProcedureDate.Properties.Appearance.Options.UseFont = True
    Me.SpEndoscopyProcedureDate.Properties.NullText = ""
    Me.SpEndoscopyProcedureDate.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
    Me.SpEndoscopyProcedureDate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
    Me.SpEndoscopyProcedureDate.Properties.Buttons(1).ToolTip = "Clear value"
    Me.SpEndoscopyProcedureDate.Properties.Mask.EditMask = "yyyy-MM-dd"
    Me.SpEndoscopyProcedureDate.Properties.Mask.UseMaskAsDisplayFormat = True
    Me.SpEndoscopyProcedureDate.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
    '
    'LabelSpEndoscopyConsentRecord
    '
    Me.GroupLayout0.Controls.Add(Me.LabelSpEndoscopyConsentRecord, 1, 3)
    Me.GroupLayout0.Controls.Add(Me.SpEndoscopyConsentRecord, 1, 4)
    Me.LabelSpEndoscopyConsentRecord.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
    Me.LabelSpEndoscopyConsentRecord.Appearance.Options.UseFont = True
    Me.LabelSpEndoscopyConsentRecord.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
    Me.LabelSpEndoscopyConsentRecord.Appearance.Options.UseTextOptions = True
    Me.LabelSpEndoscopyConsentRecord.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
    Me.LabelSpEndoscopyConsentRecord.Dock = System.Windows.Forms.DockStyle.Fill
    Me.LabelSpEndoscopyConsentRecord.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
    Me.LabelSpEndoscopyConsentRecord.Name = "LabelSpEndoscopyConsentRecord"
    Me.LabelSpEndoscopyConsentRecord.Text = "Consent record reference / discussion"
    Me.LabelSpEndoscopyConsentRecord.TabIndex = 6
    '
    'SpEndoscopyConsentRecord
    '
    Me.SpEndoscopyConsentRecord.Name = "SpEndoscopyConsentRecord"
    Me.SpEndoscopyConsentRecord.Dock = System.Windows.Forms.DockStyle.Fill
    Me.SpEndoscopyConsentRecord.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
    Me.SpEndoscopyConsentRecord.Size = New System.Drawing.Size(500, 60)
    Me.SpEndoscopyConsentRecord.TabIndex = 7
    Me.SpEndoscopyConsentRecord.EditValue = Nothing
    Me.SpEndoscopyConsentRecord.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
    Me.SpEndoscopyConsentRecord.Properties.Appearance.Options.UseFont = True
    Me.SpEndoscopyConsentRecord.Properties.NullText = ""
    Me.SpEndoscopyConsentRecord.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
    '
    'LabelSpEndoscopyPreparationAssessment
    '
    Me.GroupLayout0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
    Me.GroupLayout0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
    Me.GroupLayout0.Controls.Add(Me.LabelSpEndoscopyPreparationAssessment, 0, 5)
    Me.GroupLayout0.Controls.Add(Me.SpEndoscopyPreparationAssessment, 0, 6)
    Me.GroupLayout0.SetColumnSpan(Me.LabelSpEndoscopyPreparationAssessment, 2)
    Me.GroupLayout0.SetColumnSpan(Me.SpEndoscopyPreparationAssessment, 2)
    Me.LabelSpEndoscopyPreparationAssessment.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
    Me.LabelSpEndoscopyPreparationAssessment.Appearance.Options.UseFont = True
    Me.LabelSpEndoscopyPreparationAssessment.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
    Me.LabelSpEndoscopyPreparationAssessment.Appearance.Options.UseTextOptions = True
    Me.LabelSpEndoscopyPreparationAssessment.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
    Me.LabelSpEndoscopyPreparationAssessment.Dock = System.Windows.Forms.DockStyle.Fill
    Me.LabelSpEndoscopyPreparationAssessment.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
    Me.LabelSpEndoscopyPreparationAssessment.Name = "LabelSpEndoscopyPreparationAssessment"
    Me.LabelSpEndoscopyPreparationAssessment.Text = "Preparation / pre-procedure assessment"
    Me.LabelSpEndoscopyPreparationAssessment.TabIndex = 8
    '
    'SpEndoscopyPreparationAssessment
    '
    Me.SpEndoscopyPreparationAssessment.Name = "SpEndoscopyPreparationAssessment"
    Me.SpEndoscopyPreparationAssessment.Dock = System.Windows.Forms.DockStyle.Fill
    Me.SpEndoscopyPreparationAssessment.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
    Me.SpEndoscopyPreparationAssessment.Size = New System.Drawing.Size(500, 60)
    Me.SpEndoscopyPreparationAssessment.TabIndex = 9
    Me.SpEndoscopyPreparationAssessment.EditValue = Nothing
    Me.SpEndoscopyPreparationAssessment.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
    Me.SpEndoscopyPreparationAssessment.Properties.Appearance.Options.UseFont = True
    Me.SpEndoscopyPreparationAssessment.Properties.NullText = ""
    Me.SpEndoscopyPreparationAssessment.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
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
    Me.GroupTitle1.Text = "Technique and findings"
    Me.GroupLayout1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
    Me.GroupLayout1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
    Me.GroupLayout1.Controls.Add(Me.LabelSpEndoscopySedationTechnique, 0, 1)
    Me.GroupLayout1.Controls.Add(Me.SpEndoscopySedationTechnique, 0, 2)
    Me.LabelSpEndoscopySedationTechnique.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
    Me.LabelSpEndoscopySedationTechnique.Appearance.Options.UseFont = True
    Me.LabelSpEndoscopySedationTechnique.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
    Me.LabelSpEndoscopySedationTechnique.Appearance.Options.UseTextOptions = True
    Me.LabelSpEndoscopySedationTechnique.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
    Me.LabelSpEndoscopySedationTechnique.Dock = System.Windows.Forms.DockStyle.Fill
    Me.LabelSpEndoscopySedationTechnique.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
    Me.LabelSpEndoscopySedationTechnique.Name = "LabelSpEndoscopySedationTechnique"
    Me.LabelSpEndoscopySedationTechnique.Text = "Sedation / anesthesia technique"
    Me.LabelSpEndoscopySedationTechnique.TabIndex = 0
    '
    'SpEndoscopySedationTechnique
    '
    Me.SpEndoscopySedationTechnique.Name = "SpEndoscopySedationTechnique"
    Me.SpEndoscopySedationTechnique.Dock = System.Windows.Forms.DockStyle.Fill
    Me.SpEndoscopySedationTechnique.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
    Me.SpEndoscopySedationTechnique.Size = New System.Drawing.Size(500, 28)
    Me.SpEndoscopySedationTechnique.TabIndex = 1
    Me.SpEndoscopySedationTechnique.EditValue = Nothing
    Me.SpEndoscopySedationTechnique.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
    Me.SpEndoscopySedationTechnique.Properties.Appearance.Options.UseFont = True
    Me.SpEndoscopySedationTechnique.Properties.NullText = ""
    Me.SpEndoscopySedationTechnique.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
    Me.SpEndoscopySedationTechnique.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
    Me.SpEndoscopySedationTechnique.Properties.Buttons(1).ToolTip = "Clear value"
    Me.SpEndoscopySedationTechnique.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
    Me.SpEndoscopySedationTechnique.Properties.Items.AddRange(New Object() {"None", "Local", "Sedation", "General anesthesia", "Other"})
    '
    'LabelSpEndoscopyMedicinesGiven
    '
    Me.GroupLayout1.Controls.Add(Me.LabelSpEndoscopyMedicinesGiven, 1, 1)
    Me.GroupLayout1.Controls.Add(Me.SpEndoscopyMedicinesGiven, 1, 2)
    Me.LabelSpEndoscopyMedicinesGiven.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
    Me.LabelSpEndoscopyMedicinesGiven.Appearance.Options.UseFont = True
    Me.LabelSpEndoscopyMedicinesGiven.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
    Me.LabelSpEndoscopyMedicinesGiven.Appearance.Options.UseTextOptions = True
    Me.LabelSpEndoscopyMedicinesGiven.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
    Me.LabelSpEndoscopyMedicinesGiven.Dock = System.Windows.Forms.DockStyle.Fill
    Me.LabelSpEndoscopyMedicinesGiven.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
    Me.LabelSpEndoscopyMedicinesGiven.Name = "LabelSpEndoscopyMedicinesGiven"
    Me.LabelSpEndoscopyMedicinesGiven.Text = "Medicines actually administered"
    Me.LabelSpEndoscopyMedicinesGiven.TabIndex = 2
    '
    'SpEndoscopyMedicinesGiven
    '
    Me.SpEndoscopyMedicinesGiven.Name = "SpEndoscopyMedicinesGiven"
    Me.SpEndoscopyMedicinesGiven.Dock = System.Windows.Forms.DockStyle.Fill
    Me.SpEndoscopyMedicinesGiven.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
    Me.SpEndoscopyMedicinesGiven.Size = New System.Drawing.Size(500, 60)
    Me.SpEndoscopyMedicinesGiven.TabIndex = 3
    Me.SpEndoscopyMedicinesGiven.EditValue = Nothing
    Me.SpEndoscopyMedicinesGiven.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
    Me.SpEndoscopyMedicinesGiven.Properties.Appearance.Options.UseFont = True
    Me.SpEndoscopyMedicinesGiven.Properties.NullText = ""
    Me.SpEndoscopyMedicinesGiven.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
    '
    'LabelSpEndoscopyExtentExamined
    '
    Me.GroupLayout1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
    Me.GroupLayout1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
    Me.GroupLayout1.Controls.Add(Me.LabelSpEndoscopyExtentExamined, 0, 3)
    Me.GroupLayout1.Controls.Add(Me.SpEndoscopyExtentExamined, 0, 4)
    Me.LabelSpEndoscopyExtentExamined.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
    Me.LabelSpEndoscopyExtentExamined.Appearance.Options.UseFont = True
    Me.LabelSpEndoscopyExtentExamined.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
    Me.LabelSpEndoscopyExtentExamined.Appearance.Options.UseTextOptions = True
    Me.LabelSpEndoscopyExtentExamined.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
    Me.LabelSpEndoscopyExtentExamined.Dock = System.Windows.Forms.DockStyle.Fill
    Me.LabelSpEndoscopyExtentExamined.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
    Me.LabelSpEndoscopyExtentExamined.Name = "LabelSpEndoscopyExtentExamined"
    Me.LabelSpEndoscopyExtentExamined.Text = "Extent / anatomical landmarks examined"
    Me.LabelSpEndoscopyExtentExamined.TabIndex = 4
    '
    'SpEndoscopyExtentExamined
    '
    Me.SpEndoscopyExtentExamined.Name = "SpEndoscopyExtentExamined"
    Me.SpEndoscopyExtentExamined.Dock = System.Windows.Forms.DockStyle.Fill
    Me.SpEndoscopyExtentExamined.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
    Me.SpEndoscopyExtentExamined.Size = New System.Drawing.Size(500, 60)
    Me.SpEndoscopyExtentExamined.TabIndex = 5
    Me.SpEndoscopyExtentExamined.EditValue = Nothing
    Me.SpEndoscopyExtentExamined.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
    Me.SpEndoscopyExtentExamined.Properties.Appearance.Options.UseFont = True
    Me.SpEndoscopyExtentExamined.Properties.NullText = ""
    Me.SpEndoscopyExtentExamined.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
    '
    'LabelSpEndoscopyFindings
    '
    Me.GroupLayout1.Controls.Add(Me.LabelSpEndoscopyFindings, 1, 3)
    Me.GroupLayout1.Controls.Add(Me.SpEndoscopyFindings, 1, 4)
    Me.LabelSpEndoscopyFindings.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
    Me.LabelSpEndoscopyFindings.Appearance.Options.UseFont = True
    Me.LabelSpEndoscopyFindings.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
    Me.LabelSpEndoscopyFindings.Appearance.Options.UseTextOptions = True
    Me.LabelSpEndoscopyFindings.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
    Me.LabelSpEndoscopyFindings.Dock = System.Windows.Forms.DockStyle.Fill
    Me.LabelSpEndoscopyFindings.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
    Me.LabelSpEndoscopyFindings.Name = "LabelSpEndoscopyFindings"
    Me.LabelSpEndoscopyFindings.Text = "Endoscopic findings"
    Me.LabelSpEndoscopyFindings.TabIndex = 6
    '
    'SpEndoscopyFindings
    '
    Me.SpEndoscopyFindings.Name = "SpEndoscopyFindings"
    Me.SpEndoscopyFindings.Dock = System.Windows.Forms.DockStyle.Fill
    Me.SpEndoscopyFindings.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
    Me.SpEndoscopyFindings.Size = New System.Drawing.Size(500, 60)
    Me.SpEndoscopyFindings.TabIndex = 7
    Me.SpEndoscopyFindings.EditValue = Nothing
    Me.SpEndoscopyFindings.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
    Me.SpEndoscopyFindings.Properties.Appearance.Options.UseFont = True
    Me.SpEndoscopyFindings.Properties.NullText = ""
    Me.SpEndoscopyFindings.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
    '
    'LabelSpEndoscopyInterventions
    '
    Me.GroupLayout1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
    Me.GroupLayout1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
    Me.GroupLayout1.Controls.Add(Me.LabelSpEndoscopyInterventions, 0, 5)
    Me.GroupLayout1.Controls.Add(Me.SpEndoscopyInterventions, 0, 6)
    Me.GroupLayout1.SetColumnSpan(Me.LabelSpEndoscopyInterventions, 2)
    Me.GroupLayout1.SetColumnSpan(Me.SpEndoscopyInterventions, 2)
    Me.LabelSpEndoscopyInterventions.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
    Me.LabelSpEndoscopyInterventions.Appearance.Options.UseFont = True
    Me.LabelSpEndoscopyInterventions.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
    Me.LabelSpEndoscopyInterventions.Appearance.Options.UseTextOptions = True
    Me.LabelSpEndoscopyInterventions.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
    Me.LabelSpEndoscopyInterventions.Dock = System.Windows.Forms.DockStyle.Fill
    Me.LabelSpEndoscopyInterventions.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
    Me.LabelSpEndoscopyInterventions.Name = "LabelSpEndoscopyInterventions"
    Me.LabelSpEndoscopyInterventions.Text = "Endoscopic interventions performed"
    Me.LabelSpEndoscopyInterventions.TabIndex = 8
    '
    'SpEndoscopyInterventions
    '
    Me.SpEndoscopyInterventions.Name = "SpEndoscopyInterventions"
    Me.SpEndoscopyInterventions.Dock = System.Windows.Forms.DockStyle.Fill
    Me.SpEndoscopyInterventions.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
    Me.SpEndoscopyInterventions.Size = New System.Drawing.Size(500, 60)
    Me.SpEndoscopyInterventions.TabIndex = 9
    Me.SpEndoscopyInterventions.EditValue = Nothing
    Me.SpEndoscopyInterventions.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
    Me.SpEndoscopyInterventions.Properties.Appearance.Options.UseFont = True
    Me.SpEndoscopyInterventions.Properties.NullText = ""
    Me.SpEndoscopyInterventions.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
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
    Me.GroupTitle2.Text = "Specimens and recovery"
    Me.GroupLayout2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
    Me.GroupLayout2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
    Me.GroupLayout2.Controls.Add(Me.LabelSpEndoscopySpecimenCount, 0, 1)
    Me.GroupLayout2.Controls.Add(Me.SpEndoscopySpecimenCount, 0, 2)
    Me.LabelSpEndoscopySpecimenCount.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
    Me.LabelSpEndoscopySpecimenCount.Appearance.Options.UseFont = True
    Me.LabelSpEndoscopySpecimenCount.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
    Me.LabelSpEndoscopySpecimenCount.Appearance.Options.UseTextOptions = True
    Me.LabelSpEndoscopySpecimenCount.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
    Me.LabelSpEndoscopySpecimenCount.Dock = System.Windows.Forms.DockStyle.Fill
    Me.LabelSpEndoscopySpecimenCount.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
    Me.LabelSpEndoscopySpecimenCount.Name = "LabelSpEndoscopySpecimenCount"
    Me.LabelSpEndoscopySpecimenCount.Text = "Number of collected specimens"
    Me.LabelSpEndoscopySpecimenCount.TabIndex = 0
    '
    'SpEndoscopySpecimenCount
    '
    Me.SpEndoscopySpecimenCount.Name = "SpEndoscopySpecimenCount"
    Me.SpEndoscopySpecimenCount.Dock = System.Windows.Forms.DockStyle.Fill
    Me.SpEndoscopySpecimenCount.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
    Me.SpEndoscopySpecimenCount.Size = New System.Drawing.Size(500, 28)
    Me.SpEndoscopySpecimenCount.TabIndex = 1
    Me.SpEndoscopySpecimenCount.EditValue = Nothing
    Me.SpEndoscopySpecimenCount.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
    Me.SpEndoscopySpecimenCount.Properties.Appearance.Options.UseFont = True
    Me.SpEndoscopySpecimenCount.Properties.NullText = ""
    Me.SpEndoscopySpecimenCount.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
    Me.SpEndoscopySpecimenCount.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
    Me.SpEndoscopySpecimenCount.Properties.Buttons(1).ToolTip = "Clear value"
    Me.SpEndoscopySpecimenCount.Properties.IsFloatValue = False
    Me.SpEndoscopySpecimenCount.Properties.Mask.EditMask = "0"
    Me.SpEndoscopySpecimenCount.Properties.Mask.UseMaskAsDisplayFormat = True
    Me.SpEndoscopySpecimenCount.Properties.MinValue = 0D
    Me.SpEndoscopySpecimenCount.Properties.MaxValue = New Decimal(New Integer() {-1, -1, -1, 0})
    '
    'LabelSpEndoscopySpecimenSites
    '
    Me.GroupLayout2.Controls.Add(Me.LabelSpEndoscopySpecimenSites, 1, 1)
    Me.GroupLayout2.Controls.Add(Me.SpEndoscopySpecimenSites, 1, 2)
    Me.LabelSpEndoscopySpecimenSites.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
    Me.LabelSpEndoscopySpecimenSites.Appearance.Options.UseFont = True
    Me.LabelSpEndoscopySpecimenSites.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
    Me.LabelSpEndoscopySpecimenSites.Appearance.Options.UseTextOptions = True
    Me.LabelSpEndoscopySpecimenSites.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
    Me.LabelSpEndoscopySpecimenSites.Dock = System.Windows.Forms.DockStyle.Fill
    Me.LabelSpEndoscopySpecimenSites.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
    Me.LabelSpEndoscopySpecimenSites.Name = "LabelSpEndoscopySpecimenSites"
    Me.LabelSpEndoscopySpecimenSites.Text = "Specimen sites / labels"
    Me.LabelSpEndoscopySpecimenSites.TabIndex = 2
    '
    'SpEndoscopySpecimenSites
    '
    Me.SpEndoscopySpecimenSites.Name = "SpEndoscopySpecimenSites"
    Me.SpEndoscopySpecimenSites.Dock = System.Windows.Forms.DockStyle.Fill
    Me.SpEndoscopySpecimenSites.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
    Me.SpEndoscopySpecimenSites.Size = New System.Drawing.Size(500, 60)
    Me.SpEndoscopySpecimenSites.TabIndex = 3
    Me.SpEndoscopySpecimenSites.EditValue = Nothing
    Me.SpEndoscopySpecimenSites.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
    Me.SpEndoscopySpecimenSites.Properties.Appearance.Options.UseFont = True
    Me.SpEndoscopySpecimenSites.Properties.NullText = ""
    Me.SpEndoscopySpecimenSites.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
    '
    'LabelSpEndoscopyImmediateEvents
    '
    Me.GroupLayout2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
    Me.GroupLayout2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
    Me.GroupLayout2.Controls.Add(Me.LabelSpEndoscopyImmediateEvents, 0, 3)
    Me.GroupLayout2.Controls.Add(Me.SpEndoscopyImmediateEvents, 0, 4)
    Me.LabelSpEndoscopyImmediateEvents.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
    Me.LabelSpEndoscopyImmediateEvents.Appearance.Options.UseFont = True
    Me.LabelSpEndoscopyImmediateEvents.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
    Me.LabelSpEndoscopyImmediateEvents.Appearance.Options.UseTextOptions = True
    Me.LabelSpEndoscopyImmediateEvents.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
    Me.LabelSpEndoscopyImmediateEvents.Dock = System.Windows.Forms.DockStyle.Fill
    Me.LabelSpEndoscopyImmediateEvents.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
    Me.LabelSpEndoscopyImmediateEvents.Name = "LabelSpEndoscopyImmediateEvents"
    Me.LabelSpEndoscopyImmediateEvents.Text = "Immediate events / response"
    Me.LabelSpEndoscopyImmediateEvents.TabIndex = 4
    '
    'SpEndoscopyImmediateEvents
    '
    Me.SpEndoscopyImmediateEvents.Name = "SpEndoscopyImmediateEvents"
    Me.SpEndoscopyImmediateEvents.Dock = System.Windows.Forms.DockStyle.Fill
    Me.SpEndoscopyImmediateEvents.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
    Me.SpEndoscopyImmediateEvents.Size = New System.Drawing.Size(500, 60)
    Me.SpEndoscopyImmediateEvents.TabIndex = 5
    Me.SpEndoscopyImmediateEvents.EditValue = Nothing
    Me.SpEndoscopyImmediateEvents.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
    Me.SpEndoscopyImmediateEvents.Properties.Appearance.Options.UseFont = True
    Me.SpEndoscopyImmediateEvents.Properties.NullText = ""
    Me.SpEndoscopyImmediateEvents.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
    '
    'LabelSpEndoscopyRecoveryAssessment
    '
    Me.GroupLayout2.Controls.Add(Me.LabelSpEndoscopyRecoveryAssessment, 1, 3)
    Me.GroupLayout2.Controls.Add(Me.SpEndoscopyRecoveryAssessment, 1, 4)
    Me.LabelSpEndoscopyRecoveryAssessment.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
    Me.LabelSpEndoscopyRecoveryAssessment.Appearance.Options.UseFont = True
    Me.LabelSpEndoscopyRecoveryAssessment.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
    Me.LabelSpEndoscopyRecoveryAssessment.Appearance.Options.UseTextOptions = True
    Me.LabelSpEndoscopyRecoveryAssessment.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
    Me.LabelSpEndoscopyRecoveryAssessment.Dock = System.Windows.Forms.DockStyle.Fill
    Me.LabelSpEndoscopyRecoveryAssessment.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
    Me.LabelSpEndoscopyRecoveryAssessment.Name = "LabelSpEndoscopyRecoveryAssessment"
    Me.LabelSpEndoscopyRecoveryAssessment.Text = "Recovery assessment / discharge readiness"
    Me.LabelSpEndoscopyRecoveryAssessment.TabIndex = 6
    '
    'SpEndoscopyRecoveryAssessment
    '
    Me.SpEndoscopyRecoveryAssessment.Name = "SpEndoscopyRecoveryAssessment"
    Me.SpEndoscopyRecoveryAssessment.Dock = System.Windows.Forms.DockStyle.Fill
    Me.SpEndoscopyRecoveryAssessment.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
    Me.SpEndoscopyRecoveryAssessment.Size = New System.Drawing.Size(500, 60)
    Me.SpEndoscopyRecoveryAssessment.TabIndex = 7
    Me.SpEndoscopyRecoveryAssessment.EditValue = Nothing
    Me.SpEndoscopyRecoveryAssessment.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
    Me.SpEndoscopyRecoveryAssessment.Properties.Appearance.Options.UseFont = True
    Me.SpEndoscopyRecoveryAssessment.Properties.NullText = ""
    Me.SpEndoscopyRecoveryAssessment.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
    '
    'LabelSpEndoscopyFollowUpAdvice
    '
    Me.GroupLayout2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
    Me.GroupLayout2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
    Me.GroupLayout2.Controls.Add(Me.LabelSpEndoscopyFollowUpAdvice, 0, 5)
    Me.GroupLayout2.Controls.Add(Me.SpEndoscopyFollowUpAdvice, 0, 6)
    Me.GroupLayout2.SetColumnSpan(Me.LabelSpEndoscopyFollowUpAdvice, 2)
    Me.GroupLayout2.SetColumnSpan(Me.SpEndoscopyFollowUpAdvice, 2)
    Me.LabelSpEndoscopyFollowUpAdvice.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
    Me.LabelSpEndoscopyFollowUpAdvice.Appearance.Options.UseFont = True
    Me.LabelSpEndoscopyFollowUpAdvice.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
    Me.LabelSpEndoscopyFollowUpAdvice.Appearance.Options.UseTextOptions = True
    Me.LabelSpEndoscopyFollowUpAdvice.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
    Me.LabelSpEndoscopyFollowUpAdvice.Dock = System.Windows.Forms.DockStyle.Fill
    Me.LabelSpEndoscopyFollowUpAdvice.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
    Me.LabelSpEndoscopyFollowUpAdvice.Name = "LabelSpEndoscopyFollowUpAdvice"
    Me.LabelSpEndoscopyFollowUpAdvice.Text = "Post-procedure advice / follow-up"
    Me.LabelSpEndoscopyFollowUpAdvice.TabIndex = 8
    '
    'SpEndoscopyFollowUpAdvice
    '
    Me.SpEndoscopyFollowUpAdvice.Name = "SpEndoscopyFollowUpAdvice"
    Me.SpEndoscopyFollowUpAdvice.Dock = System.Windows.Forms.DockStyle.Fill
    Me.SpEndoscopyFollowUpAdvice.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
    Me.SpEndoscopyFollowUpAdvice.Size = New System.Drawing.Size(500, 60)
    Me.SpEndoscopyFollowUpAdvice.TabIndex = 9
    Me.SpEndoscopyFollowUpAdvice.EditValue = Nothing
    Me.SpEndoscopyFollowUpAdvice.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
    Me.SpEndoscopyFollowUpAdvice.Properties.Appearance.Options.UseFont = True
    Me.SpEndoscopyFollowUpAdvice.Properties.NullText = ""
    Me.SpEndoscopyFollowUpAdvice.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
    '
    'UcSpecialtyEndoscopy
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.AutoScroll = True
    Me.AutoSize = False
    Me.Dock = System.Windows.Forms.DockStyle.Fill
    Me.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
    Me.Name = "UcSpecialtyEndoscopy"
    Me.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.Size = New System.Drawing.Size(1100, 620)
    Me.Controls.Add(Me.SpecialtyLayout)
    DirectCast(Me.SpEndoscopyProcedureType.Properties, System.ComponentModel.ISupportInitialize).EndInit()
    DirectCast(Me.SpEndoscopyIndication.Properties, System.ComponentModel.ISupportInitialize).EndInit()
    DirectCast(Me.SpEndoscopyProcedureDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
    DirectCast(Me.SpEndoscopyProcedureDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
    DirectCast(Me.SpEndoscopyConsentRecord.Properties, System.ComponentModel.ISupportInitialize).EndInit()
    DirectCast(Me.SpEndoscopyPreparationAssessment.Properties, System.ComponentModel.ISupportInitialize).EndInit()
    DirectCast(Me.SpEndoscopySedationTechnique.Properties, System.ComponentModel.ISupportInitialize).EndInit()
    DirectCast(Me.SpEndoscopyMedicinesGiven.Properties, System.ComponentModel.ISupportInitialize).EndInit()
    DirectCast(Me.SpEndoscopyExtentExamined.Properties, System.ComponentModel.ISupportInitialize).EndInit()
    DirectCast(Me.SpEndoscopyFindings.Properties, System.ComponentModel.ISupportInitialize).EndInit()
    DirectCast(Me.SpEndoscopyInterventions.Properties, System.ComponentModel.ISupportInitialize).EndInit()
    DirectCast(Me.SpEndoscopySpecimenCount.Properties, System.ComponentModel.ISupportInitialize).EndInit()
    DirectCast(Me.SpEndoscopySpecimenSites.Properties, System.ComponentModel.ISupportInitialize).EndInit()
    DirectCast(Me.SpEndoscopyImmediateEvents.Properties, System.ComponentModel.ISupportInitialize).EndInit()
    DirectCast(Me.SpEndoscopyRecoveryAssessment.Properties, System.ComponentModel.ISupportInitialize).EndInit()
    DirectCast(Me.SpEndoscopyFollowUpAdvice.Properties, System.ComponentModel.ISupportInitialize).EndInit()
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
  Friend WithEvents LabelSpEndoscopyProcedureType As DevExpress.XtraEditors.LabelControl
  Friend WithEvents SpEndoscopyProcedureType As DevExpress.XtraEditors.ComboBoxEdit
  Friend WithEvents LabelSpEndoscopyIndication As DevExpress.XtraEditors.LabelControl
  Friend WithEvents SpEndoscopyIndication As DevExpress.XtraEditors.MemoEdit
  Friend WithEvents LabelSpEndoscopyProcedureDate As DevExpress.XtraEditors.LabelControl
  Friend WithEvents SpEndoscopyProcedureDate As DevExpress.XtraEditors.DateEdit
  Friend WithEvents LabelSpEndoscopyConsentRecord As DevExpress.XtraEditors.LabelControl
  Friend WithEvents SpEndoscopyConsentRecord As DevExpress.XtraEditors.MemoEdit
  Friend WithEvents LabelSpEndoscopyPreparationAssessment As DevExpress.XtraEditors.LabelControl
  Friend WithEvents SpEndoscopyPreparationAssessment As DevExpress.XtraEditors.MemoEdit
  Friend WithEvents GroupLayout1 As TableLayoutPanel
  Friend WithEvents GroupTitle1 As DevExpress.XtraEditors.LabelControl
  Friend WithEvents LabelSpEndoscopySedationTechnique As DevExpress.XtraEditors.LabelControl
  Friend WithEvents SpEndoscopySedationTechnique As DevExpress.XtraEditors.ComboBoxEdit
  Friend WithEvents LabelSpEndoscopyMedicinesGiven As DevExpress.XtraEditors.LabelControl
  Friend WithEvents SpEndoscopyMedicinesGiven As DevExpress.XtraEditors.MemoEdit
  Friend WithEvents LabelSpEndoscopyExtentExamined As DevExpress.XtraEditors.LabelControl
  Friend WithEvents SpEndoscopyExtentExamined As DevExpress.XtraEditors.MemoEdit
  Friend WithEvents LabelSpEndoscopyFindings As DevExpress.XtraEditors.LabelControl
  Friend WithEvents SpEndoscopyFindings As DevExpress.XtraEditors.MemoEdit
  Friend WithEvents LabelSpEndoscopyInterventions As DevExpress.XtraEditors.LabelControl
  Friend WithEvents SpEndoscopyInterventions As DevExpress.XtraEditors.MemoEdit
  Friend WithEvents GroupLayout2 As TableLayoutPanel
  Friend WithEvents GroupTitle2 As DevExpress.XtraEditors.LabelControl
  Friend WithEvents LabelSpEndoscopySpecimenCount As DevExpress.XtraEditors.LabelControl
  Friend WithEvents SpEndoscopySpecimenCount As DevExpress.XtraEditors.SpinEdit
  Friend WithEvents LabelSpEndoscopySpecimenSites As DevExpress.XtraEditors.LabelControl
  Friend WithEvents SpEndoscopySpecimenSites As DevExpress.XtraEditors.MemoEdit
  Friend WithEvents LabelSpEndoscopyImmediateEvents As DevExpress.XtraEditors.LabelControl
  Friend WithEvents SpEndoscopyImmediateEvents As DevExpress.XtraEditors.MemoEdit
  Friend WithEvents LabelSpEndoscopyRecoveryAssessment As DevExpress.XtraEditors.LabelControl
  Friend WithEvents SpEndoscopyRecoveryAssessment As DevExpress.XtraEditors.MemoEdit
  Friend WithEvents LabelSpEndoscopyFollowUpAdvice As DevExpress.XtraEditors.LabelControl
  Friend WithEvents SpEndoscopyFollowUpAdvice As DevExpress.XtraEditors.MemoEdit
End Class
