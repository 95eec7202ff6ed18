<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UcSpecialtyPathology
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
        Me.LabelSpPathologyRequestFocus = New DevExpress.XtraEditors.LabelControl()
        Me.SpPathologyRequestFocus = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelSpPathologyAccessionReference = New DevExpress.XtraEditors.LabelControl()
        Me.SpPathologyAccessionReference = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpPathologySpecimenSite = New DevExpress.XtraEditors.LabelControl()
        Me.SpPathologySpecimenSite = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpPathologySpecimenType = New DevExpress.XtraEditors.LabelControl()
        Me.SpPathologySpecimenType = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpPathologyCollectionDate = New DevExpress.XtraEditors.LabelControl()
        Me.SpPathologyCollectionDate = New DevExpress.XtraEditors.DateEdit()
        Me.GroupLayout1 = New System.Windows.Forms.TableLayoutPanel()
        Me.GroupTitle1 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelSpPathologyContainerCount = New DevExpress.XtraEditors.LabelControl()
        Me.SpPathologyContainerCount = New DevExpress.XtraEditors.SpinEdit()
        Me.LabelSpPathologyHandlingDetails = New DevExpress.XtraEditors.LabelControl()
        Me.SpPathologyHandlingDetails = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpPathologyClinicalQuestion = New DevExpress.XtraEditors.LabelControl()
        Me.SpPathologyClinicalQuestion = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpPathologyPreviousPathology = New DevExpress.XtraEditors.LabelControl()
        Me.SpPathologyPreviousPathology = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpPathologySpecimenAdequacy = New DevExpress.XtraEditors.LabelControl()
        Me.SpPathologySpecimenAdequacy = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.GroupLayout2 = New System.Windows.Forms.TableLayoutPanel()
        Me.GroupTitle2 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelSpPathologyGrossDescription = New DevExpress.XtraEditors.LabelControl()
        Me.SpPathologyGrossDescription = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpPathologyMicroscopy = New DevExpress.XtraEditors.LabelControl()
        Me.SpPathologyMicroscopy = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpPathologyInterpretation = New DevExpress.XtraEditors.LabelControl()
        Me.SpPathologyInterpretation = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpPathologyAdditionalTestsCommunication = New DevExpress.XtraEditors.LabelControl()
        Me.SpPathologyAdditionalTestsCommunication = New DevExpress.XtraEditors.MemoEdit()
        CType(Me.SpPathologyRequestFocus.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpPathologyAccessionReference.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpPathologySpecimenSite.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpPathologySpecimenType.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpPathologyCollectionDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpPathologyCollectionDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpPathologyContainerCount.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpPathologyHandlingDetails.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpPathologyClinicalQuestion.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpPathologyPreviousPathology.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpPathologySpecimenAdequacy.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpPathologyGrossDescription.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpPathologyMicroscopy.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpPathologyInterpretation.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpPathologyAdditionalTestsCommunication.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.GroupTitle0.Text = "Pathology - Request and specimen identity"
        '
        'GroupLayout0
        '
        Me.GroupLayout0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        Me.GroupLayout0.Controls.Add(Me.LabelSpPathologyRequestFocus, 0, 1)
        Me.GroupLayout0.Controls.Add(Me.SpPathologyRequestFocus, 0, 2)
        Me.LabelSpPathologyRequestFocus.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpPathologyRequestFocus.Appearance.Options.UseFont = True
        Me.LabelSpPathologyRequestFocus.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LabelSpPathologyRequestFocus.Appearance.Options.UseTextOptions = True
        Me.LabelSpPathologyRequestFocus.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpPathologyRequestFocus.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpPathologyRequestFocus.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpPathologyRequestFocus.Name = "LabelSpPathologyRequestFocus"
        Me.LabelSpPathologyRequestFocus.Text = "Pathology request focus"
        Me.LabelSpPathologyRequestFocus.TabIndex = 0
        '
        'SpPathologyRequestFocus
        '
        Me.SpPathologyRequestFocus.Name = "SpPathologyRequestFocus"
        Me.SpPathologyRequestFocus.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpPathologyRequestFocus.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpPathologyRequestFocus.Size = New System.Drawing.Size(500, 28)
        Me.SpPathologyRequestFocus.TabIndex = 1
        Me.SpPathologyRequestFocus.EditValue = Nothing
        Me.SpPathologyRequestFocus.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpPathologyRequestFocus.Properties.Appearance.Options.UseFont = True
        Me.SpPathologyRequestFocus.Properties.NullText = ""
        Me.SpPathologyRequestFocus.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.[True]
        Me.SpPathologyRequestFocus.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Right)})
        Me.SpPathologyRequestFocus.Properties.Buttons(1).ToolTip = "Clear value"
        Me.SpPathologyRequestFocus.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.SpPathologyRequestFocus.Properties.Items.AddRange(New Object() {"Tissue histology", "Cytology", "Specimen consultation", "Other"})
        '
        'GroupLayout0
        '
        Me.GroupLayout0.Controls.Add(Me.LabelSpPathologyAccessionReference, 1, 1)
        Me.GroupLayout0.Controls.Add(Me.SpPathologyAccessionReference, 1, 2)
        Me.LabelSpPathologyAccessionReference.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpPathologyAccessionReference.Appearance.Options.UseFont = True
        Me.LabelSpPathologyAccessionReference.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LabelSpPathologyAccessionReference.Appearance.Options.UseTextOptions = True
        Me.LabelSpPathologyAccessionReference.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpPathologyAccessionReference.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpPathologyAccessionReference.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpPathologyAccessionReference.Name = "LabelSpPathologyAccessionReference"
        Me.LabelSpPathologyAccessionReference.Text = "Accession / request reference"
        Me.LabelSpPathologyAccessionReference.TabIndex = 2
        '
        'SpPathologyAccessionReference
        '
        Me.SpPathologyAccessionReference.Name = "SpPathologyAccessionReference"
        Me.SpPathologyAccessionReference.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpPathologyAccessionReference.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpPathologyAccessionReference.Size = New System.Drawing.Size(500, 60)
        Me.SpPathologyAccessionReference.TabIndex = 3
        Me.SpPathologyAccessionReference.EditValue = Nothing
        Me.SpPathologyAccessionReference.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpPathologyAccessionReference.Properties.Appearance.Options.UseFont = True
        Me.SpPathologyAccessionReference.Properties.NullText = ""
        Me.SpPathologyAccessionReference.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.[True]
        '
        'GroupLayout0
        '
        Me.GroupLayout0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        Me.GroupLayout0.Controls.Add(Me.LabelSpPathologySpecimenSite, 0, 3)
        Me.GroupLayout0.Controls.Add(Me.SpPathologySpecimenSite, 0, 4)
        Me.LabelSpPathologySpecimenSite.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpPathologySpecimenSite.Appearance.Options.UseFont = True
        Me.LabelSpPathologySpecimenSite.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LabelSpPathologySpecimenSite.Appearance.Options.UseTextOptions = True
        Me.LabelSpPathologySpecimenSite.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpPathologySpecimenSite.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpPathologySpecimenSite.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpPathologySpecimenSite.Name = "LabelSpPathologySpecimenSite"
        Me.LabelSpPathologySpecimenSite.Text = "Specimen site / side"
        Me.LabelSpPathologySpecimenSite.TabIndex = 4
        '
        'SpPathologySpecimenSite
        '
        Me.SpPathologySpecimenSite.Name = "SpPathologySpecimenSite"
        Me.SpPathologySpecimenSite.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpPathologySpecimenSite.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpPathologySpecimenSite.Size = New System.Drawing.Size(500, 60)
        Me.SpPathologySpecimenSite.TabIndex = 5
        Me.SpPathologySpecimenSite.EditValue = Nothing
        Me.SpPathologySpecimenSite.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpPathologySpecimenSite.Properties.Appearance.Options.UseFont = True
        Me.SpPathologySpecimenSite.Properties.NullText = ""
        Me.SpPathologySpecimenSite.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.[True]
        '
        'GroupLayout0
        '
        Me.GroupLayout0.Controls.Add(Me.LabelSpPathologySpecimenType, 1, 3)
        Me.GroupLayout0.Controls.Add(Me.SpPathologySpecimenType, 1, 4)
        Me.LabelSpPathologySpecimenType.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpPathologySpecimenType.Appearance.Options.UseFont = True
        Me.LabelSpPathologySpecimenType.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LabelSpPathologySpecimenType.Appearance.Options.UseTextOptions = True
        Me.LabelSpPathologySpecimenType.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpPathologySpecimenType.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpPathologySpecimenType.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpPathologySpecimenType.Name = "LabelSpPathologySpecimenType"
        Me.LabelSpPathologySpecimenType.Text = "Specimen type / collection method"
        Me.LabelSpPathologySpecimenType.TabIndex = 6
        '
        'SpPathologySpecimenType
        '
        Me.SpPathologySpecimenType.Name = "SpPathologySpecimenType"
        Me.SpPathologySpecimenType.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpPathologySpecimenType.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpPathologySpecimenType.Size = New System.Drawing.Size(500, 60)
        Me.SpPathologySpecimenType.TabIndex = 7
        Me.SpPathologySpecimenType.EditValue = Nothing
        Me.SpPathologySpecimenType.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpPathologySpecimenType.Properties.Appearance.Options.UseFont = True
        Me.SpPathologySpecimenType.Properties.NullText = ""
        Me.SpPathologySpecimenType.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.[True]
        '
        'GroupLayout0
        '
        Me.GroupLayout0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 36.0!))
        Me.GroupLayout0.Controls.Add(Me.LabelSpPathologyCollectionDate, 0, 5)
        Me.GroupLayout0.Controls.Add(Me.SpPathologyCollectionDate, 0, 6)
        Me.GroupLayout0.SetColumnSpan(Me.LabelSpPathologyCollectionDate, 2)
        Me.GroupLayout0.SetColumnSpan(Me.SpPathologyCollectionDate, 2)
        Me.LabelSpPathologyCollectionDate.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpPathologyCollectionDate.Appearance.Options.UseFont = True
        Me.LabelSpPathologyCollectionDate.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LabelSpPathologyCollectionDate.Appearance.Options.UseTextOptions = True
        Me.LabelSpPathologyCollectionDate.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpPathologyCollectionDate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpPathologyCollectionDate.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpPathologyCollectionDate.Name = "LabelSpPathologyCollectionDate"
        Me.LabelSpPathologyCollectionDate.Text = "Specimen collection date"
        Me.LabelSpPathologyCollectionDate.TabIndex = 8
        '
        'SpPathologyCollectionDate
        '
        Me.SpPathologyCollectionDate.Name = "SpPathologyCollectionDate"
        Me.SpPathologyCollectionDate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpPathologyCollectionDate.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpPathologyCollectionDate.Size = New System.Drawing.Size(500, 28)
        Me.SpPathologyCollectionDate.TabIndex = 9
        Me.SpPathologyCollectionDate.EditValue = Nothing
        Me.SpPathologyCollectionDate.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpPathologyCollectionDate.Properties.Appearance.Options.UseFont = True
        Me.SpPathologyCollectionDate.Properties.NullText = ""
        Me.SpPathologyCollectionDate.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.[True]
        Me.SpPathologyCollectionDate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Right)})
        Me.SpPathologyCollectionDate.Properties.Buttons(1).ToolTip = "Clear value"
        Me.SpPathologyCollectionDate.Properties.Mask.EditMask = "yyyy-MM-dd"
        Me.SpPathologyCollectionDate.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.SpPathologyCollectionDate.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        '
        'SpecialtyLayout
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
        Me.GroupTitle1.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.GroupTitle1.Appearance.Options.UseTextOptions = True
        Me.GroupTitle1.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.GroupTitle1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupTitle1.Margin = New System.Windows.Forms.Padding(6, 8, 6, 8)
        Me.GroupTitle1.Name = "GroupTitle1"
        Me.GroupTitle1.Text = "Specimen handling and clinical context"
        '
        'GroupLayout1
        '
        Me.GroupLayout1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        Me.GroupLayout1.Controls.Add(Me.LabelSpPathologyContainerCount, 0, 1)
        Me.GroupLayout1.Controls.Add(Me.SpPathologyContainerCount, 0, 2)
        Me.LabelSpPathologyContainerCount.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpPathologyContainerCount.Appearance.Options.UseFont = True
        Me.LabelSpPathologyContainerCount.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LabelSpPathologyContainerCount.Appearance.Options.UseTextOptions = True
        Me.LabelSpPathologyContainerCount.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpPathologyContainerCount.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpPathologyContainerCount.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpPathologyContainerCount.Name = "LabelSpPathologyContainerCount"
        Me.LabelSpPathologyContainerCount.Text = "Number of specimen containers"
        Me.LabelSpPathologyContainerCount.TabIndex = 0
        '
        'SpPathologyContainerCount
        '
        Me.SpPathologyContainerCount.Name = "SpPathologyContainerCount"
        Me.SpPathologyContainerCount.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpPathologyContainerCount.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpPathologyContainerCount.Size = New System.Drawing.Size(500, 28)
        Me.SpPathologyContainerCount.TabIndex = 1
        Me.SpPathologyContainerCount.EditValue = Nothing
        Me.SpPathologyContainerCount.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpPathologyContainerCount.Properties.Appearance.Options.UseFont = True
        Me.SpPathologyContainerCount.Properties.NullText = ""
        Me.SpPathologyContainerCount.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.[True]
        Me.SpPathologyContainerCount.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Right)})
        Me.SpPathologyContainerCount.Properties.Buttons(1).ToolTip = "Clear value"
        Me.SpPathologyContainerCount.Properties.IsFloatValue = False
        Me.SpPathologyContainerCount.Properties.Mask.EditMask = "0"
        Me.SpPathologyContainerCount.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.SpPathologyContainerCount.Properties.MinValue = Decimal.Zero
        Me.SpPathologyContainerCount.Properties.MaxValue = New Decimal(New Integer() {-1, -1, -1, 0})
        '
        'GroupLayout1
        '
        Me.GroupLayout1.Controls.Add(Me.LabelSpPathologyHandlingDetails, 1, 1)
        Me.GroupLayout1.Controls.Add(Me.SpPathologyHandlingDetails, 1, 2)
        Me.LabelSpPathologyHandlingDetails.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpPathologyHandlingDetails.Appearance.Options.UseFont = True
        Me.LabelSpPathologyHandlingDetails.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LabelSpPathologyHandlingDetails.Appearance.Options.UseTextOptions = True
        Me.LabelSpPathologyHandlingDetails.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpPathologyHandlingDetails.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpPathologyHandlingDetails.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpPathologyHandlingDetails.Name = "LabelSpPathologyHandlingDetails"
        Me.LabelSpPathologyHandlingDetails.Text = "Fixation / transport / handling details"
        Me.LabelSpPathologyHandlingDetails.TabIndex = 2
        '
        'SpPathologyHandlingDetails
        '
        Me.SpPathologyHandlingDetails.Name = "SpPathologyHandlingDetails"
        Me.SpPathologyHandlingDetails.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpPathologyHandlingDetails.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpPathologyHandlingDetails.Size = New System.Drawing.Size(500, 60)
        Me.SpPathologyHandlingDetails.TabIndex = 3
        Me.SpPathologyHandlingDetails.EditValue = Nothing
        Me.SpPathologyHandlingDetails.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpPathologyHandlingDetails.Properties.Appearance.Options.UseFont = True
        Me.SpPathologyHandlingDetails.Properties.NullText = ""
        Me.SpPathologyHandlingDetails.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.[True]
        '
        'GroupLayout1
        '
        Me.GroupLayout1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        Me.GroupLayout1.Controls.Add(Me.LabelSpPathologyClinicalQuestion, 0, 3)
        Me.GroupLayout1.Controls.Add(Me.SpPathologyClinicalQuestion, 0, 4)
        Me.LabelSpPathologyClinicalQuestion.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpPathologyClinicalQuestion.Appearance.Options.UseFont = True
        Me.LabelSpPathologyClinicalQuestion.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LabelSpPathologyClinicalQuestion.Appearance.Options.UseTextOptions = True
        Me.LabelSpPathologyClinicalQuestion.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpPathologyClinicalQuestion.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpPathologyClinicalQuestion.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpPathologyClinicalQuestion.Name = "LabelSpPathologyClinicalQuestion"
        Me.LabelSpPathologyClinicalQuestion.Text = "Clinical question for pathology"
        Me.LabelSpPathologyClinicalQuestion.TabIndex = 4
        '
        'SpPathologyClinicalQuestion
        '
        Me.SpPathologyClinicalQuestion.Name = "SpPathologyClinicalQuestion"
        Me.SpPathologyClinicalQuestion.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpPathologyClinicalQuestion.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpPathologyClinicalQuestion.Size = New System.Drawing.Size(500, 60)
        Me.SpPathologyClinicalQuestion.TabIndex = 5
        Me.SpPathologyClinicalQuestion.EditValue = Nothing
        Me.SpPathologyClinicalQuestion.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpPathologyClinicalQuestion.Properties.Appearance.Options.UseFont = True
        Me.SpPathologyClinicalQuestion.Properties.NullText = ""
        Me.SpPathologyClinicalQuestion.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.[True]
        '
        'GroupLayout1
        '
        Me.GroupLayout1.Controls.Add(Me.LabelSpPathologyPreviousPathology, 1, 3)
        Me.GroupLayout1.Controls.Add(Me.SpPathologyPreviousPathology, 1, 4)
        Me.LabelSpPathologyPreviousPathology.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpPathologyPreviousPathology.Appearance.Options.UseFont = True
        Me.LabelSpPathologyPreviousPathology.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LabelSpPathologyPreviousPathology.Appearance.Options.UseTextOptions = True
        Me.LabelSpPathologyPreviousPathology.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpPathologyPreviousPathology.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpPathologyPreviousPathology.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpPathologyPreviousPathology.Name = "LabelSpPathologyPreviousPathology"
        Me.LabelSpPathologyPreviousPathology.Text = "Previous pathology / comparison"
        Me.LabelSpPathologyPreviousPathology.TabIndex = 6
        '
        'SpPathologyPreviousPathology
        '
        Me.SpPathologyPreviousPathology.Name = "SpPathologyPreviousPathology"
        Me.SpPathologyPreviousPathology.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpPathologyPreviousPathology.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpPathologyPreviousPathology.Size = New System.Drawing.Size(500, 60)
        Me.SpPathologyPreviousPathology.TabIndex = 7
        Me.SpPathologyPreviousPathology.EditValue = Nothing
        Me.SpPathologyPreviousPathology.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpPathologyPreviousPathology.Properties.Appearance.Options.UseFont = True
        Me.SpPathologyPreviousPathology.Properties.NullText = ""
        Me.SpPathologyPreviousPathology.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.[True]
        '
        'GroupLayout1
        '
        Me.GroupLayout1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 36.0!))
        Me.GroupLayout1.Controls.Add(Me.LabelSpPathologySpecimenAdequacy, 0, 5)
        Me.GroupLayout1.Controls.Add(Me.SpPathologySpecimenAdequacy, 0, 6)
        Me.GroupLayout1.SetColumnSpan(Me.LabelSpPathologySpecimenAdequacy, 2)
        Me.GroupLayout1.SetColumnSpan(Me.SpPathologySpecimenAdequacy, 2)
        Me.LabelSpPathologySpecimenAdequacy.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpPathologySpecimenAdequacy.Appearance.Options.UseFont = True
        Me.LabelSpPathologySpecimenAdequacy.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LabelSpPathologySpecimenAdequacy.Appearance.Options.UseTextOptions = True
        Me.LabelSpPathologySpecimenAdequacy.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpPathologySpecimenAdequacy.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpPathologySpecimenAdequacy.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpPathologySpecimenAdequacy.Name = "LabelSpPathologySpecimenAdequacy"
        Me.LabelSpPathologySpecimenAdequacy.Text = "Specimen adequacy recorded by reviewer"
        Me.LabelSpPathologySpecimenAdequacy.TabIndex = 8
        '
        'SpPathologySpecimenAdequacy
        '
        Me.SpPathologySpecimenAdequacy.Name = "SpPathologySpecimenAdequacy"
        Me.SpPathologySpecimenAdequacy.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpPathologySpecimenAdequacy.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpPathologySpecimenAdequacy.Size = New System.Drawing.Size(500, 28)
        Me.SpPathologySpecimenAdequacy.TabIndex = 9
        Me.SpPathologySpecimenAdequacy.EditValue = Nothing
        Me.SpPathologySpecimenAdequacy.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpPathologySpecimenAdequacy.Properties.Appearance.Options.UseFont = True
        Me.SpPathologySpecimenAdequacy.Properties.NullText = ""
        Me.SpPathologySpecimenAdequacy.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.[True]
        Me.SpPathologySpecimenAdequacy.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Right)})
        Me.SpPathologySpecimenAdequacy.Properties.Buttons(1).ToolTip = "Clear value"
        Me.SpPathologySpecimenAdequacy.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.SpPathologySpecimenAdequacy.Properties.Items.AddRange(New Object() {"Adequate", "Limited", "Unsatisfactory", "Not assessed"})
        '
        'SpecialtyLayout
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
        Me.GroupLayout2.RowCount = 5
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
        Me.GroupTitle2.Text = "Description and interpretation"
        '
        'GroupLayout2
        '
        Me.GroupLayout2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        Me.GroupLayout2.Controls.Add(Me.LabelSpPathologyGrossDescription, 0, 1)
        Me.GroupLayout2.Controls.Add(Me.SpPathologyGrossDescription, 0, 2)
        Me.LabelSpPathologyGrossDescription.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpPathologyGrossDescription.Appearance.Options.UseFont = True
        Me.LabelSpPathologyGrossDescription.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LabelSpPathologyGrossDescription.Appearance.Options.UseTextOptions = True
        Me.LabelSpPathologyGrossDescription.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpPathologyGrossDescription.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpPathologyGrossDescription.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpPathologyGrossDescription.Name = "LabelSpPathologyGrossDescription"
        Me.LabelSpPathologyGrossDescription.Text = "Gross specimen description"
        Me.LabelSpPathologyGrossDescription.TabIndex = 0
        '
        'SpPathologyGrossDescription
        '
        Me.SpPathologyGrossDescription.Name = "SpPathologyGrossDescription"
        Me.SpPathologyGrossDescription.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpPathologyGrossDescription.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpPathologyGrossDescription.Size = New System.Drawing.Size(500, 60)
        Me.SpPathologyGrossDescription.TabIndex = 1
        Me.SpPathologyGrossDescription.EditValue = Nothing
        Me.SpPathologyGrossDescription.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpPathologyGrossDescription.Properties.Appearance.Options.UseFont = True
        Me.SpPathologyGrossDescription.Properties.NullText = ""
        Me.SpPathologyGrossDescription.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.[True]
        '
        'GroupLayout2
        '
        Me.GroupLayout2.Controls.Add(Me.LabelSpPathologyMicroscopy, 1, 1)
        Me.GroupLayout2.Controls.Add(Me.SpPathologyMicroscopy, 1, 2)
        Me.LabelSpPathologyMicroscopy.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpPathologyMicroscopy.Appearance.Options.UseFont = True
        Me.LabelSpPathologyMicroscopy.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LabelSpPathologyMicroscopy.Appearance.Options.UseTextOptions = True
        Me.LabelSpPathologyMicroscopy.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpPathologyMicroscopy.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpPathologyMicroscopy.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpPathologyMicroscopy.Name = "LabelSpPathologyMicroscopy"
        Me.LabelSpPathologyMicroscopy.Text = "Microscopic findings"
        Me.LabelSpPathologyMicroscopy.TabIndex = 2
        '
        'SpPathologyMicroscopy
        '
        Me.SpPathologyMicroscopy.Name = "SpPathologyMicroscopy"
        Me.SpPathologyMicroscopy.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpPathologyMicroscopy.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpPathologyMicroscopy.Size = New System.Drawing.Size(500, 60)
        Me.SpPathologyMicroscopy.TabIndex = 3
        Me.SpPathologyMicroscopy.EditValue = Nothing
        Me.SpPathologyMicroscopy.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpPathologyMicroscopy.Properties.Appearance.Options.UseFont = True
        Me.SpPathologyMicroscopy.Properties.NullText = ""
        Me.SpPathologyMicroscopy.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.[True]
        '
        'GroupLayout2
        '
        Me.GroupLayout2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        Me.GroupLayout2.Controls.Add(Me.LabelSpPathologyInterpretation, 0, 3)
        Me.GroupLayout2.Controls.Add(Me.SpPathologyInterpretation, 0, 4)
        Me.LabelSpPathologyInterpretation.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpPathologyInterpretation.Appearance.Options.UseFont = True
        Me.LabelSpPathologyInterpretation.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LabelSpPathologyInterpretation.Appearance.Options.UseTextOptions = True
        Me.LabelSpPathologyInterpretation.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpPathologyInterpretation.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpPathologyInterpretation.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpPathologyInterpretation.Name = "LabelSpPathologyInterpretation"
        Me.LabelSpPathologyInterpretation.Text = "Pathologist interpretation"
        Me.LabelSpPathologyInterpretation.TabIndex = 4
        '
        'SpPathologyInterpretation
        '
        Me.SpPathologyInterpretation.Name = "SpPathologyInterpretation"
        Me.SpPathologyInterpretation.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpPathologyInterpretation.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpPathologyInterpretation.Size = New System.Drawing.Size(500, 60)
        Me.SpPathologyInterpretation.TabIndex = 5
        Me.SpPathologyInterpretation.EditValue = Nothing
        Me.SpPathologyInterpretation.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpPathologyInterpretation.Properties.Appearance.Options.UseFont = True
        Me.SpPathologyInterpretation.Properties.NullText = ""
        Me.SpPathologyInterpretation.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.[True]
        '
        'GroupLayout2
        '
        Me.GroupLayout2.Controls.Add(Me.LabelSpPathologyAdditionalTestsCommunication, 1, 3)
        Me.GroupLayout2.Controls.Add(Me.SpPathologyAdditionalTestsCommunication, 1, 4)
        Me.LabelSpPathologyAdditionalTestsCommunication.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpPathologyAdditionalTestsCommunication.Appearance.Options.UseFont = True
        Me.LabelSpPathologyAdditionalTestsCommunication.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LabelSpPathologyAdditionalTestsCommunication.Appearance.Options.UseTextOptions = True
        Me.LabelSpPathologyAdditionalTestsCommunication.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpPathologyAdditionalTestsCommunication.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpPathologyAdditionalTestsCommunication.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpPathologyAdditionalTestsCommunication.Name = "LabelSpPathologyAdditionalTestsCommunication"
        Me.LabelSpPathologyAdditionalTestsCommunication.Text = "Additional tests / communication / limitations"
        Me.LabelSpPathologyAdditionalTestsCommunication.TabIndex = 6
        '
        'SpPathologyAdditionalTestsCommunication
        '
        Me.SpPathologyAdditionalTestsCommunication.Name = "SpPathologyAdditionalTestsCommunication"
        Me.SpPathologyAdditionalTestsCommunication.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpPathologyAdditionalTestsCommunication.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpPathologyAdditionalTestsCommunication.Size = New System.Drawing.Size(500, 60)
        Me.SpPathologyAdditionalTestsCommunication.TabIndex = 7
        Me.SpPathologyAdditionalTestsCommunication.EditValue = Nothing
        Me.SpPathologyAdditionalTestsCommunication.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpPathologyAdditionalTestsCommunication.Properties.Appearance.Options.UseFont = True
        Me.SpPathologyAdditionalTestsCommunication.Properties.NullText = ""
        Me.SpPathologyAdditionalTestsCommunication.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.[True]
        '
        'UcSpecialtyPathology
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.AutoSize = False
        Me.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.Name = "UcSpecialtyPathology"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Size = New System.Drawing.Size(1100, 620)
        Me.Controls.Add(Me.SpecialtyLayout)
        CType(Me.SpPathologyRequestFocus.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpPathologyAccessionReference.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpPathologySpecimenSite.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpPathologySpecimenType.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpPathologyCollectionDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpPathologyCollectionDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpPathologyContainerCount.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpPathologyHandlingDetails.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpPathologyClinicalQuestion.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpPathologyPreviousPathology.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpPathologySpecimenAdequacy.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpPathologyGrossDescription.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpPathologyMicroscopy.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpPathologyInterpretation.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpPathologyAdditionalTestsCommunication.Properties, System.ComponentModel.ISupportInitialize).EndInit()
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
    Friend WithEvents LabelSpPathologyRequestFocus As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpPathologyRequestFocus As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelSpPathologyAccessionReference As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpPathologyAccessionReference As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpPathologySpecimenSite As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpPathologySpecimenSite As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpPathologySpecimenType As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpPathologySpecimenType As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpPathologyCollectionDate As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpPathologyCollectionDate As DevExpress.XtraEditors.DateEdit
    Friend WithEvents GroupLayout1 As TableLayoutPanel
    Friend WithEvents GroupTitle1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelSpPathologyContainerCount As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpPathologyContainerCount As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents LabelSpPathologyHandlingDetails As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpPathologyHandlingDetails As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpPathologyClinicalQuestion As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpPathologyClinicalQuestion As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpPathologyPreviousPathology As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpPathologyPreviousPathology As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpPathologySpecimenAdequacy As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpPathologySpecimenAdequacy As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents GroupLayout2 As TableLayoutPanel
    Friend WithEvents GroupTitle2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelSpPathologyGrossDescription As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpPathologyGrossDescription As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpPathologyMicroscopy As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpPathologyMicroscopy As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpPathologyInterpretation As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpPathologyInterpretation As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpPathologyAdditionalTestsCommunication As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpPathologyAdditionalTestsCommunication As DevExpress.XtraEditors.MemoEdit

End Class
