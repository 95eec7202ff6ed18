Partial Class FrmFiscalYearClosingWizard
    Inherits DevExpress.XtraEditors.XtraForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        components = New ComponentModel.Container()
        Dim resourcesFinalReport As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmFinalReport))
        Dim resourcesItemJardMemo As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmItemJardMemo))
        Dim resourcesQaidMaly As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmQaidMaly))
        Dim resourcesMain As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmMain))
        Dim resourcesTreeCost As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmTreeCost))
        Dim resourcesChoseCombany As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmChoseCombany))
        Dim resourcesAledafat As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmAledafat))
        Dim resourcesRfqCompare As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmRfqCompare))
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.BodyScroll = New DevExpress.XtraEditors.XtraScrollableControl()
        Me.BodyTable = New System.Windows.Forms.TableLayoutPanel()
        Me.GroupMethod = New DevExpress.XtraEditors.GroupControl()
        Me.MethodCards = New System.Windows.Forms.TableLayoutPanel()
        Me.SelectRollover = New DevExpress.XtraEditors.CheckButton()
        Me.SelectZeroOnly = New DevExpress.XtraEditors.CheckButton()
        Me.GroupYear = New DevExpress.XtraEditors.GroupControl()
        Me.YearTable = New System.Windows.Forms.TableLayoutPanel()
        Me.LabelClosedFrom = New DevExpress.XtraEditors.LabelControl()
        Me.ClosedFromDate = New DevExpress.XtraEditors.DateEdit()
        Me.LabelClosedTo = New DevExpress.XtraEditors.LabelControl()
        Me.ClosedToDate = New DevExpress.XtraEditors.DateEdit()
        Me.LabelNewFrom = New DevExpress.XtraEditors.LabelControl()
        Me.NewPeriodFromDate = New DevExpress.XtraEditors.DateEdit()
        Me.LabelNewTo = New DevExpress.XtraEditors.LabelControl()
        Me.NewPeriodToDate = New DevExpress.XtraEditors.DateEdit()
        Me.LabelOldName = New DevExpress.XtraEditors.LabelControl()
        Me.OldPeriodName = New DevExpress.XtraEditors.TextEdit()
        Me.LabelNewName = New DevExpress.XtraEditors.LabelControl()
        Me.NewPeriodName = New DevExpress.XtraEditors.TextEdit()
        Me.PeriodExplanation = New DevExpress.XtraEditors.LabelControl()
        Me.ModeHost = New System.Windows.Forms.Panel()
        Me.GroupArchiveData = New DevExpress.XtraEditors.GroupControl()
        Me.ArchiveTable = New System.Windows.Forms.TableLayoutPanel()
        Me.LabelArchiveDatabase = New DevExpress.XtraEditors.LabelControl()
        Me.ArchiveDatabaseName = New DevExpress.XtraEditors.TextEdit()
        Me.LabelArchiveCompany = New DevExpress.XtraEditors.LabelControl()
        Me.ArchiveCompanyName = New DevExpress.XtraEditors.TextEdit()
        Me.CreateArchiveClosingJournal = New DevExpress.XtraEditors.CheckEdit()
        Me.GroupZeroOnlyData = New DevExpress.XtraEditors.GroupControl()
        Me.ZeroOnlyExplanation = New DevExpress.XtraEditors.LabelControl()
        Me.GroupOpening = New DevExpress.XtraEditors.GroupControl()
        Me.OpeningCards = New System.Windows.Forms.TableLayoutPanel()
        Me.SelectOpeningJournalInventory = New DevExpress.XtraEditors.CheckButton()
        Me.SelectOpeningJournal = New DevExpress.XtraEditors.CheckButton()
        Me.SelectDirectOpening = New DevExpress.XtraEditors.CheckButton()
        Me.DetailsPanel = New DevExpress.XtraEditors.PanelControl()
        Me.GridSteps = New DevExpress.XtraGrid.GridControl()
        Me.ViewSteps = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ColStepName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColStatus = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColDetails = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.RepoStepDetails = New DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit()
        Me.SummaryPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.SummaryLabel = New DevExpress.XtraEditors.LabelControl()
        Me.BtnDetails = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnAnalyze = New DevExpress.XtraEditors.SimpleButton()
        Me.Commands = New System.Windows.Forms.FlowLayoutPanel()
        Me.BtnExecute = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnAdvanced = New DevExpress.XtraEditors.DropDownButton()
        Me.BtnHelp = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnClose = New DevExpress.XtraEditors.SimpleButton()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DebounceTimer = New System.Windows.Forms.Timer(Me.components)
        Me.BarManagerAdvanced = New DevExpress.XtraBars.BarManager(Me.components)
        Me.BtnResume = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnReopenArchive = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnBuildAdjustment = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnPostAdjustment = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnRealign = New DevExpress.XtraBars.BarButtonItem()
        Me.PopupAdvanced = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.BarDockControlTop = New DevExpress.XtraBars.BarDockControl()
        Me.BarDockControlBottom = New DevExpress.XtraBars.BarDockControl()
        Me.BarDockControlLeft = New DevExpress.XtraBars.BarDockControl()
        Me.BarDockControlRight = New DevExpress.XtraBars.BarDockControl()
        CType(Me.GroupMethod, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupYear, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ClosedFromDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ClosedFromDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ClosedToDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ClosedToDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NewPeriodFromDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NewPeriodFromDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NewPeriodToDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NewPeriodToDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.OldPeriodName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NewPeriodName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupArchiveData, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ArchiveDatabaseName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ArchiveCompanyName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CreateArchiveClosingJournal.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupZeroOnlyData, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupOpening, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DetailsPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridSteps, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ViewSteps, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepoStepDetails, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BarManagerAdvanced, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PopupAdvanced, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupMethod, System.Windows.Forms.Control).SuspendLayout()
        CType(Me.GroupYear, System.Windows.Forms.Control).SuspendLayout()
        CType(Me.GroupArchiveData, System.Windows.Forms.Control).SuspendLayout()
        CType(Me.GroupZeroOnlyData, System.Windows.Forms.Control).SuspendLayout()
        CType(Me.GroupOpening, System.Windows.Forms.Control).SuspendLayout()
        CType(Me.DetailsPanel, System.Windows.Forms.Control).SuspendLayout()
        Me.MethodCards.SuspendLayout()
        Me.YearTable.SuspendLayout()
        Me.ArchiveTable.SuspendLayout()
        Me.OpeningCards.SuspendLayout()
        Me.ModeHost.SuspendLayout()
        Me.BodyTable.SuspendLayout()
        CType(Me.BodyScroll, System.Windows.Forms.Control).SuspendLayout()
        Me.SummaryPanel.SuspendLayout()
        Me.Commands.SuspendLayout()
        Me.SuspendLayout()
        '
        'HeaderLabel
        '
        Me.ConfigureHeaderLabel(Me.HeaderLabel, "إقفال السنة وبدء سنة جديدة")
        CType(Me.HeaderLabel, System.Windows.Forms.Control).Name = "HeaderLabel"
        CType(Me.HeaderLabel, System.Windows.Forms.Control).TabIndex = 6
        '
        'DescriptionLabel
        '
        Me.ConfigureDescriptionLabel(Me.DescriptionLabel, "يُحفظ كل ما سبق في أرشيف، وتبدأ السنة الجديدة بأرصدتها ومخزونها.")
        CType(Me.DescriptionLabel, System.Windows.Forms.Control).Name = "DescriptionLabel"
        CType(Me.DescriptionLabel, System.Windows.Forms.Control).TabIndex = 5
        '
        'BodyScroll
        '
        Me.BodyScroll.AutoScroll = True
        Me.BodyScroll.AutoScrollMinSize = New System.Drawing.Size(0, 458)
        CType(Me.BodyScroll, System.Windows.Forms.Control).Controls.Add(Me.BodyTable)
        CType(Me.BodyScroll, System.Windows.Forms.Control).Dock = System.Windows.Forms.DockStyle.Fill
        CType(Me.BodyScroll, System.Windows.Forms.Control).Name = "BodyScroll"
        CType(Me.BodyScroll, System.Windows.Forms.Control).Padding = New System.Windows.Forms.Padding(6, 2, 6, 2)
        CType(Me.BodyScroll, System.Windows.Forms.Control).TabIndex = 0
        '
        'BodyTable
        '
        Me.BodyTable.ColumnCount = 1
        Me.BodyTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.BodyTable.Controls.Add(Me.GroupMethod, 0, 0)
        Me.BodyTable.Controls.Add(Me.GroupYear, 0, 1)
        Me.BodyTable.Controls.Add(Me.ModeHost, 0, 2)
        Me.BodyTable.Controls.Add(Me.GroupOpening, 0, 3)
        Me.BodyTable.Dock = System.Windows.Forms.DockStyle.Top
        Me.BodyTable.Name = "BodyTable"
        Me.BodyTable.RowCount = 4
        Me.BodyTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 90.0!))
        Me.BodyTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 172.0!))
        Me.BodyTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 104.0!))
        Me.BodyTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 88.0!))
        Me.BodyTable.Size = New System.Drawing.Size(956, 454)
        Me.BodyTable.TabIndex = 0
        '
        'GroupMethod
        '
        Me.ConfigureGroup(Me.GroupMethod, "الطريقة", 6)
        CType(Me.GroupMethod, System.Windows.Forms.Control).Controls.Add(Me.MethodCards)
        CType(Me.GroupMethod, System.Windows.Forms.Control).Name = "GroupMethod"
        CType(Me.GroupMethod, System.Windows.Forms.Control).TabIndex = 0
        '
        'MethodCards
        '
        Me.MethodCards.ColumnCount = 2
        Me.MethodCards.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.MethodCards.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.MethodCards.Controls.Add(Me.SelectRollover, 0, 0)
        Me.MethodCards.Controls.Add(Me.SelectZeroOnly, 1, 0)
        Me.MethodCards.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MethodCards.Name = "MethodCards"
        Me.MethodCards.Padding = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.MethodCards.RowCount = 1
        Me.MethodCards.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.MethodCards.TabIndex = 0
        '
        'SelectRollover
        '
        Me.ConfigureChoiceButton(Me.SelectRollover, 1, "أرشيف في قاعدة جديدة (موصى به)" & System.Environment.NewLine & "تُحفظ السنة المقفلة في قاعدة مستقلة", "إنشاء قاعدة أرشيف للسنة السابقة أولاً، ثم بدء سنة جديدة داخل قاعدة التشغيل. لا تُمسح حرك" &
        "ة قاعدة التشغيل قبل نجاح تكوين الأرشيف.", CType(resourcesFinalReport.GetObject("BtnTarhel.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage), 28)
        CType(Me.SelectRollover, System.Windows.Forms.Control).Name = "SelectRollover"
        CType(Me.SelectRollover, System.Windows.Forms.Control).TabIndex = 0
        '
        'SelectZeroOnly
        '
        Me.ConfigureChoiceButton(Me.SelectZeroOnly, 1, "تصفير في القاعدة نفسها" & System.Environment.NewLine & "دون قاعدة أرشيف، بنسختين احتياطيتين", "بدء سنة جديدة داخل قاعدة التشغيل الحالية دون إنشاء قاعدة أرشيف. يُحاول النظام إنشاء نسختين احتياطيتين" &
        " قبل تصفير الحركة.", CType(resourcesItemJardMemo.GetObject("BtnAutoZero.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage), 28)
        CType(Me.SelectZeroOnly, System.Windows.Forms.Control).Name = "SelectZeroOnly"
        CType(Me.SelectZeroOnly, System.Windows.Forms.Control).TabIndex = 1
        '
        'GroupYear
        '
        Me.ConfigureGroup(Me.GroupYear, "السنة", 6)
        CType(Me.GroupYear, System.Windows.Forms.Control).Controls.Add(Me.YearTable)
        CType(Me.GroupYear, System.Windows.Forms.Control).Name = "GroupYear"
        CType(Me.GroupYear, System.Windows.Forms.Control).TabIndex = 1
        '
        'YearTable
        '
        Me.YearTable.ColumnCount = 4
        Me.YearTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 150.0!))
        Me.YearTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.YearTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 150.0!))
        Me.YearTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.YearTable.Controls.Add(Me.LabelClosedFrom, 0, 0)
        Me.YearTable.Controls.Add(Me.ClosedFromDate, 1, 0)
        Me.YearTable.Controls.Add(Me.LabelClosedTo, 2, 0)
        Me.YearTable.Controls.Add(Me.ClosedToDate, 3, 0)
        Me.YearTable.Controls.Add(Me.LabelNewFrom, 0, 1)
        Me.YearTable.Controls.Add(Me.NewPeriodFromDate, 1, 1)
        Me.YearTable.Controls.Add(Me.LabelNewTo, 2, 1)
        Me.YearTable.Controls.Add(Me.NewPeriodToDate, 3, 1)
        Me.YearTable.Controls.Add(Me.LabelOldName, 0, 2)
        Me.YearTable.Controls.Add(Me.OldPeriodName, 1, 2)
        Me.YearTable.Controls.Add(Me.LabelNewName, 2, 2)
        Me.YearTable.Controls.Add(Me.NewPeriodName, 3, 2)
        Me.YearTable.Controls.Add(Me.PeriodExplanation, 0, 3)
        Me.YearTable.SetColumnSpan(Me.PeriodExplanation, 4)
        Me.YearTable.Dock = System.Windows.Forms.DockStyle.Fill
        Me.YearTable.Name = "YearTable"
        Me.YearTable.Padding = New System.Windows.Forms.Padding(8, 4, 8, 2)
        Me.YearTable.RowCount = 4
        Me.YearTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.YearTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.YearTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.YearTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.YearTable.TabIndex = 0
        '
        'LabelClosedFrom
        '
        Me.ConfigureFieldLabel(Me.LabelClosedFrom, "السنة المقفلة من :")
        CType(Me.LabelClosedFrom, System.Windows.Forms.Control).Name = "LabelClosedFrom"
        '
        'ClosedFromDate
        '
        Me.ConfigureDateEditor(Me.ClosedFromDate)
        Me.ConfigureReadOnlyDate(Me.ClosedFromDate)
        CType(Me.ClosedFromDate, System.Windows.Forms.Control).Name = "ClosedFromDate"
        Me.ClosedFromDate.ToolTip = "أول يوم في السنة التي ستُقفل (يحسبه الفحص ولا يُعدَّل)"
        '
        'LabelClosedTo
        '
        Me.ConfigureFieldLabel(Me.LabelClosedTo, "حتى :")
        CType(Me.LabelClosedTo, System.Windows.Forms.Control).Name = "LabelClosedTo"
        '
        'ClosedToDate
        '
        Me.ConfigureDateEditor(Me.ClosedToDate)
        Me.ConfigureReadOnlyDate(Me.ClosedToDate)
        CType(Me.ClosedToDate, System.Windows.Forms.Control).Name = "ClosedToDate"
        Me.ClosedToDate.ToolTip = "آخر يوم في السنة التي ستُقفل (يحسبه الفحص ولا يُعدَّل)"
        '
        'LabelNewFrom
        '
        Me.ConfigureFieldLabel(Me.LabelNewFrom, "السنة الجديدة من :")
        CType(Me.LabelNewFrom, System.Windows.Forms.Control).Name = "LabelNewFrom"
        '
        'NewPeriodFromDate
        '
        Me.ConfigureDateEditor(Me.NewPeriodFromDate)
        CType(Me.NewPeriodFromDate, System.Windows.Forms.Control).Name = "NewPeriodFromDate"
        CType(Me.NewPeriodFromDate, System.Windows.Forms.Control).TabIndex = 1
        Me.NewPeriodFromDate.ToolTip = "أول يوم في السنة المالية الجديدة"
        '
        'LabelNewTo
        '
        Me.ConfigureFieldLabel(Me.LabelNewTo, "حتى :")
        CType(Me.LabelNewTo, System.Windows.Forms.Control).Name = "LabelNewTo"
        '
        'NewPeriodToDate
        '
        Me.ConfigureDateEditor(Me.NewPeriodToDate)
        CType(Me.NewPeriodToDate, System.Windows.Forms.Control).Name = "NewPeriodToDate"
        CType(Me.NewPeriodToDate, System.Windows.Forms.Control).TabIndex = 2
        Me.NewPeriodToDate.ToolTip = "يقترحها النظام سنة كاملة من تاريخ البداية، ويمكنك تعديلها"
        '
        'LabelOldName
        '
        Me.ConfigureFieldLabel(Me.LabelOldName, "اسم السنة المقفلة :")
        CType(Me.LabelOldName, System.Windows.Forms.Control).Name = "LabelOldName"
        '
        'OldPeriodName
        '
        Me.ConfigureEditor(Me.OldPeriodName)
        CType(Me.OldPeriodName, System.Windows.Forms.Control).Name = "OldPeriodName"
        Me.OldPeriodName.Properties.MaxLength = 100
        CType(Me.OldPeriodName, System.Windows.Forms.Control).TabIndex = 3
        Me.OldPeriodName.ToolTip = "الاسم الذي تُحفظ به السنة المقفلة في الفترات المالية"
        '
        'LabelNewName
        '
        Me.ConfigureFieldLabel(Me.LabelNewName, "اسم السنة الجديدة :")
        CType(Me.LabelNewName, System.Windows.Forms.Control).Name = "LabelNewName"
        '
        'NewPeriodName
        '
        Me.ConfigureEditor(Me.NewPeriodName)
        CType(Me.NewPeriodName, System.Windows.Forms.Control).Name = "NewPeriodName"
        Me.NewPeriodName.Properties.MaxLength = 100
        CType(Me.NewPeriodName, System.Windows.Forms.Control).TabIndex = 4
        Me.NewPeriodName.ToolTip = "الاسم الذي تُنشأ به السنة الجديدة في الفترات المالية"
        '
        'PeriodExplanation
        '
        Me.ConfigureNoteLabel(Me.PeriodExplanation, "")
        CType(Me.PeriodExplanation, System.Windows.Forms.Control).Name = "PeriodExplanation"
        '
        'ModeHost
        '
        Me.ModeHost.Controls.Add(Me.GroupArchiveData)
        Me.ModeHost.Controls.Add(Me.GroupZeroOnlyData)
        Me.ModeHost.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ModeHost.Margin = New System.Windows.Forms.Padding(0, 0, 0, 6)
        Me.ModeHost.Name = "ModeHost"
        Me.ModeHost.TabIndex = 2
        '
        'GroupArchiveData
        '
        Me.ConfigureGroup(Me.GroupArchiveData, "الأرشيف", 0)
        CType(Me.GroupArchiveData, System.Windows.Forms.Control).Controls.Add(Me.ArchiveTable)
        CType(Me.GroupArchiveData, System.Windows.Forms.Control).Name = "GroupArchiveData"
        CType(Me.GroupArchiveData, System.Windows.Forms.Control).TabIndex = 0
        '
        'ArchiveTable
        '
        Me.ArchiveTable.ColumnCount = 4
        Me.ArchiveTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 150.0!))
        Me.ArchiveTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ArchiveTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 150.0!))
        Me.ArchiveTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ArchiveTable.Controls.Add(Me.LabelArchiveDatabase, 0, 0)
        Me.ArchiveTable.Controls.Add(Me.ArchiveDatabaseName, 1, 0)
        Me.ArchiveTable.Controls.Add(Me.LabelArchiveCompany, 2, 0)
        Me.ArchiveTable.Controls.Add(Me.ArchiveCompanyName, 3, 0)
        Me.ArchiveTable.Controls.Add(Me.CreateArchiveClosingJournal, 0, 1)
        Me.ArchiveTable.SetColumnSpan(Me.CreateArchiveClosingJournal, 4)
        Me.ArchiveTable.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ArchiveTable.Name = "ArchiveTable"
        Me.ArchiveTable.Padding = New System.Windows.Forms.Padding(8, 4, 8, 2)
        Me.ArchiveTable.RowCount = 3
        Me.ArchiveTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.ArchiveTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.ArchiveTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ArchiveTable.TabIndex = 0
        '
        'LabelArchiveDatabase
        '
        Me.ConfigureFieldLabel(Me.LabelArchiveDatabase, "اسم قاعدة الأرشيف :")
        CType(Me.LabelArchiveDatabase, System.Windows.Forms.Control).Name = "LabelArchiveDatabase"
        '
        'ArchiveDatabaseName
        '
        Me.ConfigureEditor(Me.ArchiveDatabaseName)
        CType(Me.ArchiveDatabaseName, System.Windows.Forms.Control).Name = "ArchiveDatabaseName"
        CType(Me.ArchiveDatabaseName, System.Windows.Forms.Control).TabIndex = 0
        Me.ArchiveDatabaseName.ToolTip = "اسم قاعدة البيانات التي ستحتفظ بتفاصيل السنة السابقة. يُنشأ الأرشيف أولاً، وإذا تعذر تكوينه فلن يمسح النظام حركة قاعدة التشغيل."
        '
        'LabelArchiveCompany
        '
        Me.ConfigureFieldLabel(Me.LabelArchiveCompany, "اسمه في قائمة الشركات :")
        CType(Me.LabelArchiveCompany, System.Windows.Forms.Control).Name = "LabelArchiveCompany"
        '
        'ArchiveCompanyName
        '
        Me.ConfigureEditor(Me.ArchiveCompanyName)
        CType(Me.ArchiveCompanyName, System.Windows.Forms.Control).Name = "ArchiveCompanyName"
        CType(Me.ArchiveCompanyName, System.Windows.Forms.Control).TabIndex = 1
        Me.ArchiveCompanyName.ToolTip = "الاسم الظاهر للأرشيف في شاشة اختيار الشركة"
        '
        'CreateArchiveClosingJournal
        '
        CType(Me.CreateArchiveClosingJournal, System.Windows.Forms.Control).Dock = System.Windows.Forms.DockStyle.Fill
        CType(Me.CreateArchiveClosingJournal, System.Windows.Forms.Control).Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        CType(Me.CreateArchiveClosingJournal, System.Windows.Forms.Control).Name = "CreateArchiveClosingJournal"
        Me.CreateArchiveClosingJournal.Properties.Caption = "إنشاء قيد إقفال داخل الأرشيف"
        CType(Me.CreateArchiveClosingJournal, System.Windows.Forms.Control).TabIndex = 2
        Me.CreateArchiveClosingJournal.ToolTip = "اختياري: تعذر هذا القيد لا يمنع استخدام أرشيف تم إنشاؤه بصورة سليمة"
        '
        'GroupZeroOnlyData
        '
        Me.ConfigureGroup(Me.GroupZeroOnlyData, "ما الذي سيحدث عند التصفير؟", 0)
        CType(Me.GroupZeroOnlyData, System.Windows.Forms.Control).Controls.Add(Me.ZeroOnlyExplanation)
        CType(Me.GroupZeroOnlyData, System.Windows.Forms.Control).Name = "GroupZeroOnlyData"
        CType(Me.GroupZeroOnlyData, System.Windows.Forms.Control).TabIndex = 1
        '
        'ZeroOnlyExplanation
        '
        Me.ConfigureNoteLabel(Me.ZeroOnlyExplanation, "تبدأ السنة الجديدة داخل قاعدة التشغيل الحالية دون إنشاء قاعدة أرشيف." & System.Environment.NewLine & "يحاول النظام إنشاء نسختين احتياطيتين أولاً، ثم يثبّت أر" &
        "صدة أول المدة بالطريقة المختارة أدناه.")
        CType(Me.ZeroOnlyExplanation, System.Windows.Forms.Control).Padding = New System.Windows.Forms.Padding(12, 6, 12, 4)
        CType(Me.ZeroOnlyExplanation, System.Windows.Forms.Control).Name = "ZeroOnlyExplanation"
        CType(Me.ZeroOnlyExplanation, System.Windows.Forms.Control).TabIndex = 0
        '
        'GroupOpening
        '
        Me.ConfigureGroup(Me.GroupOpening, "أرصدة أول المدة", 0)
        CType(Me.GroupOpening, System.Windows.Forms.Control).Controls.Add(Me.OpeningCards)
        CType(Me.GroupOpening, System.Windows.Forms.Control).Name = "GroupOpening"
        CType(Me.GroupOpening, System.Windows.Forms.Control).TabIndex = 3
        '
        'OpeningCards
        '
        Me.OpeningCards.ColumnCount = 3
        Me.OpeningCards.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 34.0!))
        Me.OpeningCards.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.0!))
        Me.OpeningCards.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.0!))
        Me.OpeningCards.Controls.Add(Me.SelectOpeningJournalInventory, 0, 0)
        Me.OpeningCards.Controls.Add(Me.SelectOpeningJournal, 1, 0)
        Me.OpeningCards.Controls.Add(Me.SelectDirectOpening, 2, 0)
        Me.OpeningCards.Dock = System.Windows.Forms.DockStyle.Fill
        Me.OpeningCards.Name = "OpeningCards"
        Me.OpeningCards.Padding = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.OpeningCards.RowCount = 1
        Me.OpeningCards.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.OpeningCards.TabIndex = 0
        '
        'SelectOpeningJournalInventory
        '
        Me.ConfigureChoiceButton(Me.SelectOpeningJournalInventory, 2, "قيد افتتاحي ومخزون أول المدة (موصى به)", "قيد افتتاحي: نعم  |  مخزون أول المدة: نعم  |  يُنشأ القيد وتُستعاد أرصدة الأصناف بمستندات افتتاحية.", CType(resourcesMain.GetObject("BarFatoraFirst.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage), 24)
        CType(Me.SelectOpeningJournalInventory, System.Windows.Forms.Control).Name = "SelectOpeningJournalInventory"
        CType(Me.SelectOpeningJournalInventory, System.Windows.Forms.Control).TabIndex = 0
        '
        'SelectOpeningJournal
        '
        Me.ConfigureChoiceButton(Me.SelectOpeningJournal, 2, "قيد افتتاحي فقط، دون مخزون أول المدة", "قيد افتتاحي: نعم  |  مخزون أول المدة: لا  |  يُنشأ قيد للحسابات الدائمة وتُصفّر أرصدة الأصناف.", CType(resourcesQaidMaly.GetObject("BtnFinalQaid.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage), 24)
        CType(Me.SelectOpeningJournal, System.Windows.Forms.Control).Name = "SelectOpeningJournal"
        CType(Me.SelectOpeningJournal, System.Windows.Forms.Control).TabIndex = 1
        '
        'SelectDirectOpening
        '
        Me.ConfigureChoiceButton(Me.SelectDirectOpening, 2, "ترصيد مباشر دون مستندات افتتاحية", "قيد افتتاحي: لا  |  مخزون أول المدة: لا  |  تُرحّل الحسابات الدائمة إلى أرصدة أول المدة وتُ" &
        "صفّر الأصناف.", CType(resourcesItemJardMemo.GetObject("BtnAutoZero.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage), 24)
        CType(Me.SelectDirectOpening, System.Windows.Forms.Control).Name = "SelectDirectOpening"
        CType(Me.SelectDirectOpening, System.Windows.Forms.Control).TabIndex = 2
        '
        'DetailsPanel
        '
        Me.DetailsPanel.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        CType(Me.DetailsPanel, System.Windows.Forms.Control).Controls.Add(Me.GridSteps)
        CType(Me.DetailsPanel, System.Windows.Forms.Control).Dock = System.Windows.Forms.DockStyle.Bottom
        CType(Me.DetailsPanel, System.Windows.Forms.Control).Name = "DetailsPanel"
        CType(Me.DetailsPanel, System.Windows.Forms.Control).Padding = New System.Windows.Forms.Padding(6, 2, 6, 2)
        CType(Me.DetailsPanel, System.Windows.Forms.Control).Size = New System.Drawing.Size(980, 200)
        CType(Me.DetailsPanel, System.Windows.Forms.Control).TabIndex = 1
        CType(Me.DetailsPanel, System.Windows.Forms.Control).Visible = False
        '
        'GridSteps
        '
        Me.GridSteps.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridSteps.MainView = Me.ViewSteps
        CType(Me.GridSteps, System.Windows.Forms.Control).Name = "GridSteps"
        Me.GridSteps.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.RepoStepDetails})
        CType(Me.GridSteps, System.Windows.Forms.Control).TabIndex = 0
        Me.GridSteps.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.ViewSteps})
        '
        'ViewSteps
        '
        Me.ViewSteps.Appearance.FooterPanel.Options.UseTextOptions = True
        Me.ViewSteps.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ViewSteps.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ViewSteps.Appearance.GroupFooter.Options.UseTextOptions = True
        Me.ViewSteps.Appearance.GroupFooter.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ViewSteps.Appearance.GroupFooter.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ViewSteps.Appearance.GroupRow.Options.UseTextOptions = True
        Me.ViewSteps.Appearance.GroupRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ViewSteps.Appearance.GroupRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ViewSteps.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.ViewSteps.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ViewSteps.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ViewSteps.Appearance.Row.Options.UseTextOptions = True
        Me.ViewSteps.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ViewSteps.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        CType(Me.ViewSteps, DevExpress.XtraGrid.Views.Base.ColumnView).Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.ColStepName, Me.ColStatus, Me.ColDetails})
        Me.ViewSteps.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.CellFocus
        CType(Me.ViewSteps, DevExpress.XtraGrid.Views.Base.BaseView).GridControl = Me.GridSteps
        CType(Me.ViewSteps, DevExpress.XtraGrid.Views.Base.BaseView).Name = "ViewSteps"
        CType(Me.ViewSteps.OptionsBehavior, DevExpress.XtraGrid.Views.Base.ColumnViewOptionsBehavior).Editable = False
        CType(Me.ViewSteps.OptionsBehavior, DevExpress.XtraGrid.Views.Base.ColumnViewOptionsBehavior).ReadOnly = True
        Me.ViewSteps.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.ViewSteps.OptionsView.ColumnAutoWidth = True
        Me.ViewSteps.OptionsView.RowAutoHeight = True
        Me.ViewSteps.OptionsView.ShowAutoFilterRow = False
        Me.ViewSteps.OptionsView.ShowGroupPanel = False
        '
        'ColStepName
        '
        Me.ConfigureGridColumn(Me.ColStepName)
        Me.ColStepName.Caption = "مرحلة الفحص"
        Me.ColStepName.FieldName = "StepName"
        Me.ColStepName.MinWidth = 150
        Me.ColStepName.Name = "ColStepName"
        Me.ColStepName.Visible = True
        Me.ColStepName.VisibleIndex = 0
        Me.ColStepName.Width = 190
        '
        'ColStatus
        '
        Me.ConfigureGridColumn(Me.ColStatus)
        Me.ColStatus.Caption = "الحالة"
        Me.ColStatus.FieldName = "StatusText"
        Me.ColStatus.MinWidth = 120
        Me.ColStatus.Name = "ColStatus"
        Me.ColStatus.Visible = True
        Me.ColStatus.VisibleIndex = 1
        Me.ColStatus.Width = 130
        '
        'ColDetails
        '
        Me.ConfigureGridColumn(Me.ColDetails)
        Me.ColDetails.AppearanceCell.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.ColDetails.Caption = "التفاصيل وطريقة المعالجة"
        Me.ColDetails.ColumnEdit = Me.RepoStepDetails
        Me.ColDetails.FieldName = "Details"
        Me.ColDetails.MinWidth = 360
        Me.ColDetails.Name = "ColDetails"
        Me.ColDetails.Visible = True
        Me.ColDetails.VisibleIndex = 2
        Me.ColDetails.Width = 560
        '
        'RepoStepDetails
        '
        Me.RepoStepDetails.Appearance.Options.UseTextOptions = True
        Me.RepoStepDetails.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.RepoStepDetails.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.RepoStepDetails.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.RepoStepDetails.Name = "RepoStepDetails"
        Me.RepoStepDetails.ReadOnly = True
        Me.RepoStepDetails.ScrollBars = System.Windows.Forms.ScrollBars.None
        '
        'SummaryPanel
        '
        Me.SummaryPanel.ColumnCount = 3
        Me.SummaryPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.SummaryPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 150.0!))
        Me.SummaryPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 130.0!))
        Me.SummaryPanel.Controls.Add(Me.SummaryLabel, 0, 0)
        Me.SummaryPanel.Controls.Add(Me.BtnDetails, 1, 0)
        Me.SummaryPanel.Controls.Add(Me.BtnAnalyze, 2, 0)
        Me.SummaryPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SummaryPanel.Name = "SummaryPanel"
        Me.SummaryPanel.Padding = New System.Windows.Forms.Padding(10, 4, 10, 4)
        Me.SummaryPanel.RowCount = 1
        Me.SummaryPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.SummaryPanel.Size = New System.Drawing.Size(980, 40)
        Me.SummaryPanel.TabIndex = 2
        '
        'SummaryLabel
        '
        Me.ConfigureSummaryLabel(Me.SummaryLabel, "جارٍ الفحص…")
        CType(Me.SummaryLabel, System.Windows.Forms.Control).Name = "SummaryLabel"
        '
        'BtnDetails
        '
        Me.ConfigureSmallCommand(Me.BtnDetails, "تفاصيل الفحص", "إظهار أو إخفاء جدول الفحص ببنوده وطريقة معالجة كل بند", DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(New System.ComponentModel.ComponentResourceManager(GetType(FrmUserGuide)).GetString("ListSvg")))))
        CType(Me.BtnDetails, System.Windows.Forms.Control).Name = "BtnDetails"
        CType(Me.BtnDetails, System.Windows.Forms.Control).TabIndex = 0
        '
        'BtnAnalyze
        '
        Me.ConfigureSmallCommand(Me.BtnAnalyze, "إعادة الفحص", "إعادة فحص الاختيارات والبيانات دون تنفيذ التصفير أو الترحيل", CType(resourcesFinalReport.GetObject("BtnSearch.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage))
        CType(Me.BtnAnalyze, System.Windows.Forms.Control).Name = "BtnAnalyze"
        CType(Me.BtnAnalyze, System.Windows.Forms.Control).TabIndex = 1
        '
        'Commands
        '
        Me.Commands.Controls.Add(Me.BtnExecute)
        Me.Commands.Controls.Add(Me.BtnAdvanced)
        Me.Commands.Controls.Add(Me.BtnHelp)
        Me.Commands.Controls.Add(Me.BtnClose)
        Me.Commands.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Commands.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.Commands.Name = "Commands"
        Me.Commands.Padding = New System.Windows.Forms.Padding(4)
        Me.Commands.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Commands.Size = New System.Drawing.Size(980, 49)
        Me.Commands.TabIndex = 3
        Me.Commands.WrapContents = False
        '
        'BtnExecute
        '
        Me.ConfigureCommand(Me.BtnExecute, "تنفيذ", "تنفيذ إقفال السنة وبدء السنة الجديدة بالاختيارات الظاهرة", CType(resourcesAledafat.GetObject("BtnOk.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage))
        CType(Me.BtnExecute, System.Windows.Forms.Control).Name = "BtnExecute"
        CType(Me.BtnExecute, System.Windows.Forms.Control).TabIndex = 0
        '
        'BtnAdvanced
        '
        Me.ConfigureCommand(Me.BtnAdvanced, "عمليات أخرى", "استكمال عملية أو إدارة الأرشيف وتسويات السنوات السابقة", CType(resourcesChoseCombany.GetObject("BtnSQL.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage))
        Me.BtnAdvanced.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.Hide
        Me.BtnAdvanced.DropDownControl = Me.PopupAdvanced
        CType(Me.BtnAdvanced, System.Windows.Forms.Control).Name = "BtnAdvanced"
        CType(Me.BtnAdvanced, System.Windows.Forms.Control).TabIndex = 1
        '
        'BtnHelp
        '
        Me.ConfigureCommand(Me.BtnHelp, "مساعدة", "شرح الإقفال والترحيل والتصفير وأرصدة أول المدة", CType(resourcesChoseCombany.GetObject("BtnHelp.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage))
        CType(Me.BtnHelp, System.Windows.Forms.Control).Name = "BtnHelp"
        CType(Me.BtnHelp, System.Windows.Forms.Control).TabIndex = 2
        '
        'BtnClose
        '
        Me.ConfigureCommand(Me.BtnClose, "إغلاق", "إغلاق الشاشة (Esc)", CType(resourcesRfqCompare.GetObject("BtnClose.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage))
        CType(Me.BtnClose, System.Windows.Forms.Control).Name = "BtnClose"
        CType(Me.BtnClose, System.Windows.Forms.Control).TabIndex = 3
        '
        'StatusLabel
        '
        Me.ConfigureStatusLabel(Me.StatusLabel, "جارٍ الفحص…")
        CType(Me.StatusLabel, System.Windows.Forms.Control).Name = "StatusLabel"
        CType(Me.StatusLabel, System.Windows.Forms.Control).TabIndex = 4
        '
        'DebounceTimer
        '
        Me.DebounceTimer.Interval = 450
        '
        'BarManagerAdvanced
        '
        Me.BarManagerAdvanced.DockControls.Add(Me.BarDockControlTop)
        Me.BarManagerAdvanced.DockControls.Add(Me.BarDockControlBottom)
        Me.BarManagerAdvanced.DockControls.Add(Me.BarDockControlLeft)
        Me.BarManagerAdvanced.DockControls.Add(Me.BarDockControlRight)
        Me.BarManagerAdvanced.Form = Me
        Me.BarManagerAdvanced.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.BtnResume, Me.BtnReopenArchive, Me.BtnBuildAdjustment, Me.BtnPostAdjustment, Me.BtnRealign})
        Me.BarManagerAdvanced.MaxItemId = 5
        '
        'BtnRealign
        '
        Me.BtnRealign.Caption = "مطابقة افتتاح آخر ترحيل مع الأرشيف"
        Me.BtnRealign.Id = 4
        Me.BtnRealign.ImageOptions.SvgImage = CType(resourcesAledafat.GetObject("BtnOk.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnRealign.Name = "BtnRealign"
        '
        'BtnResume
        '
        Me.BtnResume.Caption = "استكمال عملية متوقفة"
        Me.BtnResume.Id = 0
        Me.BtnResume.ImageOptions.SvgImage = CType(resourcesItemJardMemo.GetObject("BtnNext.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnResume.Name = "BtnResume"
        '
        'BtnReopenArchive
        '
        Me.BtnReopenArchive.Caption = "إعادة فتح سنة مؤرشفة"
        Me.BtnReopenArchive.Id = 1
        Me.BtnReopenArchive.ImageOptions.SvgImage = CType(resourcesTreeCost.GetObject("BtnArsheef.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnReopenArchive.Name = "BtnReopenArchive"
        '
        'BtnBuildAdjustment
        '
        Me.BtnBuildAdjustment.Caption = "تجهيز فروق سنة سابقة"
        Me.BtnBuildAdjustment.Id = 2
        Me.BtnBuildAdjustment.ImageOptions.SvgImage = CType(resourcesTreeCost.GetObject("BtnNew.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnBuildAdjustment.Name = "BtnBuildAdjustment"
        '
        'BtnPostAdjustment
        '
        Me.BtnPostAdjustment.Caption = "اعتماد قيد فرق سنة سابقة"
        Me.BtnPostAdjustment.Id = 3
        Me.BtnPostAdjustment.ImageOptions.SvgImage = CType(resourcesAledafat.GetObject("BtnOk.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnPostAdjustment.Name = "BtnPostAdjustment"
        '
        'PopupAdvanced
        '
        Me.PopupAdvanced.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.BtnRealign), New DevExpress.XtraBars.LinkPersistInfo(Me.BtnResume, True), New DevExpress.XtraBars.LinkPersistInfo(Me.BtnReopenArchive, True), New DevExpress.XtraBars.LinkPersistInfo(Me.BtnBuildAdjustment), New DevExpress.XtraBars.LinkPersistInfo(Me.BtnPostAdjustment)})
        Me.PopupAdvanced.Manager = Me.BarManagerAdvanced
        Me.PopupAdvanced.Name = "PopupAdvanced"
        '
        'BarDockControlTop
        '
        CType(Me.BarDockControlTop, System.Windows.Forms.Control).CausesValidation = False
        Me.BarDockControlTop.Dock = System.Windows.Forms.DockStyle.Top
        CType(Me.BarDockControlTop, DevExpress.XtraBars.Controls.CustomControl).Manager = Me.BarManagerAdvanced
        Me.BarDockControlTop.Size = New System.Drawing.Size(980, 0)
        '
        'BarDockControlBottom
        '
        CType(Me.BarDockControlBottom, System.Windows.Forms.Control).CausesValidation = False
        Me.BarDockControlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        CType(Me.BarDockControlBottom, DevExpress.XtraBars.Controls.CustomControl).Manager = Me.BarManagerAdvanced
        Me.BarDockControlBottom.Size = New System.Drawing.Size(980, 0)
        '
        'BarDockControlLeft
        '
        CType(Me.BarDockControlLeft, System.Windows.Forms.Control).CausesValidation = False
        Me.BarDockControlLeft.Dock = System.Windows.Forms.DockStyle.Left
        CType(Me.BarDockControlLeft, DevExpress.XtraBars.Controls.CustomControl).Manager = Me.BarManagerAdvanced
        Me.BarDockControlLeft.Size = New System.Drawing.Size(0, 640)
        '
        'BarDockControlRight
        '
        CType(Me.BarDockControlRight, System.Windows.Forms.Control).CausesValidation = False
        Me.BarDockControlRight.Dock = System.Windows.Forms.DockStyle.Right
        CType(Me.BarDockControlRight, DevExpress.XtraBars.Controls.CustomControl).Manager = Me.BarManagerAdvanced
        Me.BarDockControlRight.Size = New System.Drawing.Size(0, 640)
        '
        'FrmFiscalYearClosingWizard
        '
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.BtnClose
        Me.ClientSize = New System.Drawing.Size(980, 690)
        Me.Controls.Add(Me.BodyScroll)
        Me.Controls.Add(Me.DetailsPanel)
        Me.Controls.Add(Me.SummaryPanel)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.Controls.Add(Me.BarDockControlLeft)
        Me.Controls.Add(Me.BarDockControlRight)
        Me.Controls.Add(Me.BarDockControlBottom)
        Me.Controls.Add(Me.BarDockControlTop)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.MinimumSize = New System.Drawing.Size(760, 520)
        Me.Name = "FrmFiscalYearClosingWizard"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "إقفال السنة وبدء سنة جديدة"
        CType(Me.GroupMethod, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupYear, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ClosedFromDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ClosedFromDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ClosedToDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ClosedToDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NewPeriodFromDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NewPeriodFromDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NewPeriodToDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NewPeriodToDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.OldPeriodName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NewPeriodName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupArchiveData, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ArchiveDatabaseName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ArchiveCompanyName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CreateArchiveClosingJournal.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupZeroOnlyData, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupOpening, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DetailsPanel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridSteps, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ViewSteps, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepoStepDetails, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BarManagerAdvanced, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PopupAdvanced, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupMethod, System.Windows.Forms.Control).ResumeLayout(False)
        CType(Me.GroupYear, System.Windows.Forms.Control).ResumeLayout(False)
        CType(Me.GroupArchiveData, System.Windows.Forms.Control).ResumeLayout(False)
        CType(Me.GroupZeroOnlyData, System.Windows.Forms.Control).ResumeLayout(False)
        CType(Me.GroupOpening, System.Windows.Forms.Control).ResumeLayout(False)
        CType(Me.DetailsPanel, System.Windows.Forms.Control).ResumeLayout(False)
        Me.MethodCards.ResumeLayout(False)
        Me.YearTable.ResumeLayout(False)
        Me.ArchiveTable.ResumeLayout(False)
        Me.OpeningCards.ResumeLayout(False)
        Me.ModeHost.ResumeLayout(False)
        Me.BodyTable.ResumeLayout(False)
        CType(Me.BodyScroll, System.Windows.Forms.Control).ResumeLayout(False)
        Me.SummaryPanel.ResumeLayout(False)
        Me.Commands.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
