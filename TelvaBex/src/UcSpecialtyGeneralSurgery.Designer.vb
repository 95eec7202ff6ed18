<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class UcSpecialtyGeneralSurgery
    Inherits DevExpress.XtraEditors.XtraUserControl

    'UserControl überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.SpecialtyLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.GroupLayout0 = New System.Windows.Forms.TableLayoutPanel()
        Me.GroupTitle0 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelSpGeneralSurgeryPresentationFocus = New DevExpress.XtraEditors.LabelControl()
        Me.SpGeneralSurgeryPresentationFocus = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelSpGeneralSurgerySite = New DevExpress.XtraEditors.LabelControl()
        Me.SpGeneralSurgerySite = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpGeneralSurgeryBowelFunction = New DevExpress.XtraEditors.LabelControl()
        Me.SpGeneralSurgeryBowelFunction = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelSpGeneralSurgeryVomitingDetails = New DevExpress.XtraEditors.LabelControl()
        Me.SpGeneralSurgeryVomitingDetails = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpGeneralSurgeryLumpWoundHistory = New DevExpress.XtraEditors.LabelControl()
        Me.SpGeneralSurgeryLumpWoundHistory = New DevExpress.XtraEditors.MemoEdit()
        Me.GroupLayout1 = New System.Windows.Forms.TableLayoutPanel()
        Me.GroupTitle1 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelSpGeneralSurgeryAbdominalFindings = New DevExpress.XtraEditors.LabelControl()
        Me.SpGeneralSurgeryAbdominalFindings = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpGeneralSurgeryLocalFindings = New DevExpress.XtraEditors.LabelControl()
        Me.SpGeneralSurgeryLocalFindings = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpGeneralSurgeryWoundDrainReview = New DevExpress.XtraEditors.LabelControl()
        Me.SpGeneralSurgeryWoundDrainReview = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpGeneralSurgeryDrainOutputMl = New DevExpress.XtraEditors.LabelControl()
        Me.SpGeneralSurgeryDrainOutputMl = New DevExpress.XtraEditors.SpinEdit()
        Me.LabelSpGeneralSurgeryDrainInterval = New DevExpress.XtraEditors.LabelControl()
        Me.SpGeneralSurgeryDrainInterval = New DevExpress.XtraEditors.MemoEdit()
        Me.GroupLayout2 = New System.Windows.Forms.TableLayoutPanel()
        Me.GroupTitle2 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelSpGeneralSurgeryImagingReview = New DevExpress.XtraEditors.LabelControl()
        Me.SpGeneralSurgeryImagingReview = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpGeneralSurgeryProcedureDiscussion = New DevExpress.XtraEditors.LabelControl()
        Me.SpGeneralSurgeryProcedureDiscussion = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpGeneralSurgeryConsentDiscussion = New DevExpress.XtraEditors.LabelControl()
        Me.SpGeneralSurgeryConsentDiscussion = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpGeneralSurgeryPerioperativeConcerns = New DevExpress.XtraEditors.LabelControl()
        Me.SpGeneralSurgeryPerioperativeConcerns = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelSpGeneralSurgeryReviewDate = New DevExpress.XtraEditors.LabelControl()
        Me.SpGeneralSurgeryReviewDate = New DevExpress.XtraEditors.DateEdit()
        CType(Me.SpGeneralSurgeryPresentationFocus.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpGeneralSurgerySite.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpGeneralSurgeryBowelFunction.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpGeneralSurgeryVomitingDetails.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpGeneralSurgeryLumpWoundHistory.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpGeneralSurgeryAbdominalFindings.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpGeneralSurgeryLocalFindings.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpGeneralSurgeryWoundDrainReview.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpGeneralSurgeryDrainOutputMl.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpGeneralSurgeryDrainInterval.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpGeneralSurgeryImagingReview.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpGeneralSurgeryProcedureDiscussion.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpGeneralSurgeryConsentDiscussion.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpGeneralSurgeryPerioperativeConcerns.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpGeneralSurgeryReviewDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpGeneralSurgeryReviewDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.GroupTitle0.Text = "General surgery - Surgical presentation"
        Me.GroupLayout0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        Me.GroupLayout0.Controls.Add(Me.LabelSpGeneralSurgeryPresentationFocus, 0, 1)
        Me.GroupLayout0.Controls.Add(Me.SpGeneralSurgeryPresentationFocus, 0, 2)
        '
        'LabelSpGeneralSurgeryPresentationFocus
        '
        Me.LabelSpGeneralSurgeryPresentationFocus.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpGeneralSurgeryPresentationFocus.Appearance.Options.UseFont = True
        Me.LabelSpGeneralSurgeryPresentationFocus.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpGeneralSurgeryPresentationFocus.Appearance.Options.UseTextOptions = True
        Me.LabelSpGeneralSurgeryPresentationFocus.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpGeneralSurgeryPresentationFocus.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpGeneralSurgeryPresentationFocus.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpGeneralSurgeryPresentationFocus.Name = "LabelSpGeneralSurgeryPresentationFocus"
        Me.LabelSpGeneralSurgeryPresentationFocus.Text = "Surgical presentation focus"
        Me.LabelSpGeneralSurgeryPresentationFocus.TabIndex = 0
        '
        'SpGeneralSurgeryPresentationFocus
        '
        Me.SpGeneralSurgeryPresentationFocus.Name = "SpGeneralSurgeryPresentationFocus"
        Me.SpGeneralSurgeryPresentationFocus.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpGeneralSurgeryPresentationFocus.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpGeneralSurgeryPresentationFocus.Size = New System.Drawing.Size(500, 28)
        Me.SpGeneralSurgeryPresentationFocus.TabIndex = 1
        Me.SpGeneralSurgeryPresentationFocus.EditValue = Nothing
        Me.SpGeneralSurgeryPresentationFocus.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpGeneralSurgeryPresentationFocus.Properties.Appearance.Options.UseFont = True
        Me.SpGeneralSurgeryPresentationFocus.Properties.NullText = ""
        Me.SpGeneralSurgeryPresentationFocus.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.SpGeneralSurgeryPresentationFocus.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear)})
        Me.SpGeneralSurgeryPresentationFocus.Properties.Buttons(1).ToolTip = "Clear value"
        Me.SpGeneralSurgeryPresentationFocus.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.SpGeneralSurgeryPresentationFocus.Properties.Items.AddRange(New Object() {"Abdominal", "Hernia", "Breast", "Soft tissue", "Postoperative", "Other"})
        Me.GroupLayout0.Controls.Add(Me.LabelSpGeneralSurgerySite, 1, 1)
        Me.GroupLayout0.Controls.Add(Me.SpGeneralSurgerySite, 1, 2)
        '
        'LabelSpGeneralSurgerySite
        '
        Me.LabelSpGeneralSurgerySite.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpGeneralSurgerySite.Appearance.Options.UseFont = True
        Me.LabelSpGeneralSurgerySite.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpGeneralSurgerySite.Appearance.Options.UseTextOptions = True
        Me.LabelSpGeneralSurgerySite.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpGeneralSurgerySite.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpGeneralSurgerySite.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpGeneralSurgerySite.Name = "LabelSpGeneralSurgerySite"
        Me.LabelSpGeneralSurgerySite.Text = "Surgical site / side"
        Me.LabelSpGeneralSurgerySite.TabIndex = 2
        '
        'SpGeneralSurgerySite
        '
        Me.SpGeneralSurgerySite.Name = "SpGeneralSurgerySite"
        Me.SpGeneralSurgerySite.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpGeneralSurgerySite.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpGeneralSurgerySite.Size = New System.Drawing.Size(500, 60)
        Me.SpGeneralSurgerySite.TabIndex = 3
        Me.SpGeneralSurgerySite.EditValue = Nothing
        Me.SpGeneralSurgerySite.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpGeneralSurgerySite.Properties.Appearance.Options.UseFont = True
        Me.SpGeneralSurgerySite.Properties.NullText = ""
        Me.SpGeneralSurgerySite.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.GroupLayout0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        Me.GroupLayout0.Controls.Add(Me.LabelSpGeneralSurgeryBowelFunction, 0, 3)
        Me.GroupLayout0.Controls.Add(Me.SpGeneralSurgeryBowelFunction, 0, 4)
        '
        'LabelSpGeneralSurgeryBowelFunction
        '
        Me.LabelSpGeneralSurgeryBowelFunction.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpGeneralSurgeryBowelFunction.Appearance.Options.UseFont = True
        Me.LabelSpGeneralSurgeryBowelFunction.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpGeneralSurgeryBowelFunction.Appearance.Options.UseTextOptions = True
        Me.LabelSpGeneralSurgeryBowelFunction.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpGeneralSurgeryBowelFunction.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpGeneralSurgeryBowelFunction.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpGeneralSurgeryBowelFunction.Name = "LabelSpGeneralSurgeryBowelFunction"
        Me.LabelSpGeneralSurgeryBowelFunction.Text = "Bowel function"
        Me.LabelSpGeneralSurgeryBowelFunction.TabIndex = 4
        '
        'SpGeneralSurgeryBowelFunction
        '
        Me.SpGeneralSurgeryBowelFunction.Name = "SpGeneralSurgeryBowelFunction"
        Me.SpGeneralSurgeryBowelFunction.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpGeneralSurgeryBowelFunction.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpGeneralSurgeryBowelFunction.Size = New System.Drawing.Size(500, 28)
        Me.SpGeneralSurgeryBowelFunction.TabIndex = 5
        Me.SpGeneralSurgeryBowelFunction.EditValue = Nothing
        Me.SpGeneralSurgeryBowelFunction.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpGeneralSurgeryBowelFunction.Properties.Appearance.Options.UseFont = True
        Me.SpGeneralSurgeryBowelFunction.Properties.NullText = ""
        Me.SpGeneralSurgeryBowelFunction.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.SpGeneralSurgeryBowelFunction.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear)})
        Me.SpGeneralSurgeryBowelFunction.Properties.Buttons(1).ToolTip = "Clear value"
        Me.SpGeneralSurgeryBowelFunction.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.SpGeneralSurgeryBowelFunction.Properties.Items.AddRange(New Object() {"Usual pattern", "Constipation", "Diarrhea", "No stool or flatus", "Other"})
        Me.GroupLayout0.Controls.Add(Me.LabelSpGeneralSurgeryVomitingDetails, 1, 3)
        Me.GroupLayout0.Controls.Add(Me.SpGeneralSurgeryVomitingDetails, 1, 4)
        '
        'LabelSpGeneralSurgeryVomitingDetails
        '
        Me.LabelSpGeneralSurgeryVomitingDetails.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpGeneralSurgeryVomitingDetails.Appearance.Options.UseFont = True
        Me.LabelSpGeneralSurgeryVomitingDetails.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpGeneralSurgeryVomitingDetails.Appearance.Options.UseTextOptions = True
        Me.LabelSpGeneralSurgeryVomitingDetails.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpGeneralSurgeryVomitingDetails.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpGeneralSurgeryVomitingDetails.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpGeneralSurgeryVomitingDetails.Name = "LabelSpGeneralSurgeryVomitingDetails"
        Me.LabelSpGeneralSurgeryVomitingDetails.Text = "Vomiting / obstruction symptoms"
        Me.LabelSpGeneralSurgeryVomitingDetails.TabIndex = 6
        '
        'SpGeneralSurgeryVomitingDetails
        '
        Me.SpGeneralSurgeryVomitingDetails.Name = "SpGeneralSurgeryVomitingDetails"
        Me.SpGeneralSurgeryVomitingDetails.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpGeneralSurgeryVomitingDetails.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpGeneralSurgeryVomitingDetails.Size = New System.Drawing.Size(500, 60)
        Me.SpGeneralSurgeryVomitingDetails.TabIndex = 7
        Me.SpGeneralSurgeryVomitingDetails.EditValue = Nothing
        Me.SpGeneralSurgeryVomitingDetails.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpGeneralSurgeryVomitingDetails.Properties.Appearance.Options.UseFont = True
        Me.SpGeneralSurgeryVomitingDetails.Properties.NullText = ""
        Me.SpGeneralSurgeryVomitingDetails.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.GroupLayout0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        Me.GroupLayout0.Controls.Add(Me.LabelSpGeneralSurgeryLumpWoundHistory, 0, 5)
        Me.GroupLayout0.Controls.Add(Me.SpGeneralSurgeryLumpWoundHistory, 0, 6)
        Me.GroupLayout0.SetColumnSpan(Me.LabelSpGeneralSurgeryLumpWoundHistory, 2)
        Me.GroupLayout0.SetColumnSpan(Me.SpGeneralSurgeryLumpWoundHistory, 2)
        '
        'LabelSpGeneralSurgeryLumpWoundHistory
        '
        Me.LabelSpGeneralSurgeryLumpWoundHistory.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpGeneralSurgeryLumpWoundHistory.Appearance.Options.UseFont = True
        Me.LabelSpGeneralSurgeryLumpWoundHistory.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpGeneralSurgeryLumpWoundHistory.Appearance.Options.UseTextOptions = True
        Me.LabelSpGeneralSurgeryLumpWoundHistory.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpGeneralSurgeryLumpWoundHistory.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpGeneralSurgeryLumpWoundHistory.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpGeneralSurgeryLumpWoundHistory.Name = "LabelSpGeneralSurgeryLumpWoundHistory"
        Me.LabelSpGeneralSurgeryLumpWoundHistory.Text = "Lump or wound history"
        Me.LabelSpGeneralSurgeryLumpWoundHistory.TabIndex = 8
        '
        'SpGeneralSurgeryLumpWoundHistory
        '
        Me.SpGeneralSurgeryLumpWoundHistory.Name = "SpGeneralSurgeryLumpWoundHistory"
        Me.SpGeneralSurgeryLumpWoundHistory.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpGeneralSurgeryLumpWoundHistory.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpGeneralSurgeryLumpWoundHistory.Size = New System.Drawing.Size(500, 60)
        Me.SpGeneralSurgeryLumpWoundHistory.TabIndex = 9
        Me.SpGeneralSurgeryLumpWoundHistory.EditValue = Nothing
        Me.SpGeneralSurgeryLumpWoundHistory.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpGeneralSurgeryLumpWoundHistory.Properties.Appearance.Options.UseFont = True
        Me.SpGeneralSurgeryLumpWoundHistory.Properties.NullText = ""
        Me.SpGeneralSurgeryLumpWoundHistory.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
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
        Me.GroupTitle1.Text = "Examination and investigation"
        Me.GroupLayout1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        Me.GroupLayout1.Controls.Add(Me.LabelSpGeneralSurgeryAbdominalFindings, 0, 1)
        Me.GroupLayout1.Controls.Add(Me.SpGeneralSurgeryAbdominalFindings, 0, 2)
        '
        'LabelSpGeneralSurgeryAbdominalFindings
        '
        Me.LabelSpGeneralSurgeryAbdominalFindings.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpGeneralSurgeryAbdominalFindings.Appearance.Options.UseFont = True
        Me.LabelSpGeneralSurgeryAbdominalFindings.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpGeneralSurgeryAbdominalFindings.Appearance.Options.UseTextOptions = True
        Me.LabelSpGeneralSurgeryAbdominalFindings.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpGeneralSurgeryAbdominalFindings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpGeneralSurgeryAbdominalFindings.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpGeneralSurgeryAbdominalFindings.Name = "LabelSpGeneralSurgeryAbdominalFindings"
        Me.LabelSpGeneralSurgeryAbdominalFindings.Text = "Abdominal examination details"
        Me.LabelSpGeneralSurgeryAbdominalFindings.TabIndex = 0
        '
        'SpGeneralSurgeryAbdominalFindings
        '
        Me.SpGeneralSurgeryAbdominalFindings.Name = "SpGeneralSurgeryAbdominalFindings"
        Me.SpGeneralSurgeryAbdominalFindings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpGeneralSurgeryAbdominalFindings.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpGeneralSurgeryAbdominalFindings.Size = New System.Drawing.Size(500, 60)
        Me.SpGeneralSurgeryAbdominalFindings.TabIndex = 1
        Me.SpGeneralSurgeryAbdominalFindings.EditValue = Nothing
        Me.SpGeneralSurgeryAbdominalFindings.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpGeneralSurgeryAbdominalFindings.Properties.Appearance.Options.UseFont = True
        Me.SpGeneralSurgeryAbdominalFindings.Properties.NullText = ""
        Me.SpGeneralSurgeryAbdominalFindings.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.GroupLayout1.Controls.Add(Me.LabelSpGeneralSurgeryLocalFindings, 1, 1)
        Me.GroupLayout1.Controls.Add(Me.SpGeneralSurgeryLocalFindings, 1, 2)
        '
        'LabelSpGeneralSurgeryLocalFindings
        '
        Me.LabelSpGeneralSurgeryLocalFindings.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpGeneralSurgeryLocalFindings.Appearance.Options.UseFont = True
        Me.LabelSpGeneralSurgeryLocalFindings.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpGeneralSurgeryLocalFindings.Appearance.Options.UseTextOptions = True
        Me.LabelSpGeneralSurgeryLocalFindings.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpGeneralSurgeryLocalFindings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpGeneralSurgeryLocalFindings.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpGeneralSurgeryLocalFindings.Name = "LabelSpGeneralSurgeryLocalFindings"
        Me.LabelSpGeneralSurgeryLocalFindings.Text = "Local surgical examination"
        Me.LabelSpGeneralSurgeryLocalFindings.TabIndex = 2
        '
        'SpGeneralSurgeryLocalFindings
        '
        Me.SpGeneralSurgeryLocalFindings.Name = "SpGeneralSurgeryLocalFindings"
        Me.SpGeneralSurgeryLocalFindings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpGeneralSurgeryLocalFindings.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpGeneralSurgeryLocalFindings.Size = New System.Drawing.Size(500, 60)
        Me.SpGeneralSurgeryLocalFindings.TabIndex = 3
        Me.SpGeneralSurgeryLocalFindings.EditValue = Nothing
        Me.SpGeneralSurgeryLocalFindings.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpGeneralSurgeryLocalFindings.Properties.Appearance.Options.UseFont = True
        Me.SpGeneralSurgeryLocalFindings.Properties.NullText = ""
        Me.SpGeneralSurgeryLocalFindings.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.GroupLayout1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        Me.GroupLayout1.Controls.Add(Me.LabelSpGeneralSurgeryWoundDrainReview, 0, 3)
        Me.GroupLayout1.Controls.Add(Me.SpGeneralSurgeryWoundDrainReview, 0, 4)
        '
        'LabelSpGeneralSurgeryWoundDrainReview
        '
        Me.LabelSpGeneralSurgeryWoundDrainReview.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpGeneralSurgeryWoundDrainReview.Appearance.Options.UseFont = True
        Me.LabelSpGeneralSurgeryWoundDrainReview.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpGeneralSurgeryWoundDrainReview.Appearance.Options.UseTextOptions = True
        Me.LabelSpGeneralSurgeryWoundDrainReview.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpGeneralSurgeryWoundDrainReview.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpGeneralSurgeryWoundDrainReview.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpGeneralSurgeryWoundDrainReview.Name = "LabelSpGeneralSurgeryWoundDrainReview"
        Me.LabelSpGeneralSurgeryWoundDrainReview.Text = "Wound / drain assessment"
        Me.LabelSpGeneralSurgeryWoundDrainReview.TabIndex = 4
        '
        'SpGeneralSurgeryWoundDrainReview
        '
        Me.SpGeneralSurgeryWoundDrainReview.Name = "SpGeneralSurgeryWoundDrainReview"
        Me.SpGeneralSurgeryWoundDrainReview.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpGeneralSurgeryWoundDrainReview.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpGeneralSurgeryWoundDrainReview.Size = New System.Drawing.Size(500, 60)
        Me.SpGeneralSurgeryWoundDrainReview.TabIndex = 5
        Me.SpGeneralSurgeryWoundDrainReview.EditValue = Nothing
        Me.SpGeneralSurgeryWoundDrainReview.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpGeneralSurgeryWoundDrainReview.Properties.Appearance.Options.UseFont = True
        Me.SpGeneralSurgeryWoundDrainReview.Properties.NullText = ""
        Me.SpGeneralSurgeryWoundDrainReview.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.GroupLayout1.Controls.Add(Me.LabelSpGeneralSurgeryDrainOutputMl, 1, 3)
        Me.GroupLayout1.Controls.Add(Me.SpGeneralSurgeryDrainOutputMl, 1, 4)
        '
        'LabelSpGeneralSurgeryDrainOutputMl
        '
        Me.LabelSpGeneralSurgeryDrainOutputMl.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpGeneralSurgeryDrainOutputMl.Appearance.Options.UseFont = True
        Me.LabelSpGeneralSurgeryDrainOutputMl.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpGeneralSurgeryDrainOutputMl.Appearance.Options.UseTextOptions = True
        Me.LabelSpGeneralSurgeryDrainOutputMl.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpGeneralSurgeryDrainOutputMl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpGeneralSurgeryDrainOutputMl.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpGeneralSurgeryDrainOutputMl.Name = "LabelSpGeneralSurgeryDrainOutputMl"
        Me.LabelSpGeneralSurgeryDrainOutputMl.Text = "Drain output during recorded interval (mL)"
        Me.LabelSpGeneralSurgeryDrainOutputMl.TabIndex = 6
        '
        'SpGeneralSurgeryDrainOutputMl
        '
        Me.SpGeneralSurgeryDrainOutputMl.Name = "SpGeneralSurgeryDrainOutputMl"
        Me.SpGeneralSurgeryDrainOutputMl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpGeneralSurgeryDrainOutputMl.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpGeneralSurgeryDrainOutputMl.Size = New System.Drawing.Size(500, 28)
        Me.SpGeneralSurgeryDrainOutputMl.TabIndex = 7
        Me.SpGeneralSurgeryDrainOutputMl.EditValue = Nothing
        Me.SpGeneralSurgeryDrainOutputMl.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpGeneralSurgeryDrainOutputMl.Properties.Appearance.Options.UseFont = True
        Me.SpGeneralSurgeryDrainOutputMl.Properties.NullText = ""
        Me.SpGeneralSurgeryDrainOutputMl.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.SpGeneralSurgeryDrainOutputMl.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear)})
        Me.SpGeneralSurgeryDrainOutputMl.Properties.Buttons(1).ToolTip = "Clear value"
        Me.SpGeneralSurgeryDrainOutputMl.Properties.IsFloatValue = True
        Me.SpGeneralSurgeryDrainOutputMl.Properties.Mask.EditMask = "0.##"
        Me.SpGeneralSurgeryDrainOutputMl.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.SpGeneralSurgeryDrainOutputMl.Properties.MinValue = 0D
        Me.SpGeneralSurgeryDrainOutputMl.Properties.MaxValue = Decimal.MaxValue
        Me.GroupLayout1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        Me.GroupLayout1.Controls.Add(Me.LabelSpGeneralSurgeryDrainInterval, 0, 5)
        Me.GroupLayout1.Controls.Add(Me.SpGeneralSurgeryDrainInterval, 0, 6)
        Me.GroupLayout1.SetColumnSpan(Me.LabelSpGeneralSurgeryDrainInterval, 2)
        Me.GroupLayout1.SetColumnSpan(Me.SpGeneralSurgeryDrainInterval, 2)
        '
        'LabelSpGeneralSurgeryDrainInterval
        '
        Me.LabelSpGeneralSurgeryDrainInterval.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpGeneralSurgeryDrainInterval.Appearance.Options.UseFont = True
        Me.LabelSpGeneralSurgeryDrainInterval.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpGeneralSurgeryDrainInterval.Appearance.Options.UseTextOptions = True
        Me.LabelSpGeneralSurgeryDrainInterval.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpGeneralSurgeryDrainInterval.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpGeneralSurgeryDrainInterval.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpGeneralSurgeryDrainInterval.Name = "LabelSpGeneralSurgeryDrainInterval"
        Me.LabelSpGeneralSurgeryDrainInterval.Text = "Drain measurement interval"
        Me.LabelSpGeneralSurgeryDrainInterval.TabIndex = 8
        '
        'SpGeneralSurgeryDrainInterval
        '
        Me.SpGeneralSurgeryDrainInterval.Name = "SpGeneralSurgeryDrainInterval"
        Me.SpGeneralSurgeryDrainInterval.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpGeneralSurgeryDrainInterval.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpGeneralSurgeryDrainInterval.Size = New System.Drawing.Size(500, 60)
        Me.SpGeneralSurgeryDrainInterval.TabIndex = 9
        Me.SpGeneralSurgeryDrainInterval.EditValue = Nothing
        Me.SpGeneralSurgeryDrainInterval.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpGeneralSurgeryDrainInterval.Properties.Appearance.Options.UseFont = True
        Me.SpGeneralSurgeryDrainInterval.Properties.NullText = ""
        Me.SpGeneralSurgeryDrainInterval.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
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
        Me.GroupTitle2.Text = "Procedure and review"
        Me.GroupLayout2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        Me.GroupLayout2.Controls.Add(Me.LabelSpGeneralSurgeryImagingReview, 0, 1)
        Me.GroupLayout2.Controls.Add(Me.SpGeneralSurgeryImagingReview, 0, 2)
        '
        'LabelSpGeneralSurgeryImagingReview
        '
        Me.LabelSpGeneralSurgeryImagingReview.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpGeneralSurgeryImagingReview.Appearance.Options.UseFont = True
        Me.LabelSpGeneralSurgeryImagingReview.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpGeneralSurgeryImagingReview.Appearance.Options.UseTextOptions = True
        Me.LabelSpGeneralSurgeryImagingReview.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpGeneralSurgeryImagingReview.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpGeneralSurgeryImagingReview.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpGeneralSurgeryImagingReview.Name = "LabelSpGeneralSurgeryImagingReview"
        Me.LabelSpGeneralSurgeryImagingReview.Text = "Relevant imaging / laboratory review"
        Me.LabelSpGeneralSurgeryImagingReview.TabIndex = 0
        '
        'SpGeneralSurgeryImagingReview
        '
        Me.SpGeneralSurgeryImagingReview.Name = "SpGeneralSurgeryImagingReview"
        Me.SpGeneralSurgeryImagingReview.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpGeneralSurgeryImagingReview.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpGeneralSurgeryImagingReview.Size = New System.Drawing.Size(500, 60)
        Me.SpGeneralSurgeryImagingReview.TabIndex = 1
        Me.SpGeneralSurgeryImagingReview.EditValue = Nothing
        Me.SpGeneralSurgeryImagingReview.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpGeneralSurgeryImagingReview.Properties.Appearance.Options.UseFont = True
        Me.SpGeneralSurgeryImagingReview.Properties.NullText = ""
        Me.SpGeneralSurgeryImagingReview.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.GroupLayout2.Controls.Add(Me.LabelSpGeneralSurgeryProcedureDiscussion, 1, 1)
        Me.GroupLayout2.Controls.Add(Me.SpGeneralSurgeryProcedureDiscussion, 1, 2)
        '
        'LabelSpGeneralSurgeryProcedureDiscussion
        '
        Me.LabelSpGeneralSurgeryProcedureDiscussion.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpGeneralSurgeryProcedureDiscussion.Appearance.Options.UseFont = True
        Me.LabelSpGeneralSurgeryProcedureDiscussion.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpGeneralSurgeryProcedureDiscussion.Appearance.Options.UseTextOptions = True
        Me.LabelSpGeneralSurgeryProcedureDiscussion.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpGeneralSurgeryProcedureDiscussion.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpGeneralSurgeryProcedureDiscussion.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpGeneralSurgeryProcedureDiscussion.Name = "LabelSpGeneralSurgeryProcedureDiscussion"
        Me.LabelSpGeneralSurgeryProcedureDiscussion.Text = "Proposed procedure and alternatives"
        Me.LabelSpGeneralSurgeryProcedureDiscussion.TabIndex = 2
        '
        'SpGeneralSurgeryProcedureDiscussion
        '
        Me.SpGeneralSurgeryProcedureDiscussion.Name = "SpGeneralSurgeryProcedureDiscussion"
        Me.SpGeneralSurgeryProcedureDiscussion.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpGeneralSurgeryProcedureDiscussion.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpGeneralSurgeryProcedureDiscussion.Size = New System.Drawing.Size(500, 60)
        Me.SpGeneralSurgeryProcedureDiscussion.TabIndex = 3
        Me.SpGeneralSurgeryProcedureDiscussion.EditValue = Nothing
        Me.SpGeneralSurgeryProcedureDiscussion.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpGeneralSurgeryProcedureDiscussion.Properties.Appearance.Options.UseFont = True
        Me.SpGeneralSurgeryProcedureDiscussion.Properties.NullText = ""
        Me.SpGeneralSurgeryProcedureDiscussion.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.GroupLayout2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        Me.GroupLayout2.Controls.Add(Me.LabelSpGeneralSurgeryConsentDiscussion, 0, 3)
        Me.GroupLayout2.Controls.Add(Me.SpGeneralSurgeryConsentDiscussion, 0, 4)
        '
        'LabelSpGeneralSurgeryConsentDiscussion
        '
        Me.LabelSpGeneralSurgeryConsentDiscussion.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpGeneralSurgeryConsentDiscussion.Appearance.Options.UseFont = True
        Me.LabelSpGeneralSurgeryConsentDiscussion.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpGeneralSurgeryConsentDiscussion.Appearance.Options.UseTextOptions = True
        Me.LabelSpGeneralSurgeryConsentDiscussion.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpGeneralSurgeryConsentDiscussion.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpGeneralSurgeryConsentDiscussion.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpGeneralSurgeryConsentDiscussion.Name = "LabelSpGeneralSurgeryConsentDiscussion"
        Me.LabelSpGeneralSurgeryConsentDiscussion.Text = "Consent discussion / record reference"
        Me.LabelSpGeneralSurgeryConsentDiscussion.TabIndex = 4
        '
        'SpGeneralSurgeryConsentDiscussion
        '
        Me.SpGeneralSurgeryConsentDiscussion.Name = "SpGeneralSurgeryConsentDiscussion"
        Me.SpGeneralSurgeryConsentDiscussion.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpGeneralSurgeryConsentDiscussion.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpGeneralSurgeryConsentDiscussion.Size = New System.Drawing.Size(500, 60)
        Me.SpGeneralSurgeryConsentDiscussion.TabIndex = 5
        Me.SpGeneralSurgeryConsentDiscussion.EditValue = Nothing
        Me.SpGeneralSurgeryConsentDiscussion.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpGeneralSurgeryConsentDiscussion.Properties.Appearance.Options.UseFont = True
        Me.SpGeneralSurgeryConsentDiscussion.Properties.NullText = ""
        Me.SpGeneralSurgeryConsentDiscussion.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.GroupLayout2.Controls.Add(Me.LabelSpGeneralSurgeryPerioperativeConcerns, 1, 3)
        Me.GroupLayout2.Controls.Add(Me.SpGeneralSurgeryPerioperativeConcerns, 1, 4)
        '
        'LabelSpGeneralSurgeryPerioperativeConcerns
        '
        Me.LabelSpGeneralSurgeryPerioperativeConcerns.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpGeneralSurgeryPerioperativeConcerns.Appearance.Options.UseFont = True
        Me.LabelSpGeneralSurgeryPerioperativeConcerns.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpGeneralSurgeryPerioperativeConcerns.Appearance.Options.UseTextOptions = True
        Me.LabelSpGeneralSurgeryPerioperativeConcerns.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpGeneralSurgeryPerioperativeConcerns.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpGeneralSurgeryPerioperativeConcerns.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpGeneralSurgeryPerioperativeConcerns.Name = "LabelSpGeneralSurgeryPerioperativeConcerns"
        Me.LabelSpGeneralSurgeryPerioperativeConcerns.Text = "Perioperative concerns and actions"
        Me.LabelSpGeneralSurgeryPerioperativeConcerns.TabIndex = 6
        '
        'SpGeneralSurgeryPerioperativeConcerns
        '
        Me.SpGeneralSurgeryPerioperativeConcerns.Name = "SpGeneralSurgeryPerioperativeConcerns"
        Me.SpGeneralSurgeryPerioperativeConcerns.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpGeneralSurgeryPerioperativeConcerns.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpGeneralSurgeryPerioperativeConcerns.Size = New System.Drawing.Size(500, 60)
        Me.SpGeneralSurgeryPerioperativeConcerns.TabIndex = 7
        Me.SpGeneralSurgeryPerioperativeConcerns.EditValue = Nothing
        Me.SpGeneralSurgeryPerioperativeConcerns.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpGeneralSurgeryPerioperativeConcerns.Properties.Appearance.Options.UseFont = True
        Me.SpGeneralSurgeryPerioperativeConcerns.Properties.NullText = ""
        Me.SpGeneralSurgeryPerioperativeConcerns.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.GroupLayout2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GroupLayout2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 36.0!))
        Me.GroupLayout2.Controls.Add(Me.LabelSpGeneralSurgeryReviewDate, 0, 5)
        Me.GroupLayout2.Controls.Add(Me.SpGeneralSurgeryReviewDate, 0, 6)
        Me.GroupLayout2.SetColumnSpan(Me.LabelSpGeneralSurgeryReviewDate, 2)
        Me.GroupLayout2.SetColumnSpan(Me.SpGeneralSurgeryReviewDate, 2)
        '
        'LabelSpGeneralSurgeryReviewDate
        '
        Me.LabelSpGeneralSurgeryReviewDate.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LabelSpGeneralSurgeryReviewDate.Appearance.Options.UseFont = True
        Me.LabelSpGeneralSurgeryReviewDate.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelSpGeneralSurgeryReviewDate.Appearance.Options.UseTextOptions = True
        Me.LabelSpGeneralSurgeryReviewDate.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelSpGeneralSurgeryReviewDate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSpGeneralSurgeryReviewDate.Margin = New System.Windows.Forms.Padding(6, 5, 6, 3)
        Me.LabelSpGeneralSurgeryReviewDate.Name = "LabelSpGeneralSurgeryReviewDate"
        Me.LabelSpGeneralSurgeryReviewDate.Text = "Surgical review date"
        Me.LabelSpGeneralSurgeryReviewDate.TabIndex = 8
        '
        'SpGeneralSurgeryReviewDate
        '
        Me.SpGeneralSurgeryReviewDate.Name = "SpGeneralSurgeryReviewDate"
        Me.SpGeneralSurgeryReviewDate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpGeneralSurgeryReviewDate.Margin = New System.Windows.Forms.Padding(6, 0, 6, 8)
        Me.SpGeneralSurgeryReviewDate.Size = New System.Drawing.Size(500, 28)
        Me.SpGeneralSurgeryReviewDate.TabIndex = 9
        Me.SpGeneralSurgeryReviewDate.EditValue = Nothing
        Me.SpGeneralSurgeryReviewDate.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.SpGeneralSurgeryReviewDate.Properties.Appearance.Options.UseFont = True
        Me.SpGeneralSurgeryReviewDate.Properties.NullText = ""
        Me.SpGeneralSurgeryReviewDate.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.SpGeneralSurgeryReviewDate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear)})
        Me.SpGeneralSurgeryReviewDate.Properties.Buttons(1).ToolTip = "Clear value"
        Me.SpGeneralSurgeryReviewDate.Properties.Mask.EditMask = "yyyy-MM-dd"
        Me.SpGeneralSurgeryReviewDate.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.SpGeneralSurgeryReviewDate.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        '
        'UcSpecialtyGeneralSurgery
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.AutoSize = False
        Me.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.Name = "UcSpecialtyGeneralSurgery"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Size = New System.Drawing.Size(1100, 620)
        Me.Controls.Add(Me.SpecialtyLayout)
        CType(Me.SpGeneralSurgeryPresentationFocus.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpGeneralSurgerySite.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpGeneralSurgeryBowelFunction.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpGeneralSurgeryVomitingDetails.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpGeneralSurgeryLumpWoundHistory.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpGeneralSurgeryAbdominalFindings.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpGeneralSurgeryLocalFindings.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpGeneralSurgeryWoundDrainReview.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpGeneralSurgeryDrainOutputMl.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpGeneralSurgeryDrainInterval.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpGeneralSurgeryImagingReview.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpGeneralSurgeryProcedureDiscussion.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpGeneralSurgeryConsentDiscussion.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpGeneralSurgeryPerioperativeConcerns.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpGeneralSurgeryReviewDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpGeneralSurgeryReviewDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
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
    Friend WithEvents LabelSpGeneralSurgeryPresentationFocus As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpGeneralSurgeryPresentationFocus As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelSpGeneralSurgerySite As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpGeneralSurgerySite As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpGeneralSurgeryBowelFunction As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpGeneralSurgeryBowelFunction As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelSpGeneralSurgeryVomitingDetails As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpGeneralSurgeryVomitingDetails As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpGeneralSurgeryLumpWoundHistory As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpGeneralSurgeryLumpWoundHistory As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents GroupLayout1 As TableLayoutPanel
    Friend WithEvents GroupTitle1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelSpGeneralSurgeryAbdominalFindings As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpGeneralSurgeryAbdominalFindings As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpGeneralSurgeryLocalFindings As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpGeneralSurgeryLocalFindings As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpGeneralSurgeryWoundDrainReview As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpGeneralSurgeryWoundDrainReview As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpGeneralSurgeryDrainOutputMl As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpGeneralSurgeryDrainOutputMl As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents LabelSpGeneralSurgeryDrainInterval As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpGeneralSurgeryDrainInterval As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents GroupLayout2 As TableLayoutPanel
    Friend WithEvents GroupTitle2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelSpGeneralSurgeryImagingReview As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpGeneralSurgeryImagingReview As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpGeneralSurgeryProcedureDiscussion As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpGeneralSurgeryProcedureDiscussion As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpGeneralSurgeryConsentDiscussion As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpGeneralSurgeryConsentDiscussion As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpGeneralSurgeryPerioperativeConcerns As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpGeneralSurgeryPerioperativeConcerns As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelSpGeneralSurgeryReviewDate As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpGeneralSurgeryReviewDate As DevExpress.XtraEditors.DateEdit
End Class
