Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmLabResultEditor
    Inherits XtraForm

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
            For Each menuItem In New Windows.Forms.ToolStripMenuItem() {Me.MenuCorrect, Me.MenuRevisions}
                If menuItem IsNot Nothing AndAlso menuItem.Image IsNot Nothing Then menuItem.Image.Dispose()
            Next
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Friend WithEvents Header As TableLayoutPanel
    Friend WithEvents PatientLabel As LabelControl
    Friend WithEvents TemplateLabel As LabelControl
    Friend WithEvents SpecimenSelector As LookUpEdit
    Friend WithEvents TestDate As DateEdit
    Friend WithEvents MethodEditor As TextEdit
    Friend WithEvents SelectedFieldLabel As LabelControl
    Friend WithEvents ProfileSelector As LookUpEdit
    Friend WithEvents LotSelector As LookUpEdit
    Friend WithEvents BtnApplyAssay As SimpleButton
    Friend WithEvents Grid As DevExpress.XtraGrid.GridControl
    Friend WithEvents View As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents PreviousPanel As GroupControl
    Friend WithEvents PreviousGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents PreviousView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents PrevDate As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents PrevRequest As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents PrevField As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents PrevValue As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents PrevUnit As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents PrevExpected As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents PrevFlag As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColTest As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColResult As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColUnit As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColExpected As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColApprove As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents RepoApprove As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
    Friend WithEvents RepoText As RepositoryItemTextEdit
    Friend WithEvents RepoNumeric As RepositoryItemSpinEdit
    Friend WithEvents RepoQualitative As RepositoryItemComboBox
    Friend WithEvents RepoUnit As RepositoryItemComboBox
    Friend WithEvents RepoMemo As RepositoryItemMemoEdit
    Friend WithEvents RepoDate As RepositoryItemDateEdit
    Friend WithEvents NarrativeEditor As MemoEdit
    Friend WithEvents Commands As Windows.Forms.FlowLayoutPanel
    Friend WithEvents BtnSaveDraft As SimpleButton
    Friend WithEvents BtnPublish As SimpleButton
    Friend WithEvents BtnStartSpecimen As SimpleButton
    Friend WithEvents BtnMoreActions As SimpleButton
    Friend WithEvents ActionsMenu As Windows.Forms.ContextMenuStrip
    Friend WithEvents MenuCorrect As Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuRevisions As Windows.Forms.ToolStripMenuItem
    Friend WithEvents BtnCorrect As SimpleButton
    Friend WithEvents BtnRevisions As SimpleButton
    Friend WithEvents BtnPreview As SimpleButton
    Friend WithEvents StatusLabel As LabelControl

    <Global.System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As New System.ComponentModel.ComponentResourceManager(GetType(FrmLabResultEditor))
        Me.Header = New TableLayoutPanel()
        Me.PatientLabel = New LabelControl()
        Me.TemplateLabel = New LabelControl()
        Me.SpecimenSelector = New LookUpEdit()
        Me.TestDate = New DateEdit()
        Me.MethodEditor = New TextEdit()
        Me.SelectedFieldLabel = New LabelControl()
        Me.ProfileSelector = New LookUpEdit()
        Me.LotSelector = New LookUpEdit()
        Me.BtnApplyAssay = New SimpleButton()
        Me.Grid = New DevExpress.XtraGrid.GridControl()
        Me.View = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ColTest = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColResult = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColUnit = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColExpected = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColApprove = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.RepoApprove = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit()
        Me.RepoText = New RepositoryItemTextEdit()
        Me.RepoNumeric = New RepositoryItemSpinEdit()
        Me.RepoQualitative = New RepositoryItemComboBox()
        Me.RepoUnit = New RepositoryItemComboBox()
        Me.RepoMemo = New RepositoryItemMemoEdit()
        Me.RepoDate = New RepositoryItemDateEdit()
        Me.NarrativeEditor = New MemoEdit()
        Me.Commands = New Windows.Forms.FlowLayoutPanel()
        Me.BtnSaveDraft = New SimpleButton()
        Me.BtnPublish = New SimpleButton()
        Me.BtnStartSpecimen = New SimpleButton()
        Me.BtnMoreActions = New SimpleButton()
        Me.ActionsMenu = New Windows.Forms.ContextMenuStrip()
        Me.MenuCorrect = New Windows.Forms.ToolStripMenuItem("تصحيح نتيجة محفوظة")
        Me.MenuRevisions = New Windows.Forms.ToolStripMenuItem("سجل النسخ")
        Me.BtnCorrect = New SimpleButton()
        Me.BtnRevisions = New SimpleButton()
        Me.BtnPreview = New SimpleButton()
        Me.StatusLabel = New LabelControl()
        Me.PreviousPanel = New GroupControl()
        Me.PreviousGrid = New DevExpress.XtraGrid.GridControl()
        Me.PreviousView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.PrevDate = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.PrevRequest = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.PrevField = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.PrevValue = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.PrevUnit = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.PrevExpected = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.PrevFlag = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.Header.SuspendLayout()
        CType(Me.SpecimenSelector.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TestDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TestDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MethodEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ProfileSelector.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LotSelector.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.View, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PreviousPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PreviousPanel.SuspendLayout()
        CType(Me.PreviousGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PreviousView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepoText, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepoNumeric, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepoQualitative, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepoUnit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepoMemo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepoDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepoDate.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NarrativeEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Header
        '
        Me.Header.Name = "Header"
        Me.Header.Dock = DockStyle.Top
        Me.Header.Height = 132
        Me.Header.Padding = New Padding(8, 6, 8, 6)
        Me.Header.ColumnCount = 4
        Me.Header.RowCount = 4
        Me.Header.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 30.0!))
        Me.Header.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 30.0!))
        Me.Header.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 20.0!))
        Me.Header.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 20.0!))
        Me.Header.RowStyles.Add(New RowStyle(SizeType.Percent, 33.0!))
        Me.Header.RowStyles.Add(New RowStyle(SizeType.Percent, 33.0!))
        Me.Header.RowStyles.Add(New RowStyle(SizeType.Percent, 34.0!))
        Me.Header.RowStyles.Add(New RowStyle(SizeType.Absolute, 0.0!))
        '
        'PatientLabel
        '
        Me.PatientLabel.Name = "PatientLabel"
        Me.PatientLabel.Text = "المريض"
        Me.PatientLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.PatientLabel.Appearance.Options.UseFont = True
        Me.PatientLabel.Appearance.TextOptions.VAlignment = VertAlignment.Center
        Me.PatientLabel.AutoSizeMode = LabelAutoSizeMode.Horizontal
        Me.PatientLabel.Dock = DockStyle.Fill
        Me.Header.SetColumnSpan(Me.PatientLabel, 4)
        Me.Header.Controls.Add(Me.PatientLabel, 0, 0)
        '
        'TemplateLabel
        '
        Me.TemplateLabel.Name = "TemplateLabel"
        Me.TemplateLabel.Text = "نتيجة التحليل"
        Me.TemplateLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.TemplateLabel.Appearance.Options.UseFont = True
        Me.TemplateLabel.Appearance.TextOptions.VAlignment = VertAlignment.Center
        Me.TemplateLabel.AutoSizeMode = LabelAutoSizeMode.Horizontal
        Me.TemplateLabel.Dock = DockStyle.Fill
        Me.Header.SetColumnSpan(Me.TemplateLabel, 4)
        Me.Header.Controls.Add(Me.TemplateLabel, 0, 1)
        '
        'SpecimenSelector
        '
        Me.SpecimenSelector.Name = "SpecimenSelector"
        Me.SpecimenSelector.Dock = DockStyle.Fill
        Me.SpecimenSelector.Properties.NullText = "اختر العينة"
        Me.SpecimenSelector.Properties.DisplayMember = "SampleCode"
        Me.SpecimenSelector.Properties.ValueMember = "IDNumber"
        Me.SpecimenSelector.Properties.ShowHeader = False
        Me.SpecimenSelector.Properties.Buttons.Clear()
        Me.SpecimenSelector.Properties.Buttons.Add(New EditorButton(ButtonPredefines.Combo))
        Me.Header.SetColumnSpan(Me.SpecimenSelector, 2)
        Me.Header.Controls.Add(Me.SpecimenSelector, 0, 2)
        '
        'TestDate
        '
        Me.TestDate.Name = "TestDate"
        Me.TestDate.Dock = DockStyle.Fill
        Me.TestDate.Properties.NullValuePrompt = "تاريخ التحليل"
        Me.TestDate.Properties.Mask.EditMask = "dd/MM/yyyy"
        Me.TestDate.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.TestDate.Properties.Buttons.Clear()
        Me.TestDate.Properties.Buttons.Add(New EditorButton(ButtonPredefines.Combo))
        Me.TestDate.Properties.CalendarTimeProperties.Buttons.Clear()
        Me.TestDate.Properties.CalendarTimeProperties.Buttons.Add(New EditorButton(ButtonPredefines.Combo))
        Me.Header.Controls.Add(Me.TestDate, 2, 2)
        '
        'MethodEditor
        '
        Me.MethodEditor.Name = "MethodEditor"
        Me.MethodEditor.Dock = DockStyle.Fill
        Me.MethodEditor.Properties.NullValuePrompt = "طريقة الفحص إن وُجدت"
        Me.MethodEditor.Properties.MaxLength = 100
        Me.Header.Controls.Add(Me.MethodEditor, 3, 2)
        '
        'SelectedFieldLabel
        '
        Me.SelectedFieldLabel.Name = "SelectedFieldLabel"
        Me.SelectedFieldLabel.Dock = DockStyle.Fill
        Me.SelectedFieldLabel.AutoSizeMode = LabelAutoSizeMode.Horizontal
        Me.SelectedFieldLabel.Appearance.TextOptions.VAlignment = VertAlignment.Center
        Me.SelectedFieldLabel.Text = "الحقل المختار"
        Me.Header.Controls.Add(Me.SelectedFieldLabel, 0, 3)
        '
        'ProfileSelector
        '
        Me.ProfileSelector.Name = "ProfileSelector"
        Me.ProfileSelector.Dock = DockStyle.Fill
        Me.ProfileSelector.Properties.NullText = "طريقة القياس (اختيارية)"
        Me.ProfileSelector.Properties.DisplayMember = "ProfileName"
        Me.ProfileSelector.Properties.ValueMember = "IDNumber"
        Me.ProfileSelector.Properties.ShowHeader = True
        Me.ProfileSelector.Properties.SearchMode = DevExpress.XtraEditors.Controls.SearchMode.AutoFilter
        Me.ProfileSelector.Properties.PopupFilterMode = DevExpress.XtraEditors.PopupFilterMode.StartsWith
        Me.ProfileSelector.Properties.PopupWidth = 560
        Me.ProfileSelector.Properties.Columns.Add(New LookUpColumnInfo("ProfileName", "الطريقة", 180))
        Me.ProfileSelector.Properties.Columns.Add(New LookUpColumnInfo("MethodName", "القياس", 150))
        Me.ProfileSelector.Properties.Columns.Add(New LookUpColumnInfo("InstrumentName", "الجهاز", 140))
        Me.ProfileSelector.Properties.Columns.Add(New LookUpColumnInfo("UnitLabel", "الوحدة", 80))
        Me.ProfileSelector.Properties.Buttons.Clear()
        Me.ProfileSelector.Properties.Buttons.Add(New EditorButton(ButtonPredefines.Combo))
        Me.ProfileSelector.Properties.Buttons.Add(New EditorButton(ButtonPredefines.Clear))
        Me.Header.Controls.Add(Me.ProfileSelector, 1, 3)
        '
        'LotSelector
        '
        Me.LotSelector.Name = "LotSelector"
        Me.LotSelector.Dock = DockStyle.Fill
        Me.LotSelector.Properties.NullText = "دفعة الكاشف (اختيارية)"
        Me.LotSelector.Properties.DisplayMember = "LotDisplay"
        Me.LotSelector.Properties.ValueMember = "IDNumber"
        Me.LotSelector.Properties.ShowHeader = True
        Me.LotSelector.Properties.SearchMode = DevExpress.XtraEditors.Controls.SearchMode.AutoFilter
        Me.LotSelector.Properties.PopupFilterMode = DevExpress.XtraEditors.PopupFilterMode.StartsWith
        Me.LotSelector.Properties.PopupWidth = 490
        Me.LotSelector.Properties.Columns.Add(New LookUpColumnInfo("ReagentName", "الكاشف", 180))
        Me.LotSelector.Properties.Columns.Add(New LookUpColumnInfo("LotNumber", "الدفعة", 140))
        Me.LotSelector.Properties.Columns.Add(New LookUpColumnInfo("ExpiryDate", "الصلاحية", 120))
        Me.LotSelector.Properties.Buttons.Clear()
        Me.LotSelector.Properties.Buttons.Add(New EditorButton(ButtonPredefines.Combo))
        Me.LotSelector.Properties.Buttons.Add(New EditorButton(ButtonPredefines.Clear))
        Me.Header.Controls.Add(Me.LotSelector, 2, 3)
        '
        'BtnApplyAssay
        '
        Me.BtnApplyAssay.Name = "BtnApplyAssay"
        Me.BtnApplyAssay.Dock = DockStyle.Fill
        Me.BtnApplyAssay.Text = "تطبيق على الحقل"
        Me.BtnApplyAssay.ToolTip = "احفظ طريقة القياس والكاشف للحقل المختار"
        Me.Header.Controls.Add(Me.BtnApplyAssay, 3, 3)
        ' Assay selection starts hidden.
        Me.SelectedFieldLabel.Visible = False
        Me.ProfileSelector.Visible = False
        Me.LotSelector.Visible = False
        Me.BtnApplyAssay.Visible = False
        '
        'Grid
        '
        Me.Grid.Name = "Grid"
        Me.Grid.Dock = DockStyle.Fill
        Me.Grid.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Grid.MainView = Me.View
        Me.Grid.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.View})
        Me.Grid.RepositoryItems.AddRange(New RepositoryItem() {Me.RepoText, Me.RepoNumeric, Me.RepoQualitative, Me.RepoUnit, Me.RepoMemo, Me.RepoDate, Me.RepoApprove})
        Me.View.GridControl = Me.Grid
        Me.View.OptionsView.ShowGroupPanel = False
        Me.View.OptionsView.ShowIndicator = False
        Me.View.OptionsView.RowAutoHeight = True
        Me.View.OptionsView.ColumnAutoWidth = True
        Me.View.OptionsSelection.EnableAppearanceFocusedCell = True
        Me.View.Appearance.HeaderPanel.TextOptions.HAlignment = HorzAlignment.Center
        Me.View.Appearance.Row.TextOptions.VAlignment = VertAlignment.Center
        Me.View.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.ColTest, Me.ColResult, Me.ColUnit, Me.ColExpected, Me.ColApprove})
        For Each textAppearance As AppearanceObject In New AppearanceObject() {Me.View.Appearance.HeaderPanel, Me.View.Appearance.Row, Me.View.Appearance.FooterPanel, Me.View.Appearance.GroupRow, Me.View.Appearance.GroupFooter}
            textAppearance.Options.UseTextOptions = True
            textAppearance.TextOptions.HAlignment = HorzAlignment.Center
            textAppearance.TextOptions.VAlignment = VertAlignment.Center
        Next
        For Each column As DevExpress.XtraGrid.Columns.GridColumn In Me.View.Columns
            For Each textAppearance As AppearanceObject In New AppearanceObject() {column.AppearanceHeader, column.AppearanceCell}
                textAppearance.Options.UseTextOptions = True
                textAppearance.TextOptions.HAlignment = HorzAlignment.Center
                textAppearance.TextOptions.VAlignment = VertAlignment.Center
            Next
        Next
        For Each item As RepositoryItem In Me.Grid.RepositoryItems
            item.Appearance.Options.UseTextOptions = True
            item.Appearance.TextOptions.HAlignment = HorzAlignment.Center
            item.Appearance.TextOptions.VAlignment = VertAlignment.Center
        Next
        Me.ColExpected.ColumnEdit = Me.RepoMemo
        Me.RepoMemo.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.ColTest.FieldName = "FieldLabel"
        Me.ColTest.Caption = "Test | التحليل"
        Me.ColTest.Visible = True
        Me.ColTest.VisibleIndex = 0
        Me.ColTest.Width = 240
        Me.ColTest.MinWidth = 210
        Me.ColTest.OptionsColumn.AllowEdit = False
        Me.ColResult.FieldName = "ValueText"
        Me.ColResult.Caption = "Result | النتيجة"
        Me.ColResult.Visible = True
        Me.ColResult.VisibleIndex = 1
        Me.ColResult.Width = 230
        Me.ColResult.MinWidth = 210
        Me.ColUnit.FieldName = "UnitLabel"
        Me.ColUnit.Caption = "Unit | الوحدة"
        Me.ColUnit.Visible = True
        Me.ColUnit.VisibleIndex = 2
        Me.ColUnit.Width = 130
        Me.ColUnit.MinWidth = 100
        Me.ColExpected.FieldName = "ExpectedText"
        Me.ColExpected.Caption = "Expected Value | المرجع"
        Me.ColExpected.Visible = True
        Me.ColExpected.VisibleIndex = 3
        Me.ColExpected.Width = 230
        Me.ColExpected.MinWidth = 210
        Me.ColExpected.OptionsColumn.AllowEdit = False
        '
        'ColApprove
        '
        Me.ColApprove.Name = "ColApprove"
        Me.ColApprove.FieldName = "LineApproved"
        Me.ColApprove.Caption = "مصادقة"
        Me.ColApprove.Width = 64
        Me.ColApprove.MinWidth = 58
        Me.ColApprove.ToolTip = "علّم لمصادقة هذا السطر وحده؛ يُطبع السطر المصادق فقط"
        Me.ColApprove.OptionsColumn.FixedWidth = True
        Me.ColApprove.OptionsColumn.AllowEdit = False
        Me.ColApprove.OptionsColumn.AllowSort = DefaultBoolean.False
        Me.ColApprove.ColumnEdit = Me.RepoApprove
        Me.ColApprove.AppearanceCell.Options.UseTextOptions = True
        Me.ColApprove.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Center
        Me.ColApprove.AppearanceHeader.Options.UseTextOptions = True
        Me.ColApprove.AppearanceHeader.TextOptions.HAlignment = HorzAlignment.Center
        Me.ColApprove.Visible = False
        '
        'RepoApprove
        '
        Me.RepoApprove.Name = "RepoApprove"
        Me.RepoApprove.GlyphAlignment = HorzAlignment.Center
        Me.RepoApprove.NullStyle = DevExpress.XtraEditors.Controls.StyleIndeterminate.Unchecked
        '
        'RepoNumeric
        '
        Me.RepoNumeric.Name = "RepoNumeric"
        Me.RepoNumeric.AllowNullInput = DefaultBoolean.True
        Me.RepoNumeric.NullText = ""
        Me.RepoNumeric.IsFloatValue = True
        Me.RepoNumeric.Mask.EditMask = "g"
        '
        'RepoQualitative
        '
        Me.RepoQualitative.Name = "RepoQualitative"
        Me.RepoQualitative.TextEditStyle = TextEditStyles.Standard
        Me.RepoQualitative.ImmediatePopup = True
        Me.RepoQualitative.AutoComplete = False
        Me.RepoQualitative.DropDownRows = 12
        ' Result cells always show their editor buttons; unit cells show them on
        ' the focused row.
        Me.ColResult.ShowButtonMode = DevExpress.XtraGrid.Views.Base.ShowButtonModeEnum.ShowAlways
        Me.ColUnit.ShowButtonMode = DevExpress.XtraGrid.Views.Base.ShowButtonModeEnum.ShowForFocusedRow
        '
        'RepoUnit
        '
        Me.RepoUnit.Name = "RepoUnit"
        Me.RepoUnit.TextEditStyle = TextEditStyles.Standard
        '
        'RepoMemo
        '
        Me.RepoMemo.Name = "RepoMemo"
        '
        'RepoDate
        '
        Me.RepoDate.Name = "RepoDate"
        Me.RepoDate.Buttons.Clear()
        Me.RepoDate.Buttons.Add(New EditorButton(ButtonPredefines.Combo))
        Me.RepoDate.CalendarTimeProperties.Buttons.Clear()
        Me.RepoDate.CalendarTimeProperties.Buttons.Add(New EditorButton(ButtonPredefines.Combo))
        '
        'NarrativeEditor
        '
        Me.NarrativeEditor.Name = "NarrativeEditor"
        Me.NarrativeEditor.Dock = DockStyle.Bottom
        Me.NarrativeEditor.Height = 96
        Me.NarrativeEditor.Properties.NullValuePrompt = "ملاحظات مخبرية إضافية (اختيارية)"
        '
        'PreviousPanel
        '
        SilaLabChrome.ConfigureGroup(Me.PreviousPanel, "PreviousPanel", "التحاليل السابقة")
        Me.PreviousPanel.Dock = DockStyle.Bottom
        Me.PreviousPanel.Height = 150
        Me.PreviousPanel.Visible = False
        Me.PreviousPanel.Controls.Add(Me.PreviousGrid)
        '
        'PreviousGrid
        '
        Me.PreviousGrid.Name = "PreviousGrid"
        Me.PreviousGrid.Dock = DockStyle.Fill
        Me.PreviousGrid.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.PreviousGrid.MainView = Me.PreviousView
        Me.PreviousGrid.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.PreviousView})
        Me.PreviousView.GridControl = Me.PreviousGrid
        Me.PreviousView.OptionsBehavior.Editable = False
        Me.PreviousView.OptionsBehavior.ReadOnly = True
        Me.PreviousView.OptionsView.ShowGroupPanel = False
        Me.PreviousView.OptionsView.ShowIndicator = False
        Me.PreviousView.OptionsView.ColumnAutoWidth = True
        Me.PreviousView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.PreviousView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.PrevDate, Me.PrevRequest, Me.PrevField, Me.PrevValue, Me.PrevUnit, Me.PrevExpected, Me.PrevFlag})
        Me.PrevDate.FieldName = "TestDate"
        Me.PrevDate.Caption = "التاريخ"
        Me.PrevDate.Visible = True
        Me.PrevDate.VisibleIndex = 0
        Me.PrevDate.Width = 90
        Me.PrevDate.DisplayFormat.FormatType = FormatType.DateTime
        Me.PrevDate.DisplayFormat.FormatString = "yyyy-MM-dd"
        Me.PrevRequest.FieldName = "FatoraID"
        Me.PrevRequest.Caption = "الطلب"
        Me.PrevRequest.Visible = True
        Me.PrevRequest.VisibleIndex = 1
        Me.PrevRequest.Width = 70
        Me.PrevField.FieldName = "FieldLabel"
        Me.PrevField.Caption = "التحليل"
        Me.PrevField.Visible = True
        Me.PrevField.VisibleIndex = 2
        Me.PrevField.Width = 200
        Me.PrevValue.FieldName = "ValueText"
        Me.PrevValue.Caption = "النتيجة"
        Me.PrevValue.Visible = True
        Me.PrevValue.VisibleIndex = 3
        Me.PrevValue.Width = 160
        Me.PrevUnit.FieldName = "UnitLabel"
        Me.PrevUnit.Caption = "الوحدة"
        Me.PrevUnit.Visible = True
        Me.PrevUnit.VisibleIndex = 4
        Me.PrevUnit.Width = 90
        Me.PrevExpected.FieldName = "ExpectedText"
        Me.PrevExpected.Caption = "المرجع"
        Me.PrevExpected.Visible = True
        Me.PrevExpected.VisibleIndex = 5
        Me.PrevExpected.Width = 160
        Me.PrevFlag.FieldName = "ResultFlag"
        Me.PrevFlag.Caption = "العلامة"
        Me.PrevFlag.Visible = True
        Me.PrevFlag.VisibleIndex = 6
        Me.PrevFlag.Width = 70
        For Each column As DevExpress.XtraGrid.Columns.GridColumn In Me.PreviousView.Columns
            For Each textAppearance As AppearanceObject In New AppearanceObject() {column.AppearanceHeader, column.AppearanceCell}
                textAppearance.Options.UseTextOptions = True
                textAppearance.TextOptions.HAlignment = HorzAlignment.Center
                textAppearance.TextOptions.VAlignment = VertAlignment.Center
            Next
        Next
        '
        'Commands
        '
        SilaLabChrome.ConfigureRail(Me.Commands, "Commands", DockStyle.Bottom)
        SilaLabChrome.ConfigureCommand(Me.BtnStartSpecimen, "BtnStartSpecimen", "تسجيل العينة وبدء النتيجة", "تسجيل العينة وبدء إدخال النتيجة", "SpecimenSvg", resources, 210)
        SilaLabChrome.ConfigureCommand(Me.BtnSaveDraft, "BtnSaveDraft", "حفظ", "حفظ النتيجة", "SaveSvg", resources, 92)
        SilaLabChrome.ConfigureCommand(Me.BtnPublish, "BtnPublish", "حفظ وطباعة", "حفظ النتيجة ثم معاينتها للطباعة", "SavePrintSvg", resources, 132)
        SilaLabChrome.ConfigureCommand(Me.BtnPreview, "BtnPreview", "معاينة التقرير", "معاينة تقرير النتيجة", "PreviewSvg", resources, 130)
        SilaLabChrome.ConfigureCommand(Me.BtnMoreActions, "BtnMoreActions", "إجراءات أخرى", "تصحيح نتيجة محفوظة أو عرض سجل النسخ", "MoreSvg", resources, 122)
        SilaLabChrome.ConfigureCommand(Me.BtnCorrect, "BtnCorrect", "تصحيح النتيجة", "تصحيح نتيجة محفوظة مع حفظ النسخة السابقة", "CorrectSvg", resources, 120)
        SilaLabChrome.ConfigureCommand(Me.BtnRevisions, "BtnRevisions", "سجل النسخ", "نسخ النتيجة السابقة", "OlderSvg", resources, 110)
        Me.components = New System.ComponentModel.Container()
        For Each commandButton In New SimpleButton() {Me.BtnCorrect, Me.BtnRevisions}
            commandButton.Visible = False
            Me.components.Add(commandButton)
        Next
        Me.components.Add(Me.ActionsMenu)
        Me.ActionsMenu.Name = "ActionsMenu"
        Me.ActionsMenu.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ActionsMenu.Items.AddRange(New Windows.Forms.ToolStripItem() {Me.MenuCorrect, Me.MenuRevisions})
        Me.MenuCorrect.Name = "MenuCorrect"
        Me.MenuRevisions.Name = "MenuRevisions"
        Me.MenuCorrect.Image = New DevExpress.Utils.Svg.SvgBitmap(Me.BtnCorrect.ImageOptions.SvgImage).Render(New System.Drawing.Size(16, 16), Nothing, DefaultBoolean.False, DefaultBoolean.False)
        Me.MenuRevisions.Image = New DevExpress.Utils.Svg.SvgBitmap(Me.BtnRevisions.ImageOptions.SvgImage).Render(New System.Drawing.Size(16, 16), Nothing, DefaultBoolean.False, DefaultBoolean.False)
        For Each lookup In New LookUpEdit() {Me.ProfileSelector, Me.LotSelector, Me.SpecimenSelector}
            lookup.Properties.Appearance.Options.UseTextOptions = True
            lookup.Properties.Appearance.TextOptions.HAlignment = HorzAlignment.Center
            lookup.Properties.Appearance.TextOptions.VAlignment = VertAlignment.Center
            For Each column As LookUpColumnInfo In lookup.Properties.Columns
                column.Alignment = HorzAlignment.Center
            Next
        Next
        Me.Commands.Controls.AddRange(New Control() {Me.BtnStartSpecimen, Me.BtnSaveDraft, Me.BtnPublish, Me.BtnPreview, Me.BtnMoreActions})
        '
        'StatusLabel
        '
        SilaLabChrome.ConfigureStatus(Me.StatusLabel, "StatusLabel", "الحقول الفارغة لا تُطبع ولا تُعد نتائج طبيعية.")
        '
        'Form
        '
        SilaLabChrome.ApplyFormIdentity(Me, "FrmLabResultEditor", "المختبر | نتيجة التحليل", New System.Drawing.Size(960, 670), New System.Drawing.Size(790, 540))
        Me.Controls.Add(Me.Grid)
        Me.Controls.Add(Me.PreviousPanel)
        Me.Controls.Add(Me.NarrativeEditor)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.Header)
        Me.Header.ResumeLayout(False)
        CType(Me.SpecimenSelector.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TestDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TestDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MethodEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ProfileSelector.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LotSelector.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.View, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PreviousGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PreviousView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PreviousPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PreviousPanel.ResumeLayout(False)
        CType(Me.RepoText, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepoNumeric, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepoQualitative, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepoUnit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepoMemo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepoDate.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepoDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NarrativeEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
