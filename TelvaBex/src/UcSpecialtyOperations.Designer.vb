<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UcSpecialtyOperations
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
        Me.SpecialtyLayout = New System.Windows.Forms.TableLayoutPanel
        Me.GroupLayout0 = New System.Windows.Forms.TableLayoutPanel
        Me.GroupTitle0 = New DevExpress.XtraEditors.LabelControl
        Me.LabelSpOperationsProcedureDate = New DevExpress.XtraEditors.LabelControl
        Me.SpOperationsProcedureDate = New DevExpress.XtraEditors.DateEdit
        Me.LabelSpOperationsProcedureName = New DevExpress.XtraEditors.LabelControl
        Me.SpOperationsProcedureName = New DevExpress.XtraEditors.MemoEdit
        Me.LabelSpOperationsIndication = New DevExpress.XtraEditors.LabelControl
        Me.SpOperationsIndication = New DevExpress.XtraEditors.MemoEdit
        Me.LabelSpOperationsSiteLaterality = New DevExpress.XtraEditors.LabelControl
        Me.SpOperationsSiteLaterality = New DevExpress.XtraEditors.MemoEdit
        Me.LabelSpOperationsOperatingTeam = New DevExpress.XtraEditors.LabelControl
        Me.SpOperationsOperatingTeam = New DevExpress.XtraEditors.MemoEdit
        Me.GroupLayout1 = New System.Windows.Forms.TableLayoutPanel
        Me.GroupTitle1 = New DevExpress.XtraEditors.LabelControl
        Me.LabelSpOperationsAnesthesiaTechnique = New DevExpress.XtraEditors.LabelControl
        Me.SpOperationsAnesthesiaTechnique = New DevExpress.XtraEditors.ComboBoxEdit
        Me.LabelSpOperationsReadinessDiscussion = New DevExpress.XtraEditors.LabelControl
        Me.SpOperationsReadinessDiscussion = New DevExpress.XtraEditors.MemoEdit
        Me.LabelSpOperationsConsentRecord = New DevExpress.XtraEditors.LabelControl
        Me.SpOperationsConsentRecord = New DevExpress.XtraEditors.MemoEdit
        Me.LabelSpOperationsOperativeFindings = New DevExpress.XtraEditors.LabelControl
        Me.SpOperationsOperativeFindings = New DevExpress.XtraEditors.MemoEdit
        Me.LabelSpOperationsTechnique = New DevExpress.XtraEditors.LabelControl
        Me.SpOperationsTechnique = New DevExpress.XtraEditors.MemoEdit
        Me.GroupLayout2 = New System.Windows.Forms.TableLayoutPanel
        Me.GroupTitle2 = New DevExpress.XtraEditors.LabelControl
        Me.LabelSpOperationsBloodLossMl = New DevExpress.XtraEditors.LabelControl
        Me.SpOperationsBloodLossMl = New DevExpress.XtraEditors.SpinEdit
        Me.LabelSpOperationsSpecimensImplants = New DevExpress.XtraEditors.LabelControl
        Me.SpOperationsSpecimensImplants = New DevExpress.XtraEditors.MemoEdit
        Me.LabelSpOperationsDrainsDressings = New DevExpress.XtraEditors.LabelControl
        Me.SpOperationsDrainsDressings = New DevExpress.XtraEditors.MemoEdit
        Me.LabelSpOperationsEventsResponse = New DevExpress.XtraEditors.LabelControl
        Me.SpOperationsEventsResponse = New DevExpress.XtraEditors.MemoEdit
        Me.LabelSpOperationsPostoperativeHandover = New DevExpress.XtraEditors.LabelControl
        Me.SpOperationsPostoperativeHandover = New DevExpress.XtraEditors.MemoEdit
        CType(Me.SpOperationsProcedureDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpOperationsProcedureDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpOperationsProcedureName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpOperationsIndication.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpOperationsSiteLaterality.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpOperationsOperatingTeam.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpOperationsAnesthesiaTechnique.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpOperationsReadinessDiscussion.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpOperationsConsentRecord.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpOperationsOperativeFindings.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpOperationsTechnique.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpOperationsBloodLossMl.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpOperationsSpecimensImplants.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpOperationsDrainsDressings.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpOperationsEventsResponse.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpOperationsPostoperativeHandover.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.GroupTitle0.Text = "Operation record - Procedure context"
        '
        'GroupLayout0.Row 1
        '
        Me.GroupLayout0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        Me.GroupLayout0.Controls.Add(Me.LabelSpOperationsProcedureDate, 0, 1)
        Me.GroupLayout0.Controls.Add(Me.SpOperationsProcedureDate, 0, 2)
        '
        'LabelSpOperationsProcedureDate
        '
        Me.LabelSpOperationsProcedureDate.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpOperationsProcedureDate.Appearance.Options.UseFont = True
        Me.LabelSpOperationsProcedureDate.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpOperationsProcedureDate.Appearance.Options.UseTextOptions = True
        Me.LabelSpOperationsProcedureDate.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpOperationsProcedureDate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpOperationsProcedureDate.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpOperationsProcedureDate.Name = "LabelSpOperationsProcedureDate"
        Me.LabelSpOperationsProcedureDate.Text = "Procedure date"
        Me.LabelSpOperationsProcedureDate.TabIndex = 0
        '
        'SpOperationsProcedureDate
        '
        Me.SpOperationsProcedureDate.Name = "SpOperationsProcedureDate"
        Me.SpOperationsProcedureDate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpOperationsProcedureDate.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpOperationsProcedureDate.Size = New System.Drawing.Size(500, 28)
        Me.SpOperationsProcedureDate.TabIndex = 1
        Me.SpOperationsProcedureDate.EditValue = Nothing
        Me.SpOperationsProcedureDate.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpOperationsProcedureDate.Properties.Appearance.Options.UseFont = True
        Me.SpOperationsProcedureDate.Properties.NullText = ""
        Me.SpOperationsProcedureDate.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.SpOperationsProcedureDate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.SpOperationsProcedureDate.Properties.Buttons(1).ToolTip = "Clear value"
        Me.SpOperationsProcedureDate.Properties.Mask.EditMask = "yyyy-MM-dd"
        Me.SpOperationsProcedureDate.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.SpOperationsProcedureDate.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        '
        'GroupLayout0.Row 1
        '
        Me.GroupLayout0.Controls.Add(Me.LabelSpOperationsProcedureName, 1, 1)
        Me.GroupLayout0.Controls.Add(Me.SpOperationsProcedureName, 1, 2)
        '
        'LabelSpOperationsProcedureName
        '
        Me.LabelSpOperationsProcedureName.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpOperationsProcedureName.Appearance.Options.UseFont = True
        Me.LabelSpOperationsProcedureName.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpOperationsProcedureName.Appearance.Options.UseTextOptions = True
        Me.LabelSpOperationsProcedureName.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpOperationsProcedureName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpOperationsProcedureName.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpOperationsProcedureName.Name = "LabelSpOperationsProcedureName"
        Me.LabelSpOperationsProcedureName.Text = "Procedure performed"
        Me.LabelSpOperationsProcedureName.TabIndex = 2
        '
        'SpOperationsProcedureName
        '
        Me.SpOperationsProcedureName.Name = "SpOperationsProcedureName"
        Me.SpOperationsProcedureName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpOperationsProcedureName.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpOperationsProcedureName.Size = New System.Drawing.Size(500, 60)
        Me.SpOperationsProcedureName.TabIndex = 3
        Me.SpOperationsProcedureName.EditValue = Nothing
        Me.SpOperationsProcedureName.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpOperationsProcedureName.Properties.Appearance.Options.UseFont = True
        Me.SpOperationsProcedureName.Properties.NullText = ""
        Me.SpOperationsProcedureName.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        '
        'GroupLayout0.Row 3
        '
        Me.GroupLayout0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        Me.GroupLayout0.Controls.Add(Me.LabelSpOperationsIndication, 0, 3)
        Me.GroupLayout0.Controls.Add(Me.SpOperationsIndication, 0, 4)
        '
        'LabelSpOperationsIndication
        '
        Me.LabelSpOperationsIndication.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpOperationsIndication.Appearance.Options.UseFont = True
        Me.LabelSpOperationsIndication.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpOperationsIndication.Appearance.Options.UseTextOptions = True
        Me.LabelSpOperationsIndication.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpOperationsIndication.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpOperationsIndication.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpOperationsIndication.Name = "LabelSpOperationsIndication"
        Me.LabelSpOperationsIndication.Text = "Reason for procedure"
        Me.LabelSpOperationsIndication.TabIndex = 4
        '
        'SpOperationsIndication
        '
        Me.SpOperationsIndication.Name = "SpOperationsIndication"
        Me.SpOperationsIndication.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpOperationsIndication.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpOperationsIndication.Size = New System.Drawing.Size(500, 60)
        Me.SpOperationsIndication.TabIndex = 5
        Me.SpOperationsIndication.EditValue = Nothing
        Me.SpOperationsIndication.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpOperationsIndication.Properties.Appearance.Options.UseFont = True
        Me.SpOperationsIndication.Properties.NullText = ""
        Me.SpOperationsIndication.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        '
        'GroupLayout0.Row 3
        '
        Me.GroupLayout0.Controls.Add(Me.LabelSpOperationsSiteLaterality, 1, 3)
        Me.GroupLayout0.Controls.Add(Me.SpOperationsSiteLaterality, 1, 4)
        '
        'LabelSpOperationsSiteLaterality
        '
        Me.LabelSpOperationsSiteLaterality.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpOperationsSiteLaterality.Appearance.Options.UseFont = True
        Me.LabelSpOperationsSiteLaterality.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpOperationsSiteLaterality.Appearance.Options.UseTextOptions = True
        Me.LabelSpOperationsSiteLaterality.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpOperationsSiteLaterality.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpOperationsSiteLaterality.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpOperationsSiteLaterality.Name = "LabelSpOperationsSiteLaterality"
        Me.LabelSpOperationsSiteLaterality.Text = "Operative site / side"
        Me.LabelSpOperationsSiteLaterality.TabIndex = 6
        '
        'SpOperationsSiteLaterality
        '
        Me.SpOperationsSiteLaterality.Name = "SpOperationsSiteLaterality"
        Me.SpOperationsSiteLaterality.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpOperationsSiteLaterality.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpOperationsSiteLaterality.Size = New System.Drawing.Size(500, 60)
        Me.SpOperationsSiteLaterality.TabIndex = 7
        Me.SpOperationsSiteLaterality.EditValue = Nothing
        Me.SpOperationsSiteLaterality.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpOperationsSiteLaterality.Properties.Appearance.Options.UseFont = True
        Me.SpOperationsSiteLaterality.Properties.NullText = ""
        Me.SpOperationsSiteLaterality.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        '
        'GroupLayout0.Row 5
        '
        Me.GroupLayout0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        Me.GroupLayout0.Controls.Add(Me.LabelSpOperationsOperatingTeam, 0, 5)
        Me.GroupLayout0.Controls.Add(Me.SpOperationsOperatingTeam, 0, 6)
        Me.GroupLayout0.SetColumnSpan(Me.LabelSpOperationsOperatingTeam, 2)
        Me.GroupLayout0.SetColumnSpan(Me.SpOperationsOperatingTeam, 2)
        '
        'LabelSpOperationsOperatingTeam
        '
        Me.LabelSpOperationsOperatingTeam.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpOperationsOperatingTeam.Appearance.Options.UseFont = True
        Me.LabelSpOperationsOperatingTeam.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpOperationsOperatingTeam.Appearance.Options.UseTextOptions = True
        Me.LabelSpOperationsOperatingTeam.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpOperationsOperatingTeam.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpOperationsOperatingTeam.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpOperationsOperatingTeam.Name = "LabelSpOperationsOperatingTeam"
        Me.LabelSpOperationsOperatingTeam.Text = "Operating team / roles"
        Me.LabelSpOperationsOperatingTeam.TabIndex = 8
        '
        'SpOperationsOperatingTeam
        '
        Me.SpOperationsOperatingTeam.Name = "SpOperationsOperatingTeam"
        Me.SpOperationsOperatingTeam.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpOperationsOperatingTeam.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpOperationsOperatingTeam.Size = New System.Drawing.Size(500, 60)
        Me.SpOperationsOperatingTeam.TabIndex = 9
        Me.SpOperationsOperatingTeam.EditValue = Nothing
        Me.SpOperationsOperatingTeam.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpOperationsOperatingTeam.Properties.Appearance.Options.UseFont = True
        Me.SpOperationsOperatingTeam.Properties.NullText = ""
        Me.SpOperationsOperatingTeam.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        '
        'SpecialtyLayout.Row 1 (Auto)
        '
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
        Me.GroupTitle1.Text = "Team record and technique"
        '
        'GroupLayout1.Row 1
        '
        Me.GroupLayout1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        Me.GroupLayout1.Controls.Add(Me.LabelSpOperationsAnesthesiaTechnique, 0, 1)
        Me.GroupLayout1.Controls.Add(Me.SpOperationsAnesthesiaTechnique, 0, 2)
        '
        'LabelSpOperationsAnesthesiaTechnique
        '
        Me.LabelSpOperationsAnesthesiaTechnique.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpOperationsAnesthesiaTechnique.Appearance.Options.UseFont = True
        Me.LabelSpOperationsAnesthesiaTechnique.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpOperationsAnesthesiaTechnique.Appearance.Options.UseTextOptions = True
        Me.LabelSpOperationsAnesthesiaTechnique.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpOperationsAnesthesiaTechnique.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpOperationsAnesthesiaTechnique.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpOperationsAnesthesiaTechnique.Name = "LabelSpOperationsAnesthesiaTechnique"
        Me.LabelSpOperationsAnesthesiaTechnique.Text = "Anesthesia technique"
        Me.LabelSpOperationsAnesthesiaTechnique.TabIndex = 0
        '
        'SpOperationsAnesthesiaTechnique
        '
        Me.SpOperationsAnesthesiaTechnique.Name = "SpOperationsAnesthesiaTechnique"
        Me.SpOperationsAnesthesiaTechnique.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpOperationsAnesthesiaTechnique.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpOperationsAnesthesiaTechnique.Size = New System.Drawing.Size(500, 28)
        Me.SpOperationsAnesthesiaTechnique.TabIndex = 1
        Me.SpOperationsAnesthesiaTechnique.EditValue = Nothing
        Me.SpOperationsAnesthesiaTechnique.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpOperationsAnesthesiaTechnique.Properties.Appearance.Options.UseFont = True
        Me.SpOperationsAnesthesiaTechnique.Properties.NullText = ""
        Me.SpOperationsAnesthesiaTechnique.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.SpOperationsAnesthesiaTechnique.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.SpOperationsAnesthesiaTechnique.Properties.Buttons(1).ToolTip = "Clear value"
        Me.SpOperationsAnesthesiaTechnique.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.SpOperationsAnesthesiaTechnique.Properties.Items.AddRange(New Object() {"General", "Regional", "Local", "Sedation", "Combined", "Other"})
        '
        'GroupLayout1.Row 1
        '
        Me.GroupLayout1.Controls.Add(Me.LabelSpOperationsReadinessDiscussion, 1, 1)
        Me.GroupLayout1.Controls.Add(Me.SpOperationsReadinessDiscussion, 1, 2)
        '
        'LabelSpOperationsReadinessDiscussion
        '
        Me.LabelSpOperationsReadinessDiscussion.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpOperationsReadinessDiscussion.Appearance.Options.UseFont = True
        Me.LabelSpOperationsReadinessDiscussion.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpOperationsReadinessDiscussion.Appearance.Options.UseTextOptions = True
        Me.LabelSpOperationsReadinessDiscussion.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpOperationsReadinessDiscussion.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpOperationsReadinessDiscussion.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpOperationsReadinessDiscussion.Name = "LabelSpOperationsReadinessDiscussion"
        Me.LabelSpOperationsReadinessDiscussion.Text = "Team readiness discussion / concerns"
        Me.LabelSpOperationsReadinessDiscussion.TabIndex = 2
        '
        'SpOperationsReadinessDiscussion
        '
        Me.SpOperationsReadinessDiscussion.Name = "SpOperationsReadinessDiscussion"
        Me.SpOperationsReadinessDiscussion.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpOperationsReadinessDiscussion.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpOperationsReadinessDiscussion.Size = New System.Drawing.Size(500, 60)
        Me.SpOperationsReadinessDiscussion.TabIndex = 3
        Me.SpOperationsReadinessDiscussion.EditValue = Nothing
        Me.SpOperationsReadinessDiscussion.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpOperationsReadinessDiscussion.Properties.Appearance.Options.UseFont = True
        Me.SpOperationsReadinessDiscussion.Properties.NullText = ""
        Me.SpOperationsReadinessDiscussion.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        '
        'GroupLayout1.Row 3
        '
        Me.GroupLayout1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        Me.GroupLayout1.Controls.Add(Me.LabelSpOperationsConsentRecord, 0, 3)
        Me.GroupLayout1.Controls.Add(Me.SpOperationsConsentRecord, 0, 4)
        '
        'LabelSpOperationsConsentRecord
        '
        Me.LabelSpOperationsConsentRecord.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpOperationsConsentRecord.Appearance.Options.UseFont = True
        Me.LabelSpOperationsConsentRecord.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpOperationsConsentRecord.Appearance.Options.UseTextOptions = True
        Me.LabelSpOperationsConsentRecord.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpOperationsConsentRecord.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpOperationsConsentRecord.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpOperationsConsentRecord.Name = "LabelSpOperationsConsentRecord"
        Me.LabelSpOperationsConsentRecord.Text = "Consent record reference / discussion"
        Me.LabelSpOperationsConsentRecord.TabIndex = 4
        '
        'SpOperationsConsentRecord
        '
        Me.SpOperationsConsentRecord.Name = "SpOperationsConsentRecord"
        Me.SpOperationsConsentRecord.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpOperationsConsentRecord.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpOperationsConsentRecord.Size = New System.Drawing.Size(500, 60)
        Me.SpOperationsConsentRecord.TabIndex = 5
        Me.SpOperationsConsentRecord.EditValue = Nothing
        Me.SpOperationsConsentRecord.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpOperationsConsentRecord.Properties.Appearance.Options.UseFont = True
        Me.SpOperationsConsentRecord.Properties.NullText = ""
        Me.SpOperationsConsentRecord.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        '
        'GroupLayout1.Row 3
        '
        Me.GroupLayout1.Controls.Add(Me.LabelSpOperationsOperativeFindings, 1, 3)
        Me.GroupLayout1.Controls.Add(Me.SpOperationsOperativeFindings, 1, 4)
        '
        'LabelSpOperationsOperativeFindings
        '
        Me.LabelSpOperationsOperativeFindings.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpOperationsOperativeFindings.Appearance.Options.UseFont = True
        Me.LabelSpOperationsOperativeFindings.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpOperationsOperativeFindings.Appearance.Options.UseTextOptions = True
        Me.LabelSpOperationsOperativeFindings.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpOperationsOperativeFindings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpOperationsOperativeFindings.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpOperationsOperativeFindings.Name = "LabelSpOperationsOperativeFindings"
        Me.LabelSpOperationsOperativeFindings.Text = "Operative findings"
        Me.LabelSpOperationsOperativeFindings.TabIndex = 6
        '
        'SpOperationsOperativeFindings
        '
        Me.SpOperationsOperativeFindings.Name = "SpOperationsOperativeFindings"
        Me.SpOperationsOperativeFindings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpOperationsOperativeFindings.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpOperationsOperativeFindings.Size = New System.Drawing.Size(500, 60)
        Me.SpOperationsOperativeFindings.TabIndex = 7
        Me.SpOperationsOperativeFindings.EditValue = Nothing
        Me.SpOperationsOperativeFindings.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpOperationsOperativeFindings.Properties.Appearance.Options.UseFont = True
        Me.SpOperationsOperativeFindings.Properties.NullText = ""
        Me.SpOperationsOperativeFindings.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        '
        'GroupLayout1.Row 5
        '
        Me.GroupLayout1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        Me.GroupLayout1.Controls.Add(Me.LabelSpOperationsTechnique, 0, 5)
        Me.GroupLayout1.Controls.Add(Me.SpOperationsTechnique, 0, 6)
        Me.GroupLayout1.SetColumnSpan(Me.LabelSpOperationsTechnique, 2)
        Me.GroupLayout1.SetColumnSpan(Me.SpOperationsTechnique, 2)
        '
        'LabelSpOperationsTechnique
        '
        Me.LabelSpOperationsTechnique.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpOperationsTechnique.Appearance.Options.UseFont = True
        Me.LabelSpOperationsTechnique.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpOperationsTechnique.Appearance.Options.UseTextOptions = True
        Me.LabelSpOperationsTechnique.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpOperationsTechnique.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpOperationsTechnique.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpOperationsTechnique.Name = "LabelSpOperationsTechnique"
        Me.LabelSpOperationsTechnique.Text = "Operative technique / course"
        Me.LabelSpOperationsTechnique.TabIndex = 8
        '
        'SpOperationsTechnique
        '
        Me.SpOperationsTechnique.Name = "SpOperationsTechnique"
        Me.SpOperationsTechnique.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpOperationsTechnique.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpOperationsTechnique.Size = New System.Drawing.Size(500, 60)
        Me.SpOperationsTechnique.TabIndex = 9
        Me.SpOperationsTechnique.EditValue = Nothing
        Me.SpOperationsTechnique.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpOperationsTechnique.Properties.Appearance.Options.UseFont = True
        Me.SpOperationsTechnique.Properties.NullText = ""
        Me.SpOperationsTechnique.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        '
        'SpecialtyLayout.Row 2 (Auto)
        '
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
        Me.GroupTitle2.Text = "Outcome and handover"
        '
        'GroupLayout2.Row 1
        '
        Me.GroupLayout2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        Me.GroupLayout2.Controls.Add(Me.LabelSpOperationsBloodLossMl, 0, 1)
        Me.GroupLayout2.Controls.Add(Me.SpOperationsBloodLossMl, 0, 2)
        '
        'LabelSpOperationsBloodLossMl
        '
        Me.LabelSpOperationsBloodLossMl.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpOperationsBloodLossMl.Appearance.Options.UseFont = True
        Me.LabelSpOperationsBloodLossMl.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpOperationsBloodLossMl.Appearance.Options.UseTextOptions = True
        Me.LabelSpOperationsBloodLossMl.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpOperationsBloodLossMl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpOperationsBloodLossMl.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpOperationsBloodLossMl.Name = "LabelSpOperationsBloodLossMl"
        Me.LabelSpOperationsBloodLossMl.Text = "Estimated blood loss (mL)"
        Me.LabelSpOperationsBloodLossMl.TabIndex = 0
        '
        'SpOperationsBloodLossMl
        '
        Me.SpOperationsBloodLossMl.Name = "SpOperationsBloodLossMl"
        Me.SpOperationsBloodLossMl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpOperationsBloodLossMl.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpOperationsBloodLossMl.Size = New System.Drawing.Size(500, 28)
        Me.SpOperationsBloodLossMl.TabIndex = 1
        Me.SpOperationsBloodLossMl.EditValue = Nothing
        Me.SpOperationsBloodLossMl.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpOperationsBloodLossMl.Properties.Appearance.Options.UseFont = True
        Me.SpOperationsBloodLossMl.Properties.NullText = ""
        Me.SpOperationsBloodLossMl.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.SpOperationsBloodLossMl.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.SpOperationsBloodLossMl.Properties.Buttons(1).ToolTip = "Clear value"
        Me.SpOperationsBloodLossMl.Properties.IsFloatValue = True
        Me.SpOperationsBloodLossMl.Properties.Mask.EditMask = "0.##"
        Me.SpOperationsBloodLossMl.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.SpOperationsBloodLossMl.Properties.MinValue = 0
        Me.SpOperationsBloodLossMl.Properties.MaxValue = New Decimal(New Integer() {-1, -1, -1, 0})
        '
        'GroupLayout2.Row 1
        '
        Me.GroupLayout2.Controls.Add(Me.LabelSpOperationsSpecimensImplants, 1, 1)
        Me.GroupLayout2.Controls.Add(Me.SpOperationsSpecimensImplants, 1, 2)
        '
        'LabelSpOperationsSpecimensImplants
        '
        Me.LabelSpOperationsSpecimensImplants.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpOperationsSpecimensImplants.Appearance.Options.UseFont = True
        Me.LabelSpOperationsSpecimensImplants.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpOperationsSpecimensImplants.Appearance.Options.UseTextOptions = True
        Me.LabelSpOperationsSpecimensImplants.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpOperationsSpecimensImplants.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpOperationsSpecimensImplants.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpOperationsSpecimensImplants.Name = "LabelSpOperationsSpecimensImplants"
        Me.LabelSpOperationsSpecimensImplants.Text = "Specimens / implant identifiers"
        Me.LabelSpOperationsSpecimensImplants.TabIndex = 2
        '
        'SpOperationsSpecimensImplants
        '
        Me.SpOperationsSpecimensImplants.Name = "SpOperationsSpecimensImplants"
        Me.SpOperationsSpecimensImplants.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpOperationsSpecimensImplants.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpOperationsSpecimensImplants.Size = New System.Drawing.Size(500, 60)
        Me.SpOperationsSpecimensImplants.TabIndex = 3
        Me.SpOperationsSpecimensImplants.EditValue = Nothing
        Me.SpOperationsSpecimensImplants.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpOperationsSpecimensImplants.Properties.Appearance.Options.UseFont = True
        Me.SpOperationsSpecimensImplants.Properties.NullText = ""
        Me.SpOperationsSpecimensImplants.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        '
        'GroupLayout2.Row 3
        '
        Me.GroupLayout2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        Me.GroupLayout2.Controls.Add(Me.LabelSpOperationsDrainsDressings, 0, 3)
        Me.GroupLayout2.Controls.Add(Me.SpOperationsDrainsDressings, 0, 4)
        '
        'LabelSpOperationsDrainsDressings
        '
        Me.LabelSpOperationsDrainsDressings.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpOperationsDrainsDressings.Appearance.Options.UseFont = True
        Me.LabelSpOperationsDrainsDressings.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpOperationsDrainsDressings.Appearance.Options.UseTextOptions = True
        Me.LabelSpOperationsDrainsDressings.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpOperationsDrainsDressings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpOperationsDrainsDressings.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpOperationsDrainsDressings.Name = "LabelSpOperationsDrainsDressings"
        Me.LabelSpOperationsDrainsDressings.Text = "Drains / dressings"
        Me.LabelSpOperationsDrainsDressings.TabIndex = 4
        '
        'SpOperationsDrainsDressings
        '
        Me.SpOperationsDrainsDressings.Name = "SpOperationsDrainsDressings"
        Me.SpOperationsDrainsDressings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpOperationsDrainsDressings.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpOperationsDrainsDressings.Size = New System.Drawing.Size(500, 60)
        Me.SpOperationsDrainsDressings.TabIndex = 5
        Me.SpOperationsDrainsDressings.EditValue = Nothing
        Me.SpOperationsDrainsDressings.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpOperationsDrainsDressings.Properties.Appearance.Options.UseFont = True
        Me.SpOperationsDrainsDressings.Properties.NullText = ""
        Me.SpOperationsDrainsDressings.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        '
        'GroupLayout2.Row 3
        '
        Me.GroupLayout2.Controls.Add(Me.LabelSpOperationsEventsResponse, 1, 3)
        Me.GroupLayout2.Controls.Add(Me.SpOperationsEventsResponse, 1, 4)
        '
        'LabelSpOperationsEventsResponse
        '
        Me.LabelSpOperationsEventsResponse.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpOperationsEventsResponse.Appearance.Options.UseFont = True
        Me.LabelSpOperationsEventsResponse.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpOperationsEventsResponse.Appearance.Options.UseTextOptions = True
        Me.LabelSpOperationsEventsResponse.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpOperationsEventsResponse.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpOperationsEventsResponse.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpOperationsEventsResponse.Name = "LabelSpOperationsEventsResponse"
        Me.LabelSpOperationsEventsResponse.Text = "Intraoperative events and response"
        Me.LabelSpOperationsEventsResponse.TabIndex = 6
        '
        'SpOperationsEventsResponse
        '
        Me.SpOperationsEventsResponse.Name = "SpOperationsEventsResponse"
        Me.SpOperationsEventsResponse.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpOperationsEventsResponse.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpOperationsEventsResponse.Size = New System.Drawing.Size(500, 60)
        Me.SpOperationsEventsResponse.TabIndex = 7
        Me.SpOperationsEventsResponse.EditValue = Nothing
        Me.SpOperationsEventsResponse.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpOperationsEventsResponse.Properties.Appearance.Options.UseFont = True
        Me.SpOperationsEventsResponse.Properties.NullText = ""
        Me.SpOperationsEventsResponse.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        '
        'GroupLayout2.Row 5
        '
        Me.GroupLayout2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        Me.GroupLayout2.Controls.Add(Me.LabelSpOperationsPostoperativeHandover, 0, 5)
        Me.GroupLayout2.Controls.Add(Me.SpOperationsPostoperativeHandover, 0, 6)
        Me.GroupLayout2.SetColumnSpan(Me.LabelSpOperationsPostoperativeHandover, 2)
        Me.GroupLayout2.SetColumnSpan(Me.SpOperationsPostoperativeHandover, 2)
        '
        'LabelSpOperationsPostoperativeHandover
        '
        Me.LabelSpOperationsPostoperativeHandover.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpOperationsPostoperativeHandover.Appearance.Options.UseFont = True
        Me.LabelSpOperationsPostoperativeHandover.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpOperationsPostoperativeHandover.Appearance.Options.UseTextOptions = True
        Me.LabelSpOperationsPostoperativeHandover.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpOperationsPostoperativeHandover.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpOperationsPostoperativeHandover.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpOperationsPostoperativeHandover.Name = "LabelSpOperationsPostoperativeHandover"
        Me.LabelSpOperationsPostoperativeHandover.Text = "Postoperative orders / handover"
        Me.LabelSpOperationsPostoperativeHandover.TabIndex = 8
        '
        'SpOperationsPostoperativeHandover
        '
        Me.SpOperationsPostoperativeHandover.Name = "SpOperationsPostoperativeHandover"
        Me.SpOperationsPostoperativeHandover.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpOperationsPostoperativeHandover.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpOperationsPostoperativeHandover.Size = New System.Drawing.Size(500, 60)
        Me.SpOperationsPostoperativeHandover.TabIndex = 9
        Me.SpOperationsPostoperativeHandover.EditValue = Nothing
        Me.SpOperationsPostoperativeHandover.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpOperationsPostoperativeHandover.Properties.Appearance.Options.UseFont = True
        Me.SpOperationsPostoperativeHandover.Properties.NullText = ""
        Me.SpOperationsPostoperativeHandover.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        '
        'UcSpecialtyOperations
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.AutoSize = False
        Me.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.Name = "UcSpecialtyOperations"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Size = New System.Drawing.Size(1100, 620)
        Me.Controls.Add(Me.SpecialtyLayout)
        CType(Me.SpOperationsProcedureDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpOperationsProcedureDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpOperationsProcedureName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpOperationsIndication.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpOperationsSiteLaterality.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpOperationsOperatingTeam.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpOperationsAnesthesiaTechnique.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpOperationsReadinessDiscussion.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpOperationsConsentRecord.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpOperationsOperativeFindings.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpOperationsTechnique.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpOperationsBloodLossMl.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpOperationsSpecimensImplants.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpOperationsDrainsDressings.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpOperationsEventsResponse.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpOperationsPostoperativeHandover.Properties, System.ComponentModel.ISupportInitialize).EndInit()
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

    Friend WithEvents LabelSpOperationsProcedureDate As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpOperationsProcedureDate As DevExpress.XtraEditors.DateEdit
    Friend WithEvents LabelSpOperationsProcedureName As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpOperationsProcedureName As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpOperationsIndication As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpOperationsIndication As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpOperationsSiteLaterality As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpOperationsSiteLaterality As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpOperationsOperatingTeam As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpOperationsOperatingTeam As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents GroupLayout1 As TableLayoutPanel
    Friend WithEvents GroupTitle1 As DevExpress.XtraEditors.LabelControl

    Friend WithEvents LabelSpOperationsAnesthesiaTechnique As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpOperationsAnesthesiaTechnique As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelSpOperationsReadinessDiscussion As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpOperationsReadinessDiscussion As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpOperationsConsentRecord As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpOperationsConsentRecord As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpOperationsOperativeFindings As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpOperationsOperativeFindings As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpOperationsTechnique As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpOperationsTechnique As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents GroupLayout2 As TableLayoutPanel
    Friend WithEvents GroupTitle2 As DevExpress.XtraEditors.LabelControl

    Friend WithEvents LabelSpOperationsBloodLossMl As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpOperationsBloodLossMl As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents LabelSpOperationsSpecimensImplants As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpOperationsSpecimensImplants As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpOperationsDrainsDressings As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpOperationsDrainsDressings As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpOperationsEventsResponse As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpOperationsEventsResponse As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpOperationsPostoperativeHandover As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpOperationsPostoperativeHandover As DevExpress.XtraEditors.MemoEdit
End Class
