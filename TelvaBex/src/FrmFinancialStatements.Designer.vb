Partial Class FrmFinancialStatements
    Inherits DevExpress.XtraEditors.XtraForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmFinancialStatements))
        Me.SidePanelTop = New DevExpress.XtraEditors.SidePanel()
        Me.GroupControlFilters = New DevExpress.XtraEditors.GroupControl()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DisplayScaleName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelScale = New DevExpress.XtraEditors.LabelControl()
        Me.ProfileName = New DevExpress.XtraEditors.TextEdit()
        Me.LabelProfile = New DevExpress.XtraEditors.LabelControl()
        Me.ToDate = New DevExpress.XtraEditors.DateEdit()
        Me.LabelToDate = New DevExpress.XtraEditors.LabelControl()
        Me.FromDate = New DevExpress.XtraEditors.DateEdit()
        Me.LabelFromDate = New DevExpress.XtraEditors.LabelControl()
        Me.IssueLookup = New DevExpress.XtraEditors.LookUpEdit()
        Me.LabelIssue = New DevExpress.XtraEditors.LabelControl()
        Me.PeriodLookup = New DevExpress.XtraEditors.LookUpEdit()
        Me.LabelPeriod = New DevExpress.XtraEditors.LabelControl()
        Me.TabStatements = New DevExpress.XtraTab.XtraTabControl()
        Me.PagePosition = New DevExpress.XtraTab.XtraTabPage()
        Me.GridPosition = New DevExpress.XtraGrid.GridControl()
        Me.ViewPosition = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.PosLine = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.PosNote = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.PosCurrent = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.PosComparative = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.PagePerformance = New DevExpress.XtraTab.XtraTabPage()
        Me.GridPerformance = New DevExpress.XtraGrid.GridControl()
        Me.ViewPerformance = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.PerfLine = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.PerfNote = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.PerfCurrent = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.PerfComparative = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.PageEquity = New DevExpress.XtraTab.XtraTabPage()
        Me.GridEquity = New DevExpress.XtraGrid.GridControl()
        Me.ViewEquity = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.EqLine = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.EqCapital = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.EqReserves = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.EqRetained = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.EqPartners = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.EqOther = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.EqTotal = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.EqComparativeCapital = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.EqComparativeReserves = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.EqComparativeRetained = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.EqComparativePartners = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.EqComparativeOther = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.EqComparativeTotal = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.PageCash = New DevExpress.XtraTab.XtraTabPage()
        Me.GridCash = New DevExpress.XtraGrid.GridControl()
        Me.ViewCash = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.CashLine = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.CashNote = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.CashCurrent = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.CashComparative = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.PageNotes = New DevExpress.XtraTab.XtraTabPage()
        Me.GridNotes = New DevExpress.XtraGrid.GridControl()
        Me.ViewNotes = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.NoteCode = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.NoteTitle = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.NoteText = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.NoteCompleted = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.NoteNotApplicable = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.NoteReason = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.NoteCurrent = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.NoteComparative = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.PageDiagnostics = New DevExpress.XtraTab.XtraTabPage()
        Me.GridDiagnostics = New DevExpress.XtraGrid.GridControl()
        Me.ViewDiagnostics = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.DiagSeverity = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.DiagStatement = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.DiagMessage = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.DiagTreeID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.DiagTreeName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.DiagAmount = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.PanelActions = New DevExpress.XtraEditors.PanelControl()
        Me.BtnPrintOfficial = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnPrintDraft = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnApprove = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnPrepare = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnShow = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnRevision = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnImport = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnCashFlowSetup = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSetup = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnFiscalYearClose = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnInfo = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnExport = New DevExpress.XtraEditors.SimpleButton()
        Me.HideZeroLines = New DevExpress.XtraEditors.CheckEdit()
        Me.BranchLookup = New DevExpress.XtraEditors.LookUpEdit()
        Me.ScopeLabel = New DevExpress.XtraEditors.LabelControl()
        CType(Me.BranchLookup.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.NoteStatus = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.DiagAction = New DevExpress.XtraGrid.Columns.GridColumn()
        CType(Me.HideZeroLines.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SidePanelTop.SuspendLayout()
        CType(Me.GroupControlFilters, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControlFilters.SuspendLayout()
        CType(Me.DisplayScaleName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ProfileName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ToDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ToDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FromDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FromDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.IssueLookup.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PeriodLookup.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TabStatements, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabStatements.SuspendLayout()
        Me.PagePosition.SuspendLayout()
        CType(Me.GridPosition, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ViewPosition, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PagePerformance.SuspendLayout()
        CType(Me.GridPerformance, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ViewPerformance, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PageEquity.SuspendLayout()
        CType(Me.GridEquity, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ViewEquity, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PageCash.SuspendLayout()
        CType(Me.GridCash, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ViewCash, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PageNotes.SuspendLayout()
        CType(Me.GridNotes, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ViewNotes, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PageDiagnostics.SuspendLayout()
        CType(Me.GridDiagnostics, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ViewDiagnostics, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelActions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelActions.SuspendLayout()
        Me.SuspendLayout()
        '
        'SidePanelTop
        '
        Me.SidePanelTop.BorderThickness = 0
        Me.SidePanelTop.Controls.Add(Me.GroupControlFilters)
        Me.SidePanelTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.SidePanelTop.Location = New System.Drawing.Point(0, 0)
        Me.SidePanelTop.Name = "SidePanelTop"
        Me.SidePanelTop.Size = New System.Drawing.Size(1264, 104)
        Me.SidePanelTop.TabIndex = 0
        '
        'GroupControlFilters
        '
        Me.GroupControlFilters.Controls.Add(Me.StatusLabel)
        Me.GroupControlFilters.Controls.Add(Me.DisplayScaleName)
        Me.GroupControlFilters.Controls.Add(Me.LabelScale)
        Me.GroupControlFilters.Controls.Add(Me.ProfileName)
        Me.GroupControlFilters.Controls.Add(Me.LabelProfile)
        Me.GroupControlFilters.Controls.Add(Me.ToDate)
        Me.GroupControlFilters.Controls.Add(Me.LabelToDate)
        Me.GroupControlFilters.Controls.Add(Me.FromDate)
        Me.GroupControlFilters.Controls.Add(Me.LabelFromDate)
        Me.GroupControlFilters.Controls.Add(Me.IssueLookup)
        Me.GroupControlFilters.Controls.Add(Me.LabelIssue)
        Me.GroupControlFilters.Controls.Add(Me.PeriodLookup)
        Me.GroupControlFilters.Controls.Add(Me.LabelPeriod)
        Me.GroupControlFilters.Dock = System.Windows.Forms.DockStyle.Right
        Me.GroupControlFilters.Location = New System.Drawing.Point(0, 0)
        Me.GroupControlFilters.Name = "GroupControlFilters"
        Me.GroupControlFilters.Size = New System.Drawing.Size(1264, 103)
        Me.GroupControlFilters.TabIndex = 0
        Me.GroupControlFilters.Text = "بيانات الحزمة المالية"
        '
        'StatusLabel
        '
        Me.StatusLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.StatusLabel.Appearance.ForeColor = System.Drawing.Color.Maroon
        Me.StatusLabel.Appearance.Options.UseFont = True
        Me.StatusLabel.Appearance.Options.UseForeColor = True
        Me.StatusLabel.Appearance.Options.UseTextOptions = True
        Me.StatusLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.StatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.StatusLabel.Location = New System.Drawing.Point(12, 68)
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Size = New System.Drawing.Size(1237, 24)
        Me.StatusLabel.TabIndex = 12
        Me.StatusLabel.Text = "مسودة غير معروضة"
        '
        'DisplayScaleName
        '
        Me.DisplayScaleName.Location = New System.Drawing.Point(12, 34)
        Me.DisplayScaleName.Name = "DisplayScaleName"
        Me.DisplayScaleName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.DisplayScaleName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.DisplayScaleName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.DisplayScaleName.Size = New System.Drawing.Size(100, 22)
        Me.DisplayScaleName.TabIndex = 11
        '
        'LabelScale
        '
        Me.LabelScale.Location = New System.Drawing.Point(118, 39)
        Me.LabelScale.Name = "LabelScale"
        Me.LabelScale.Size = New System.Drawing.Size(63, 13)
        Me.LabelScale.TabIndex = 10
        Me.LabelScale.Text = "وحدة العرض :"
        '
        'ProfileName
        '
        Me.ProfileName.Location = New System.Drawing.Point(187, 34)
        Me.ProfileName.Name = "ProfileName"
        Me.ProfileName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ProfileName.Properties.ReadOnly = True
        Me.ProfileName.Size = New System.Drawing.Size(245, 22)
        Me.ProfileName.TabIndex = 9
        '
        'LabelProfile
        '
        Me.LabelProfile.Location = New System.Drawing.Point(438, 39)
        Me.LabelProfile.Name = "LabelProfile"
        Me.LabelProfile.Size = New System.Drawing.Size(73, 13)
        Me.LabelProfile.TabIndex = 8
        Me.LabelProfile.Text = "ملف المعيار :"
        '
        'ToDate
        '
        Me.ToDate.Location = New System.Drawing.Point(517, 34)
        Me.ToDate.Name = "ToDate"
        Me.ToDate.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ToDate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ToDate.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ToDate.Properties.DisplayFormat.FormatString = "yyyy-MM-dd"
        Me.ToDate.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.ToDate.Properties.ReadOnly = True
        Me.ToDate.Size = New System.Drawing.Size(105, 22)
        Me.ToDate.TabIndex = 7
        '
        'LabelToDate
        '
        Me.LabelToDate.Location = New System.Drawing.Point(628, 39)
        Me.LabelToDate.Name = "LabelToDate"
        Me.LabelToDate.Size = New System.Drawing.Size(48, 13)
        Me.LabelToDate.TabIndex = 6
        Me.LabelToDate.Text = "إلى تاريخ :"
        '
        'FromDate
        '
        Me.FromDate.Location = New System.Drawing.Point(682, 34)
        Me.FromDate.Name = "FromDate"
        Me.FromDate.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.FromDate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.FromDate.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.FromDate.Properties.DisplayFormat.FormatString = "yyyy-MM-dd"
        Me.FromDate.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.FromDate.Properties.ReadOnly = True
        Me.FromDate.Size = New System.Drawing.Size(105, 22)
        Me.FromDate.TabIndex = 5
        '
        'LabelFromDate
        '
        Me.LabelFromDate.Location = New System.Drawing.Point(793, 39)
        Me.LabelFromDate.Name = "LabelFromDate"
        Me.LabelFromDate.Size = New System.Drawing.Size(45, 13)
        Me.LabelFromDate.TabIndex = 4
        Me.LabelFromDate.Text = "من تاريخ :"
        '
        'IssueLookup
        '
        Me.IssueLookup.Location = New System.Drawing.Point(844, 34)
        Me.IssueLookup.Name = "IssueLookup"
        Me.IssueLookup.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.IssueLookup.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear)})
        Me.IssueLookup.Properties.NullText = DraftCaption
        Me.IssueLookup.Size = New System.Drawing.Size(130, 22)
        Me.IssueLookup.TabIndex = 3
        '
        'LabelIssue
        '
        Me.LabelIssue.Location = New System.Drawing.Point(980, 39)
        Me.LabelIssue.Name = "LabelIssue"
        Me.LabelIssue.Size = New System.Drawing.Size(41, 13)
        Me.LabelIssue.TabIndex = 2
        Me.LabelIssue.Text = "النسخة :"
        '
        'HideZeroLines
        '
        Me.HideZeroLines.Name = "HideZeroLines"
        Me.HideZeroLines.Properties.Caption = ""
        Me.HideZeroLines.AccessibleName = "إخفاء الأسطر الصفرية"
        Me.HideZeroLines.Checked = True
        Me.HideZeroLines.ToolTip = "إخفاء أسطر القوائم التي كل أرقامها صفر. الإجماليات والعناوين تبقى ظاهرة."
        Me.HideZeroLines.TabIndex = 14
        '
        'PeriodLookup
        '
        Me.PeriodLookup.Location = New System.Drawing.Point(1027, 34)
        Me.PeriodLookup.Name = "PeriodLookup"
        Me.PeriodLookup.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.PeriodLookup.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PeriodLookup.Properties.NullText = ""
        Me.PeriodLookup.Size = New System.Drawing.Size(153, 22)
        Me.PeriodLookup.TabIndex = 1
        '
        'LabelPeriod
        '
        Me.LabelPeriod.Location = New System.Drawing.Point(1186, 39)
        Me.LabelPeriod.Name = "LabelPeriod"
        Me.LabelPeriod.Size = New System.Drawing.Size(63, 13)
        Me.LabelPeriod.TabIndex = 0
        Me.LabelPeriod.Text = "الفترة المالية :"
        '
        'TabStatements
        '
        Me.TabStatements.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabStatements.Location = New System.Drawing.Point(0, 104)
        Me.TabStatements.Name = "TabStatements"
        Me.TabStatements.SelectedTabPage = Me.PagePosition
        Me.TabStatements.Size = New System.Drawing.Size(1264, 533)
        Me.TabStatements.TabIndex = 1
        Me.TabStatements.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.PagePosition, Me.PagePerformance, Me.PageEquity, Me.PageCash, Me.PageNotes, Me.PageDiagnostics})
        '
        'PagePosition
        '
        Me.PagePosition.Controls.Add(Me.GridPosition)
        Me.PagePosition.Name = "PagePosition"
        Me.PagePosition.Size = New System.Drawing.Size(1262, 491)
        Me.PagePosition.Text = "قائمة المركز المالي"
        Me.PagePosition.ImageOptions.SvgImage = LoadSvg(resources, "TabPositionSvg")
        Me.PagePosition.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        '
        'GridPosition
        '
        Me.GridPosition.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridPosition.MainView = Me.ViewPosition
        Me.GridPosition.Name = "GridPosition"
        Me.GridPosition.Size = New System.Drawing.Size(1262, 491)
        Me.GridPosition.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.ViewPosition})
        '
        'ViewPosition
        '
        Me.ViewPosition.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.PosLine, Me.PosNote, Me.PosCurrent, Me.PosComparative})
        Me.ConfigureStatementView(Me.ViewPosition)
        '
        'PosLine
        '
        Me.ConfigureTextColumn(Me.PosLine, "البيان", "StatementLine", 500)
        '
        'PosNote
        '
        Me.ConfigureTextColumn(Me.PosNote, "إيضاح", "NoteCode", 80)
        '
        'PosCurrent
        '
        Me.ConfigureMoneyColumn(Me.PosCurrent, "الفترة الحالية", "CurrentAmount", 160)
        '
        'PosComparative
        '
        Me.ConfigureMoneyColumn(Me.PosComparative, "فترة المقارنة", "ComparativeAmount", 160)
        '
        'PagePerformance
        '
        Me.PagePerformance.Controls.Add(Me.GridPerformance)
        Me.PagePerformance.Name = "PagePerformance"
        Me.PagePerformance.Size = New System.Drawing.Size(1262, 491)
        Me.PagePerformance.Text = "قائمة الدخل والدخل الشامل"
        Me.PagePerformance.ImageOptions.SvgImage = LoadSvg(resources, "TabPerformanceSvg")
        Me.PagePerformance.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        '
        'GridPerformance
        '
        Me.GridPerformance.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridPerformance.MainView = Me.ViewPerformance
        Me.GridPerformance.Name = "GridPerformance"
        Me.GridPerformance.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.ViewPerformance})
        '
        'ViewPerformance
        '
        Me.ViewPerformance.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.PerfLine, Me.PerfNote, Me.PerfCurrent, Me.PerfComparative})
        Me.ConfigureStatementView(Me.ViewPerformance)
        '
        'PerfLine
        '
        Me.ConfigureTextColumn(Me.PerfLine, "البيان", "StatementLine", 500)
        '
        'PerfNote
        '
        Me.ConfigureTextColumn(Me.PerfNote, "إيضاح", "NoteCode", 80)
        '
        'PerfCurrent
        '
        Me.ConfigureMoneyColumn(Me.PerfCurrent, "الفترة الحالية", "CurrentAmount", 160)
        '
        'PerfComparative
        '
        Me.ConfigureMoneyColumn(Me.PerfComparative, "فترة المقارنة", "ComparativeAmount", 160)
        '
        'PageEquity
        '
        Me.PageEquity.Controls.Add(Me.GridEquity)
        Me.PageEquity.Name = "PageEquity"
        Me.PageEquity.Size = New System.Drawing.Size(1262, 491)
        Me.PageEquity.Text = "التغيرات في حقوق الملكية"
        Me.PageEquity.ImageOptions.SvgImage = LoadSvg(resources, "TabEquitySvg")
        Me.PageEquity.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        '
        'GridEquity
        '
        Me.GridEquity.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridEquity.MainView = Me.ViewEquity
        Me.GridEquity.Name = "GridEquity"
        Me.GridEquity.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.ViewEquity})
        '
        'ViewEquity
        '
        Me.ViewEquity.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.EqLine, Me.EqCapital, Me.EqReserves, Me.EqRetained, Me.EqPartners, Me.EqOther, Me.EqTotal, Me.EqComparativeCapital, Me.EqComparativeReserves, Me.EqComparativeRetained, Me.EqComparativePartners, Me.EqComparativeOther, Me.EqComparativeTotal})
        Me.ConfigureStatementView(Me.ViewEquity)
        Me.ViewEquity.OptionsView.ColumnAutoWidth = False
        '
        'EqLine
        '
        Me.ConfigureTextColumn(Me.EqLine, "الحركة", "StatementLine", 240)
        '
        'EqCapital
        '
        Me.ConfigureMoneyColumn(Me.EqCapital, "رأس المال", "Capital", 110)
        '
        'EqReserves
        '
        Me.ConfigureMoneyColumn(Me.EqReserves, "الاحتياطيات", "Reserves", 110)
        '
        'EqRetained
        '
        Me.ConfigureMoneyColumn(Me.EqRetained, "الأرباح المرحلة", "RetainedEarnings", 120)
        '
        'EqPartners
        '
        Me.ConfigureMoneyColumn(Me.EqPartners, "الشركاء", "Partners", 110)
        '
        'EqOther
        '
        Me.ConfigureMoneyColumn(Me.EqOther, "أخرى", "OtherEquity", 100)
        '
        'EqTotal
        '
        Me.ConfigureMoneyColumn(Me.EqTotal, "الإجمالي الحالي", "Total", 120)
        '
        'EqComparativeCapital
        '
        Me.ConfigureMoneyColumn(Me.EqComparativeCapital, "رأس المال - مقارنة", "ComparativeCapital", 130)
        '
        'EqComparativeReserves
        '
        Me.ConfigureMoneyColumn(Me.EqComparativeReserves, "الاحتياطيات - مقارنة", "ComparativeReserves", 140)
        '
        'EqComparativeRetained
        '
        Me.ConfigureMoneyColumn(Me.EqComparativeRetained, "الأرباح المرحلة - مقارنة", "ComparativeRetainedEarnings", 150)
        '
        'EqComparativePartners
        '
        Me.ConfigureMoneyColumn(Me.EqComparativePartners, "الشركاء - مقارنة", "ComparativePartners", 130)
        '
        'EqComparativeOther
        '
        Me.ConfigureMoneyColumn(Me.EqComparativeOther, "أخرى - مقارنة", "ComparativeOtherEquity", 120)
        '
        'EqComparativeTotal
        '
        Me.ConfigureMoneyColumn(Me.EqComparativeTotal, "إجمالي المقارنة", "ComparativeTotal", 130)
        '
        'PageCash
        '
        Me.PageCash.Controls.Add(Me.GridCash)
        Me.PageCash.Name = "PageCash"
        Me.PageCash.Size = New System.Drawing.Size(1262, 491)
        Me.PageCash.Text = "قائمة التدفقات النقدية"
        Me.PageCash.ImageOptions.SvgImage = LoadSvg(resources, "TabCashFlowSvg")
        Me.PageCash.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        '
        'GridCash
        '
        Me.GridCash.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridCash.MainView = Me.ViewCash
        Me.GridCash.Name = "GridCash"
        Me.GridCash.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.ViewCash})
        '
        'ViewCash
        '
        Me.ViewCash.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.CashLine, Me.CashNote, Me.CashCurrent, Me.CashComparative})
        Me.ConfigureStatementView(Me.ViewCash)
        '
        'CashLine
        '
        Me.ConfigureTextColumn(Me.CashLine, "البيان", "StatementLine", 500)
        '
        'CashNote
        '
        Me.ConfigureTextColumn(Me.CashNote, "إيضاح", "NoteCode", 80)
        '
        'CashCurrent
        '
        Me.ConfigureMoneyColumn(Me.CashCurrent, "الفترة الحالية", "CurrentAmount", 160)
        '
        'CashComparative
        '
        Me.ConfigureMoneyColumn(Me.CashComparative, "فترة المقارنة", "ComparativeAmount", 160)
        Me.CashNote.Visible = False
        Me.CashCurrent.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Custom
        Me.CashCurrent.DisplayFormat.FormatString = "#,##0.000;(#,##0.000)"
        Me.CashComparative.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Custom
        Me.CashComparative.DisplayFormat.FormatString = "#,##0.000;(#,##0.000)"
        '
        'PageNotes
        '
        Me.PageNotes.Controls.Add(Me.GridNotes)
        Me.PageNotes.Name = "PageNotes"
        Me.PageNotes.Size = New System.Drawing.Size(1262, 491)
        Me.PageNotes.Text = "الإيضاحات والسياسات"
        Me.PageNotes.ImageOptions.SvgImage = LoadSvg(resources, "TabNotesSvg")
        Me.PageNotes.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        '
        'GridNotes
        '
        Me.GridNotes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridNotes.MainView = Me.ViewNotes
        Me.GridNotes.Name = "GridNotes"
        Me.GridNotes.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.ViewNotes})
        '
        'ViewNotes
        '
        Me.ViewNotes.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.NoteCode, Me.NoteTitle, Me.NoteStatus, Me.NoteText, Me.NoteCompleted, Me.NoteNotApplicable, Me.NoteReason, Me.NoteCurrent, Me.NoteComparative})
        Me.ConfigureStatementView(Me.ViewNotes)
        Me.ViewNotes.OptionsView.RowAutoHeight = True
        '
        'NoteCode
        '
        Me.ConfigureTextColumn(Me.NoteCode, "الرقم", "NoteCode", 90)
        '
        'NoteTitle
        '
        Me.ConfigureTextColumn(Me.NoteTitle, "عنوان الإيضاح", "NoteTitle", 210)
        '
        'NoteStatus
        '
        Me.ConfigureTextColumn(Me.NoteStatus, "الحالة", "NoteStatus", 190)
        Me.NoteStatus.Name = "NoteStatus"
        Me.NoteStatus.UnboundType = DevExpress.Data.UnboundColumnType.String
        Me.NoteStatus.UnboundExpression = "Iif([IsNotApplicable], 'لا ينطبق', Iif([IsCompleted], 'مكتمل', Iif([IsRequired], 'ناقص - مطلوب قبل الاعتماد', Iif([IsConditional], 'ناقص - يلزم عند وجود ر" &
    "صيد', 'ناقص - اختياري'))))"
        '
        'NoteText
        '
        Me.ConfigureTextColumn(Me.NoteText, "النص والسياسة", "NoteText", 360)
        '
        'NoteCompleted
        '
        Me.ConfigureTextColumn(Me.NoteCompleted, "مكتمل", "IsCompleted", 90)
        '
        'NoteNotApplicable
        '
        Me.ConfigureTextColumn(Me.NoteNotApplicable, "لا ينطبق", "IsNotApplicable", 90)
        '
        'NoteReason
        '
        Me.ConfigureTextColumn(Me.NoteReason, "سبب عدم الانطباق", "NotApplicableReason", 220)
        '
        'NoteCurrent
        '
        Me.ConfigureMoneyColumn(Me.NoteCurrent, "الفترة الحالية", "CurrentAmount", 120)
        '
        'NoteComparative
        '
        Me.ConfigureMoneyColumn(Me.NoteComparative, "فترة المقارنة", "ComparativeAmount", 120)
        Me.NoteText.AppearanceCell.Options.UseTextOptions = True
        Me.NoteText.AppearanceCell.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.NoteCompleted.Visible = False
        Me.NoteNotApplicable.Visible = False
        Me.NoteReason.Visible = False
        '
        'PageDiagnostics
        '
        Me.PageDiagnostics.Controls.Add(Me.GridDiagnostics)
        Me.PageDiagnostics.Name = "PageDiagnostics"
        Me.PageDiagnostics.Size = New System.Drawing.Size(1262, 491)
        Me.PageDiagnostics.Text = "ملاحظات المراجعة"
        Me.PageDiagnostics.ImageOptions.SvgImage = LoadSvg(resources, "TabDiagnosticsSvg")
        Me.PageDiagnostics.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        '
        'GridDiagnostics
        '
        Me.GridDiagnostics.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridDiagnostics.MainView = Me.ViewDiagnostics
        Me.GridDiagnostics.Name = "GridDiagnostics"
        Me.GridDiagnostics.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.ViewDiagnostics})
        '
        'ViewDiagnostics
        '
        Me.ViewDiagnostics.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.DiagSeverity, Me.DiagStatement, Me.DiagMessage, Me.DiagAction, Me.DiagTreeID, Me.DiagTreeName, Me.DiagAmount})
        Me.ConfigureStatementView(Me.ViewDiagnostics)
        Me.ViewDiagnostics.OptionsView.RowAutoHeight = True
        '
        'DiagSeverity
        '
        Me.ConfigureTextColumn(Me.DiagSeverity, "الأهمية", "DiagnosticKind", 130)
        '
        'DiagStatement
        '
        Me.ConfigureTextColumn(Me.DiagStatement, "القائمة", "StatementCode", 120)
        '
        'DiagMessage
        '
        Me.ConfigureTextColumn(Me.DiagMessage, "ما الذي وُجد", "Message", 520)
        '
        'DiagAction
        '
        Me.ConfigureTextColumn(Me.DiagAction, "ما المطلوب", "DiagnosticCode", 200)
        '
        'DiagTreeID
        '
        Me.ConfigureTextColumn(Me.DiagTreeID, "رقم الحساب", "TreeID", 90)
        '
        'DiagTreeName
        '
        Me.ConfigureTextColumn(Me.DiagTreeName, "الحساب", "TreeName", 200)
        '
        'DiagAmount
        '
        Me.ConfigureMoneyColumn(Me.DiagAmount, "المبلغ", "Amount", 120)
        Me.DiagTreeID.Visible = False
        Me.DiagMessage.AppearanceCell.Options.UseTextOptions = True
        Me.DiagMessage.AppearanceCell.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        '
        'PanelActions
        '
        Me.PanelActions.Controls.Add(Me.BtnExport)
        Me.PanelActions.Controls.Add(Me.BtnPrintOfficial)
        Me.PanelActions.Controls.Add(Me.BtnPrintDraft)
        Me.PanelActions.Controls.Add(Me.BtnApprove)
        Me.PanelActions.Controls.Add(Me.BtnPrepare)
        Me.PanelActions.Controls.Add(Me.BtnShow)
        Me.PanelActions.Controls.Add(Me.BtnRevision)
        Me.PanelActions.Controls.Add(Me.BtnImport)
        Me.PanelActions.Controls.Add(Me.BtnCashFlowSetup)
        Me.PanelActions.Controls.Add(Me.BtnSetup)
        Me.PanelActions.Controls.Add(Me.BtnFiscalYearClose)
        Me.PanelActions.Controls.Add(Me.BtnInfo)
        Me.PanelActions.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelActions.Location = New System.Drawing.Point(0, 637)
        Me.PanelActions.MaximumSize = New System.Drawing.Size(0, 45)
        Me.PanelActions.MinimumSize = New System.Drawing.Size(0, 45)
        Me.PanelActions.Name = "PanelActions"
        Me.PanelActions.Size = New System.Drawing.Size(1264, 45)
        Me.PanelActions.TabIndex = 2
        '
        'BtnPrintOfficial
        '
        Me.BtnPrintOfficial.Name = "BtnPrintOfficial"
        Me.ConfigureActionButton(Me.BtnPrintOfficial, DockStyle.Right, "طباعة معتمد", "طباعة النسخة المعتمدة من القوائم المالية", CType(resources.GetObject("IconPrint"), DevExpress.Utils.Svg.SvgImage))
        '
        'BtnPrintDraft
        '
        Me.BtnPrintDraft.Name = "BtnPrintDraft"
        Me.ConfigureActionButton(Me.BtnPrintDraft, DockStyle.Right, "طباعة مسودة", "طباعة القوائم الحالية كمسودة غير معتمدة (تظهر عليها عبارة مسودة غير معتمدة)", CType(resources.GetObject("IconPrint"), DevExpress.Utils.Svg.SvgImage))
        '
        'BtnApprove
        '
        Me.BtnApprove.Name = "BtnApprove"
        Me.ConfigureActionButton(Me.BtnApprove, DockStyle.Right, "اعتماد", "اعتماد النسخة المحفوظة ليصبح لها شكل نهائي لا يتغير", CType(resources.GetObject("IconApprove"), DevExpress.Utils.Svg.SvgImage))
        '
        'BtnPrepare
        '
        Me.BtnPrepare.Name = "BtnPrepare"
        Me.ConfigureActionButton(Me.BtnPrepare, DockStyle.Right, "حفظ مسودة", "حفظ نسخة ثابتة من القوائم الحالية لتُراجع ثم تُعتمد", CType(resources.GetObject("IconSave"), DevExpress.Utils.Svg.SvgImage))
        '
        'BtnShow
        '
        Me.BtnShow.Name = "BtnShow"
        Me.ConfigureActionButton(Me.BtnShow, DockStyle.Right, "عرض", "عرض القوائم المالية للفترة المختارة وتحديثها من القيود", CType(resources.GetObject("IconRefresh"), DevExpress.Utils.Svg.SvgImage))
        '
        'BtnExport
        '
        Me.BtnExport.Name = "BtnExport"
        Me.ConfigureActionButton(Me.BtnExport, DockStyle.Right, "تصدير إكسل", "تصدير القائمة المعروضة في التبويب الحالي إلى ملف إكسل", LoadSvg(resources, "ExportSvg"))
        '
        'BtnRevision
        '
        Me.BtnRevision.Name = "BtnRevision"
        Me.ConfigureActionButton(Me.BtnRevision, DockStyle.Left, "نسخة جديدة", "إنشاء نسخة جديدة من القوائم المعتمدة عند وجود تعديلات لاحقة", CType(resources.GetObject("IconNew"), DevExpress.Utils.Svg.SvgImage))
        '
        'BtnImport
        '
        Me.BtnImport.Name = "BtnImport"
        Me.ConfigureActionButton(Me.BtnImport, DockStyle.Left, "استيراد", "استيراد أرقام فترة المقارنة من قاعدة السنة السابقة", CType(resources.GetObject("IconImport"), DevExpress.Utils.Svg.SvgImage))
        '
        'BtnCashFlowSetup
        '
        Me.BtnCashFlowSetup.Name = "BtnCashFlowSetup"
        Me.ConfigureActionButton(Me.BtnCashFlowSetup, DockStyle.Left, "إعداد التدفق", "إعداد تصنيف التدفقات النقدية: أي حساب يدخل في الأنشطة التشغيلية أو الاستثمارية أو التمويلية", CType(resources.GetObject("IconCash"), DevExpress.Utils.Svg.SvgImage))
        '
        'BtnSetup
        '
        Me.BtnSetup.Name = "BtnSetup"
        Me.ConfigureActionButton(Me.BtnSetup, DockStyle.Left, "الإعدادات", "إعداد الفترات وتصنيف الحسابات في القوائم والإيضاحات", CType(resources.GetObject("IconSetup"), DevExpress.Utils.Svg.SvgImage))
        '
        'BtnFiscalYearClose
        '
        Me.BtnFiscalYearClose.Name = "BtnFiscalYearClose"
        Me.ConfigureActionButton(Me.BtnFiscalYearClose, DockStyle.Left, "إقفال السنة", "إقفال السنة المالية أو ترحيل أرصدتها بعد اعتماد القوائم", CType(resources.GetObject("IconNew"), DevExpress.Utils.Svg.SvgImage))
        '
        'BtnInfo
        '
        Me.BtnInfo.Name = "BtnInfo"
        Me.ConfigureActionButton(Me.BtnInfo, DockStyle.Left, "شرح", "شرح القوائم المالية وطريقة استخدام الشاشة", CType(resources.GetObject("IconInfo"), DevExpress.Utils.Svg.SvgImage))
        '
        'Me
        '
        Me.Appearance.Options.UseFont = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1264, 682)
        Me.Controls.Add(Me.TabStatements)
        Me.Controls.Add(Me.PanelActions)
        Me.Controls.Add(Me.SidePanelTop)
        Me.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.Name = "FrmFinancialStatements"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "القوائم المالية"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.SidePanelTop.ResumeLayout(False)
        CType(Me.GroupControlFilters, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControlFilters.ResumeLayout(False)
        Me.GroupControlFilters.PerformLayout()
        CType(Me.DisplayScaleName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ProfileName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ToDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ToDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FromDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FromDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.IssueLookup.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PeriodLookup.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.HideZeroLines.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BranchLookup.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TabStatements, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabStatements.ResumeLayout(False)
        Me.PagePosition.ResumeLayout(False)
        CType(Me.GridPosition, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ViewPosition, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PagePerformance.ResumeLayout(False)
        CType(Me.GridPerformance, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ViewPerformance, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PageEquity.ResumeLayout(False)
        CType(Me.GridEquity, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ViewEquity, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PageCash.ResumeLayout(False)
        CType(Me.GridCash, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ViewCash, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PageNotes.ResumeLayout(False)
        CType(Me.GridNotes, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ViewNotes, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PageDiagnostics.ResumeLayout(False)
        CType(Me.GridDiagnostics, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ViewDiagnostics, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelActions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelActions.ResumeLayout(False)
        Me.ReportFilterLayout = New DevExpress.XtraLayout.LayoutControl()
        Me.ReportFilterRoot = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.ReportQuickFilters = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.ReportLayoutFilterButton = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportAdvancedSummary = New DevExpress.XtraEditors.LabelControl()
        Me.ReportLayoutSummary = New DevExpress.XtraLayout.LayoutControlItem()
        Me.BtnReportFilters = New DevExpress.XtraEditors.SimpleButton()
        Me.ReportResultsHost = New DevExpress.XtraEditors.PanelControl()
        Me.ReportFilterDrawer = New DevExpress.XtraEditors.PanelControl()
        Me.ReportDrawerHeader = New DevExpress.XtraEditors.PanelControl()
        Me.ReportDrawerHeaderLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.ReportDrawerTitle = New DevExpress.XtraEditors.LabelControl()
        Me.BtnPinReportFilters = New DevExpress.XtraEditors.CheckButton()
        Me.ReportDrawerViewport = New DevExpress.XtraEditors.XtraScrollableControl()
        Me.ReportDrawerLayout = New DevExpress.XtraLayout.LayoutControl()
        Me.ReportDrawerRoot = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.ReportPrimaryFilters = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.ReportDrawerSpace = New DevExpress.XtraLayout.EmptySpaceItem()
        Me.ReportLayoutPeriodLookup = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutIssueLookup = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutFromDate = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutToDate = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutBranchLookup = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutProfileName = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutDisplayScaleName = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutHideZeroLines = New DevExpress.XtraLayout.LayoutControlItem()
        CType(Me.ReportFilterLayout, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportFilterRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportQuickFilters, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutFilterButton, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutSummary, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportResultsHost, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportFilterDrawer, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportDrawerHeader, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportDrawerLayout, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportDrawerRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportPrimaryFilters, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportDrawerSpace, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutPeriodLookup, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutIssueLookup, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutFromDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutToDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutBranchLookup, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutProfileName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutDisplayScaleName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutHideZeroLines, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ReportFilterLayout.SuspendLayout()
        Me.ReportDrawerLayout.SuspendLayout()
        Me.ReportResultsHost.SuspendLayout()
        Me.ReportFilterDrawer.SuspendLayout()
        Me.ReportDrawerHeader.SuspendLayout()
        Me.ReportDrawerViewport.SuspendLayout()
        '
        'ReportFilterLayout
        '
        Me.ReportFilterLayout.Name = "ReportFilterLayout"
        Me.ReportFilterLayout.Root = Me.ReportFilterRoot
        Me.ReportFilterLayout.OptionsFocus.EnableAutoTabOrder = False
        Me.ReportFilterLayout.Dock = System.Windows.Forms.DockStyle.Top
        Me.ReportFilterLayout.AutoSize = False
        Me.ReportFilterLayout.Size = New System.Drawing.Size(840, 82)
        Me.ReportFilterLayout.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ReportFilterLayout.AllowCustomization = False
        '
        'ReportFilterRoot
        '
        Me.ReportFilterRoot.Name = "ReportFilterRoot"
        Me.ReportFilterRoot.TextVisible = False
        Me.ReportFilterRoot.GroupBordersVisible = False
        Me.ReportFilterRoot.Padding = New DevExpress.XtraLayout.Utils.Padding(12, 12, 4, 4)
        Me.ReportFilterRoot.LayoutMode = DevExpress.XtraLayout.Utils.LayoutMode.Table
        Me.ReportFilterRoot.OptionsTableLayoutGroup.ColumnDefinitions.AddRange(New DevExpress.XtraLayout.ColumnDefinition() {CType(New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 100.0R}, DevExpress.XtraLayout.ColumnDefinition)})
        Me.ReportFilterRoot.OptionsTableLayoutGroup.RowDefinitions.AddRange(New DevExpress.XtraLayout.RowDefinition() {CType(New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 40.0R}, DevExpress.XtraLayout.RowDefinition), CType(New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 22.0R}, DevExpress.XtraLayout.RowDefinition)})
        '
        'ReportQuickFilters
        '
        Me.ReportQuickFilters.Name = "ReportQuickFilters"
        Me.ReportQuickFilters.Text = ""
        Me.ReportQuickFilters.TextVisible = False
        Me.ReportQuickFilters.GroupBordersVisible = False
        Me.ReportQuickFilters.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.ReportQuickFilters.LayoutMode = DevExpress.XtraLayout.Utils.LayoutMode.Table
        Me.ReportQuickFilters.OptionsTableLayoutGroup.ColumnDefinitions.AddRange(New DevExpress.XtraLayout.ColumnDefinition() {CType(New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 20.0R}, DevExpress.XtraLayout.ColumnDefinition), CType(New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 20.0R}, DevExpress.XtraLayout.ColumnDefinition), CType(New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 20.0R}, DevExpress.XtraLayout.ColumnDefinition), CType(New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 20.0R}, DevExpress.XtraLayout.ColumnDefinition), CType(New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 20.0R}, DevExpress.XtraLayout.ColumnDefinition), CType(New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Width = 140.0R}, DevExpress.XtraLayout.ColumnDefinition)})
        Me.ReportQuickFilters.OptionsTableLayoutGroup.RowDefinitions.AddRange(New DevExpress.XtraLayout.RowDefinition() {CType(New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 34.0R}, DevExpress.XtraLayout.RowDefinition)})
        '
        'PeriodLookup
        '
        Me.ReportFilterLayout.Controls.Add(Me.PeriodLookup)
        Me.PeriodLookup.Dock = System.Windows.Forms.DockStyle.None
        Me.PeriodLookup.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.PeriodLookup.TabIndex = 0
        Me.PeriodLookup.TabStop = True
        '
        'ReportLayoutPeriodLookup
        '
        Me.ReportLayoutPeriodLookup.Name = "ReportLayoutPeriodLookup"
        Me.ReportLayoutPeriodLookup.Control = Me.PeriodLookup
        Me.ReportLayoutPeriodLookup.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutPeriodLookup.Text = "الفترة المالية :"
        Me.ReportLayoutPeriodLookup.TextLocation = DevExpress.Utils.Locations.Right
        Me.ReportLayoutPeriodLookup.TextToControlDistance = 6
        Me.ReportLayoutPeriodLookup.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutPeriodLookup.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutPeriodLookup.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutPeriodLookup.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutPeriodLookup.TextSize = New System.Drawing.Size(80, 18)
        Me.PeriodLookup.Properties.Appearance.Options.UseTextOptions = True
        Me.PeriodLookup.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.PeriodLookup.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutPeriodLookup.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 24, 2, 2)
        Me.ReportLayoutPeriodLookup.OptionsTableLayoutItem.RowIndex = 0
        Me.ReportLayoutPeriodLookup.OptionsTableLayoutItem.ColumnIndex = 0
        Me.PeriodLookup.ToolTip = "الفترة المالية"
        Me.PeriodLookup.Visible = True
        Me.PeriodLookup.Properties.AutoHeight = True
        '
        'IssueLookup
        '
        Me.ReportFilterLayout.Controls.Add(Me.IssueLookup)
        Me.IssueLookup.Dock = System.Windows.Forms.DockStyle.None
        Me.IssueLookup.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.IssueLookup.TabIndex = 1
        Me.IssueLookup.TabStop = True
        '
        'ReportLayoutIssueLookup
        '
        Me.ReportLayoutIssueLookup.Name = "ReportLayoutIssueLookup"
        Me.ReportLayoutIssueLookup.Control = Me.IssueLookup
        Me.ReportLayoutIssueLookup.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutIssueLookup.Text = "النسخة :"
        Me.ReportLayoutIssueLookup.TextLocation = DevExpress.Utils.Locations.Right
        Me.ReportLayoutIssueLookup.TextToControlDistance = 6
        Me.ReportLayoutIssueLookup.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutIssueLookup.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutIssueLookup.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutIssueLookup.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutIssueLookup.TextSize = New System.Drawing.Size(68, 18)
        Me.IssueLookup.Properties.Appearance.Options.UseTextOptions = True
        Me.IssueLookup.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.IssueLookup.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutIssueLookup.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutIssueLookup.OptionsTableLayoutItem.RowIndex = 0
        Me.ReportLayoutIssueLookup.OptionsTableLayoutItem.ColumnIndex = 1
        Me.IssueLookup.ToolTip = "النسخة"
        Me.IssueLookup.Visible = True
        Me.IssueLookup.Properties.AutoHeight = True
        '
        'FromDate
        '
        Me.ReportFilterLayout.Controls.Add(Me.FromDate)
        Me.FromDate.Dock = System.Windows.Forms.DockStyle.None
        Me.FromDate.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.FromDate.TabIndex = 2
        Me.FromDate.TabStop = True
        '
        'ReportLayoutFromDate
        '
        Me.ReportLayoutFromDate.Name = "ReportLayoutFromDate"
        Me.ReportLayoutFromDate.Control = Me.FromDate
        Me.ReportLayoutFromDate.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutFromDate.Text = "من تاريخ :"
        Me.ReportLayoutFromDate.TextLocation = DevExpress.Utils.Locations.Right
        Me.ReportLayoutFromDate.TextToControlDistance = 6
        Me.ReportLayoutFromDate.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutFromDate.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutFromDate.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutFromDate.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutFromDate.TextSize = New System.Drawing.Size(68, 18)
        Me.FromDate.Properties.Appearance.Options.UseTextOptions = True
        Me.FromDate.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.FromDate.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutFromDate.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutFromDate.OptionsTableLayoutItem.RowIndex = 0
        Me.ReportLayoutFromDate.OptionsTableLayoutItem.ColumnIndex = 2
        Me.FromDate.ToolTip = "من تاريخ"
        Me.FromDate.Visible = True
        Me.FromDate.Properties.AutoHeight = True
        '
        'ToDate
        '
        Me.ReportFilterLayout.Controls.Add(Me.ToDate)
        Me.ToDate.Dock = System.Windows.Forms.DockStyle.None
        Me.ToDate.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.ToDate.TabIndex = 3
        Me.ToDate.TabStop = True
        '
        'ReportLayoutToDate
        '
        Me.ReportLayoutToDate.Name = "ReportLayoutToDate"
        Me.ReportLayoutToDate.Control = Me.ToDate
        Me.ReportLayoutToDate.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutToDate.Text = "إلى تاريخ :"
        Me.ReportLayoutToDate.TextLocation = DevExpress.Utils.Locations.Right
        Me.ReportLayoutToDate.TextToControlDistance = 6
        Me.ReportLayoutToDate.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutToDate.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutToDate.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutToDate.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutToDate.TextSize = New System.Drawing.Size(68, 18)
        Me.ToDate.Properties.Appearance.Options.UseTextOptions = True
        Me.ToDate.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ToDate.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutToDate.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutToDate.OptionsTableLayoutItem.RowIndex = 0
        Me.ReportLayoutToDate.OptionsTableLayoutItem.ColumnIndex = 3
        Me.ToDate.ToolTip = "إلى تاريخ"
        Me.ToDate.Visible = True
        Me.ToDate.Properties.AutoHeight = True
        '
        'ScopeLabel: the branch the statements are limited to, shown in single-branch scope
        '
        Me.ScopeLabel.Name = "ScopeLabel"
        Me.ScopeLabel.Visible = False
        Me.PanelActions.Controls.Add(Me.ScopeLabel)
        '
        'BranchLookup
        '
        Me.ReportFilterLayout.Controls.Add(Me.BranchLookup)
        Me.BranchLookup.Dock = System.Windows.Forms.DockStyle.None
        Me.BranchLookup.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.BranchLookup.TabIndex = 4
        Me.BranchLookup.TabStop = True
        '
        'ReportLayoutBranchLookup
        '
        Me.ReportLayoutBranchLookup.Name = "ReportLayoutBranchLookup"
        Me.ReportLayoutBranchLookup.Control = Me.BranchLookup
        Me.ReportLayoutBranchLookup.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutBranchLookup.Text = "الفرع :"
        Me.ReportLayoutBranchLookup.TextLocation = DevExpress.Utils.Locations.Right
        Me.ReportLayoutBranchLookup.TextToControlDistance = 6
        Me.ReportLayoutBranchLookup.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutBranchLookup.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutBranchLookup.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutBranchLookup.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutBranchLookup.TextSize = New System.Drawing.Size(68, 18)
        Me.BranchLookup.Properties.Appearance.Options.UseTextOptions = True
        Me.BranchLookup.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.BranchLookup.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutBranchLookup.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutBranchLookup.OptionsTableLayoutItem.RowIndex = 0
        Me.ReportLayoutBranchLookup.OptionsTableLayoutItem.ColumnIndex = 4
        Me.BranchLookup.ToolTip = "الفرع"
        Me.BranchLookup.Visible = True
        Me.BranchLookup.Properties.AutoHeight = True
        '
        'BtnReportFilters
        '
        Me.ReportFilterLayout.Controls.Add(Me.BtnReportFilters)
        Me.BtnReportFilters.Name = "BtnReportFilters"
        Me.BtnReportFilters.Text = "الفلاتر"
        Me.BtnReportFilters.ToolTip = "إظهار أو إخفاء فلاتر التقرير"
        Me.BtnReportFilters.TabIndex = 5
        Me.BtnReportFilters.TabStop = True
        Me.BtnReportFilters.Size = New System.Drawing.Size(126, 41)
        Me.BtnReportFilters.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnReportFilters.ImageOptions.SvgImage = CType(resources.GetObject("ReportFilterImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnReportFilters.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnReportFilters.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.BtnReportFilters.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.BtnReportFilters.ImageOptions.ImageToTextIndent = 6
        '
        'ReportLayoutFilterButton
        '
        Me.ReportLayoutFilterButton.Name = "ReportLayoutFilterButton"
        Me.ReportLayoutFilterButton.Control = Me.BtnReportFilters
        Me.ReportLayoutFilterButton.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutFilterButton.TextVisible = False
        Me.ReportLayoutFilterButton.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutFilterButton.OptionsTableLayoutItem.RowIndex = 0
        Me.ReportLayoutFilterButton.OptionsTableLayoutItem.ColumnIndex = 5
        '
        'ReportQuickFilters items
        '
        Me.ReportQuickFilters.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ReportLayoutPeriodLookup, Me.ReportLayoutIssueLookup, Me.ReportLayoutFromDate, Me.ReportLayoutToDate, Me.ReportLayoutBranchLookup, Me.ReportLayoutFilterButton})
        Me.ReportQuickFilters.OptionsTableLayoutItem.RowIndex = 0
        '
        'ReportAdvancedSummary
        '
        Me.ReportFilterLayout.Controls.Add(Me.ReportAdvancedSummary)
        Me.ReportAdvancedSummary.Name = "ReportAdvancedSummary"
        Me.ReportAdvancedSummary.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.ReportAdvancedSummary.Appearance.Options.UseTextOptions = True
        Me.ReportAdvancedSummary.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ReportAdvancedSummary.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportAdvancedSummary.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        Me.ReportAdvancedSummary.Text = "حدد الفلاتر ثم اضغط بحث"
        Me.ReportAdvancedSummary.TabIndex = 6
        '
        'ReportLayoutSummary
        '
        Me.ReportLayoutSummary.Name = "ReportLayoutSummary"
        Me.ReportLayoutSummary.Control = Me.ReportAdvancedSummary
        Me.ReportLayoutSummary.TextVisible = False
        Me.ReportLayoutSummary.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 24, 0, 0)
        Me.ReportLayoutSummary.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutSummary.MinSize = New System.Drawing.Size(80, 22)
        Me.ReportLayoutSummary.MaxSize = New System.Drawing.Size(0, 22)
        Me.ReportLayoutSummary.OptionsTableLayoutItem.RowIndex = 1
        '
        'Filters root
        '
        Me.ReportFilterRoot.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ReportQuickFilters, Me.ReportLayoutSummary})
        '
        'ReportPrimaryFilters
        '
        Me.ReportPrimaryFilters.Name = "ReportPrimaryFilters"
        Me.ReportPrimaryFilters.Text = "إعدادات العرض"
        Me.ReportPrimaryFilters.TextVisible = True
        Me.ReportPrimaryFilters.GroupBordersVisible = True
        Me.ReportPrimaryFilters.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.ReportPrimaryFilters.LayoutMode = DevExpress.XtraLayout.Utils.LayoutMode.Table
        Me.ReportPrimaryFilters.OptionsTableLayoutGroup.ColumnDefinitions.AddRange(New DevExpress.XtraLayout.ColumnDefinition() {CType(New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 100.0R}, DevExpress.XtraLayout.ColumnDefinition)})
        Me.ReportPrimaryFilters.OptionsTableLayoutGroup.RowDefinitions.AddRange(New DevExpress.XtraLayout.RowDefinition() {CType(New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 34.0R}, DevExpress.XtraLayout.RowDefinition), CType(New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 34.0R}, DevExpress.XtraLayout.RowDefinition), CType(New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 34.0R}, DevExpress.XtraLayout.RowDefinition)})
        '
        'ProfileName
        '
        Me.ReportDrawerLayout.Controls.Add(Me.ProfileName)
        Me.ProfileName.Dock = System.Windows.Forms.DockStyle.None
        Me.ProfileName.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.ProfileName.TabIndex = 0
        Me.ProfileName.TabStop = True
        '
        'ReportLayoutProfileName
        '
        Me.ReportLayoutProfileName.Name = "ReportLayoutProfileName"
        Me.ReportLayoutProfileName.Control = Me.ProfileName
        Me.ReportLayoutProfileName.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutProfileName.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutProfileName.MinSize = New System.Drawing.Size(80, 34)
        Me.ReportLayoutProfileName.MaxSize = New System.Drawing.Size(0, 34)
        Me.ReportLayoutProfileName.Text = "ملف المعيار :"
        Me.ReportLayoutProfileName.TextLocation = DevExpress.Utils.Locations.Right
        Me.ReportLayoutProfileName.TextToControlDistance = 6
        Me.ReportLayoutProfileName.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutProfileName.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutProfileName.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutProfileName.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutProfileName.TextSize = New System.Drawing.Size(88, 18)
        Me.ProfileName.Properties.Appearance.Options.UseTextOptions = True
        Me.ProfileName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ProfileName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutProfileName.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutProfileName.OptionsTableLayoutItem.RowIndex = 0
        Me.ReportLayoutProfileName.OptionsTableLayoutItem.ColumnIndex = 0
        Me.ProfileName.ToolTip = "ملف المعيار"
        Me.ProfileName.Visible = True
        Me.ProfileName.Properties.AutoHeight = True
        '
        'DisplayScaleName
        '
        Me.ReportDrawerLayout.Controls.Add(Me.DisplayScaleName)
        Me.DisplayScaleName.Dock = System.Windows.Forms.DockStyle.None
        Me.DisplayScaleName.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.DisplayScaleName.TabIndex = 1
        Me.DisplayScaleName.TabStop = True
        '
        'ReportLayoutDisplayScaleName
        '
        Me.ReportLayoutDisplayScaleName.Name = "ReportLayoutDisplayScaleName"
        Me.ReportLayoutDisplayScaleName.Control = Me.DisplayScaleName
        Me.ReportLayoutDisplayScaleName.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutDisplayScaleName.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutDisplayScaleName.MinSize = New System.Drawing.Size(80, 34)
        Me.ReportLayoutDisplayScaleName.MaxSize = New System.Drawing.Size(0, 34)
        Me.ReportLayoutDisplayScaleName.Text = "وحدة العرض :"
        Me.ReportLayoutDisplayScaleName.TextLocation = DevExpress.Utils.Locations.Right
        Me.ReportLayoutDisplayScaleName.TextToControlDistance = 6
        Me.ReportLayoutDisplayScaleName.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutDisplayScaleName.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutDisplayScaleName.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutDisplayScaleName.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutDisplayScaleName.TextSize = New System.Drawing.Size(88, 18)
        Me.DisplayScaleName.Properties.Appearance.Options.UseTextOptions = True
        Me.DisplayScaleName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.DisplayScaleName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutDisplayScaleName.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutDisplayScaleName.OptionsTableLayoutItem.RowIndex = 1
        Me.ReportLayoutDisplayScaleName.OptionsTableLayoutItem.ColumnIndex = 0
        Me.DisplayScaleName.ToolTip = "وحدة العرض"
        Me.DisplayScaleName.Visible = True
        Me.DisplayScaleName.Properties.AutoHeight = True
        '
        'HideZeroLines
        '
        Me.ReportDrawerLayout.Controls.Add(Me.HideZeroLines)
        Me.HideZeroLines.Dock = System.Windows.Forms.DockStyle.None
        Me.HideZeroLines.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.HideZeroLines.TabIndex = 2
        Me.HideZeroLines.TabStop = True
        '
        'ReportLayoutHideZeroLines
        '
        Me.ReportLayoutHideZeroLines.Name = "ReportLayoutHideZeroLines"
        Me.ReportLayoutHideZeroLines.Control = Me.HideZeroLines
        Me.ReportLayoutHideZeroLines.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutHideZeroLines.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutHideZeroLines.MinSize = New System.Drawing.Size(80, 34)
        Me.ReportLayoutHideZeroLines.MaxSize = New System.Drawing.Size(0, 34)
        Me.ReportLayoutHideZeroLines.Text = "إخفاء الأسطر الصفرية :"
        Me.ReportLayoutHideZeroLines.TextLocation = DevExpress.Utils.Locations.Right
        Me.ReportLayoutHideZeroLines.TextVisible = False
        Me.HideZeroLines.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.HideZeroLines.Properties.Caption = "إخفاء الأسطر الصفرية"
        Me.HideZeroLines.Properties.GlyphAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.HideZeroLines.Properties.ContentAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.HideZeroLines.Properties.AutoWidth = False
        Me.ReportLayoutHideZeroLines.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutHideZeroLines.OptionsTableLayoutItem.RowIndex = 2
        Me.ReportLayoutHideZeroLines.OptionsTableLayoutItem.ColumnIndex = 0
        Me.HideZeroLines.Properties.AutoHeight = True
        '
        'ReportPrimaryFilters items
        '
        Me.ReportPrimaryFilters.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ReportLayoutProfileName, Me.ReportLayoutDisplayScaleName, Me.ReportLayoutHideZeroLines})
        '
        'ReportDrawerSpace
        '
        Me.ReportDrawerSpace.Name = "ReportDrawerSpace"
        Me.ReportDrawerSpace.AllowHotTrack = False
        Me.ReportDrawerSpace.Size = New System.Drawing.Size(360, 10)
        '
        'ReportDrawerRoot
        '
        Me.ReportDrawerRoot.Name = "ReportDrawerRoot"
        Me.ReportDrawerRoot.Text = ""
        Me.ReportDrawerRoot.TextVisible = False
        Me.ReportDrawerRoot.GroupBordersVisible = False
        Me.ReportDrawerRoot.Padding = New DevExpress.XtraLayout.Utils.Padding(12, 12, 4, 4)
        Me.ReportDrawerRoot.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ReportPrimaryFilters, Me.ReportDrawerSpace})
        '
        'ReportDrawerLayout
        '
        Me.ReportDrawerLayout.Name = "ReportDrawerLayout"
        Me.ReportDrawerLayout.Root = Me.ReportDrawerRoot
        Me.ReportDrawerLayout.OptionsFocus.EnableAutoTabOrder = False
        Me.ReportDrawerLayout.AllowCustomization = False
        Me.ReportDrawerLayout.AutoScroll = False
        Me.ReportDrawerLayout.AutoSize = True
        Me.ReportDrawerLayout.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ReportDrawerLayout.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ReportDrawerLayout.Dock = System.Windows.Forms.DockStyle.Top
        Me.ReportDrawerLayout.Size = New System.Drawing.Size(360, 337)
        '
        'ReportDrawerViewport
        '
        Me.ReportDrawerViewport.Name = "ReportDrawerViewport"
        Me.ReportDrawerViewport.AutoScroll = True
        Me.ReportDrawerViewport.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ReportDrawerViewport.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportDrawerViewport.Size = New System.Drawing.Size(368, 337)
        Me.ReportDrawerViewport.Controls.Add(Me.ReportDrawerLayout)
        '
        'ReportDrawerTitle
        '
        Me.ReportDrawerTitle.Name = "ReportDrawerTitle"
        Me.ReportDrawerTitle.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.ReportDrawerTitle.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.ReportDrawerTitle.Appearance.Options.UseFont = True
        Me.ReportDrawerTitle.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.ReportDrawerTitle.Margin = New System.Windows.Forms.Padding(0)
        Me.ReportDrawerTitle.Padding = New System.Windows.Forms.Padding(0)
        Me.ReportDrawerTitle.Text = "فلاتر التقرير"
        Me.ReportDrawerTitle.Appearance.Options.UseTextOptions = True
        Me.ReportDrawerTitle.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ReportDrawerTitle.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'BtnPinReportFilters
        '
        Me.BtnPinReportFilters.Name = "BtnPinReportFilters"
        Me.BtnPinReportFilters.Text = ""
        Me.BtnPinReportFilters.AccessibleName = "تثبيت لوحة الفلاتر"
        Me.BtnPinReportFilters.ToolTip = "إبقاء لوحة الفلاتر مفتوحة عند النقر خارجها"
        Me.BtnPinReportFilters.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BtnPinReportFilters.Margin = New System.Windows.Forms.Padding(6, 2, 0, 2)
        Me.BtnPinReportFilters.Size = New System.Drawing.Size(28, 28)
        Me.BtnPinReportFilters.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnPinReportFilters.ImageOptions.SvgImage = CType(resources.GetObject("ReportPinImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnPinReportFilters.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.BtnPinReportFilters.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnPinReportFilters.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.None
        Me.BtnPinReportFilters.ImageOptions.ImageToTextIndent = 0
        '
        'ReportDrawerHeaderLayout
        '
        Me.ReportDrawerHeaderLayout.Name = "ReportDrawerHeaderLayout"
        Me.ReportDrawerHeaderLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportDrawerHeaderLayout.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ReportDrawerHeaderLayout.Padding = New System.Windows.Forms.Padding(8, 0, 8, 0)
        Me.ReportDrawerHeaderLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.ReportDrawerHeaderLayout.ColumnCount = 3
        Me.ReportDrawerHeaderLayout.RowCount = 1
        Me.ReportDrawerHeaderLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.ReportDrawerHeaderLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.ReportDrawerHeaderLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ReportDrawerHeaderLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ReportDrawerHeaderLayout.Controls.Add(Me.ReportDrawerTitle, 0, 0)
        Me.ReportDrawerHeaderLayout.Controls.Add(Me.BtnPinReportFilters, 1, 0)
        '
        'ReportDrawerHeader
        '
        Me.ReportDrawerHeader.Name = "ReportDrawerHeader"
        Me.ReportDrawerHeader.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ReportDrawerHeader.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.ReportDrawerHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.ReportDrawerHeader.Size = New System.Drawing.Size(368, 32)
        Me.ReportDrawerHeader.Controls.Add(Me.ReportDrawerHeaderLayout)
        '
        'ReportFilterDrawer
        '
        Me.ReportFilterDrawer.Name = "ReportFilterDrawer"
        Me.ReportFilterDrawer.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ReportFilterDrawer.Dock = System.Windows.Forms.DockStyle.Left
        Me.ReportFilterDrawer.Size = New System.Drawing.Size(384, 384)
        Me.ReportFilterDrawer.Padding = New System.Windows.Forms.Padding(8, 8, 8, 8)
        Me.ReportFilterDrawer.Visible = False
        Me.ReportFilterDrawer.Controls.Add(Me.ReportDrawerViewport)
        Me.ReportFilterDrawer.Controls.Add(Me.ReportDrawerHeader)
        '
        'ReportResultsHost
        '
        Me.ReportResultsHost.Name = "ReportResultsHost"
        Me.ReportResultsHost.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ReportResultsHost.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.ReportResultsHost.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportResultsHost.Size = New System.Drawing.Size(840, 400)
        Me.ReportResultsHost.Padding = New System.Windows.Forms.Padding(16, 16, 16, 16)
        Me.ReportResultsHost.Controls.Add(Me.TabStatements)
        Me.TabStatements.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabStatements.Visible = True
        Me.ReportResultsHost.Controls.Add(Me.ReportFilterDrawer)
        '
        'SidePanelTop legacy filters host
        '
        Me.SidePanelTop.Visible = False
        Me.SidePanelTop.Dock = System.Windows.Forms.DockStyle.None
        Me.SidePanelTop.Size = New System.Drawing.Size(1, 1)
        '
        'Form shell
        '
        Me.Controls.Add(Me.ReportFilterLayout)
        Me.Controls.Add(Me.ReportResultsHost)
        Me.Controls.SetChildIndex(Me.ReportFilterLayout, 1)
        Me.Controls.SetChildIndex(Me.ReportResultsHost, 0)
        Me.PanelActions.SendToBack()
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.KeyPreview = True
        Me.MinimumSize = New System.Drawing.Size(640, 400)
        Me.ClientSize = New System.Drawing.Size(840, 540)
        CType(Me.ReportLayoutHideZeroLines, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutDisplayScaleName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutProfileName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutBranchLookup, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutToDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutFromDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutIssueLookup, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutPeriodLookup, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportDrawerSpace, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportPrimaryFilters, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportDrawerRoot, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportDrawerLayout, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportDrawerHeader, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportFilterDrawer, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportResultsHost, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutSummary, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutFilterButton, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportQuickFilters, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportFilterRoot, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportFilterLayout, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ReportDrawerViewport.ResumeLayout(False)
        Me.ReportDrawerHeader.ResumeLayout(False)
        Me.ReportFilterDrawer.ResumeLayout(False)
        Me.ReportResultsHost.ResumeLayout(False)
        Me.ReportDrawerLayout.ResumeLayout(False)
        Me.ReportDrawerLayout.PerformLayout()
        Me.ReportFilterLayout.ResumeLayout(False)
        Me.WindowState = FormWindowState.Maximized
        Me.AutoScaleDimensions = New Drawing.SizeF(7.0!, 15.0!)
        Me.Font = New Drawing.Font("Segoe UI", 9.0!)
        Me.Controls.Add(Me.StatusLabel)
        Me.StatusLabel.Dock = DockStyle.Bottom
        Me.StatusLabel.Height = 32
        Me.StatusLabel.Padding = New Padding(10, 3, 10, 3)
        Me.StatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StatusLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.StatusLabel.Appearance.Options.UseTextOptions = True
        Me.Controls.SetChildIndex(Me.StatusLabel, 2)
        Me.ResumeLayout(False)
    End Sub


End Class
