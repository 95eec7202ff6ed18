<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UcSpecialtyEmergency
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
        Me.LabelSpEmergencyArrivalDate = New DevExpress.XtraEditors.LabelControl()
        Me.SpEmergencyArrivalDate = New DevExpress.XtraEditors.DateEdit()
        Me.LabelSpEmergencyArrivalMode = New DevExpress.XtraEditors.LabelControl()
        Me.SpEmergencyArrivalMode = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelSpEmergencyEventOnset = New DevExpress.XtraEditors.LabelControl()
        Me.SpEmergencyEventOnset = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpEmergencyPreArrivalCare = New DevExpress.XtraEditors.LabelControl()
        Me.SpEmergencyPreArrivalCare = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpEmergencyReviewPriority = New DevExpress.XtraEditors.LabelControl()
        Me.SpEmergencyReviewPriority = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.GroupLayout1 = New System.Windows.Forms.TableLayoutPanel()
        Me.GroupTitle1 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelSpEmergencyImmediateConcerns = New DevExpress.XtraEditors.LabelControl()
        Me.SpEmergencyImmediateConcerns = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpEmergencyInitialInterventions = New DevExpress.XtraEditors.LabelControl()
        Me.SpEmergencyInitialInterventions = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpEmergencySerialReassessment = New DevExpress.XtraEditors.LabelControl()
        Me.SpEmergencySerialReassessment = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpEmergencyFluidsGivenMl = New DevExpress.XtraEditors.LabelControl()
        Me.SpEmergencyFluidsGivenMl = New DevExpress.XtraEditors.SpinEdit()
        Me.LabelSpEmergencyInvestigations = New DevExpress.XtraEditors.LabelControl()
        Me.SpEmergencyInvestigations = New DevExpress.XtraEditors.MemoEdit()
        Me.GroupLayout2 = New System.Windows.Forms.TableLayoutPanel()
        Me.GroupTitle2 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelSpEmergencyConsultations = New DevExpress.XtraEditors.LabelControl()
        Me.SpEmergencyConsultations = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpEmergencyDisposition = New DevExpress.XtraEditors.LabelControl()
        Me.SpEmergencyDisposition = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelSpEmergencyTransferDestination = New DevExpress.XtraEditors.LabelControl()
        Me.SpEmergencyTransferDestination = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpEmergencySafetyAdvice = New DevExpress.XtraEditors.LabelControl()
        Me.SpEmergencySafetyAdvice = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpEmergencyHandoverClinician = New DevExpress.XtraEditors.LabelControl()
        Me.SpEmergencyHandoverClinician = New DevExpress.XtraEditors.MemoEdit()
        CType(Me.SpEmergencyArrivalDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpEmergencyArrivalDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpEmergencyArrivalMode.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpEmergencyEventOnset.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpEmergencyPreArrivalCare.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpEmergencyReviewPriority.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpEmergencyImmediateConcerns.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpEmergencyInitialInterventions.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpEmergencySerialReassessment.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpEmergencyFluidsGivenMl.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpEmergencyInvestigations.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpEmergencyConsultations.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpEmergencyDisposition.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpEmergencyTransferDestination.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpEmergencySafetyAdvice.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpEmergencyHandoverClinician.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.GroupTitle0.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.GroupTitle0.Appearance.Options.UseTextOptions = True
        Me.GroupTitle0.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.GroupTitle0.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupTitle0.Margin = New System.Windows.Forms.Padding(6, 8, 6, 8)
        Me.GroupTitle0.Name = "GroupTitle0"
        Me.GroupTitle0.Text = "Emergency and observation - Arrival and presenting event"
        Me.GroupLayout0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 36.0!))
        Me.GroupLayout0.Controls.Add(Me.LabelSpEmergencyArrivalDate, 0, 1)
        Me.GroupLayout0.Controls.Add(Me.SpEmergencyArrivalDate, 0, 2)
        '
        'LabelSpEmergencyArrivalDate
        '
        Me.LabelSpEmergencyArrivalDate.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpEmergencyArrivalDate.Appearance.Options.UseFont = True
        Me.LabelSpEmergencyArrivalDate.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpEmergencyArrivalDate.Appearance.Options.UseTextOptions = True
        Me.LabelSpEmergencyArrivalDate.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpEmergencyArrivalDate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpEmergencyArrivalDate.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpEmergencyArrivalDate.Name = "LabelSpEmergencyArrivalDate"
        Me.LabelSpEmergencyArrivalDate.Text = "Arrival date"
        Me.LabelSpEmergencyArrivalDate.TabIndex = 0
        '
        'SpEmergencyArrivalDate
        '
        Me.SpEmergencyArrivalDate.Name = "SpEmergencyArrivalDate"
        Me.SpEmergencyArrivalDate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpEmergencyArrivalDate.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpEmergencyArrivalDate.Size = New System.Drawing.Size(500, 28)
        Me.SpEmergencyArrivalDate.TabIndex = 1
        Me.SpEmergencyArrivalDate.EditValue = Nothing
        Me.SpEmergencyArrivalDate.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpEmergencyArrivalDate.Properties.Appearance.Options.UseFont = True
        Me.SpEmergencyArrivalDate.Properties.NullText = ""
        Me.SpEmergencyArrivalDate.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.SpEmergencyArrivalDate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.SpEmergencyArrivalDate.Properties.Buttons(1).ToolTip = "Clear value"
        Me.SpEmergencyArrivalDate.Properties.Mask.EditMask = "yyyy-MM-dd"
        Me.SpEmergencyArrivalDate.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.SpEmergencyArrivalDate.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear)})
        Me.GroupLayout0.Controls.Add(Me.LabelSpEmergencyArrivalMode, 1, 1)
        Me.GroupLayout0.Controls.Add(Me.SpEmergencyArrivalMode, 1, 2)
        '
        'LabelSpEmergencyArrivalMode
        '
        Me.LabelSpEmergencyArrivalMode.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpEmergencyArrivalMode.Appearance.Options.UseFont = True
        Me.LabelSpEmergencyArrivalMode.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpEmergencyArrivalMode.Appearance.Options.UseTextOptions = True
        Me.LabelSpEmergencyArrivalMode.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpEmergencyArrivalMode.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpEmergencyArrivalMode.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpEmergencyArrivalMode.Name = "LabelSpEmergencyArrivalMode"
        Me.LabelSpEmergencyArrivalMode.Text = "Arrival mode"
        Me.LabelSpEmergencyArrivalMode.TabIndex = 2
        '
        'SpEmergencyArrivalMode
        '
        Me.SpEmergencyArrivalMode.Name = "SpEmergencyArrivalMode"
        Me.SpEmergencyArrivalMode.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpEmergencyArrivalMode.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpEmergencyArrivalMode.Size = New System.Drawing.Size(500, 28)
        Me.SpEmergencyArrivalMode.TabIndex = 3
        Me.SpEmergencyArrivalMode.EditValue = Nothing
        Me.SpEmergencyArrivalMode.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpEmergencyArrivalMode.Properties.Appearance.Options.UseFont = True
        Me.SpEmergencyArrivalMode.Properties.NullText = ""
        Me.SpEmergencyArrivalMode.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.SpEmergencyArrivalMode.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.SpEmergencyArrivalMode.Properties.Buttons(1).ToolTip = "Clear value"
        Me.SpEmergencyArrivalMode.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.SpEmergencyArrivalMode.Properties.Items.AddRange(New Object() {"Walk-in", "Ambulance", "Referral", "Other"})
        Me.GroupLayout0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        Me.GroupLayout0.Controls.Add(Me.LabelSpEmergencyEventOnset, 0, 3)
        Me.GroupLayout0.Controls.Add(Me.SpEmergencyEventOnset, 0, 4)
        '
        'LabelSpEmergencyEventOnset
        '
        Me.LabelSpEmergencyEventOnset.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpEmergencyEventOnset.Appearance.Options.UseFont = True
        Me.LabelSpEmergencyEventOnset.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpEmergencyEventOnset.Appearance.Options.UseTextOptions = True
        Me.LabelSpEmergencyEventOnset.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpEmergencyEventOnset.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpEmergencyEventOnset.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpEmergencyEventOnset.Name = "LabelSpEmergencyEventOnset"
        Me.LabelSpEmergencyEventOnset.Text = "Event onset / timeline"
        Me.LabelSpEmergencyEventOnset.TabIndex = 4
        '
        'SpEmergencyEventOnset
        '
        Me.SpEmergencyEventOnset.Name = "SpEmergencyEventOnset"
        Me.SpEmergencyEventOnset.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpEmergencyEventOnset.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpEmergencyEventOnset.Size = New System.Drawing.Size(500, 60)
        Me.SpEmergencyEventOnset.TabIndex = 5
        Me.SpEmergencyEventOnset.EditValue = Nothing
        Me.SpEmergencyEventOnset.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpEmergencyEventOnset.Properties.Appearance.Options.UseFont = True
        Me.SpEmergencyEventOnset.Properties.NullText = ""
        Me.SpEmergencyEventOnset.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.GroupLayout0.Controls.Add(Me.LabelSpEmergencyPreArrivalCare, 1, 3)
        Me.GroupLayout0.Controls.Add(Me.SpEmergencyPreArrivalCare, 1, 4)
        '
        'LabelSpEmergencyPreArrivalCare
        '
        Me.LabelSpEmergencyPreArrivalCare.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpEmergencyPreArrivalCare.Appearance.Options.UseFont = True
        Me.LabelSpEmergencyPreArrivalCare.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpEmergencyPreArrivalCare.Appearance.Options.UseTextOptions = True
        Me.LabelSpEmergencyPreArrivalCare.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpEmergencyPreArrivalCare.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpEmergencyPreArrivalCare.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpEmergencyPreArrivalCare.Name = "LabelSpEmergencyPreArrivalCare"
        Me.LabelSpEmergencyPreArrivalCare.Text = "Care provided before arrival"
        Me.LabelSpEmergencyPreArrivalCare.TabIndex = 6
        '
        'SpEmergencyPreArrivalCare
        '
        Me.SpEmergencyPreArrivalCare.Name = "SpEmergencyPreArrivalCare"
        Me.SpEmergencyPreArrivalCare.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpEmergencyPreArrivalCare.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpEmergencyPreArrivalCare.Size = New System.Drawing.Size(500, 60)
        Me.SpEmergencyPreArrivalCare.TabIndex = 7
        Me.SpEmergencyPreArrivalCare.EditValue = Nothing
        Me.SpEmergencyPreArrivalCare.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpEmergencyPreArrivalCare.Properties.Appearance.Options.UseFont = True
        Me.SpEmergencyPreArrivalCare.Properties.NullText = ""
        Me.SpEmergencyPreArrivalCare.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.GroupLayout0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 36.0!))
        Me.GroupLayout0.Controls.Add(Me.LabelSpEmergencyReviewPriority, 0, 5)
        Me.GroupLayout0.Controls.Add(Me.SpEmergencyReviewPriority, 0, 6)
        Me.GroupLayout0.SetColumnSpan(Me.LabelSpEmergencyReviewPriority, 2)
        Me.GroupLayout0.SetColumnSpan(Me.SpEmergencyReviewPriority, 2)
        '
        'LabelSpEmergencyReviewPriority
        '
        Me.LabelSpEmergencyReviewPriority.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpEmergencyReviewPriority.Appearance.Options.UseFont = True
        Me.LabelSpEmergencyReviewPriority.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpEmergencyReviewPriority.Appearance.Options.UseTextOptions = True
        Me.LabelSpEmergencyReviewPriority.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpEmergencyReviewPriority.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpEmergencyReviewPriority.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpEmergencyReviewPriority.Name = "LabelSpEmergencyReviewPriority"
        Me.LabelSpEmergencyReviewPriority.Text = "Review priority assigned by clinician"
        Me.LabelSpEmergencyReviewPriority.TabIndex = 8
        '
        'SpEmergencyReviewPriority
        '
        Me.SpEmergencyReviewPriority.Name = "SpEmergencyReviewPriority"
        Me.SpEmergencyReviewPriority.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpEmergencyReviewPriority.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpEmergencyReviewPriority.Size = New System.Drawing.Size(500, 28)
        Me.SpEmergencyReviewPriority.TabIndex = 9
        Me.SpEmergencyReviewPriority.EditValue = Nothing
        Me.SpEmergencyReviewPriority.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpEmergencyReviewPriority.Properties.Appearance.Options.UseFont = True
        Me.SpEmergencyReviewPriority.Properties.NullText = ""
        Me.SpEmergencyReviewPriority.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.SpEmergencyReviewPriority.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.SpEmergencyReviewPriority.Properties.Buttons(1).ToolTip = "Clear value"
        Me.SpEmergencyReviewPriority.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.SpEmergencyReviewPriority.Properties.Items.AddRange(New Object() {"Immediate review", "Urgent review", "Routine review", "Other"})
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
        Me.GroupTitle1.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.GroupTitle1.Appearance.Options.UseTextOptions = True
        Me.GroupTitle1.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.GroupTitle1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupTitle1.Margin = New System.Windows.Forms.Padding(6, 8, 6, 8)
        Me.GroupTitle1.Name = "GroupTitle1"
        Me.GroupTitle1.Text = "Care and reassessment"
        Me.GroupLayout1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        Me.GroupLayout1.Controls.Add(Me.LabelSpEmergencyImmediateConcerns, 0, 1)
        Me.GroupLayout1.Controls.Add(Me.SpEmergencyImmediateConcerns, 0, 2)
        '
        'LabelSpEmergencyImmediateConcerns
        '
        Me.LabelSpEmergencyImmediateConcerns.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpEmergencyImmediateConcerns.Appearance.Options.UseFont = True
        Me.LabelSpEmergencyImmediateConcerns.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpEmergencyImmediateConcerns.Appearance.Options.UseTextOptions = True
        Me.LabelSpEmergencyImmediateConcerns.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpEmergencyImmediateConcerns.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpEmergencyImmediateConcerns.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpEmergencyImmediateConcerns.Name = "LabelSpEmergencyImmediateConcerns"
        Me.LabelSpEmergencyImmediateConcerns.Text = "Immediate concerns documented by clinician"
        Me.LabelSpEmergencyImmediateConcerns.TabIndex = 0
        '
        'SpEmergencyImmediateConcerns
        '
        Me.SpEmergencyImmediateConcerns.Name = "SpEmergencyImmediateConcerns"
        Me.SpEmergencyImmediateConcerns.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpEmergencyImmediateConcerns.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpEmergencyImmediateConcerns.Size = New System.Drawing.Size(500, 60)
        Me.SpEmergencyImmediateConcerns.TabIndex = 1
        Me.SpEmergencyImmediateConcerns.EditValue = Nothing
        Me.SpEmergencyImmediateConcerns.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpEmergencyImmediateConcerns.Properties.Appearance.Options.UseFont = True
        Me.SpEmergencyImmediateConcerns.Properties.NullText = ""
        Me.SpEmergencyImmediateConcerns.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.GroupLayout1.Controls.Add(Me.LabelSpEmergencyInitialInterventions, 1, 1)
        Me.GroupLayout1.Controls.Add(Me.SpEmergencyInitialInterventions, 1, 2)
        '
        'LabelSpEmergencyInitialInterventions
        '
        Me.LabelSpEmergencyInitialInterventions.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpEmergencyInitialInterventions.Appearance.Options.UseFont = True
        Me.LabelSpEmergencyInitialInterventions.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpEmergencyInitialInterventions.Appearance.Options.UseTextOptions = True
        Me.LabelSpEmergencyInitialInterventions.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpEmergencyInitialInterventions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpEmergencyInitialInterventions.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpEmergencyInitialInterventions.Name = "LabelSpEmergencyInitialInterventions"
        Me.LabelSpEmergencyInitialInterventions.Text = "Initial interventions performed"
        Me.LabelSpEmergencyInitialInterventions.TabIndex = 2
        '
        'SpEmergencyInitialInterventions
        '
        Me.SpEmergencyInitialInterventions.Name = "SpEmergencyInitialInterventions"
        Me.SpEmergencyInitialInterventions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpEmergencyInitialInterventions.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpEmergencyInitialInterventions.Size = New System.Drawing.Size(500, 60)
        Me.SpEmergencyInitialInterventions.TabIndex = 3
        Me.SpEmergencyInitialInterventions.EditValue = Nothing
        Me.SpEmergencyInitialInterventions.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpEmergencyInitialInterventions.Properties.Appearance.Options.UseFont = True
        Me.SpEmergencyInitialInterventions.Properties.NullText = ""
        Me.SpEmergencyInitialInterventions.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.GroupLayout1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        Me.GroupLayout1.Controls.Add(Me.LabelSpEmergencySerialReassessment, 0, 3)
        Me.GroupLayout1.Controls.Add(Me.SpEmergencySerialReassessment, 0, 4)
        '
        'LabelSpEmergencySerialReassessment
        '
        Me.LabelSpEmergencySerialReassessment.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpEmergencySerialReassessment.Appearance.Options.UseFont = True
        Me.LabelSpEmergencySerialReassessment.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpEmergencySerialReassessment.Appearance.Options.UseTextOptions = True
        Me.LabelSpEmergencySerialReassessment.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpEmergencySerialReassessment.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpEmergencySerialReassessment.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpEmergencySerialReassessment.Name = "LabelSpEmergencySerialReassessment"
        Me.LabelSpEmergencySerialReassessment.Text = "Timed reassessment findings"
        Me.LabelSpEmergencySerialReassessment.TabIndex = 4
        '
        'SpEmergencySerialReassessment
        '
        Me.SpEmergencySerialReassessment.Name = "SpEmergencySerialReassessment"
        Me.SpEmergencySerialReassessment.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpEmergencySerialReassessment.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpEmergencySerialReassessment.Size = New System.Drawing.Size(500, 60)
        Me.SpEmergencySerialReassessment.TabIndex = 5
        Me.SpEmergencySerialReassessment.EditValue = Nothing
        Me.SpEmergencySerialReassessment.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpEmergencySerialReassessment.Properties.Appearance.Options.UseFont = True
        Me.SpEmergencySerialReassessment.Properties.NullText = ""
        Me.SpEmergencySerialReassessment.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.GroupLayout1.Controls.Add(Me.LabelSpEmergencyFluidsGivenMl, 1, 3)
        Me.GroupLayout1.Controls.Add(Me.SpEmergencyFluidsGivenMl, 1, 4)
        '
        'LabelSpEmergencyFluidsGivenMl
        '
        Me.LabelSpEmergencyFluidsGivenMl.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpEmergencyFluidsGivenMl.Appearance.Options.UseFont = True
        Me.LabelSpEmergencyFluidsGivenMl.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpEmergencyFluidsGivenMl.Appearance.Options.UseTextOptions = True
        Me.LabelSpEmergencyFluidsGivenMl.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpEmergencyFluidsGivenMl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpEmergencyFluidsGivenMl.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpEmergencyFluidsGivenMl.Name = "LabelSpEmergencyFluidsGivenMl"
        Me.LabelSpEmergencyFluidsGivenMl.Text = "Total recorded fluids given (mL)"
        Me.LabelSpEmergencyFluidsGivenMl.TabIndex = 6
        '
        'SpEmergencyFluidsGivenMl
        '
        Me.SpEmergencyFluidsGivenMl.Name = "SpEmergencyFluidsGivenMl"
        Me.SpEmergencyFluidsGivenMl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpEmergencyFluidsGivenMl.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpEmergencyFluidsGivenMl.Size = New System.Drawing.Size(500, 28)
        Me.SpEmergencyFluidsGivenMl.TabIndex = 7
        Me.SpEmergencyFluidsGivenMl.EditValue = Nothing
        Me.SpEmergencyFluidsGivenMl.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpEmergencyFluidsGivenMl.Properties.Appearance.Options.UseFont = True
        Me.SpEmergencyFluidsGivenMl.Properties.NullText = ""
        Me.SpEmergencyFluidsGivenMl.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.SpEmergencyFluidsGivenMl.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.SpEmergencyFluidsGivenMl.Properties.Buttons(1).ToolTip = "Clear value"
        Me.SpEmergencyFluidsGivenMl.Properties.IsFloatValue = True
        Me.SpEmergencyFluidsGivenMl.Properties.Mask.EditMask = "0.##"
        Me.SpEmergencyFluidsGivenMl.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.SpEmergencyFluidsGivenMl.Properties.MinValue = 0D
        Me.SpEmergencyFluidsGivenMl.Properties.MaxValue = New Decimal(New Integer() {-1, -1, -1, 0})
        Me.GroupLayout1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        Me.GroupLayout1.Controls.Add(Me.LabelSpEmergencyInvestigations, 0, 5)
        Me.GroupLayout1.Controls.Add(Me.SpEmergencyInvestigations, 0, 6)
        Me.GroupLayout1.SetColumnSpan(Me.LabelSpEmergencyInvestigations, 2)
        Me.GroupLayout1.SetColumnSpan(Me.SpEmergencyInvestigations, 2)
        '
        'LabelSpEmergencyInvestigations
        '
        Me.LabelSpEmergencyInvestigations.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpEmergencyInvestigations.Appearance.Options.UseFont = True
        Me.LabelSpEmergencyInvestigations.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpEmergencyInvestigations.Appearance.Options.UseTextOptions = True
        Me.LabelSpEmergencyInvestigations.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpEmergencyInvestigations.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpEmergencyInvestigations.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpEmergencyInvestigations.Name = "LabelSpEmergencyInvestigations"
        Me.LabelSpEmergencyInvestigations.Text = "Investigations and available results"
        Me.LabelSpEmergencyInvestigations.TabIndex = 8
        '
        'SpEmergencyInvestigations
        '
        Me.SpEmergencyInvestigations.Name = "SpEmergencyInvestigations"
        Me.SpEmergencyInvestigations.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpEmergencyInvestigations.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpEmergencyInvestigations.Size = New System.Drawing.Size(500, 60)
        Me.SpEmergencyInvestigations.TabIndex = 9
        Me.SpEmergencyInvestigations.EditValue = Nothing
        Me.SpEmergencyInvestigations.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpEmergencyInvestigations.Properties.Appearance.Options.UseFont = True
        Me.SpEmergencyInvestigations.Properties.NullText = ""
        Me.SpEmergencyInvestigations.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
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
        Me.GroupLayout2.RowCount = 7
        Me.GroupLayout2.TabIndex = 2
        Me.GroupLayout2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout2.Controls.Add(Me.GroupTitle2, 0, 0)
        Me.GroupLayout2.SetColumnSpan(Me.GroupTitle2, 2)
        '
        'GroupTitle2
        '
        Me.GroupTitle2.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.GroupTitle2.Appearance.Options.UseFont = True
        Me.GroupTitle2.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.GroupTitle2.Appearance.Options.UseTextOptions = True
        Me.GroupTitle2.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.GroupTitle2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupTitle2.Margin = New System.Windows.Forms.Padding(6, 8, 6, 8)
        Me.GroupTitle2.Name = "GroupTitle2"
        Me.GroupTitle2.Text = "Disposition and handover"
        Me.GroupLayout2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        Me.GroupLayout2.Controls.Add(Me.LabelSpEmergencyConsultations, 0, 1)
        Me.GroupLayout2.Controls.Add(Me.SpEmergencyConsultations, 0, 2)
        '
        'LabelSpEmergencyConsultations
        '
        Me.LabelSpEmergencyConsultations.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpEmergencyConsultations.Appearance.Options.UseFont = True
        Me.LabelSpEmergencyConsultations.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpEmergencyConsultations.Appearance.Options.UseTextOptions = True
        Me.LabelSpEmergencyConsultations.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpEmergencyConsultations.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpEmergencyConsultations.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpEmergencyConsultations.Name = "LabelSpEmergencyConsultations"
        Me.LabelSpEmergencyConsultations.Text = "Consultations / response"
        Me.LabelSpEmergencyConsultations.TabIndex = 0
        '
        'SpEmergencyConsultations
        '
        Me.SpEmergencyConsultations.Name = "SpEmergencyConsultations"
        Me.SpEmergencyConsultations.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpEmergencyConsultations.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpEmergencyConsultations.Size = New System.Drawing.Size(500, 60)
        Me.SpEmergencyConsultations.TabIndex = 1
        Me.SpEmergencyConsultations.EditValue = Nothing
        Me.SpEmergencyConsultations.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpEmergencyConsultations.Properties.Appearance.Options.UseFont = True
        Me.SpEmergencyConsultations.Properties.NullText = ""
        Me.SpEmergencyConsultations.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.GroupLayout2.Controls.Add(Me.LabelSpEmergencyDisposition, 1, 1)
        Me.GroupLayout2.Controls.Add(Me.SpEmergencyDisposition, 1, 2)
        '
        'LabelSpEmergencyDisposition
        '
        Me.LabelSpEmergencyDisposition.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpEmergencyDisposition.Appearance.Options.UseFont = True
        Me.LabelSpEmergencyDisposition.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpEmergencyDisposition.Appearance.Options.UseTextOptions = True
        Me.LabelSpEmergencyDisposition.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpEmergencyDisposition.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpEmergencyDisposition.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpEmergencyDisposition.Name = "LabelSpEmergencyDisposition"
        Me.LabelSpEmergencyDisposition.Text = "Disposition decided by clinician"
        Me.LabelSpEmergencyDisposition.TabIndex = 2
        '
        'SpEmergencyDisposition
        '
        Me.SpEmergencyDisposition.Name = "SpEmergencyDisposition"
        Me.SpEmergencyDisposition.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpEmergencyDisposition.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpEmergencyDisposition.Size = New System.Drawing.Size(500, 28)
        Me.SpEmergencyDisposition.TabIndex = 3
        Me.SpEmergencyDisposition.EditValue = Nothing
        Me.SpEmergencyDisposition.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpEmergencyDisposition.Properties.Appearance.Options.UseFont = True
        Me.SpEmergencyDisposition.Properties.NullText = ""
        Me.SpEmergencyDisposition.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.SpEmergencyDisposition.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.SpEmergencyDisposition.Properties.Buttons(1).ToolTip = "Clear value"
        Me.SpEmergencyDisposition.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.SpEmergencyDisposition.Properties.Items.AddRange(New Object() {"Discharge", "Observation", "Admission", "Transfer", "Other"})
        Me.GroupLayout2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        Me.GroupLayout2.Controls.Add(Me.LabelSpEmergencyTransferDestination, 0, 3)
        Me.GroupLayout2.Controls.Add(Me.SpEmergencyTransferDestination, 0, 4)
        '
        'LabelSpEmergencyTransferDestination
        '
        Me.LabelSpEmergencyTransferDestination.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpEmergencyTransferDestination.Appearance.Options.UseFont = True
        Me.LabelSpEmergencyTransferDestination.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpEmergencyTransferDestination.Appearance.Options.UseTextOptions = True
        Me.LabelSpEmergencyTransferDestination.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpEmergencyTransferDestination.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpEmergencyTransferDestination.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpEmergencyTransferDestination.Name = "LabelSpEmergencyTransferDestination"
        Me.LabelSpEmergencyTransferDestination.Text = "Transfer destination / accepting team"
        Me.LabelSpEmergencyTransferDestination.TabIndex = 4
        '
        'SpEmergencyTransferDestination
        '
        Me.SpEmergencyTransferDestination.Name = "SpEmergencyTransferDestination"
        Me.SpEmergencyTransferDestination.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpEmergencyTransferDestination.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpEmergencyTransferDestination.Size = New System.Drawing.Size(500, 60)
        Me.SpEmergencyTransferDestination.TabIndex = 5
        Me.SpEmergencyTransferDestination.EditValue = Nothing
        Me.SpEmergencyTransferDestination.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpEmergencyTransferDestination.Properties.Appearance.Options.UseFont = True
        Me.SpEmergencyTransferDestination.Properties.NullText = ""
        Me.SpEmergencyTransferDestination.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.GroupLayout2.Controls.Add(Me.LabelSpEmergencySafetyAdvice, 1, 3)
        Me.GroupLayout2.Controls.Add(Me.SpEmergencySafetyAdvice, 1, 4)
        '
        'LabelSpEmergencySafetyAdvice
        '
        Me.LabelSpEmergencySafetyAdvice.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpEmergencySafetyAdvice.Appearance.Options.UseFont = True
        Me.LabelSpEmergencySafetyAdvice.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpEmergencySafetyAdvice.Appearance.Options.UseTextOptions = True
        Me.LabelSpEmergencySafetyAdvice.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpEmergencySafetyAdvice.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpEmergencySafetyAdvice.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpEmergencySafetyAdvice.Name = "LabelSpEmergencySafetyAdvice"
        Me.LabelSpEmergencySafetyAdvice.Text = "Discharge / return advice given"
        Me.LabelSpEmergencySafetyAdvice.TabIndex = 6
        '
        'SpEmergencySafetyAdvice
        '
        Me.SpEmergencySafetyAdvice.Name = "SpEmergencySafetyAdvice"
        Me.SpEmergencySafetyAdvice.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpEmergencySafetyAdvice.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpEmergencySafetyAdvice.Size = New System.Drawing.Size(500, 60)
        Me.SpEmergencySafetyAdvice.TabIndex = 7
        Me.SpEmergencySafetyAdvice.EditValue = Nothing
        Me.SpEmergencySafetyAdvice.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpEmergencySafetyAdvice.Properties.Appearance.Options.UseFont = True
        Me.SpEmergencySafetyAdvice.Properties.NullText = ""
        Me.SpEmergencySafetyAdvice.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.GroupLayout2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        Me.GroupLayout2.Controls.Add(Me.LabelSpEmergencyHandoverClinician, 0, 5)
        Me.GroupLayout2.Controls.Add(Me.SpEmergencyHandoverClinician, 0, 6)
        Me.GroupLayout2.SetColumnSpan(Me.LabelSpEmergencyHandoverClinician, 2)
        Me.GroupLayout2.SetColumnSpan(Me.SpEmergencyHandoverClinician, 2)
        '
        'LabelSpEmergencyHandoverClinician
        '
        Me.LabelSpEmergencyHandoverClinician.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpEmergencyHandoverClinician.Appearance.Options.UseFont = True
        Me.LabelSpEmergencyHandoverClinician.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpEmergencyHandoverClinician.Appearance.Options.UseTextOptions = True
        Me.LabelSpEmergencyHandoverClinician.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpEmergencyHandoverClinician.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpEmergencyHandoverClinician.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpEmergencyHandoverClinician.Name = "LabelSpEmergencyHandoverClinician"
        Me.LabelSpEmergencyHandoverClinician.Text = "Responsible clinician / handover"
        Me.LabelSpEmergencyHandoverClinician.TabIndex = 8
        '
        'SpEmergencyHandoverClinician
        '
        Me.SpEmergencyHandoverClinician.Name = "SpEmergencyHandoverClinician"
        Me.SpEmergencyHandoverClinician.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpEmergencyHandoverClinician.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpEmergencyHandoverClinician.Size = New System.Drawing.Size(500, 60)
        Me.SpEmergencyHandoverClinician.TabIndex = 9
        Me.SpEmergencyHandoverClinician.EditValue = Nothing
        Me.SpEmergencyHandoverClinician.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpEmergencyHandoverClinician.Properties.Appearance.Options.UseFont = True
        Me.SpEmergencyHandoverClinician.Properties.NullText = ""
        Me.SpEmergencyHandoverClinician.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        '
        'UcSpecialtyEmergency
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.AutoSize = False
        Me.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.Name = "UcSpecialtyEmergency"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Size = New System.Drawing.Size(1100, 620)
        Me.Controls.Add(Me.SpecialtyLayout)
        CType(Me.SpEmergencyArrivalDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpEmergencyArrivalDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpEmergencyArrivalMode.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpEmergencyEventOnset.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpEmergencyPreArrivalCare.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpEmergencyReviewPriority.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpEmergencyImmediateConcerns.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpEmergencyInitialInterventions.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpEmergencySerialReassessment.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpEmergencyFluidsGivenMl.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpEmergencyInvestigations.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpEmergencyConsultations.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpEmergencyDisposition.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpEmergencyTransferDestination.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpEmergencySafetyAdvice.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpEmergencyHandoverClinician.Properties, System.ComponentModel.ISupportInitialize).EndInit()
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
    Friend WithEvents LabelSpEmergencyArrivalDate As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpEmergencyArrivalDate As DevExpress.XtraEditors.DateEdit
    Friend WithEvents LabelSpEmergencyArrivalMode As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpEmergencyArrivalMode As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelSpEmergencyEventOnset As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpEmergencyEventOnset As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpEmergencyPreArrivalCare As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpEmergencyPreArrivalCare As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpEmergencyReviewPriority As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpEmergencyReviewPriority As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents GroupLayout1 As TableLayoutPanel
    Friend WithEvents GroupTitle1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelSpEmergencyImmediateConcerns As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpEmergencyImmediateConcerns As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpEmergencyInitialInterventions As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpEmergencyInitialInterventions As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpEmergencySerialReassessment As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpEmergencySerialReassessment As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpEmergencyFluidsGivenMl As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpEmergencyFluidsGivenMl As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents LabelSpEmergencyInvestigations As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpEmergencyInvestigations As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents GroupLayout2 As TableLayoutPanel
    Friend WithEvents GroupTitle2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelSpEmergencyConsultations As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpEmergencyConsultations As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpEmergencyDisposition As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpEmergencyDisposition As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelSpEmergencyTransferDestination As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpEmergencyTransferDestination As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpEmergencySafetyAdvice As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpEmergencySafetyAdvice As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpEmergencyHandoverClinician As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpEmergencyHandoverClinician As DevExpress.XtraEditors.MemoEdit
End Class
