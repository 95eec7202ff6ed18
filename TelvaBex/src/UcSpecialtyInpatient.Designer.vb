<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class UcSpecialtyInpatient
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
        Me.LabelSpInpatientAdmissionDate = New DevExpress.XtraEditors.LabelControl()
        Me.SpInpatientAdmissionDate = New DevExpress.XtraEditors.DateEdit()
        Me.LabelSpInpatientAdmissionReason = New DevExpress.XtraEditors.LabelControl()
        Me.SpInpatientAdmissionReason = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpInpatientWardBed = New DevExpress.XtraEditors.LabelControl()
        Me.SpInpatientWardBed = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpInpatientResponsibleTeam = New DevExpress.XtraEditors.LabelControl()
        Me.SpInpatientResponsibleTeam = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpInpatientAdmissionSource = New DevExpress.XtraEditors.LabelControl()
        Me.SpInpatientAdmissionSource = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.GroupLayout1 = New System.Windows.Forms.TableLayoutPanel()
        Me.GroupTitle1 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelSpInpatientIntervalProgress = New DevExpress.XtraEditors.LabelControl()
        Me.SpInpatientIntervalProgress = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpInpatientActiveProblems = New DevExpress.XtraEditors.LabelControl()
        Me.SpInpatientActiveProblems = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpInpatientInvestigationReview = New DevExpress.XtraEditors.LabelControl()
        Me.SpInpatientInvestigationReview = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpInpatientTreatmentChanges = New DevExpress.XtraEditors.LabelControl()
        Me.SpInpatientTreatmentChanges = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpInpatientDevicesCareNeeds = New DevExpress.XtraEditors.LabelControl()
        Me.SpInpatientDevicesCareNeeds = New DevExpress.XtraEditors.MemoEdit()
        Me.GroupLayout2 = New System.Windows.Forms.TableLayoutPanel()
        Me.GroupTitle2 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelSpInpatientDischargeReadiness = New DevExpress.XtraEditors.LabelControl()
        Me.SpInpatientDischargeReadiness = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelSpInpatientExpectedDischargeDate = New DevExpress.XtraEditors.LabelControl()
        Me.SpInpatientExpectedDischargeDate = New DevExpress.XtraEditors.DateEdit()
        Me.LabelSpInpatientDischargeCoordination = New DevExpress.XtraEditors.LabelControl()
        Me.SpInpatientDischargeCoordination = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpInpatientHandoverActions = New DevExpress.XtraEditors.LabelControl()
        Me.SpInpatientHandoverActions = New DevExpress.XtraEditors.MemoEdit()
        CType(Me.SpInpatientAdmissionDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpInpatientAdmissionDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpInpatientAdmissionReason.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpInpatientWardBed.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpInpatientResponsibleTeam.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpInpatientAdmissionSource.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpInpatientIntervalProgress.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpInpatientActiveProblems.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpInpatientInvestigationReview.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpInpatientTreatmentChanges.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpInpatientDevicesCareNeeds.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpInpatientDischargeReadiness.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpInpatientExpectedDischargeDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpInpatientExpectedDischargeDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpInpatientDischargeCoordination.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpInpatientHandoverActions.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.GroupTitle0.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.GroupTitle0.Appearance.Options.UseTextOptions = True
        Me.GroupTitle0.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.GroupTitle0.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupTitle0.Margin = New System.Windows.Forms.Padding(6, 8, 6, 8)
        Me.GroupTitle0.Name = "GroupTitle0"
        Me.GroupTitle0.Text = "Inpatient - Admission context"
        '
        'GroupLayout0.RowStyles (after GroupTitle0)
        '
        Me.GroupLayout0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        '
        'LabelSpInpatientAdmissionDate
        '
        Me.GroupLayout0.Controls.Add(Me.LabelSpInpatientAdmissionDate, 0, 1)
        Me.GroupLayout0.Controls.Add(Me.SpInpatientAdmissionDate, 0, 2)
        Me.LabelSpInpatientAdmissionDate.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpInpatientAdmissionDate.Appearance.Options.UseFont = True
        Me.LabelSpInpatientAdmissionDate.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpInpatientAdmissionDate.Appearance.Options.UseTextOptions = True
        Me.LabelSpInpatientAdmissionDate.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpInpatientAdmissionDate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpInpatientAdmissionDate.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpInpatientAdmissionDate.Name = "LabelSpInpatientAdmissionDate"
        Me.LabelSpInpatientAdmissionDate.Text = "Admission date"
        Me.LabelSpInpatientAdmissionDate.TabIndex = 0
        '
        'SpInpatientAdmissionDate
        '
        Me.SpInpatientAdmissionDate.Name = "SpInpatientAdmissionDate"
        Me.SpInpatientAdmissionDate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpInpatientAdmissionDate.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpInpatientAdmissionDate.Size = New System.Drawing.Size(500, 28)
        Me.SpInpatientAdmissionDate.TabIndex = 1
        Me.SpInpatientAdmissionDate.EditValue = Nothing
        Me.SpInpatientAdmissionDate.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpInpatientAdmissionDate.Properties.Appearance.Options.UseFont = True
        Me.SpInpatientAdmissionDate.Properties.NullText = ""
        Me.SpInpatientAdmissionDate.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.[True]
        '
        'SpInpatientAdmissionDateDeleteButton
        '
        Me.SpInpatientAdmissionDateDeleteButton = New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)
        Me.SpInpatientAdmissionDateDeleteButton.ToolTip = "Clear value"
        Me.SpInpatientAdmissionDate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.DropDown), Me.SpInpatientAdmissionDateDeleteButton})
        Me.SpInpatientAdmissionDate.Properties.Mask.EditMask = "yyyy-MM-dd"
        Me.SpInpatientAdmissionDate.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.SpInpatientAdmissionDate.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.DropDown)})
        '
        'LabelSpInpatientAdmissionReason
        '
        Me.GroupLayout0.Controls.Add(Me.LabelSpInpatientAdmissionReason, 1, 1)
        Me.GroupLayout0.Controls.Add(Me.SpInpatientAdmissionReason, 1, 2)
        Me.LabelSpInpatientAdmissionReason.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpInpatientAdmissionReason.Appearance.Options.UseFont = True
        Me.LabelSpInpatientAdmissionReason.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpInpatientAdmissionReason.Appearance.Options.UseTextOptions = True
        Me.LabelSpInpatientAdmissionReason.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpInpatientAdmissionReason.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpInpatientAdmissionReason.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpInpatientAdmissionReason.Name = "LabelSpInpatientAdmissionReason"
        Me.LabelSpInpatientAdmissionReason.Text = "Reason for admission"
        Me.LabelSpInpatientAdmissionReason.TabIndex = 2
        '
        'SpInpatientAdmissionReason
        '
        Me.SpInpatientAdmissionReason.Name = "SpInpatientAdmissionReason"
        Me.SpInpatientAdmissionReason.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpInpatientAdmissionReason.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpInpatientAdmissionReason.Size = New System.Drawing.Size(500, 60)
        Me.SpInpatientAdmissionReason.TabIndex = 3
        Me.SpInpatientAdmissionReason.EditValue = Nothing
        Me.SpInpatientAdmissionReason.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpInpatientAdmissionReason.Properties.Appearance.Options.UseFont = True
        Me.SpInpatientAdmissionReason.Properties.NullText = ""
        Me.SpInpatientAdmissionReason.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.[True]
        '
        'LabelSpInpatientWardBed (after Reason row)
        '
        Me.GroupLayout0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        Me.GroupLayout0.Controls.Add(Me.LabelSpInpatientWardBed, 0, 3)
        Me.GroupLayout0.Controls.Add(Me.SpInpatientWardBed, 0, 4)
        Me.LabelSpInpatientWardBed.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpInpatientWardBed.Appearance.Options.UseFont = True
        Me.LabelSpInpatientWardBed.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpInpatientWardBed.Appearance.Options.UseTextOptions = True
        Me.LabelSpInpatientWardBed.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpInpatientWardBed.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpInpatientWardBed.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpInpatientWardBed.Name = "LabelSpInpatientWardBed"
        Me.LabelSpInpatientWardBed.Text = "Ward / bed"
        Me.LabelSpInpatientWardBed.TabIndex = 4
        '
        'SpInpatientWardBed
        '
        Me.SpInpatientWardBed.Name = "SpInpatientWardBed"
        Me.SpInpatientWardBed.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpInpatientWardBed.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpInpatientWardBed.Size = New System.Drawing.Size(500, 60)
        Me.SpInpatientWardBed.TabIndex = 5
        Me.SpInpatientWardBed.EditValue = Nothing
        Me.SpInpatientWardBed.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpInpatientWardBed.Properties.Appearance.Options.UseFont = True
        Me.SpInpatientWardBed.Properties.NullText = ""
        Me.SpInpatientWardBed.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.[True]
        '
        'LabelSpInpatientResponsibleTeam (col 2, Ward/bed row)
        '
        Me.GroupLayout0.Controls.Add(Me.LabelSpInpatientResponsibleTeam, 1, 3)
        Me.GroupLayout0.Controls.Add(Me.SpInpatientResponsibleTeam, 1, 4)
        Me.LabelSpInpatientResponsibleTeam.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpInpatientResponsibleTeam.Appearance.Options.UseFont = True
        Me.LabelSpInpatientResponsibleTeam.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpInpatientResponsibleTeam.Appearance.Options.UseTextOptions = True
        Me.LabelSpInpatientResponsibleTeam.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpInpatientResponsibleTeam.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpInpatientResponsibleTeam.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpInpatientResponsibleTeam.Name = "LabelSpInpatientResponsibleTeam"
        Me.LabelSpInpatientResponsibleTeam.Text = "Responsible inpatient team"
        Me.LabelSpInpatientResponsibleTeam.TabIndex = 6
        '
        'SpInpatientResponsibleTeam
        '
        Me.SpInpatientResponsibleTeam.Name = "SpInpatientResponsibleTeam"
        Me.SpInpatientResponsibleTeam.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpInpatientResponsibleTeam.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpInpatientResponsibleTeam.Size = New System.Drawing.Size(500, 60)
        Me.SpInpatientResponsibleTeam.TabIndex = 7
        Me.SpInpatientResponsibleTeam.EditValue = Nothing
        Me.SpInpatientResponsibleTeam.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpInpatientResponsibleTeam.Properties.Appearance.Options.UseFont = True
        Me.SpInpatientResponsibleTeam.Properties.NullText = ""
        Me.SpInpatientResponsibleTeam.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.[True]
        '
        'LabelSpInpatientAdmissionSource (after Ward/bed row, col span 2)
        '
        Me.GroupLayout0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 36.0!))
        Me.GroupLayout0.Controls.Add(Me.LabelSpInpatientAdmissionSource, 0, 5)
        Me.GroupLayout0.Controls.Add(Me.SpInpatientAdmissionSource, 0, 6)
        Me.GroupLayout0.SetColumnSpan(Me.LabelSpInpatientAdmissionSource, 2)
        Me.GroupLayout0.SetColumnSpan(Me.SpInpatientAdmissionSource, 2)
        Me.LabelSpInpatientAdmissionSource.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpInpatientAdmissionSource.Appearance.Options.UseFont = True
        Me.LabelSpInpatientAdmissionSource.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpInpatientAdmissionSource.Appearance.Options.UseTextOptions = True
        Me.LabelSpInpatientAdmissionSource.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpInpatientAdmissionSource.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpInpatientAdmissionSource.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpInpatientAdmissionSource.Name = "LabelSpInpatientAdmissionSource"
        Me.LabelSpInpatientAdmissionSource.Text = "Admission source"
        Me.LabelSpInpatientAdmissionSource.TabIndex = 8
        '
        'SpInpatientAdmissionSource
        '
        Me.SpInpatientAdmissionSource.Name = "SpInpatientAdmissionSource"
        Me.SpInpatientAdmissionSource.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpInpatientAdmissionSource.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpInpatientAdmissionSource.Size = New System.Drawing.Size(500, 28)
        Me.SpInpatientAdmissionSource.TabIndex = 9
        Me.SpInpatientAdmissionSource.EditValue = Nothing
        Me.SpInpatientAdmissionSource.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpInpatientAdmissionSource.Properties.Appearance.Options.UseFont = True
        Me.SpInpatientAdmissionSource.Properties.NullText = ""
        Me.SpInpatientAdmissionSource.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.[True]
        '
        'SpInpatientAdmissionSourceDeleteButton
        '
        Me.SpInpatientAdmissionSourceDeleteButton = New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)
        Me.SpInpatientAdmissionSourceDeleteButton.ToolTip = "Clear value"
        Me.SpInpatientAdmissionSource.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.DropDown), Me.SpInpatientAdmissionSourceDeleteButton})
        Me.SpInpatientAdmissionSource.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.SpInpatientAdmissionSource.Properties.Items.AddRange(New Object() {"Emergency unit", "Clinic", "Transfer", "Direct admission", "Other"})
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
        Me.GroupTitle1.Text = "Ward progress and care"
        Me.GroupLayout1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        '
        'LabelSpInpatientIntervalProgress
        '
        Me.GroupLayout1.Controls.Add(Me.LabelSpInpatientIntervalProgress, 0, 1)
        Me.GroupLayout1.Controls.Add(Me.SpInpatientIntervalProgress, 0, 2)
        Me.LabelSpInpatientIntervalProgress.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpInpatientIntervalProgress.Appearance.Options.UseFont = True
        Me.LabelSpInpatientIntervalProgress.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpInpatientIntervalProgress.Appearance.Options.UseTextOptions = True
        Me.LabelSpInpatientIntervalProgress.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpInpatientIntervalProgress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpInpatientIntervalProgress.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpInpatientIntervalProgress.Name = "LabelSpInpatientIntervalProgress"
        Me.LabelSpInpatientIntervalProgress.Text = "Interval progress / events"
        Me.LabelSpInpatientIntervalProgress.TabIndex = 0
        '
        'SpInpatientIntervalProgress
        '
        Me.SpInpatientIntervalProgress.Name = "SpInpatientIntervalProgress"
        Me.SpInpatientIntervalProgress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpInpatientIntervalProgress.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpInpatientIntervalProgress.Size = New System.Drawing.Size(500, 60)
        Me.SpInpatientIntervalProgress.TabIndex = 1
        Me.SpInpatientIntervalProgress.EditValue = Nothing
        Me.SpInpatientIntervalProgress.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpInpatientIntervalProgress.Properties.Appearance.Options.UseFont = True
        Me.SpInpatientIntervalProgress.Properties.NullText = ""
        Me.SpInpatientIntervalProgress.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.[True]
        '
        'LabelSpInpatientActiveProblems (col 2)
        '
        Me.GroupLayout1.Controls.Add(Me.LabelSpInpatientActiveProblems, 1, 1)
        Me.GroupLayout1.Controls.Add(Me.SpInpatientActiveProblems, 1, 2)
        Me.LabelSpInpatientActiveProblems.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpInpatientActiveProblems.Appearance.Options.UseFont = True
        Me.LabelSpInpatientActiveProblems.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpInpatientActiveProblems.Appearance.Options.UseTextOptions = True
        Me.LabelSpInpatientActiveProblems.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpInpatientActiveProblems.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpInpatientActiveProblems.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpInpatientActiveProblems.Name = "LabelSpInpatientActiveProblems"
        Me.LabelSpInpatientActiveProblems.Text = "Active problems documented by clinician"
        Me.LabelSpInpatientActiveProblems.TabIndex = 2
        '
        'SpInpatientActiveProblems
        '
        Me.SpInpatientActiveProblems.Name = "SpInpatientActiveProblems"
        Me.SpInpatientActiveProblems.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpInpatientActiveProblems.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpInpatientActiveProblems.Size = New System.Drawing.Size(500, 60)
        Me.SpInpatientActiveProblems.TabIndex = 3
        Me.SpInpatientActiveProblems.EditValue = Nothing
        Me.SpInpatientActiveProblems.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpInpatientActiveProblems.Properties.Appearance.Options.UseFont = True
        Me.SpInpatientActiveProblems.Properties.NullText = ""
        Me.SpInpatientActiveProblems.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.[True]
        '
        'GroupLayout1.RowStyles (rows 3, 4: InvestigationReview, TreatmentChanges)
        '
        Me.GroupLayout1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        Me.GroupLayout1.Controls.Add(Me.LabelSpInpatientInvestigationReview, 0, 3)
        Me.GroupLayout1.Controls.Add(Me.SpInpatientInvestigationReview, 0, 4)
        Me.LabelSpInpatientInvestigationReview.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpInpatientInvestigationReview.Appearance.Options.UseFont = True
        Me.LabelSpInpatientInvestigationReview.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpInpatientInvestigationReview.Appearance.Options.UseTextOptions = True
        Me.LabelSpInpatientInvestigationReview.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpInpatientInvestigationReview.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpInpatientInvestigationReview.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpInpatientInvestigationReview.Name = "LabelSpInpatientInvestigationReview"
        Me.LabelSpInpatientInvestigationReview.Text = "Inpatient investigation review"
        Me.LabelSpInpatientInvestigationReview.TabIndex = 4
        '
        'SpInpatientInvestigationReview
        '
        Me.SpInpatientInvestigationReview.Name = "SpInpatientInvestigationReview"
        Me.SpInpatientInvestigationReview.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpInpatientInvestigationReview.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpInpatientInvestigationReview.Size = New System.Drawing.Size(500, 60)
        Me.SpInpatientInvestigationReview.TabIndex = 5
        Me.SpInpatientInvestigationReview.EditValue = Nothing
        Me.SpInpatientInvestigationReview.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpInpatientInvestigationReview.Properties.Appearance.Options.UseFont = True
        Me.SpInpatientInvestigationReview.Properties.NullText = ""
        Me.SpInpatientInvestigationReview.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.[True]
        '
        'LabelSpInpatientTreatmentChanges (col 2)
        '
        Me.GroupLayout1.Controls.Add(Me.LabelSpInpatientTreatmentChanges, 1, 3)
        Me.GroupLayout1.Controls.Add(Me.SpInpatientTreatmentChanges, 1, 4)
        Me.LabelSpInpatientTreatmentChanges.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpInpatientTreatmentChanges.Appearance.Options.UseFont = True
        Me.LabelSpInpatientTreatmentChanges.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpInpatientTreatmentChanges.Appearance.Options.UseTextOptions = True
        Me.LabelSpInpatientTreatmentChanges.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpInpatientTreatmentChanges.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpInpatientTreatmentChanges.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpInpatientTreatmentChanges.Name = "LabelSpInpatientTreatmentChanges"
        Me.LabelSpInpatientTreatmentChanges.Text = "Inpatient treatment changes"
        Me.LabelSpInpatientTreatmentChanges.TabIndex = 6
        '
        'SpInpatientTreatmentChanges
        '
        Me.SpInpatientTreatmentChanges.Name = "SpInpatientTreatmentChanges"
        Me.SpInpatientTreatmentChanges.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpInpatientTreatmentChanges.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpInpatientTreatmentChanges.Size = New System.Drawing.Size(500, 60)
        Me.SpInpatientTreatmentChanges.TabIndex = 7
        Me.SpInpatientTreatmentChanges.EditValue = Nothing
        Me.SpInpatientTreatmentChanges.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpInpatientTreatmentChanges.Properties.Appearance.Options.UseFont = True
        Me.SpInpatientTreatmentChanges.Properties.NullText = ""
        Me.SpInpatientTreatmentChanges.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.[True]
        '
        'DevicesCareNeeds (row 5, col 1-2)
        '
        Me.GroupLayout1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        Me.GroupLayout1.Controls.Add(Me.LabelSpInpatientDevicesCareNeeds, 0, 5)
        Me.GroupLayout1.Controls.Add(Me.SpInpatientDevicesCareNeeds, 0, 6)
        Me.GroupLayout1.SetColumnSpan(Me.LabelSpInpatientDevicesCareNeeds, 2)
        Me.GroupLayout1.SetColumnSpan(Me.SpInpatientDevicesCareNeeds, 2)
        Me.LabelSpInpatientDevicesCareNeeds.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpInpatientDevicesCareNeeds.Appearance.Options.UseFont = True
        Me.LabelSpInpatientDevicesCareNeeds.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpInpatientDevicesCareNeeds.Appearance.Options.UseTextOptions = True
        Me.LabelSpInpatientDevicesCareNeeds.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpInpatientDevicesCareNeeds.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpInpatientDevicesCareNeeds.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpInpatientDevicesCareNeeds.Name = "LabelSpInpatientDevicesCareNeeds"
        Me.LabelSpInpatientDevicesCareNeeds.Text = "Devices / care needs"
        Me.LabelSpInpatientDevicesCareNeeds.TabIndex = 8
        '
        'SpInpatientDevicesCareNeeds
        '
        Me.SpInpatientDevicesCareNeeds.Name = "SpInpatientDevicesCareNeeds"
        Me.SpInpatientDevicesCareNeeds.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpInpatientDevicesCareNeeds.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpInpatientDevicesCareNeeds.Size = New System.Drawing.Size(500, 60)
        Me.SpInpatientDevicesCareNeeds.TabIndex = 9
        Me.SpInpatientDevicesCareNeeds.EditValue = Nothing
        Me.SpInpatientDevicesCareNeeds.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpInpatientDevicesCareNeeds.Properties.Appearance.Options.UseFont = True
        Me.SpInpatientDevicesCareNeeds.Properties.NullText = ""
        Me.SpInpatientDevicesCareNeeds.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.[True]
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
        Me.GroupTitle2.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.GroupTitle2.Appearance.Options.UseTextOptions = True
        Me.GroupTitle2.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.GroupTitle2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupTitle2.Margin = New System.Windows.Forms.Padding(6, 8, 6, 8)
        Me.GroupTitle2.Name = "GroupTitle2"
        Me.GroupTitle2.Text = "Discharge and handover"
        Me.GroupLayout2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 36.0!))
        '
        'LabelSpInpatientDischargeReadiness (row 1, col 1)
        '
        Me.GroupLayout2.Controls.Add(Me.LabelSpInpatientDischargeReadiness, 0, 1)
        Me.GroupLayout2.Controls.Add(Me.SpInpatientDischargeReadiness, 0, 2)
        Me.LabelSpInpatientDischargeReadiness.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpInpatientDischargeReadiness.Appearance.Options.UseFont = True
        Me.LabelSpInpatientDischargeReadiness.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpInpatientDischargeReadiness.Appearance.Options.UseTextOptions = True
        Me.LabelSpInpatientDischargeReadiness.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpInpatientDischargeReadiness.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpInpatientDischargeReadiness.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpInpatientDischargeReadiness.Name = "LabelSpInpatientDischargeReadiness"
        Me.LabelSpInpatientDischargeReadiness.Text = "Discharge readiness documented by team"
        Me.LabelSpInpatientDischargeReadiness.TabIndex = 0
        '
        'SpInpatientDischargeReadiness
        '
        Me.SpInpatientDischargeReadiness.Name = "SpInpatientDischargeReadiness"
        Me.SpInpatientDischargeReadiness.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpInpatientDischargeReadiness.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpInpatientDischargeReadiness.Size = New System.Drawing.Size(500, 28)
        Me.SpInpatientDischargeReadiness.TabIndex = 1
        Me.SpInpatientDischargeReadiness.EditValue = Nothing
        Me.SpInpatientDischargeReadiness.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpInpatientDischargeReadiness.Properties.Appearance.Options.UseFont = True
        Me.SpInpatientDischargeReadiness.Properties.NullText = ""
        Me.SpInpatientDischargeReadiness.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.[True]
        '
        'SpInpatientDischargeReadinessDeleteButton
        '
        Me.SpInpatientDischargeReadinessDeleteButton = New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)
        Me.SpInpatientDischargeReadinessDeleteButton.ToolTip = "Clear value"
        Me.SpInpatientDischargeReadiness.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.DropDown), Me.SpInpatientDischargeReadinessDeleteButton})
        Me.SpInpatientDischargeReadiness.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.SpInpatientDischargeReadiness.Properties.Items.AddRange(New Object() {"Under review", "Awaiting tests", "Awaiting treatment", "Awaiting support", "Ready per clinician"})
        '
        'LabelSpInpatientExpectedDischargeDate (row 1, col 2)
        '
        Me.GroupLayout2.Controls.Add(Me.LabelSpInpatientExpectedDischargeDate, 1, 1)
        Me.GroupLayout2.Controls.Add(Me.SpInpatientExpectedDischargeDate, 1, 2)
        Me.LabelSpInpatientExpectedDischargeDate.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpInpatientExpectedDischargeDate.Appearance.Options.UseFont = True
        Me.LabelSpInpatientExpectedDischargeDate.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpInpatientExpectedDischargeDate.Appearance.Options.UseTextOptions = True
        Me.LabelSpInpatientExpectedDischargeDate.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpInpatientExpectedDischargeDate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpInpatientExpectedDischargeDate.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpInpatientExpectedDischargeDate.Name = "LabelSpInpatientExpectedDischargeDate"
        Me.LabelSpInpatientExpectedDischargeDate.Text = "Expected discharge date"
        Me.LabelSpInpatientExpectedDischargeDate.TabIndex = 2
        '
        'SpInpatientExpectedDischargeDate
        '
        Me.SpInpatientExpectedDischargeDate.Name = "SpInpatientExpectedDischargeDate"
        Me.SpInpatientExpectedDischargeDate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpInpatientExpectedDischargeDate.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpInpatientExpectedDischargeDate.Size = New System.Drawing.Size(500, 28)
        Me.SpInpatientExpectedDischargeDate.TabIndex = 3
        Me.SpInpatientExpectedDischargeDate.EditValue = Nothing
        Me.SpInpatientExpectedDischargeDate.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpInpatientExpectedDischargeDate.Properties.Appearance.Options.UseFont = True
        Me.SpInpatientExpectedDischargeDate.Properties.NullText = ""
        Me.SpInpatientExpectedDischargeDate.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.[True]
        '
        'SpInpatientExpectedDischargeDateDeleteButton
        '
        Me.SpInpatientExpectedDischargeDateDeleteButton = New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)
        Me.SpInpatientExpectedDischargeDateDeleteButton.ToolTip = "Clear value"
        Me.SpInpatientExpectedDischargeDate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.DropDown), Me.SpInpatientExpectedDischargeDateDeleteButton})
        Me.SpInpatientExpectedDischargeDate.Properties.Mask.EditMask = "yyyy-MM-dd"
        Me.SpInpatientExpectedDischargeDate.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.SpInpatientExpectedDischargeDate.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.DropDown)})
        '
        'GroupLayout2.RowStyles (rows 3, 4: Coordination row textarea, Handover row textarea)
        '
        Me.GroupLayout2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        Me.GroupLayout2.Controls.Add(Me.LabelSpInpatientDischargeCoordination, 0, 3)
        Me.GroupLayout2.Controls.Add(Me.SpInpatientDischargeCoordination, 0, 4)
        '
        'LabelSpInpatientDischargeCoordination
        '
        Me.LabelSpInpatientDischargeCoordination.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpInpatientDischargeCoordination.Appearance.Options.UseFont = True
        Me.LabelSpInpatientDischargeCoordination.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpInpatientDischargeCoordination.Appearance.Options.UseTextOptions = True
        Me.LabelSpInpatientDischargeCoordination.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpInpatientDischargeCoordination.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpInpatientDischargeCoordination.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpInpatientDischargeCoordination.Name = "LabelSpInpatientDischargeCoordination"
        Me.LabelSpInpatientDischargeCoordination.Text = "Discharge coordination / support"
        Me.LabelSpInpatientDischargeCoordination.TabIndex = 4
        '
        'SpInpatientDischargeCoordination
        '
        Me.SpInpatientDischargeCoordination.Name = "SpInpatientDischargeCoordination"
        Me.SpInpatientDischargeCoordination.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpInpatientDischargeCoordination.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpInpatientDischargeCoordination.Size = New System.Drawing.Size(500, 60)
        Me.SpInpatientDischargeCoordination.TabIndex = 5
        Me.SpInpatientDischargeCoordination.EditValue = Nothing
        Me.SpInpatientDischargeCoordination.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpInpatientDischargeCoordination.Properties.Appearance.Options.UseFont = True
        Me.SpInpatientDischargeCoordination.Properties.NullText = ""
        Me.SpInpatientDischargeCoordination.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.[True]
        '
        'LabelSpInpatientHandoverActions (row 3, col 2)
        '
        Me.GroupLayout2.Controls.Add(Me.LabelSpInpatientHandoverActions, 1, 3)
        Me.GroupLayout2.Controls.Add(Me.SpInpatientHandoverActions, 1, 4)
        Me.LabelSpInpatientHandoverActions.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpInpatientHandoverActions.Appearance.Options.UseFont = True
        Me.LabelSpInpatientHandoverActions.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpInpatientHandoverActions.Appearance.Options.UseTextOptions = True
        Me.LabelSpInpatientHandoverActions.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpInpatientHandoverActions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpInpatientHandoverActions.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpInpatientHandoverActions.Name = "LabelSpInpatientHandoverActions"
        Me.LabelSpInpatientHandoverActions.Text = "Outstanding actions / handover"
        Me.LabelSpInpatientHandoverActions.TabIndex = 6
        '
        'SpInpatientHandoverActions
        '
        Me.SpInpatientHandoverActions.Name = "SpInpatientHandoverActions"
        Me.SpInpatientHandoverActions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpInpatientHandoverActions.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpInpatientHandoverActions.Size = New System.Drawing.Size(500, 60)
        Me.SpInpatientHandoverActions.TabIndex = 7
        Me.SpInpatientHandoverActions.EditValue = Nothing
        Me.SpInpatientHandoverActions.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpInpatientHandoverActions.Properties.Appearance.Options.UseFont = True
        Me.SpInpatientHandoverActions.Properties.NullText = ""
        Me.SpInpatientHandoverActions.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.[True]
        '
        'UcSpecialtyInpatient
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.AutoSize = False
        Me.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.Name = "UcSpecialtyInpatient"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Size = New System.Drawing.Size(1100, 620)
        Me.Controls.Add(Me.SpecialtyLayout)
        CType(Me.SpInpatientAdmissionDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpInpatientAdmissionDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpInpatientAdmissionReason.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpInpatientWardBed.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpInpatientResponsibleTeam.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpInpatientAdmissionSource.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpInpatientIntervalProgress.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpInpatientActiveProblems.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpInpatientInvestigationReview.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpInpatientTreatmentChanges.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpInpatientDevicesCareNeeds.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpInpatientDischargeReadiness.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpInpatientExpectedDischargeDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpInpatientExpectedDischargeDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpInpatientDischargeCoordination.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpInpatientHandoverActions.Properties, System.ComponentModel.ISupportInitialize).EndInit()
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
    Friend WithEvents LabelSpInpatientAdmissionDate As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpInpatientAdmissionDate As DevExpress.XtraEditors.DateEdit
    Friend WithEvents LabelSpInpatientAdmissionReason As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpInpatientAdmissionReason As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpInpatientWardBed As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpInpatientWardBed As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpInpatientResponsibleTeam As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpInpatientResponsibleTeam As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpInpatientAdmissionSource As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpInpatientAdmissionSource As DevExpress.XtraEditors.ComboBoxEdit
    Friend SpInpatientAdmissionDateDeleteButton As DevExpress.XtraEditors.Controls.EditorButton
    Friend SpInpatientAdmissionSourceDeleteButton As DevExpress.XtraEditors.Controls.EditorButton
    Friend WithEvents GroupLayout1 As TableLayoutPanel
    Friend WithEvents GroupTitle1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelSpInpatientIntervalProgress As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpInpatientIntervalProgress As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpInpatientActiveProblems As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpInpatientActiveProblems As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpInpatientInvestigationReview As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpInpatientInvestigationReview As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpInpatientTreatmentChanges As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpInpatientTreatmentChanges As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpInpatientDevicesCareNeeds As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpInpatientDevicesCareNeeds As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents GroupLayout2 As TableLayoutPanel
    Friend WithEvents GroupTitle2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelSpInpatientDischargeReadiness As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpInpatientDischargeReadiness As DevExpress.XtraEditors.ComboBoxEdit
    Friend SpInpatientDischargeReadinessDeleteButton As DevExpress.XtraEditors.Controls.EditorButton
    Friend WithEvents LabelSpInpatientExpectedDischargeDate As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpInpatientExpectedDischargeDate As DevExpress.XtraEditors.DateEdit
    Friend SpInpatientExpectedDischargeDateDeleteButton As DevExpress.XtraEditors.Controls.EditorButton
    Friend WithEvents LabelSpInpatientDischargeCoordination As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpInpatientDischargeCoordination As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpInpatientHandoverActions As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpInpatientHandoverActions As DevExpress.XtraEditors.MemoEdit

End Class
