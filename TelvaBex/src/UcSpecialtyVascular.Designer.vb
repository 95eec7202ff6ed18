<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UcSpecialtyVascular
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
        Me.LabelSpVascularRegion = New DevExpress.XtraEditors.LabelControl()
        Me.SpVascularRegion = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpVascularLaterality = New DevExpress.XtraEditors.LabelControl()
        Me.SpVascularLaterality = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelSpVascularWalkingDistanceM = New DevExpress.XtraEditors.LabelControl()
        Me.SpVascularWalkingDistanceM = New DevExpress.XtraEditors.SpinEdit()
        Me.LabelSpVascularRestSymptoms = New DevExpress.XtraEditors.LabelControl()
        Me.SpVascularRestSymptoms = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpVascularSkinUlcerFindings = New DevExpress.XtraEditors.LabelControl()
        Me.SpVascularSkinUlcerFindings = New DevExpress.XtraEditors.MemoEdit()
        Me.GroupLayout1 = New System.Windows.Forms.TableLayoutPanel()
        Me.GroupTitle1 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelSpVascularPulseFindings = New DevExpress.XtraEditors.LabelControl()
        Me.SpVascularPulseFindings = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpVascularDopplerFindings = New DevExpress.XtraEditors.LabelControl()
        Me.SpVascularDopplerFindings = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpVascularRightAnkleBrachialIndex = New DevExpress.XtraEditors.LabelControl()
        Me.SpVascularRightAnkleBrachialIndex = New DevExpress.XtraEditors.SpinEdit()
        Me.LabelSpVascularLeftAnkleBrachialIndex = New DevExpress.XtraEditors.LabelControl()
        Me.SpVascularLeftAnkleBrachialIndex = New DevExpress.XtraEditors.SpinEdit()
        Me.LabelSpVascularVenousFindings = New DevExpress.XtraEditors.LabelControl()
        Me.SpVascularVenousFindings = New DevExpress.XtraEditors.MemoEdit()
        Me.GroupLayout2 = New System.Windows.Forms.TableLayoutPanel()
        Me.GroupTitle2 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelSpVascularImagingReview = New DevExpress.XtraEditors.LabelControl()
        Me.SpVascularImagingReview = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpVascularLimbCarePlan = New DevExpress.XtraEditors.LabelControl()
        Me.SpVascularLimbCarePlan = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpVascularInterventionDiscussion = New DevExpress.XtraEditors.LabelControl()
        Me.SpVascularInterventionDiscussion = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpVascularReviewDate = New DevExpress.XtraEditors.LabelControl()
        Me.SpVascularReviewDate = New DevExpress.XtraEditors.DateEdit()
        CType(Me.SpVascularRegion.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpVascularLaterality.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpVascularWalkingDistanceM.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpVascularRestSymptoms.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpVascularSkinUlcerFindings.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpVascularPulseFindings.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpVascularDopplerFindings.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpVascularRightAnkleBrachialIndex.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpVascularLeftAnkleBrachialIndex.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpVascularVenousFindings.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpVascularImagingReview.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpVascularLimbCarePlan.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpVascularInterventionDiscussion.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpVascularReviewDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpVascularReviewDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.GroupTitle0.Text = "Vascular - Symptoms and limb findings"
        Me.GroupLayout0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        Me.GroupLayout0.Controls.Add(Me.LabelSpVascularRegion, 0, 1)
        Me.GroupLayout0.Controls.Add(Me.SpVascularRegion, 0, 2)
        Me.LabelSpVascularRegion.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpVascularRegion.Appearance.Options.UseFont = True
        Me.LabelSpVascularRegion.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpVascularRegion.Appearance.Options.UseTextOptions = True
        Me.LabelSpVascularRegion.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpVascularRegion.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpVascularRegion.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpVascularRegion.Name = "LabelSpVascularRegion"
        Me.LabelSpVascularRegion.Text = "Vascular region / affected limb"
        Me.LabelSpVascularRegion.TabIndex = 0
        '
        'SpVascularRegion
        '
        Me.SpVascularRegion.Name = "SpVascularRegion"
        Me.SpVascularRegion.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpVascularRegion.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpVascularRegion.Size = New System.Drawing.Size(500, 60)
        Me.SpVascularRegion.TabIndex = 1
        Me.SpVascularRegion.EditValue = Nothing
        Me.SpVascularRegion.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpVascularRegion.Properties.Appearance.Options.UseFont = True
        Me.SpVascularRegion.Properties.NullText = ""
        Me.SpVascularRegion.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.GroupLayout0.Controls.Add(Me.LabelSpVascularLaterality, 1, 1)
        Me.GroupLayout0.Controls.Add(Me.SpVascularLaterality, 1, 2)
        Me.LabelSpVascularLaterality.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpVascularLaterality.Appearance.Options.UseFont = True
        Me.LabelSpVascularLaterality.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpVascularLaterality.Appearance.Options.UseTextOptions = True
        Me.LabelSpVascularLaterality.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpVascularLaterality.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpVascularLaterality.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpVascularLaterality.Name = "LabelSpVascularLaterality"
        Me.LabelSpVascularLaterality.Text = "Laterality"
        Me.LabelSpVascularLaterality.TabIndex = 2
        '
        'SpVascularLaterality
        '
        Me.SpVascularLaterality.Name = "SpVascularLaterality"
        Me.SpVascularLaterality.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpVascularLaterality.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpVascularLaterality.Size = New System.Drawing.Size(500, 28)
        Me.SpVascularLaterality.TabIndex = 3
        Me.SpVascularLaterality.EditValue = Nothing
        Me.SpVascularLaterality.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpVascularLaterality.Properties.Appearance.Options.UseFont = True
        Me.SpVascularLaterality.Properties.NullText = ""
        Me.SpVascularLaterality.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.SpVascularLaterality.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.SpVascularLaterality.Properties.Buttons(1).ToolTip = "Clear value"
        Me.SpVascularLaterality.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.SpVascularLaterality.Properties.Items.AddRange(New Object() {"Right", "Left", "Bilateral", "Central", "Not applicable"})
        Me.GroupLayout0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        Me.GroupLayout0.Controls.Add(Me.LabelSpVascularWalkingDistanceM, 0, 3)
        Me.GroupLayout0.Controls.Add(Me.SpVascularWalkingDistanceM, 0, 4)
        Me.LabelSpVascularWalkingDistanceM.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpVascularWalkingDistanceM.Appearance.Options.UseFont = True
        Me.LabelSpVascularWalkingDistanceM.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpVascularWalkingDistanceM.Appearance.Options.UseTextOptions = True
        Me.LabelSpVascularWalkingDistanceM.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpVascularWalkingDistanceM.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpVascularWalkingDistanceM.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpVascularWalkingDistanceM.Name = "LabelSpVascularWalkingDistanceM"
        Me.LabelSpVascularWalkingDistanceM.Text = "Reported symptom-limited walking distance (m)"
        Me.LabelSpVascularWalkingDistanceM.TabIndex = 4
        '
        'SpVascularWalkingDistanceM
        '
        Me.SpVascularWalkingDistanceM.Name = "SpVascularWalkingDistanceM"
        Me.SpVascularWalkingDistanceM.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpVascularWalkingDistanceM.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpVascularWalkingDistanceM.Size = New System.Drawing.Size(500, 28)
        Me.SpVascularWalkingDistanceM.TabIndex = 5
        Me.SpVascularWalkingDistanceM.EditValue = Nothing
        Me.SpVascularWalkingDistanceM.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpVascularWalkingDistanceM.Properties.Appearance.Options.UseFont = True
        Me.SpVascularWalkingDistanceM.Properties.NullText = ""
        Me.SpVascularWalkingDistanceM.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.SpVascularWalkingDistanceM.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.SpVascularWalkingDistanceM.Properties.Buttons(1).ToolTip = "Clear value"
        Me.SpVascularWalkingDistanceM.Properties.IsFloatValue = True
        Me.SpVascularWalkingDistanceM.Properties.Mask.EditMask = "0.##"
        Me.SpVascularWalkingDistanceM.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.SpVascularWalkingDistanceM.Properties.MinValue = 0D
        Me.SpVascularWalkingDistanceM.Properties.MaxValue = New Decimal(New Integer() {-1, -1, -1, 0})
        Me.GroupLayout0.Controls.Add(Me.LabelSpVascularRestSymptoms, 1, 3)
        Me.GroupLayout0.Controls.Add(Me.SpVascularRestSymptoms, 1, 4)
        Me.LabelSpVascularRestSymptoms.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpVascularRestSymptoms.Appearance.Options.UseFont = True
        Me.LabelSpVascularRestSymptoms.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpVascularRestSymptoms.Appearance.Options.UseTextOptions = True
        Me.LabelSpVascularRestSymptoms.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpVascularRestSymptoms.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpVascularRestSymptoms.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpVascularRestSymptoms.Name = "LabelSpVascularRestSymptoms"
        Me.LabelSpVascularRestSymptoms.Text = "Rest symptoms / progression"
        Me.LabelSpVascularRestSymptoms.TabIndex = 6
        '
        'SpVascularRestSymptoms
        '
        Me.SpVascularRestSymptoms.Name = "SpVascularRestSymptoms"
        Me.SpVascularRestSymptoms.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpVascularRestSymptoms.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpVascularRestSymptoms.Size = New System.Drawing.Size(500, 60)
        Me.SpVascularRestSymptoms.TabIndex = 7
        Me.SpVascularRestSymptoms.EditValue = Nothing
        Me.SpVascularRestSymptoms.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpVascularRestSymptoms.Properties.Appearance.Options.UseFont = True
        Me.SpVascularRestSymptoms.Properties.NullText = ""
        Me.SpVascularRestSymptoms.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.GroupLayout0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        Me.GroupLayout0.Controls.Add(Me.LabelSpVascularSkinUlcerFindings, 0, 5)
        Me.GroupLayout0.Controls.Add(Me.SpVascularSkinUlcerFindings, 0, 6)
        Me.GroupLayout0.SetColumnSpan(Me.LabelSpVascularSkinUlcerFindings, 2)
        Me.GroupLayout0.SetColumnSpan(Me.SpVascularSkinUlcerFindings, 2)
        Me.LabelSpVascularSkinUlcerFindings.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpVascularSkinUlcerFindings.Appearance.Options.UseFont = True
        Me.LabelSpVascularSkinUlcerFindings.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpVascularSkinUlcerFindings.Appearance.Options.UseTextOptions = True
        Me.LabelSpVascularSkinUlcerFindings.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpVascularSkinUlcerFindings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpVascularSkinUlcerFindings.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpVascularSkinUlcerFindings.Name = "LabelSpVascularSkinUlcerFindings"
        Me.LabelSpVascularSkinUlcerFindings.Text = "Skin / ulcer examination"
        Me.LabelSpVascularSkinUlcerFindings.TabIndex = 8
        '
        'SpVascularSkinUlcerFindings
        '
        Me.SpVascularSkinUlcerFindings.Name = "SpVascularSkinUlcerFindings"
        Me.SpVascularSkinUlcerFindings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpVascularSkinUlcerFindings.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpVascularSkinUlcerFindings.Size = New System.Drawing.Size(500, 60)
        Me.SpVascularSkinUlcerFindings.TabIndex = 9
        Me.SpVascularSkinUlcerFindings.EditValue = Nothing
        Me.SpVascularSkinUlcerFindings.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpVascularSkinUlcerFindings.Properties.Appearance.Options.UseFont = True
        Me.SpVascularSkinUlcerFindings.Properties.NullText = ""
        Me.SpVascularSkinUlcerFindings.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        '
        'SpecialtyLayout (continuing)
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
        Me.GroupTitle1.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.GroupTitle1.Appearance.Options.UseFont = True
        Me.GroupTitle1.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.GroupTitle1.Appearance.Options.UseTextOptions = True
        Me.GroupTitle1.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.GroupTitle1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupTitle1.Margin = New System.Windows.Forms.Padding(6, 8, 6, 8)
        Me.GroupTitle1.Name = "GroupTitle1"
        Me.GroupTitle1.Text = "Vascular measurements"
        Me.GroupLayout1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        Me.GroupLayout1.Controls.Add(Me.LabelSpVascularPulseFindings, 0, 1)
        Me.GroupLayout1.Controls.Add(Me.SpVascularPulseFindings, 0, 2)
        Me.LabelSpVascularPulseFindings.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpVascularPulseFindings.Appearance.Options.UseFont = True
        Me.LabelSpVascularPulseFindings.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpVascularPulseFindings.Appearance.Options.UseTextOptions = True
        Me.LabelSpVascularPulseFindings.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpVascularPulseFindings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpVascularPulseFindings.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpVascularPulseFindings.Name = "LabelSpVascularPulseFindings"
        Me.LabelSpVascularPulseFindings.Text = "Site-specific pulse findings"
        Me.LabelSpVascularPulseFindings.TabIndex = 0
        '
        'SpVascularPulseFindings
        '
        Me.SpVascularPulseFindings.Name = "SpVascularPulseFindings"
        Me.SpVascularPulseFindings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpVascularPulseFindings.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpVascularPulseFindings.Size = New System.Drawing.Size(500, 60)
        Me.SpVascularPulseFindings.TabIndex = 1
        Me.SpVascularPulseFindings.EditValue = Nothing
        Me.SpVascularPulseFindings.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpVascularPulseFindings.Properties.Appearance.Options.UseFont = True
        Me.SpVascularPulseFindings.Properties.NullText = ""
        Me.SpVascularPulseFindings.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.GroupLayout1.Controls.Add(Me.LabelSpVascularDopplerFindings, 1, 1)
        Me.GroupLayout1.Controls.Add(Me.SpVascularDopplerFindings, 1, 2)
        Me.LabelSpVascularDopplerFindings.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpVascularDopplerFindings.Appearance.Options.UseFont = True
        Me.LabelSpVascularDopplerFindings.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpVascularDopplerFindings.Appearance.Options.UseTextOptions = True
        Me.LabelSpVascularDopplerFindings.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpVascularDopplerFindings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpVascularDopplerFindings.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpVascularDopplerFindings.Name = "LabelSpVascularDopplerFindings"
        Me.LabelSpVascularDopplerFindings.Text = "Doppler examination findings"
        Me.LabelSpVascularDopplerFindings.TabIndex = 2
        '
        'SpVascularDopplerFindings
        '
        Me.SpVascularDopplerFindings.Name = "SpVascularDopplerFindings"
        Me.SpVascularDopplerFindings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpVascularDopplerFindings.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpVascularDopplerFindings.Size = New System.Drawing.Size(500, 60)
        Me.SpVascularDopplerFindings.TabIndex = 3
        Me.SpVascularDopplerFindings.EditValue = Nothing
        Me.SpVascularDopplerFindings.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpVascularDopplerFindings.Properties.Appearance.Options.UseFont = True
        Me.SpVascularDopplerFindings.Properties.NullText = ""
        Me.SpVascularDopplerFindings.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.GroupLayout1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 36.0!))
        Me.GroupLayout1.Controls.Add(Me.LabelSpVascularRightAnkleBrachialIndex, 0, 3)
        Me.GroupLayout1.Controls.Add(Me.SpVascularRightAnkleBrachialIndex, 0, 4)
        Me.LabelSpVascularRightAnkleBrachialIndex.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpVascularRightAnkleBrachialIndex.Appearance.Options.UseFont = True
        Me.LabelSpVascularRightAnkleBrachialIndex.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpVascularRightAnkleBrachialIndex.Appearance.Options.UseTextOptions = True
        Me.LabelSpVascularRightAnkleBrachialIndex.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpVascularRightAnkleBrachialIndex.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpVascularRightAnkleBrachialIndex.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpVascularRightAnkleBrachialIndex.Name = "LabelSpVascularRightAnkleBrachialIndex"
        Me.LabelSpVascularRightAnkleBrachialIndex.Text = "Recorded right ankle-brachial index"
        Me.LabelSpVascularRightAnkleBrachialIndex.TabIndex = 4
        '
        'SpVascularRightAnkleBrachialIndex
        '
        Me.SpVascularRightAnkleBrachialIndex.Name = "SpVascularRightAnkleBrachialIndex"
        Me.SpVascularRightAnkleBrachialIndex.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpVascularRightAnkleBrachialIndex.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpVascularRightAnkleBrachialIndex.Size = New System.Drawing.Size(500, 28)
        Me.SpVascularRightAnkleBrachialIndex.TabIndex = 5
        Me.SpVascularRightAnkleBrachialIndex.EditValue = Nothing
        Me.SpVascularRightAnkleBrachialIndex.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpVascularRightAnkleBrachialIndex.Properties.Appearance.Options.UseFont = True
        Me.SpVascularRightAnkleBrachialIndex.Properties.NullText = ""
        Me.SpVascularRightAnkleBrachialIndex.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.SpVascularRightAnkleBrachialIndex.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.SpVascularRightAnkleBrachialIndex.Properties.Buttons(1).ToolTip = "Clear value"
        Me.SpVascularRightAnkleBrachialIndex.Properties.IsFloatValue = True
        Me.SpVascularRightAnkleBrachialIndex.Properties.Mask.EditMask = "0.##"
        Me.SpVascularRightAnkleBrachialIndex.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.SpVascularRightAnkleBrachialIndex.Properties.MinValue = 0D
        Me.SpVascularRightAnkleBrachialIndex.Properties.MaxValue = New Decimal(New Integer() {-1, -1, -1, 0})
        Me.GroupLayout1.Controls.Add(Me.LabelSpVascularLeftAnkleBrachialIndex, 1, 3)
        Me.GroupLayout1.Controls.Add(Me.SpVascularLeftAnkleBrachialIndex, 1, 4)
        Me.LabelSpVascularLeftAnkleBrachialIndex.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpVascularLeftAnkleBrachialIndex.Appearance.Options.UseFont = True
        Me.LabelSpVascularLeftAnkleBrachialIndex.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpVascularLeftAnkleBrachialIndex.Appearance.Options.UseTextOptions = True
        Me.LabelSpVascularLeftAnkleBrachialIndex.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpVascularLeftAnkleBrachialIndex.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpVascularLeftAnkleBrachialIndex.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpVascularLeftAnkleBrachialIndex.Name = "LabelSpVascularLeftAnkleBrachialIndex"
        Me.LabelSpVascularLeftAnkleBrachialIndex.Text = "Recorded left ankle-brachial index"
        Me.LabelSpVascularLeftAnkleBrachialIndex.TabIndex = 6
        '
        'SpVascularLeftAnkleBrachialIndex
        '
        Me.SpVascularLeftAnkleBrachialIndex.Name = "SpVascularLeftAnkleBrachialIndex"
        Me.SpVascularLeftAnkleBrachialIndex.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpVascularLeftAnkleBrachialIndex.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpVascularLeftAnkleBrachialIndex.Size = New System.Drawing.Size(500, 28)
        Me.SpVascularLeftAnkleBrachialIndex.TabIndex = 7
        Me.SpVascularLeftAnkleBrachialIndex.EditValue = Nothing
        Me.SpVascularLeftAnkleBrachialIndex.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpVascularLeftAnkleBrachialIndex.Properties.Appearance.Options.UseFont = True
        Me.SpVascularLeftAnkleBrachialIndex.Properties.NullText = ""
        Me.SpVascularLeftAnkleBrachialIndex.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.SpVascularLeftAnkleBrachialIndex.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.SpVascularLeftAnkleBrachialIndex.Properties.Buttons(1).ToolTip = "Clear value"
        Me.SpVascularLeftAnkleBrachialIndex.Properties.IsFloatValue = True
        Me.SpVascularLeftAnkleBrachialIndex.Properties.Mask.EditMask = "0.##"
        Me.SpVascularLeftAnkleBrachialIndex.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.SpVascularLeftAnkleBrachialIndex.Properties.MinValue = 0D
        Me.SpVascularLeftAnkleBrachialIndex.Properties.MaxValue = New Decimal(New Integer() {-1, -1, -1, 0})
        Me.GroupLayout1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        Me.GroupLayout1.Controls.Add(Me.LabelSpVascularVenousFindings, 0, 5)
        Me.GroupLayout1.Controls.Add(Me.SpVascularVenousFindings, 0, 6)
        Me.GroupLayout1.SetColumnSpan(Me.LabelSpVascularVenousFindings, 2)
        Me.GroupLayout1.SetColumnSpan(Me.SpVascularVenousFindings, 2)
        Me.LabelSpVascularVenousFindings.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpVascularVenousFindings.Appearance.Options.UseFont = True
        Me.LabelSpVascularVenousFindings.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpVascularVenousFindings.Appearance.Options.UseTextOptions = True
        Me.LabelSpVascularVenousFindings.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpVascularVenousFindings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpVascularVenousFindings.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpVascularVenousFindings.Name = "LabelSpVascularVenousFindings"
        Me.LabelSpVascularVenousFindings.Text = "Venous examination findings"
        Me.LabelSpVascularVenousFindings.TabIndex = 8
        '
        'SpVascularVenousFindings
        '
        Me.SpVascularVenousFindings.Name = "SpVascularVenousFindings"
        Me.SpVascularVenousFindings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpVascularVenousFindings.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpVascularVenousFindings.Size = New System.Drawing.Size(500, 60)
        Me.SpVascularVenousFindings.TabIndex = 9
        Me.SpVascularVenousFindings.EditValue = Nothing
        Me.SpVascularVenousFindings.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpVascularVenousFindings.Properties.Appearance.Options.UseFont = True
        Me.SpVascularVenousFindings.Properties.NullText = ""
        Me.SpVascularVenousFindings.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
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
        Me.GroupTitle2.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.GroupTitle2.Appearance.Options.UseFont = True
        Me.GroupTitle2.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.GroupTitle2.Appearance.Options.UseTextOptions = True
        Me.GroupTitle2.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.GroupTitle2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupTitle2.Margin = New System.Windows.Forms.Padding(6, 8, 6, 8)
        Me.GroupTitle2.Name = "GroupTitle2"
        Me.GroupTitle2.Text = "Investigation and care"
        Me.GroupLayout2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        Me.GroupLayout2.Controls.Add(Me.LabelSpVascularImagingReview, 0, 1)
        Me.GroupLayout2.Controls.Add(Me.SpVascularImagingReview, 0, 2)
        Me.LabelSpVascularImagingReview.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpVascularImagingReview.Appearance.Options.UseFont = True
        Me.LabelSpVascularImagingReview.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpVascularImagingReview.Appearance.Options.UseTextOptions = True
        Me.LabelSpVascularImagingReview.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpVascularImagingReview.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpVascularImagingReview.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpVascularImagingReview.Name = "LabelSpVascularImagingReview"
        Me.LabelSpVascularImagingReview.Text = "Vascular imaging review"
        Me.LabelSpVascularImagingReview.TabIndex = 0
        '
        'SpVascularImagingReview
        '
        Me.SpVascularImagingReview.Name = "SpVascularImagingReview"
        Me.SpVascularImagingReview.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpVascularImagingReview.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpVascularImagingReview.Size = New System.Drawing.Size(500, 60)
        Me.SpVascularImagingReview.TabIndex = 1
        Me.SpVascularImagingReview.EditValue = Nothing
        Me.SpVascularImagingReview.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpVascularImagingReview.Properties.Appearance.Options.UseFont = True
        Me.SpVascularImagingReview.Properties.NullText = ""
        Me.SpVascularImagingReview.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.GroupLayout2.Controls.Add(Me.LabelSpVascularLimbCarePlan, 1, 1)
        Me.GroupLayout2.Controls.Add(Me.SpVascularLimbCarePlan, 1, 2)
        Me.LabelSpVascularLimbCarePlan.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpVascularLimbCarePlan.Appearance.Options.UseFont = True
        Me.LabelSpVascularLimbCarePlan.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpVascularLimbCarePlan.Appearance.Options.UseTextOptions = True
        Me.LabelSpVascularLimbCarePlan.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpVascularLimbCarePlan.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpVascularLimbCarePlan.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpVascularLimbCarePlan.Name = "LabelSpVascularLimbCarePlan"
        Me.LabelSpVascularLimbCarePlan.Text = "Limb / wound care plan"
        Me.LabelSpVascularLimbCarePlan.TabIndex = 2
        '
        'SpVascularLimbCarePlan
        '
        Me.SpVascularLimbCarePlan.Name = "SpVascularLimbCarePlan"
        Me.SpVascularLimbCarePlan.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpVascularLimbCarePlan.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpVascularLimbCarePlan.Size = New System.Drawing.Size(500, 60)
        Me.SpVascularLimbCarePlan.TabIndex = 3
        Me.SpVascularLimbCarePlan.EditValue = Nothing
        Me.SpVascularLimbCarePlan.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpVascularLimbCarePlan.Properties.Appearance.Options.UseFont = True
        Me.SpVascularLimbCarePlan.Properties.NullText = ""
        Me.SpVascularLimbCarePlan.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.GroupLayout2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        Me.GroupLayout2.Controls.Add(Me.LabelSpVascularInterventionDiscussion, 0, 3)
        Me.GroupLayout2.Controls.Add(Me.SpVascularInterventionDiscussion, 0, 4)
        Me.LabelSpVascularInterventionDiscussion.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpVascularInterventionDiscussion.Appearance.Options.UseFont = True
        Me.LabelSpVascularInterventionDiscussion.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpVascularInterventionDiscussion.Appearance.Options.UseTextOptions = True
        Me.LabelSpVascularInterventionDiscussion.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpVascularInterventionDiscussion.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpVascularInterventionDiscussion.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpVascularInterventionDiscussion.Name = "LabelSpVascularInterventionDiscussion"
        Me.LabelSpVascularInterventionDiscussion.Text = "Vascular intervention discussion"
        Me.LabelSpVascularInterventionDiscussion.TabIndex = 4
        '
        'SpVascularInterventionDiscussion
        '
        Me.SpVascularInterventionDiscussion.Name = "SpVascularInterventionDiscussion"
        Me.SpVascularInterventionDiscussion.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpVascularInterventionDiscussion.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpVascularInterventionDiscussion.Size = New System.Drawing.Size(500, 60)
        Me.SpVascularInterventionDiscussion.TabIndex = 5
        Me.SpVascularInterventionDiscussion.EditValue = Nothing
        Me.SpVascularInterventionDiscussion.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpVascularInterventionDiscussion.Properties.Appearance.Options.UseFont = True
        Me.SpVascularInterventionDiscussion.Properties.NullText = ""
        Me.SpVascularInterventionDiscussion.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.GroupLayout2.Controls.Add(Me.LabelSpVascularReviewDate, 1, 3)
        Me.GroupLayout2.Controls.Add(Me.SpVascularReviewDate, 1, 4)
        Me.LabelSpVascularReviewDate.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpVascularReviewDate.Appearance.Options.UseFont = True
        Me.LabelSpVascularReviewDate.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpVascularReviewDate.Appearance.Options.UseTextOptions = True
        Me.LabelSpVascularReviewDate.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpVascularReviewDate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpVascularReviewDate.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpVascularReviewDate.Name = "LabelSpVascularReviewDate"
        Me.LabelSpVascularReviewDate.Text = "Vascular review date"
        Me.LabelSpVascularReviewDate.TabIndex = 6
        '
        'SpVascularReviewDate
        '
        Me.SpVascularReviewDate.Name = "SpVascularReviewDate"
        Me.SpVascularReviewDate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpVascularReviewDate.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpVascularReviewDate.Size = New System.Drawing.Size(500, 28)
        Me.SpVascularReviewDate.TabIndex = 7
        Me.SpVascularReviewDate.EditValue = Nothing
        Me.SpVascularReviewDate.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpVascularReviewDate.Properties.Appearance.Options.UseFont = True
        Me.SpVascularReviewDate.Properties.NullText = ""
        Me.SpVascularReviewDate.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.SpVascularReviewDate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.SpVascularReviewDate.Properties.Buttons(1).ToolTip = "Clear value"
        Me.SpVascularReviewDate.Properties.Mask.EditMask = "yyyy-MM-dd"
        Me.SpVascularReviewDate.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.SpVascularReviewDate.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        '
        'UcSpecialtyVascular
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.AutoSize = False
        Me.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.Name = "UcSpecialtyVascular"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Size = New System.Drawing.Size(1100, 620)
        Me.Controls.Add(Me.SpecialtyLayout)
        CType(Me.SpVascularRegion.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpVascularLaterality.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpVascularWalkingDistanceM.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpVascularRestSymptoms.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpVascularSkinUlcerFindings.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpVascularPulseFindings.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpVascularDopplerFindings.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpVascularRightAnkleBrachialIndex.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpVascularLeftAnkleBrachialIndex.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpVascularVenousFindings.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpVascularImagingReview.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpVascularLimbCarePlan.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpVascularInterventionDiscussion.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpVascularReviewDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpVascularReviewDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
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
    Friend WithEvents LabelSpVascularRegion As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpVascularRegion As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpVascularLaterality As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpVascularLaterality As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelSpVascularWalkingDistanceM As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpVascularWalkingDistanceM As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents LabelSpVascularRestSymptoms As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpVascularRestSymptoms As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpVascularSkinUlcerFindings As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpVascularSkinUlcerFindings As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents GroupLayout1 As TableLayoutPanel
    Friend WithEvents GroupTitle1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelSpVascularPulseFindings As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpVascularPulseFindings As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpVascularDopplerFindings As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpVascularDopplerFindings As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpVascularRightAnkleBrachialIndex As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpVascularRightAnkleBrachialIndex As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents LabelSpVascularLeftAnkleBrachialIndex As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpVascularLeftAnkleBrachialIndex As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents LabelSpVascularVenousFindings As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpVascularVenousFindings As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents GroupLayout2 As TableLayoutPanel
    Friend WithEvents GroupTitle2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelSpVascularImagingReview As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpVascularImagingReview As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpVascularLimbCarePlan As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpVascularLimbCarePlan As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpVascularInterventionDiscussion As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpVascularInterventionDiscussion As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpVascularReviewDate As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpVascularReviewDate As DevExpress.XtraEditors.DateEdit
End Class
