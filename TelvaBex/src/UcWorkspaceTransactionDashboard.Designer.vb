Partial Class UcWorkspaceTransactionDashboard
    Inherits DevExpress.XtraEditors.XtraUserControl

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UcWorkspaceTransactionDashboard))
        Dim ColumnDefinition1 As DevExpress.XtraLayout.ColumnDefinition = New DevExpress.XtraLayout.ColumnDefinition()
        Dim ColumnDefinition2 As DevExpress.XtraLayout.ColumnDefinition = New DevExpress.XtraLayout.ColumnDefinition()
        Dim ColumnDefinition3 As DevExpress.XtraLayout.ColumnDefinition = New DevExpress.XtraLayout.ColumnDefinition()
        Dim ColumnDefinition4 As DevExpress.XtraLayout.ColumnDefinition = New DevExpress.XtraLayout.ColumnDefinition()
        Dim ColumnDefinition5 As DevExpress.XtraLayout.ColumnDefinition = New DevExpress.XtraLayout.ColumnDefinition()
        Dim ColumnDefinition6 As DevExpress.XtraLayout.ColumnDefinition = New DevExpress.XtraLayout.ColumnDefinition()
        Dim RowDefinition1 As DevExpress.XtraLayout.RowDefinition = New DevExpress.XtraLayout.RowDefinition()
        Dim XyDiagram1 As DevExpress.XtraCharts.XYDiagram = New DevExpress.XtraCharts.XYDiagram()
        Dim Series1 As DevExpress.XtraCharts.Series = New DevExpress.XtraCharts.Series()
        Dim SplineAreaSeriesView1 As DevExpress.XtraCharts.SplineAreaSeriesView = New DevExpress.XtraCharts.SplineAreaSeriesView()
        Dim Series2 As DevExpress.XtraCharts.Series = New DevExpress.XtraCharts.Series()
        Dim SideBySideBarSeriesView1 As DevExpress.XtraCharts.SideBySideBarSeriesView = New DevExpress.XtraCharts.SideBySideBarSeriesView()
        Me.pnlFilters = New DevExpress.XtraEditors.PanelControl()
        Me.workspaceFilterBar = New TelvaBex.UcSilaWorkspaceFilterBar()
        Me.pnlDrilldown = New DevExpress.XtraEditors.PanelControl()
        Me.btnClearDrilldown = New DevExpress.XtraEditors.SimpleButton()
        Me.lblActiveDrilldown = New DevExpress.XtraEditors.LabelControl()
        Me.pnlError = New DevExpress.XtraEditors.PanelControl()
        Me.lblError = New DevExpress.XtraEditors.LabelControl()
        Me.btnErrorRetry = New DevExpress.XtraEditors.SimpleButton()
        Me.kpiTable = New DevExpress.XtraLayout.LayoutControl()
        Me.pnlMetric1 = New TelvaBex.UcSilaWorkspaceMetricCard()
        Me.pnlMetric2 = New TelvaBex.UcSilaWorkspaceMetricCard()
        Me.pnlMetric3 = New TelvaBex.UcSilaWorkspaceMetricCard()
        Me.pnlMetric4 = New TelvaBex.UcSilaWorkspaceMetricCard()
        Me.pnlMetric5 = New TelvaBex.UcSilaWorkspaceMetricCard()
        Me.pnlMetric6 = New TelvaBex.UcSilaWorkspaceMetricCard()
        Me.kpiRoot = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.kpiFlowGroup = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.layoutMetric1 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.layoutMetric2 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.layoutMetric3 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.layoutMetric4 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.layoutMetric5 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.layoutMetric6 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.analyticsTable = New DevExpress.Utils.Layout.TablePanel()
        Me.pnlChart = New DevExpress.XtraEditors.PanelControl()
        Me.chartTrend = New DevExpress.XtraCharts.ChartControl()
        Me.pnlTrendDimensions = New System.Windows.Forms.FlowLayoutPanel()
        Me.btnTrendDaily = New DevExpress.XtraEditors.CheckButton()
        Me.btnTrendHourly = New DevExpress.XtraEditors.CheckButton()
        Me.btnTrendWeekday = New DevExpress.XtraEditors.CheckButton()
        Me.btnDimensionBook = New DevExpress.XtraEditors.CheckButton()
        Me.btnDimensionStatus = New DevExpress.XtraEditors.CheckButton()
        Me.btnDimensionPayment = New DevExpress.XtraEditors.CheckButton()
        Me.lblChartTitle = New DevExpress.XtraEditors.LabelControl()
        Me.pnlTopAccounts = New DevExpress.XtraEditors.PanelControl()
        Me.pnlAccountAnalysisSelector = New System.Windows.Forms.FlowLayoutPanel()
        Me.btnPrimaryAnalysis = New DevExpress.XtraEditors.CheckButton()
        Me.btnSecondaryAnalysis = New DevExpress.XtraEditors.CheckButton()
        Me.splitAccountAnalysis = New DevExpress.XtraEditors.SplitContainerControl()
        Me.gcTopAccounts = New DevExpress.XtraGrid.GridControl()
        Me.gvTopAccounts = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colTopAccountName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTopCount = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTopValue = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.lblTopAccountsTitle = New DevExpress.XtraEditors.LabelControl()
        Me.gcSecondaryAccounts = New DevExpress.XtraGrid.GridControl()
        Me.gvSecondaryAccounts = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colSecondaryAccountName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSecondaryCount = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSecondaryValue = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.lblSecondaryAccountsTitle = New DevExpress.XtraEditors.LabelControl()
        Me.pnlMovement = New DevExpress.XtraEditors.PanelControl()
        Me.gcMovement = New DevExpress.XtraGrid.GridControl()
        Me.gvMovement = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colMovementRecordID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colMovementSheetID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colMovementBaseType = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colMovementNo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colMovementDate = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colMovementSheet = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colMovementPrimaryAccount = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colMovementSecondaryAccount = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colMovementAmount = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colMovementSecondaryAmount = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colMovementStatus = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colMovementProject = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.pnlMovementHeader = New DevExpress.XtraEditors.PanelControl()
        Me.lblMovementTitle = New DevExpress.XtraEditors.LabelControl()
        Me.pnlPager = New DevExpress.XtraEditors.PanelControl()
        Me.pagerTable = New DevExpress.Utils.Layout.TablePanel()
        Me.lblRowsInfo = New DevExpress.XtraEditors.LabelControl()
        Me.flowPager = New System.Windows.Forms.FlowLayoutPanel()
        Me.btnFirst = New DevExpress.XtraEditors.SimpleButton()
        Me.btnPrevious = New DevExpress.XtraEditors.SimpleButton()
        Me.btnNext = New DevExpress.XtraEditors.SimpleButton()
        Me.btnLast = New DevExpress.XtraEditors.SimpleButton()
        Me.lblPageInfo = New DevExpress.XtraEditors.LabelControl()
        CType(Me.pnlFilters, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlFilters.SuspendLayout()
        CType(Me.pnlDrilldown, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlDrilldown.SuspendLayout()
        CType(Me.pnlError, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlError.SuspendLayout()
        CType(Me.kpiTable, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.kpiTable.SuspendLayout()
        CType(Me.kpiRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.kpiFlowGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.layoutMetric1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.layoutMetric2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.layoutMetric3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.layoutMetric4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.layoutMetric5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.layoutMetric6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.analyticsTable, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.analyticsTable.SuspendLayout()
        CType(Me.pnlChart, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlChart.SuspendLayout()
        CType(Me.chartTrend, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(XyDiagram1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Series1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(SplineAreaSeriesView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Series2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(SideBySideBarSeriesView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlTrendDimensions.SuspendLayout()
        CType(Me.pnlTopAccounts, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlTopAccounts.SuspendLayout()
        Me.pnlAccountAnalysisSelector.SuspendLayout()
        CType(Me.splitAccountAnalysis, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.splitAccountAnalysis.Panel1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splitAccountAnalysis.Panel1.SuspendLayout()
        CType(Me.splitAccountAnalysis.Panel2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splitAccountAnalysis.Panel2.SuspendLayout()
        Me.splitAccountAnalysis.SuspendLayout()
        CType(Me.gcTopAccounts, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gvTopAccounts, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gcSecondaryAccounts, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gvSecondaryAccounts, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pnlMovement, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlMovement.SuspendLayout()
        CType(Me.gcMovement, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gvMovement, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pnlMovementHeader, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlMovementHeader.SuspendLayout()
        CType(Me.pnlPager, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlPager.SuspendLayout()
        CType(Me.pagerTable, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pagerTable.SuspendLayout()
        Me.flowPager.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlFilters
        '
        Me.pnlFilters.Appearance.BackColor = System.Drawing.Color.White
        Me.pnlFilters.Appearance.Options.UseBackColor = True
        Me.pnlFilters.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlFilters.AutoSize = True
        Me.pnlFilters.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.pnlFilters.Controls.Add(Me.pnlDrilldown)
        Me.pnlFilters.Controls.Add(Me.pnlError)
        Me.pnlFilters.Controls.Add(Me.workspaceFilterBar)
        Me.pnlFilters.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlFilters.Location = New System.Drawing.Point(0, 0)
        Me.pnlFilters.Name = "pnlFilters"
        Me.pnlFilters.Size = New System.Drawing.Size(1280, 52)
        Me.pnlFilters.TabIndex = 0
        '
        'workspaceFilterBar
        '
        Me.workspaceFilterBar.Dock = System.Windows.Forms.DockStyle.Top
        Me.workspaceFilterBar.Location = New System.Drawing.Point(0, 0)
        Me.workspaceFilterBar.Name = "workspaceFilterBar"
        Me.workspaceFilterBar.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.workspaceFilterBar.Size = New System.Drawing.Size(1280, 52)
        Me.workspaceFilterBar.TabIndex = 0
        '
        'pnlDrilldown
        '
        Me.pnlDrilldown.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlDrilldown.Controls.Add(Me.lblActiveDrilldown)
        Me.pnlDrilldown.Controls.Add(Me.btnClearDrilldown)
        Me.pnlDrilldown.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlDrilldown.Location = New System.Drawing.Point(0, 52)
        Me.pnlDrilldown.Name = "pnlDrilldown"
        Me.pnlDrilldown.Padding = New System.Windows.Forms.Padding(12, 4, 12, 4)
        Me.pnlDrilldown.Size = New System.Drawing.Size(1280, 36)
        Me.pnlDrilldown.TabIndex = 2
        Me.pnlDrilldown.Visible = False
        '
        'pnlError
        '
        Me.pnlError.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(237, Byte), Integer))
        Me.pnlError.Appearance.Options.UseBackColor = True
        Me.pnlError.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlError.Controls.Add(Me.lblError)
        Me.pnlError.Controls.Add(Me.btnErrorRetry)
        Me.pnlError.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlError.Location = New System.Drawing.Point(0, 52)
        Me.pnlError.Name = "pnlError"
        Me.pnlError.Padding = New System.Windows.Forms.Padding(14, 3, 14, 3)
        Me.pnlError.Size = New System.Drawing.Size(1280, 40)
        Me.pnlError.TabIndex = 1
        Me.pnlError.Visible = False
        '
        'lblError
        '
        Me.lblError.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.lblError.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(154, Byte), Integer), CType(CType(52, Byte), Integer), CType(CType(18, Byte), Integer))
        Me.lblError.Appearance.Options.UseFont = True
        Me.lblError.Appearance.Options.UseForeColor = True
        Me.lblError.Appearance.Options.UseTextOptions = True
        Me.lblError.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.lblError.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblError.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblError.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblError.Location = New System.Drawing.Point(94, 3)
        Me.lblError.Name = "lblError"
        Me.lblError.Size = New System.Drawing.Size(1172, 34)
        Me.lblError.TabIndex = 0
        '
        'btnErrorRetry
        '
        Me.btnErrorRetry.AllowFocus = False
        Me.btnErrorRetry.Dock = System.Windows.Forms.DockStyle.Left
        Me.btnErrorRetry.ImageOptions.SvgImage = CType(resources.GetObject("btnErrorRetry.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnErrorRetry.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.btnErrorRetry.Location = New System.Drawing.Point(14, 3)
        Me.btnErrorRetry.Name = "btnErrorRetry"
        Me.btnErrorRetry.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btnErrorRetry.Size = New System.Drawing.Size(104, 34)
        Me.btnErrorRetry.TabIndex = 1
        Me.btnErrorRetry.Text = "إعادة المحاولة"
        '
        'btnClearDrilldown
        '
        Me.btnClearDrilldown.AllowFocus = False
        Me.btnClearDrilldown.Dock = System.Windows.Forms.DockStyle.Left
        Me.btnClearDrilldown.ImageOptions.SvgImage = CType(resources.GetObject("btnClearDrilldown.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnClearDrilldown.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.btnClearDrilldown.Location = New System.Drawing.Point(12, 4)
        Me.btnClearDrilldown.Name = "btnClearDrilldown"
        Me.btnClearDrilldown.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btnClearDrilldown.Size = New System.Drawing.Size(104, 28)
        Me.btnClearDrilldown.TabIndex = 10
        Me.btnClearDrilldown.Text = "إلغاء التصفية"
        '
        'lblActiveDrilldown
        '
        Me.lblActiveDrilldown.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.5!)
        Me.lblActiveDrilldown.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(18, Byte), Integer), CType(CType(112, Byte), Integer), CType(CType(94, Byte), Integer))
        Me.lblActiveDrilldown.Appearance.Options.UseFont = True
        Me.lblActiveDrilldown.Appearance.Options.UseForeColor = True
        Me.lblActiveDrilldown.Appearance.Options.UseTextOptions = True
        Me.lblActiveDrilldown.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblActiveDrilldown.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblActiveDrilldown.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblActiveDrilldown.Location = New System.Drawing.Point(102, 4)
        Me.lblActiveDrilldown.Name = "lblActiveDrilldown"
        Me.lblActiveDrilldown.Size = New System.Drawing.Size(1166, 28)
        Me.lblActiveDrilldown.TabIndex = 11
        '
        'kpiTable
        '
        Me.kpiTable.Appearance.Control.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(246, Byte), Integer), CType(CType(249, Byte), Integer))
        Me.kpiTable.Appearance.Control.Options.UseBackColor = True
        Me.kpiTable.AutoSize = False
        Me.kpiTable.Controls.Add(Me.pnlMetric1)
        Me.kpiTable.Controls.Add(Me.pnlMetric2)
        Me.kpiTable.Controls.Add(Me.pnlMetric3)
        Me.kpiTable.Controls.Add(Me.pnlMetric4)
        Me.kpiTable.Controls.Add(Me.pnlMetric5)
        Me.kpiTable.Controls.Add(Me.pnlMetric6)
        Me.kpiTable.Dock = System.Windows.Forms.DockStyle.Top
        Me.kpiTable.Location = New System.Drawing.Point(0, 52)
        Me.kpiTable.Name = "kpiTable"
        Me.kpiTable.MinimumSize = New System.Drawing.Size(0, 136)
        Me.kpiTable.OptionsView.RightToLeftMirroringApplied = True
        Me.kpiTable.Root = Me.kpiRoot
        Me.kpiTable.Size = New System.Drawing.Size(1280, 136)
        Me.kpiTable.TabIndex = 1
        '
        'pnlMetric1
        '
        Me.pnlMetric1.AccentColor = System.Drawing.Color.FromArgb(CType(CType(18, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(116, Byte), Integer))
        Me.pnlMetric1.Caption = "المؤشر الأول"
        Me.pnlMetric1.Margin = New System.Windows.Forms.Padding(5)
        Me.pnlMetric1.MetricKey = "ApprovedValue"
        Me.pnlMetric1.Name = "pnlMetric1"
        Me.pnlMetric1.Size = New System.Drawing.Size(194, 118)
        '
        'pnlMetric2
        '
        Me.pnlMetric2.AccentColor = System.Drawing.Color.FromArgb(CType(CType(37, Byte), Integer), CType(CType(117, Byte), Integer), CType(CType(188, Byte), Integer))
        Me.pnlMetric2.Caption = "المؤشر الثاني"
        Me.pnlMetric2.Margin = New System.Windows.Forms.Padding(5)
        Me.pnlMetric2.MetricKey = "ApprovedCount"
        Me.pnlMetric2.Name = "pnlMetric2"
        Me.pnlMetric2.Size = New System.Drawing.Size(194, 118)
        '
        'pnlMetric3
        '
        Me.pnlMetric3.AccentColor = System.Drawing.Color.FromArgb(CType(CType(197, Byte), Integer), CType(CType(139, Byte), Integer), CType(CType(31, Byte), Integer))
        Me.pnlMetric3.Caption = "المؤشر الثالث"
        Me.pnlMetric3.Margin = New System.Windows.Forms.Padding(5)
        Me.pnlMetric3.MetricKey = "ApprovedAverage"
        Me.pnlMetric3.Name = "pnlMetric3"
        Me.pnlMetric3.Size = New System.Drawing.Size(194, 118)
        '
        'pnlMetric4
        '
        Me.pnlMetric4.AccentColor = System.Drawing.Color.FromArgb(CType(CType(91, Byte), Integer), CType(CType(103, Byte), Integer), CType(CType(119, Byte), Integer))
        Me.pnlMetric4.Caption = "المؤشر الرابع"
        Me.pnlMetric4.Margin = New System.Windows.Forms.Padding(5)
        Me.pnlMetric4.MetricKey = "ApprovedOutstanding|PartyCount"
        Me.pnlMetric4.Name = "pnlMetric4"
        Me.pnlMetric4.Size = New System.Drawing.Size(194, 118)
        '
        'pnlMetric5
        '
        Me.pnlMetric5.AccentColor = System.Drawing.Color.FromArgb(CType(CType(219, Byte), Integer), CType(CType(145, Byte), Integer), CType(CType(45, Byte), Integer))
        Me.pnlMetric5.Caption = "المؤشر الخامس"
        Me.pnlMetric5.Margin = New System.Windows.Forms.Padding(5)
        Me.pnlMetric5.MetricKey = "WaitingValue"
        Me.pnlMetric5.Name = "pnlMetric5"
        Me.pnlMetric5.Size = New System.Drawing.Size(194, 118)
        '
        'pnlMetric6
        '
        Me.pnlMetric6.AccentColor = System.Drawing.Color.FromArgb(CType(CType(198, Byte), Integer), CType(CType(82, Byte), Integer), CType(CType(72, Byte), Integer))
        Me.pnlMetric6.Caption = "المؤشر السادس"
        Me.pnlMetric6.Margin = New System.Windows.Forms.Padding(5)
        Me.pnlMetric6.MetricKey = "WaitingCount"
        Me.pnlMetric6.Name = "pnlMetric6"
        Me.pnlMetric6.Size = New System.Drawing.Size(194, 118)
        '
        'kpiRoot
        '
        Me.kpiRoot.EnableIndentsWithoutBorders = DevExpress.Utils.DefaultBoolean.[False]
        Me.kpiRoot.GroupBordersVisible = False
        Me.kpiRoot.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.kpiFlowGroup})
        Me.kpiRoot.Name = "kpiRoot"
        Me.kpiRoot.Size = New System.Drawing.Size(1280, 108)
        Me.kpiRoot.TextVisible = False
        '
        'kpiFlowGroup
        '
        Me.kpiFlowGroup.GroupBordersVisible = False
        Me.kpiFlowGroup.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.layoutMetric1, Me.layoutMetric2, Me.layoutMetric3, Me.layoutMetric4, Me.layoutMetric5, Me.layoutMetric6})
        Me.kpiFlowGroup.LayoutMode = DevExpress.XtraLayout.Utils.LayoutMode.Table
        Me.kpiFlowGroup.Location = New System.Drawing.Point(0, 0)
        Me.kpiFlowGroup.Name = "kpiFlowGroup"
        ColumnDefinition1.SizeType = System.Windows.Forms.SizeType.Percent
        ColumnDefinition1.Width = 16.666666666666671R
        ColumnDefinition2.SizeType = System.Windows.Forms.SizeType.Percent
        ColumnDefinition2.Width = 16.666666666666671R
        ColumnDefinition3.SizeType = System.Windows.Forms.SizeType.Percent
        ColumnDefinition3.Width = 16.666666666666671R
        ColumnDefinition4.SizeType = System.Windows.Forms.SizeType.Percent
        ColumnDefinition4.Width = 16.666666666666671R
        ColumnDefinition5.SizeType = System.Windows.Forms.SizeType.Percent
        ColumnDefinition5.Width = 16.666666666666671R
        ColumnDefinition6.SizeType = System.Windows.Forms.SizeType.Percent
        ColumnDefinition6.Width = 16.666666666666671R
        RowDefinition1.Height = 100.0R
        RowDefinition1.SizeType = System.Windows.Forms.SizeType.Percent
        Me.kpiFlowGroup.OptionsTableLayoutGroup.ColumnDefinitions.AddRange(New DevExpress.XtraLayout.ColumnDefinition() {ColumnDefinition1, ColumnDefinition2, ColumnDefinition3, ColumnDefinition4, ColumnDefinition5, ColumnDefinition6})
        Me.kpiFlowGroup.OptionsTableLayoutGroup.RowDefinitions.AddRange(New DevExpress.XtraLayout.RowDefinition() {RowDefinition1})
        Me.kpiFlowGroup.Size = New System.Drawing.Size(1280, 136)
        Me.kpiFlowGroup.TextVisible = False
        '
        'layoutMetric1
        '
        Me.layoutMetric1.Control = Me.pnlMetric1
        Me.layoutMetric1.Name = "layoutMetric1"
        Me.layoutMetric1.OptionsTableLayoutItem.ColumnIndex = 5
        Me.layoutMetric1.Size = New System.Drawing.Size(204, 128)
        Me.layoutMetric1.TextVisible = False
        '
        'layoutMetric2
        '
        Me.layoutMetric2.Control = Me.pnlMetric2
        Me.layoutMetric2.Name = "layoutMetric2"
        Me.layoutMetric2.OptionsTableLayoutItem.ColumnIndex = 4
        Me.layoutMetric2.Size = New System.Drawing.Size(204, 128)
        Me.layoutMetric2.TextVisible = False
        '
        'layoutMetric3
        '
        Me.layoutMetric3.Control = Me.pnlMetric3
        Me.layoutMetric3.Name = "layoutMetric3"
        Me.layoutMetric3.OptionsTableLayoutItem.ColumnIndex = 3
        Me.layoutMetric3.Size = New System.Drawing.Size(204, 128)
        Me.layoutMetric3.TextVisible = False
        '
        'layoutMetric4
        '
        Me.layoutMetric4.Control = Me.pnlMetric4
        Me.layoutMetric4.Name = "layoutMetric4"
        Me.layoutMetric4.OptionsTableLayoutItem.ColumnIndex = 2
        Me.layoutMetric4.Size = New System.Drawing.Size(204, 128)
        Me.layoutMetric4.TextVisible = False
        '
        'layoutMetric5
        '
        Me.layoutMetric5.Control = Me.pnlMetric5
        Me.layoutMetric5.Name = "layoutMetric5"
        Me.layoutMetric5.OptionsTableLayoutItem.ColumnIndex = 1
        Me.layoutMetric5.Size = New System.Drawing.Size(204, 128)
        Me.layoutMetric5.TextVisible = False
        '
        'layoutMetric6
        '
        Me.layoutMetric6.Control = Me.pnlMetric6
        Me.layoutMetric6.Name = "layoutMetric6"
        Me.layoutMetric6.OptionsTableLayoutItem.ColumnIndex = 0
        Me.layoutMetric6.Size = New System.Drawing.Size(204, 128)
        Me.layoutMetric6.TextVisible = False
        '
        'analyticsTable
        '
        Me.analyticsTable.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(246, Byte), Integer), CType(CType(249, Byte), Integer))
        Me.analyticsTable.Appearance.Options.UseBackColor = True
        Me.analyticsTable.Columns.AddRange(New DevExpress.Utils.Layout.TablePanelColumn() {New DevExpress.Utils.Layout.TablePanelColumn(DevExpress.Utils.Layout.TablePanelEntityStyle.Relative, 58.0!), New DevExpress.Utils.Layout.TablePanelColumn(DevExpress.Utils.Layout.TablePanelEntityStyle.Relative, 42.0!)})
        Me.analyticsTable.Controls.Add(Me.pnlChart)
        Me.analyticsTable.Controls.Add(Me.pnlTopAccounts)
        Me.analyticsTable.Dock = System.Windows.Forms.DockStyle.Top
        Me.analyticsTable.Location = New System.Drawing.Point(0, 204)
        Me.analyticsTable.Name = "analyticsTable"
        Me.analyticsTable.Padding = New System.Windows.Forms.Padding(8, 0, 8, 6)
        Me.analyticsTable.Rows.AddRange(New DevExpress.Utils.Layout.TablePanelRow() {New DevExpress.Utils.Layout.TablePanelRow(DevExpress.Utils.Layout.TablePanelEntityStyle.Relative, 58.0!), New DevExpress.Utils.Layout.TablePanelRow(DevExpress.Utils.Layout.TablePanelEntityStyle.Relative, 42.0!)})
        Me.analyticsTable.Rows(1).Visible = False
        Me.analyticsTable.Size = New System.Drawing.Size(1280, WideAnalyticsHeight)
        Me.analyticsTable.TabIndex = 2
        '
        'pnlChart
        '
        Me.pnlChart.Appearance.BackColor = System.Drawing.Color.White
        Me.pnlChart.Appearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(234, Byte), Integer))
        Me.pnlChart.Appearance.Options.UseBackColor = True
        Me.pnlChart.Appearance.Options.UseBorderColor = True
        Me.analyticsTable.SetColumn(Me.pnlChart, 0)
        Me.pnlChart.Controls.Add(Me.chartTrend)
        Me.pnlChart.Controls.Add(Me.pnlTrendDimensions)
        Me.pnlChart.Controls.Add(Me.lblChartTitle)
        Me.pnlChart.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlChart.Margin = New System.Windows.Forms.Padding(5)
        Me.pnlChart.Name = "pnlChart"
        Me.analyticsTable.SetRow(Me.pnlChart, 0)
        Me.pnlChart.TabIndex = 0
        '
        'chartTrend
        '
        XyDiagram1.AxisX.VisibleInPanesSerializable = "-1"
        XyDiagram1.AxisY.VisibleInPanesSerializable = "-1"
        Me.chartTrend.Diagram = XyDiagram1
        Me.chartTrend.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chartTrend.Legend.Visibility = DevExpress.Utils.DefaultBoolean.[False]
        Me.chartTrend.Location = New System.Drawing.Point(2, 74)
        Me.chartTrend.Name = "chartTrend"
        Series1.ArgumentDataMember = "TrendArgument"
        Series1.ArgumentScaleType = DevExpress.XtraCharts.ScaleType.Qualitative
        Series1.Name = "القيمة"
        Series1.ValueDataMembersSerializable = "MetricValue"
        SplineAreaSeriesView1.Color = System.Drawing.Color.FromArgb(CType(CType(18, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(116, Byte), Integer))
        SplineAreaSeriesView1.Transparency = CType(70, Byte)
        Series1.View = SplineAreaSeriesView1
        Series2.ArgumentDataMember = "TrendArgument"
        Series2.ArgumentScaleType = DevExpress.XtraCharts.ScaleType.Qualitative
        Series2.Name = "القيمة"
        Series2.ValueDataMembersSerializable = "MetricValue"
        Series2.View = SideBySideBarSeriesView1
        Series2.Visible = False
        Me.chartTrend.SeriesSerializable = New DevExpress.XtraCharts.Series() {Series1, Series2}
        Me.chartTrend.Size = New System.Drawing.Size(808, 164)
        Me.chartTrend.TabIndex = 1
        '
        'pnlTrendDimensions
        '
        Me.pnlTrendDimensions.BackColor = System.Drawing.Color.Transparent
        Me.pnlTrendDimensions.Controls.Add(Me.btnTrendDaily)
        Me.pnlTrendDimensions.Controls.Add(Me.btnTrendHourly)
        Me.pnlTrendDimensions.Controls.Add(Me.btnTrendWeekday)
        Me.pnlTrendDimensions.Controls.Add(Me.btnDimensionBook)
        Me.pnlTrendDimensions.Controls.Add(Me.btnDimensionStatus)
        Me.pnlTrendDimensions.Controls.Add(Me.btnDimensionPayment)
        Me.pnlTrendDimensions.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlTrendDimensions.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.pnlTrendDimensions.Location = New System.Drawing.Point(2, 40)
        Me.pnlTrendDimensions.Name = "pnlTrendDimensions"
        Me.pnlTrendDimensions.Padding = New System.Windows.Forms.Padding(8, 2, 8, 0)
        Me.pnlTrendDimensions.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.pnlTrendDimensions.Size = New System.Drawing.Size(808, 34)
        Me.pnlTrendDimensions.TabIndex = 1
        Me.pnlTrendDimensions.WrapContents = True
        '
        'btnTrendDaily
        '
        Me.btnTrendDaily.AllowAllUnchecked = False
        Me.btnTrendDaily.Checked = True
        Me.btnTrendDaily.GroupIndex = 2
        Me.btnTrendDaily.Location = New System.Drawing.Point(700, 5)
        Me.btnTrendDaily.Name = "btnTrendDaily"
        Me.btnTrendDaily.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btnTrendDaily.Size = New System.Drawing.Size(96, 26)
        Me.btnTrendDaily.TabIndex = 0
        Me.btnTrendDaily.Text = "يومي"
        '
        'btnTrendHourly
        '
        Me.btnTrendHourly.AllowAllUnchecked = False
        Me.btnTrendHourly.GroupIndex = 2
        Me.btnTrendHourly.Location = New System.Drawing.Point(598, 5)
        Me.btnTrendHourly.Name = "btnTrendHourly"
        Me.btnTrendHourly.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btnTrendHourly.Size = New System.Drawing.Size(96, 26)
        Me.btnTrendHourly.TabIndex = 1
        Me.btnTrendHourly.Text = "حسب الساعة"
        '
        'btnTrendWeekday
        '
        Me.btnTrendWeekday.AllowAllUnchecked = False
        Me.btnTrendWeekday.GroupIndex = 2
        Me.btnTrendWeekday.Location = New System.Drawing.Point(476, 5)
        Me.btnTrendWeekday.Name = "btnTrendWeekday"
        Me.btnTrendWeekday.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btnTrendWeekday.Size = New System.Drawing.Size(116, 26)
        Me.btnTrendWeekday.TabIndex = 2
        Me.btnTrendWeekday.Text = "أيام الأسبوع"
        '
        'btnDimensionBook
        '
        Me.btnDimensionBook.AllowAllUnchecked = False
        Me.btnDimensionBook.GroupIndex = 2
        Me.btnDimensionBook.Name = "btnDimensionBook"
        Me.btnDimensionBook.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btnDimensionBook.Size = New System.Drawing.Size(78, 26)
        Me.btnDimensionBook.TabIndex = 3
        Me.btnDimensionBook.Text = "الدفتر"
        '
        'btnDimensionStatus
        '
        Me.btnDimensionStatus.AllowAllUnchecked = False
        Me.btnDimensionStatus.GroupIndex = 2
        Me.btnDimensionStatus.Name = "btnDimensionStatus"
        Me.btnDimensionStatus.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btnDimensionStatus.Size = New System.Drawing.Size(78, 26)
        Me.btnDimensionStatus.TabIndex = 4
        Me.btnDimensionStatus.Text = "الحالة"
        '
        'btnDimensionPayment
        '
        Me.btnDimensionPayment.AllowAllUnchecked = False
        Me.btnDimensionPayment.GroupIndex = 2
        Me.btnDimensionPayment.Name = "btnDimensionPayment"
        Me.btnDimensionPayment.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btnDimensionPayment.Size = New System.Drawing.Size(104, 26)
        Me.btnDimensionPayment.TabIndex = 5
        Me.btnDimensionPayment.Text = "وسيلة الدفع"
        '
        'lblChartTitle
        '
        Me.lblChartTitle.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.5!, System.Drawing.FontStyle.Bold)
        Me.lblChartTitle.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(35, Byte), Integer), CType(CType(45, Byte), Integer), CType(CType(60, Byte), Integer))
        Me.lblChartTitle.Appearance.Options.UseFont = True
        Me.lblChartTitle.Appearance.Options.UseForeColor = True
        Me.lblChartTitle.Appearance.Options.UseTextOptions = True
        Me.lblChartTitle.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.lblChartTitle.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblChartTitle.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblChartTitle.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblChartTitle.Name = "lblChartTitle"
        Me.lblChartTitle.Padding = New System.Windows.Forms.Padding(10, 0, 10, 0)
        Me.lblChartTitle.Size = New System.Drawing.Size(808, 38)
        Me.lblChartTitle.TabIndex = 0
        Me.lblChartTitle.Text = "اتجاه الحركة"
        '
        'pnlTopAccounts
        '
        Me.pnlTopAccounts.Appearance.BackColor = System.Drawing.Color.White
        Me.pnlTopAccounts.Appearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(234, Byte), Integer))
        Me.pnlTopAccounts.Appearance.Options.UseBackColor = True
        Me.pnlTopAccounts.Appearance.Options.UseBorderColor = True
        Me.analyticsTable.SetColumn(Me.pnlTopAccounts, 1)
        Me.pnlTopAccounts.Controls.Add(Me.splitAccountAnalysis)
        Me.pnlTopAccounts.Controls.Add(Me.pnlAccountAnalysisSelector)
        Me.pnlTopAccounts.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlTopAccounts.Margin = New System.Windows.Forms.Padding(5)
        Me.pnlTopAccounts.Name = "pnlTopAccounts"
        Me.analyticsTable.SetRow(Me.pnlTopAccounts, 0)
        Me.pnlTopAccounts.TabIndex = 1
        '
        'pnlAccountAnalysisSelector
        '
        Me.pnlAccountAnalysisSelector.BackColor = System.Drawing.Color.Transparent
        Me.pnlAccountAnalysisSelector.Controls.Add(Me.btnPrimaryAnalysis)
        Me.pnlAccountAnalysisSelector.Controls.Add(Me.btnSecondaryAnalysis)
        Me.pnlAccountAnalysisSelector.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlAccountAnalysisSelector.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.pnlAccountAnalysisSelector.Location = New System.Drawing.Point(2, 2)
        Me.pnlAccountAnalysisSelector.Name = "pnlAccountAnalysisSelector"
        Me.pnlAccountAnalysisSelector.Padding = New System.Windows.Forms.Padding(8, 3, 8, 2)
        Me.pnlAccountAnalysisSelector.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.pnlAccountAnalysisSelector.Size = New System.Drawing.Size(422, 36)
        Me.pnlAccountAnalysisSelector.TabIndex = 0
        Me.pnlAccountAnalysisSelector.WrapContents = False
        '
        'btnPrimaryAnalysis
        '
        Me.btnPrimaryAnalysis.AllowAllUnchecked = False
        Me.btnPrimaryAnalysis.Checked = True
        Me.btnPrimaryAnalysis.GroupIndex = 3
        Me.btnPrimaryAnalysis.Name = "btnPrimaryAnalysis"
        Me.btnPrimaryAnalysis.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btnPrimaryAnalysis.Size = New System.Drawing.Size(196, 28)
        Me.btnPrimaryAnalysis.TabIndex = 0
        Me.btnPrimaryAnalysis.Text = "الحسابات"
        '
        'btnSecondaryAnalysis
        '
        Me.btnSecondaryAnalysis.AllowAllUnchecked = False
        Me.btnSecondaryAnalysis.GroupIndex = 3
        Me.btnSecondaryAnalysis.Name = "btnSecondaryAnalysis"
        Me.btnSecondaryAnalysis.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btnSecondaryAnalysis.Size = New System.Drawing.Size(196, 28)
        Me.btnSecondaryAnalysis.TabIndex = 1
        Me.btnSecondaryAnalysis.Text = "وسائل الدفع"
        '
        'splitAccountAnalysis
        '
        Me.splitAccountAnalysis.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splitAccountAnalysis.Horizontal = True
        Me.splitAccountAnalysis.Location = New System.Drawing.Point(2, 38)
        Me.splitAccountAnalysis.Name = "splitAccountAnalysis"
        Me.splitAccountAnalysis.Panel1.Controls.Add(Me.gcTopAccounts)
        Me.splitAccountAnalysis.Panel1.Controls.Add(Me.lblTopAccountsTitle)
        Me.splitAccountAnalysis.Panel2.Controls.Add(Me.gcSecondaryAccounts)
        Me.splitAccountAnalysis.Panel2.Controls.Add(Me.lblSecondaryAccountsTitle)
        Me.splitAccountAnalysis.PanelVisibility = DevExpress.XtraEditors.SplitPanelVisibility.Panel1
        Me.splitAccountAnalysis.Size = New System.Drawing.Size(422, 200)
        Me.splitAccountAnalysis.SplitterPosition = 210
        Me.splitAccountAnalysis.TabIndex = 0
        '
        'gcTopAccounts
        '
        Me.gcTopAccounts.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gcTopAccounts.Location = New System.Drawing.Point(2, 40)
        Me.gcTopAccounts.MainView = Me.gvTopAccounts
        Me.gcTopAccounts.Name = "gcTopAccounts"
        Me.gcTopAccounts.Size = New System.Drawing.Size(422, 198)
        Me.gcTopAccounts.TabIndex = 1
        Me.gcTopAccounts.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.gvTopAccounts})
        '
        'gvTopAccounts
        '
        Me.gvTopAccounts.Appearance.HeaderPanel.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(246, Byte), Integer), CType(CType(249, Byte), Integer))
        Me.gvTopAccounts.Appearance.HeaderPanel.Font = New System.Drawing.Font("Segoe UI", 8.5!, System.Drawing.FontStyle.Bold)
        Me.gvTopAccounts.Appearance.HeaderPanel.Options.UseBackColor = True
        Me.gvTopAccounts.Appearance.HeaderPanel.Options.UseFont = True
        Me.gvTopAccounts.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.gvTopAccounts.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.gvTopAccounts.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.gvTopAccounts.Appearance.Row.Font = New System.Drawing.Font("Segoe UI", 8.5!)
        Me.gvTopAccounts.Appearance.Row.Options.UseFont = True
        Me.gvTopAccounts.Appearance.Row.Options.UseTextOptions = True
        Me.gvTopAccounts.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.gvTopAccounts.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.gvTopAccounts.Appearance.FooterPanel.Options.UseTextOptions = True
        Me.gvTopAccounts.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.gvTopAccounts.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.gvTopAccounts.Appearance.GroupRow.Options.UseTextOptions = True
        Me.gvTopAccounts.Appearance.GroupRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.gvTopAccounts.Appearance.GroupRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.gvTopAccounts.ColumnPanelRowHeight = 30
        Me.gvTopAccounts.OptionsBehavior.AutoPopulateColumns = False
        Me.gvTopAccounts.OptionsBehavior.Editable = False
        Me.gvTopAccounts.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.gvTopAccounts.OptionsView.ShowGroupPanel = False
        Me.gvTopAccounts.OptionsView.ShowIndicator = False
        Me.gvTopAccounts.RowHeight = 28
        Me.gvTopAccounts.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colTopAccountName, Me.colTopCount, Me.colTopValue})
        Me.gvTopAccounts.GridControl = Me.gcTopAccounts
        Me.gvTopAccounts.Name = "gvTopAccounts"
        '
        'colTopAccountName
        '
        Me.colTopAccountName.Caption = "الحساب"
        Me.colTopAccountName.AppearanceCell.Options.UseTextOptions = True
        Me.colTopAccountName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTopAccountName.AppearanceHeader.Options.UseTextOptions = True
        Me.colTopAccountName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTopAccountName.FieldName = "AccountName"
        Me.colTopAccountName.Name = "colTopAccountName"
        Me.colTopAccountName.Visible = True
        Me.colTopAccountName.VisibleIndex = 0
        Me.colTopAccountName.Width = 210
        '
        'colTopCount
        '
        Me.colTopCount.Caption = "العدد"
        Me.colTopCount.AppearanceCell.Options.UseTextOptions = True
        Me.colTopCount.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTopCount.AppearanceHeader.Options.UseTextOptions = True
        Me.colTopCount.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTopCount.FieldName = "DocumentCount"
        Me.colTopCount.Name = "colTopCount"
        Me.colTopCount.Visible = True
        Me.colTopCount.VisibleIndex = 1
        Me.colTopCount.Width = 72
        '
        'colTopValue
        '
        Me.colTopValue.Caption = "القيمة"
        Me.colTopValue.AppearanceCell.Options.UseTextOptions = True
        Me.colTopValue.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTopValue.AppearanceHeader.Options.UseTextOptions = True
        Me.colTopValue.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTopValue.DisplayFormat.FormatString = "N2"
        Me.colTopValue.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colTopValue.FieldName = "TotalValue"
        Me.colTopValue.Name = "colTopValue"
        Me.colTopValue.Visible = True
        Me.colTopValue.VisibleIndex = 2
        Me.colTopValue.Width = DefaultPageSize
        '
        'lblTopAccountsTitle
        '
        Me.lblTopAccountsTitle.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.5!, System.Drawing.FontStyle.Bold)
        Me.lblTopAccountsTitle.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(35, Byte), Integer), CType(CType(45, Byte), Integer), CType(CType(60, Byte), Integer))
        Me.lblTopAccountsTitle.Appearance.Options.UseFont = True
        Me.lblTopAccountsTitle.Appearance.Options.UseForeColor = True
        Me.lblTopAccountsTitle.Appearance.Options.UseTextOptions = True
        Me.lblTopAccountsTitle.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.lblTopAccountsTitle.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblTopAccountsTitle.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblTopAccountsTitle.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblTopAccountsTitle.Name = "lblTopAccountsTitle"
        Me.lblTopAccountsTitle.Padding = New System.Windows.Forms.Padding(10, 0, 10, 0)
        Me.lblTopAccountsTitle.Size = New System.Drawing.Size(422, 38)
        Me.lblTopAccountsTitle.TabIndex = 0
        Me.lblTopAccountsTitle.Text = "أعلى الحسابات"
        '
        'gcSecondaryAccounts
        '
        Me.gcSecondaryAccounts.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gcSecondaryAccounts.Location = New System.Drawing.Point(0, 38)
        Me.gcSecondaryAccounts.MainView = Me.gvSecondaryAccounts
        Me.gcSecondaryAccounts.Name = "gcSecondaryAccounts"
        Me.gcSecondaryAccounts.Size = New System.Drawing.Size(422, 76)
        Me.gcSecondaryAccounts.TabIndex = 1
        Me.gcSecondaryAccounts.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.gvSecondaryAccounts})
        '
        'gvSecondaryAccounts
        '
        Me.gvSecondaryAccounts.Appearance.HeaderPanel.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(246, Byte), Integer), CType(CType(249, Byte), Integer))
        Me.gvSecondaryAccounts.Appearance.HeaderPanel.Font = New System.Drawing.Font("Segoe UI", 8.5!, System.Drawing.FontStyle.Bold)
        Me.gvSecondaryAccounts.Appearance.HeaderPanel.Options.UseBackColor = True
        Me.gvSecondaryAccounts.Appearance.HeaderPanel.Options.UseFont = True
        Me.gvSecondaryAccounts.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.gvSecondaryAccounts.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.gvSecondaryAccounts.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.gvSecondaryAccounts.Appearance.Row.Font = New System.Drawing.Font("Segoe UI", 8.5!)
        Me.gvSecondaryAccounts.Appearance.Row.Options.UseFont = True
        Me.gvSecondaryAccounts.Appearance.Row.Options.UseTextOptions = True
        Me.gvSecondaryAccounts.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.gvSecondaryAccounts.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.gvSecondaryAccounts.Appearance.FooterPanel.Options.UseTextOptions = True
        Me.gvSecondaryAccounts.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.gvSecondaryAccounts.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.gvSecondaryAccounts.Appearance.GroupRow.Options.UseTextOptions = True
        Me.gvSecondaryAccounts.Appearance.GroupRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.gvSecondaryAccounts.Appearance.GroupRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.gvSecondaryAccounts.ColumnPanelRowHeight = 30
        Me.gvSecondaryAccounts.OptionsBehavior.AutoPopulateColumns = False
        Me.gvSecondaryAccounts.OptionsBehavior.Editable = False
        Me.gvSecondaryAccounts.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.gvSecondaryAccounts.OptionsView.ShowGroupPanel = False
        Me.gvSecondaryAccounts.OptionsView.ShowIndicator = False
        Me.gvSecondaryAccounts.RowHeight = 28
        Me.gvSecondaryAccounts.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colSecondaryAccountName, Me.colSecondaryCount, Me.colSecondaryValue})
        Me.gvSecondaryAccounts.GridControl = Me.gcSecondaryAccounts
        Me.gvSecondaryAccounts.Name = "gvSecondaryAccounts"
        '
        'colSecondaryAccountName
        '
        Me.colSecondaryAccountName.Caption = "الحساب"
        Me.colSecondaryAccountName.AppearanceCell.Options.UseTextOptions = True
        Me.colSecondaryAccountName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSecondaryAccountName.AppearanceHeader.Options.UseTextOptions = True
        Me.colSecondaryAccountName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSecondaryAccountName.FieldName = "AccountName"
        Me.colSecondaryAccountName.Name = "colSecondaryAccountName"
        Me.colSecondaryAccountName.Visible = True
        Me.colSecondaryAccountName.VisibleIndex = 0
        Me.colSecondaryAccountName.Width = 210
        '
        'colSecondaryCount
        '
        Me.colSecondaryCount.Caption = "العدد"
        Me.colSecondaryCount.AppearanceCell.Options.UseTextOptions = True
        Me.colSecondaryCount.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSecondaryCount.AppearanceHeader.Options.UseTextOptions = True
        Me.colSecondaryCount.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSecondaryCount.FieldName = "DocumentCount"
        Me.colSecondaryCount.Name = "colSecondaryCount"
        Me.colSecondaryCount.Visible = True
        Me.colSecondaryCount.VisibleIndex = 1
        Me.colSecondaryCount.Width = 72
        '
        'colSecondaryValue
        '
        Me.colSecondaryValue.Caption = "القيمة"
        Me.colSecondaryValue.AppearanceCell.Options.UseTextOptions = True
        Me.colSecondaryValue.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSecondaryValue.AppearanceHeader.Options.UseTextOptions = True
        Me.colSecondaryValue.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSecondaryValue.FieldName = "TotalValue"
        Me.colSecondaryValue.Name = "colSecondaryValue"
        Me.colSecondaryValue.Visible = True
        Me.colSecondaryValue.VisibleIndex = 2
        Me.colSecondaryValue.Width = DefaultPageSize
        Me.colSecondaryValue.DisplayFormat.FormatString = "N2"
        Me.colSecondaryValue.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        '
        'lblSecondaryAccountsTitle
        '
        Me.lblSecondaryAccountsTitle.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.5!, System.Drawing.FontStyle.Bold)
        Me.lblSecondaryAccountsTitle.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(35, Byte), Integer), CType(CType(45, Byte), Integer), CType(CType(60, Byte), Integer))
        Me.lblSecondaryAccountsTitle.Appearance.Options.UseFont = True
        Me.lblSecondaryAccountsTitle.Appearance.Options.UseForeColor = True
        Me.lblSecondaryAccountsTitle.Appearance.Options.UseTextOptions = True
        Me.lblSecondaryAccountsTitle.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.lblSecondaryAccountsTitle.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblSecondaryAccountsTitle.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblSecondaryAccountsTitle.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblSecondaryAccountsTitle.Name = "lblSecondaryAccountsTitle"
        Me.lblSecondaryAccountsTitle.Padding = New System.Windows.Forms.Padding(10, 0, 10, 0)
        Me.lblSecondaryAccountsTitle.Size = New System.Drawing.Size(422, 38)
        Me.lblSecondaryAccountsTitle.TabIndex = 0
        Me.lblSecondaryAccountsTitle.Text = "الحسابات المقابلة"
        '
        'pnlMovement
        '
        Me.pnlMovement.Appearance.BackColor = System.Drawing.Color.White
        Me.pnlMovement.Appearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(234, Byte), Integer))
        Me.pnlMovement.Appearance.Options.UseBackColor = True
        Me.pnlMovement.Appearance.Options.UseBorderColor = True
        Me.pnlMovement.Controls.Add(Me.gcMovement)
        Me.pnlMovement.Controls.Add(Me.pnlMovementHeader)
        Me.pnlMovement.Controls.Add(Me.pnlPager)
        Me.pnlMovement.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlMovement.Location = New System.Drawing.Point(8, 452)
        Me.pnlMovement.Margin = New System.Windows.Forms.Padding(8)
        Me.pnlMovement.Name = "pnlMovement"
        Me.pnlMovement.Size = New System.Drawing.Size(1264, 308)
        Me.pnlMovement.TabIndex = 3
        '
        'gcMovement
        '
        Me.gcMovement.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gcMovement.Location = New System.Drawing.Point(2, 46)
        Me.gcMovement.MainView = Me.gvMovement
        Me.gcMovement.Name = "gcMovement"
        Me.gcMovement.Size = New System.Drawing.Size(1260, 218)
        Me.gcMovement.TabIndex = 1
        Me.gcMovement.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.gvMovement})
        '
        'gvMovement
        '
        Me.gvMovement.Appearance.HeaderPanel.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(246, Byte), Integer), CType(CType(249, Byte), Integer))
        Me.gvMovement.Appearance.HeaderPanel.Font = New System.Drawing.Font("Segoe UI", 8.5!, System.Drawing.FontStyle.Bold)
        Me.gvMovement.Appearance.HeaderPanel.Options.UseBackColor = True
        Me.gvMovement.Appearance.HeaderPanel.Options.UseFont = True
        Me.gvMovement.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.gvMovement.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.gvMovement.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.gvMovement.Appearance.Row.Font = New System.Drawing.Font("Segoe UI", 8.5!)
        Me.gvMovement.Appearance.Row.Options.UseFont = True
        Me.gvMovement.Appearance.Row.Options.UseTextOptions = True
        Me.gvMovement.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.gvMovement.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.gvMovement.Appearance.FooterPanel.Options.UseTextOptions = True
        Me.gvMovement.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.gvMovement.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.gvMovement.Appearance.GroupRow.Options.UseTextOptions = True
        Me.gvMovement.Appearance.GroupRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.gvMovement.Appearance.GroupRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.gvMovement.ColumnPanelRowHeight = 30
        Me.gvMovement.OptionsBehavior.AutoPopulateColumns = False
        Me.gvMovement.OptionsBehavior.Editable = False
        Me.gvMovement.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.gvMovement.OptionsView.ShowGroupPanel = False
        Me.gvMovement.OptionsView.ShowIndicator = False
        Me.gvMovement.RowHeight = 28
        Me.gvMovement.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colMovementRecordID, Me.colMovementSheetID, Me.colMovementBaseType, Me.colMovementNo, Me.colMovementDate, Me.colMovementSheet, Me.colMovementPrimaryAccount, Me.colMovementSecondaryAccount, Me.colMovementAmount, Me.colMovementSecondaryAmount, Me.colMovementStatus, Me.colMovementProject})
        Me.gvMovement.GridControl = Me.gcMovement
        Me.gvMovement.Name = "gvMovement"
        Me.gvMovement.OptionsView.ColumnAutoWidth = True
        '
        'colMovementRecordID
        '
        Me.colMovementRecordID.FieldName = "RecordID"
        Me.colMovementRecordID.Name = "colMovementRecordID"
        Me.colMovementRecordID.OptionsColumn.AllowShowHide = False
        Me.colMovementRecordID.OptionsColumn.ShowInCustomizationForm = False
        '
        'colMovementSheetID
        '
        Me.colMovementSheetID.FieldName = "SheetID"
        Me.colMovementSheetID.Name = "colMovementSheetID"
        Me.colMovementSheetID.OptionsColumn.AllowShowHide = False
        Me.colMovementSheetID.OptionsColumn.ShowInCustomizationForm = False
        '
        'colMovementBaseType
        '
        Me.colMovementBaseType.FieldName = "BaseDocumentType"
        Me.colMovementBaseType.Name = "colMovementBaseType"
        Me.colMovementBaseType.OptionsColumn.AllowShowHide = False
        Me.colMovementBaseType.OptionsColumn.ShowInCustomizationForm = False
        '
        'colMovementNo
        '
        Me.colMovementNo.Caption = "الرقم"
        Me.colMovementNo.AppearanceCell.Options.UseTextOptions = True
        Me.colMovementNo.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colMovementNo.AppearanceHeader.Options.UseTextOptions = True
        Me.colMovementNo.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colMovementNo.FieldName = "DocumentNo"
        Me.colMovementNo.Name = "colMovementNo"
        Me.colMovementNo.Visible = True
        Me.colMovementNo.VisibleIndex = 0
        Me.colMovementNo.Width = 80
        '
        'colMovementDate
        '
        Me.colMovementDate.Caption = "التاريخ"
        Me.colMovementDate.AppearanceCell.Options.UseTextOptions = True
        Me.colMovementDate.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colMovementDate.AppearanceHeader.Options.UseTextOptions = True
        Me.colMovementDate.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colMovementDate.FieldName = "DocumentDate"
        Me.colMovementDate.Name = "colMovementDate"
        Me.colMovementDate.Visible = True
        Me.colMovementDate.VisibleIndex = 1
        Me.colMovementDate.Width = 95
        Me.colMovementDate.DisplayFormat.FormatString = "dd/MM/yyyy"
        Me.colMovementDate.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        '
        'colMovementSheet
        '
        Me.colMovementSheet.Caption = "الدفتر"
        Me.colMovementSheet.AppearanceCell.Options.UseTextOptions = True
        Me.colMovementSheet.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colMovementSheet.AppearanceHeader.Options.UseTextOptions = True
        Me.colMovementSheet.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colMovementSheet.FieldName = "SheetName"
        Me.colMovementSheet.Name = "colMovementSheet"
        Me.colMovementSheet.Visible = True
        Me.colMovementSheet.VisibleIndex = 2
        Me.colMovementSheet.Width = 150
        '
        'colMovementPrimaryAccount
        '
        Me.colMovementPrimaryAccount.Caption = "الحساب"
        Me.colMovementPrimaryAccount.AppearanceCell.Options.UseTextOptions = True
        Me.colMovementPrimaryAccount.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colMovementPrimaryAccount.AppearanceHeader.Options.UseTextOptions = True
        Me.colMovementPrimaryAccount.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colMovementPrimaryAccount.FieldName = "PrimaryAccountName"
        Me.colMovementPrimaryAccount.Name = "colMovementPrimaryAccount"
        Me.colMovementPrimaryAccount.Visible = True
        Me.colMovementPrimaryAccount.VisibleIndex = 3
        Me.colMovementPrimaryAccount.Width = 190
        '
        'colMovementSecondaryAccount
        '
        Me.colMovementSecondaryAccount.Caption = "الحساب الدائن"
        Me.colMovementSecondaryAccount.AppearanceCell.Options.UseTextOptions = True
        Me.colMovementSecondaryAccount.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colMovementSecondaryAccount.AppearanceHeader.Options.UseTextOptions = True
        Me.colMovementSecondaryAccount.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colMovementSecondaryAccount.FieldName = "SecondaryAccountName"
        Me.colMovementSecondaryAccount.Name = "colMovementSecondaryAccount"
        Me.colMovementSecondaryAccount.Visible = True
        Me.colMovementSecondaryAccount.VisibleIndex = 4
        Me.colMovementSecondaryAccount.Width = 190
        '
        'colMovementAmount
        '
        Me.colMovementAmount.Caption = "القيمة"
        Me.colMovementAmount.AppearanceCell.Options.UseTextOptions = True
        Me.colMovementAmount.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colMovementAmount.AppearanceHeader.Options.UseTextOptions = True
        Me.colMovementAmount.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colMovementAmount.FieldName = "Amount"
        Me.colMovementAmount.Name = "colMovementAmount"
        Me.colMovementAmount.Visible = True
        Me.colMovementAmount.VisibleIndex = 5
        Me.colMovementAmount.Width = 105
        Me.colMovementAmount.DisplayFormat.FormatString = "N2"
        Me.colMovementAmount.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        '
        'colMovementSecondaryAmount
        '
        Me.colMovementSecondaryAmount.Caption = "المتبقي"
        Me.colMovementSecondaryAmount.AppearanceCell.Options.UseTextOptions = True
        Me.colMovementSecondaryAmount.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colMovementSecondaryAmount.AppearanceHeader.Options.UseTextOptions = True
        Me.colMovementSecondaryAmount.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colMovementSecondaryAmount.FieldName = "SecondaryAmount"
        Me.colMovementSecondaryAmount.Name = "colMovementSecondaryAmount"
        Me.colMovementSecondaryAmount.Visible = True
        Me.colMovementSecondaryAmount.VisibleIndex = 6
        Me.colMovementSecondaryAmount.Width = 105
        Me.colMovementSecondaryAmount.DisplayFormat.FormatString = "N2"
        Me.colMovementSecondaryAmount.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        '
        'colMovementStatus
        '
        Me.colMovementStatus.Caption = "الحالة"
        Me.colMovementStatus.AppearanceCell.Options.UseTextOptions = True
        Me.colMovementStatus.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colMovementStatus.AppearanceHeader.Options.UseTextOptions = True
        Me.colMovementStatus.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colMovementStatus.FieldName = "DocumentStatus"
        Me.colMovementStatus.Name = "colMovementStatus"
        Me.colMovementStatus.Visible = True
        Me.colMovementStatus.VisibleIndex = 7
        Me.colMovementStatus.Width = 90
        '
        'colMovementProject
        '
        Me.colMovementProject.Caption = "المشروع"
        Me.colMovementProject.FieldName = "ProjectName"
        Me.colMovementProject.Name = "colMovementProject"
        Me.colMovementProject.Width = 160
        '
        'pnlMovementHeader
        '
        Me.pnlMovementHeader.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlMovementHeader.Controls.Add(Me.lblMovementTitle)
        Me.pnlMovementHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlMovementHeader.Location = New System.Drawing.Point(2, 2)
        Me.pnlMovementHeader.Name = "pnlMovementHeader"
        Me.pnlMovementHeader.Size = New System.Drawing.Size(1260, 44)
        Me.pnlMovementHeader.TabIndex = 0
        '
        'lblMovementTitle
        '
        Me.lblMovementTitle.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblMovementTitle.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.lblMovementTitle.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(35, Byte), Integer), CType(CType(45, Byte), Integer), CType(CType(60, Byte), Integer))
        Me.lblMovementTitle.Appearance.Options.UseFont = True
        Me.lblMovementTitle.Appearance.Options.UseForeColor = True
        Me.lblMovementTitle.Appearance.Options.UseTextOptions = True
        Me.lblMovementTitle.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.lblMovementTitle.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblMovementTitle.Location = New System.Drawing.Point(760, 7)
        Me.lblMovementTitle.Name = "lblMovementTitle"
        Me.lblMovementTitle.Size = New System.Drawing.Size(484, 30)
        Me.lblMovementTitle.TabIndex = 0
        Me.lblMovementTitle.Text = "سجل الحركة"
        '
        'pnlPager
        '
        Me.pnlPager.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlPager.Controls.Add(Me.pagerTable)
        Me.pnlPager.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlPager.Location = New System.Drawing.Point(2, 264)
        Me.pnlPager.Name = "pnlPager"
        Me.pnlPager.Size = New System.Drawing.Size(1260, 42)
        Me.pnlPager.TabIndex = 2
        '
        'pagerTable
        '
        Me.pagerTable.Columns.AddRange(New DevExpress.Utils.Layout.TablePanelColumn() {New DevExpress.Utils.Layout.TablePanelColumn(DevExpress.Utils.Layout.TablePanelEntityStyle.Relative, 33.0!), New DevExpress.Utils.Layout.TablePanelColumn(DevExpress.Utils.Layout.TablePanelEntityStyle.Relative, 34.0!), New DevExpress.Utils.Layout.TablePanelColumn(DevExpress.Utils.Layout.TablePanelEntityStyle.Relative, 33.0!)})
        Me.pagerTable.Controls.Add(Me.lblPageInfo)
        Me.pagerTable.Controls.Add(Me.flowPager)
        Me.pagerTable.Controls.Add(Me.lblRowsInfo)
        Me.pagerTable.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pagerTable.Location = New System.Drawing.Point(0, 0)
        Me.pagerTable.Name = "pagerTable"
        Me.pagerTable.Rows.AddRange(New DevExpress.Utils.Layout.TablePanelRow() {New DevExpress.Utils.Layout.TablePanelRow(DevExpress.Utils.Layout.TablePanelEntityStyle.Relative, 100.0!)})
        Me.pagerTable.Size = New System.Drawing.Size(1260, 42)
        Me.pagerTable.TabIndex = 0
        '
        'lblRowsInfo
        '
        Me.lblRowsInfo.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.lblRowsInfo.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(105, Byte), Integer), CType(CType(120, Byte), Integer))
        Me.lblRowsInfo.Appearance.Options.UseFont = True
        Me.lblRowsInfo.Appearance.Options.UseForeColor = True
        Me.lblRowsInfo.Appearance.Options.UseTextOptions = True
        Me.lblRowsInfo.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.lblRowsInfo.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblRowsInfo.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.pagerTable.SetColumn(Me.lblRowsInfo, 2)
        Me.lblRowsInfo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblRowsInfo.Name = "lblRowsInfo"
        Me.pagerTable.SetRow(Me.lblRowsInfo, 0)
        Me.lblRowsInfo.TabIndex = 2
        Me.lblRowsInfo.Text = "إجمالي السجلات: 0"
        '
        'flowPager
        '
        Me.flowPager.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.pagerTable.SetColumn(Me.flowPager, 1)
        Me.flowPager.Controls.Add(Me.btnFirst)
        Me.flowPager.Controls.Add(Me.btnPrevious)
        Me.flowPager.Controls.Add(Me.btnNext)
        Me.flowPager.Controls.Add(Me.btnLast)
        Me.flowPager.FlowDirection = System.Windows.Forms.FlowDirection.LeftToRight
        Me.flowPager.Location = New System.Drawing.Point(526, 3)
        Me.flowPager.Name = "flowPager"
        Me.pagerTable.SetRow(Me.flowPager, 0)
        Me.flowPager.Size = New System.Drawing.Size(208, 36)
        Me.flowPager.TabIndex = 1
        Me.flowPager.WrapContents = False
        '
        'btnFirst
        '
        Me.btnFirst.AllowFocus = False
        Me.btnFirst.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.btnFirst.ImageOptions.SvgImage = CType(resources.GetObject("btnFirst.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnFirst.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.btnFirst.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btnFirst.Name = "btnFirst"
        Me.btnFirst.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btnFirst.Size = New System.Drawing.Size(44, 30)
        Me.btnFirst.TabIndex = 0
        Me.btnFirst.ToolTip = "الصفحة الأولى"
        '
        'btnPrevious
        '
        Me.btnPrevious.AllowFocus = False
        Me.btnPrevious.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.btnPrevious.ImageOptions.SvgImage = CType(resources.GetObject("btnPrevious.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnPrevious.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.btnPrevious.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btnPrevious.Name = "btnPrevious"
        Me.btnPrevious.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btnPrevious.Size = New System.Drawing.Size(44, 30)
        Me.btnPrevious.TabIndex = 1
        Me.btnPrevious.ToolTip = "الصفحة السابقة"
        '
        'btnNext
        '
        Me.btnNext.AllowFocus = False
        Me.btnNext.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.btnNext.ImageOptions.SvgImage = CType(resources.GetObject("btnNext.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnNext.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.btnNext.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btnNext.Name = "btnNext"
        Me.btnNext.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btnNext.Size = New System.Drawing.Size(44, 30)
        Me.btnNext.TabIndex = 2
        Me.btnNext.ToolTip = "الصفحة التالية"
        '
        'btnLast
        '
        Me.btnLast.AllowFocus = False
        Me.btnLast.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.btnLast.ImageOptions.SvgImage = CType(resources.GetObject("btnLast.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnLast.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.btnLast.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btnLast.Name = "btnLast"
        Me.btnLast.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btnLast.Size = New System.Drawing.Size(44, 30)
        Me.btnLast.TabIndex = 3
        Me.btnLast.ToolTip = "الصفحة الأخيرة"
        '
        'lblPageInfo
        '
        Me.lblPageInfo.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblPageInfo.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(55, Byte), Integer), CType(CType(65, Byte), Integer), CType(CType(81, Byte), Integer))
        Me.lblPageInfo.Appearance.Options.UseFont = True
        Me.lblPageInfo.Appearance.Options.UseForeColor = True
        Me.lblPageInfo.Appearance.Options.UseTextOptions = True
        Me.lblPageInfo.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.lblPageInfo.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblPageInfo.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.pagerTable.SetColumn(Me.lblPageInfo, 0)
        Me.lblPageInfo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblPageInfo.Name = "lblPageInfo"
        Me.pagerTable.SetRow(Me.lblPageInfo, 0)
        Me.lblPageInfo.TabIndex = 0
        Me.lblPageInfo.Text = "صفحة 1 / 1"
        '
        'UcWorkspaceTransactionDashboard
        '
        Me.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(246, Byte), Integer), CType(CType(249, Byte), Integer))
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScroll = True
        Me.AutoScrollMinSize = New System.Drawing.Size(0, 760)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.Controls.Add(Me.pnlMovement)
        Me.Controls.Add(Me.analyticsTable)
        Me.Controls.Add(Me.kpiTable)
        Me.Controls.Add(Me.pnlFilters)
        Me.Name = "UcWorkspaceTransactionDashboard"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.Size = New System.Drawing.Size(1280, 720)
        CType(Me.pnlFilters, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlFilters.ResumeLayout(False)
        CType(Me.pnlDrilldown, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlDrilldown.ResumeLayout(False)
        CType(Me.pnlError, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlError.ResumeLayout(False)
        CType(Me.layoutMetric6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.layoutMetric5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.layoutMetric4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.layoutMetric3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.layoutMetric2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.layoutMetric1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.kpiFlowGroup, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.kpiRoot, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.kpiTable, System.ComponentModel.ISupportInitialize).EndInit()
        Me.kpiTable.ResumeLayout(False)
        CType(Me.analyticsTable, System.ComponentModel.ISupportInitialize).EndInit()
        Me.analyticsTable.ResumeLayout(False)
        CType(Me.pnlChart, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlTrendDimensions.ResumeLayout(False)
        Me.pnlChart.ResumeLayout(False)
        CType(SplineAreaSeriesView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Series1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(SideBySideBarSeriesView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Series2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(XyDiagram1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chartTrend, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pnlTopAccounts, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlAccountAnalysisSelector.ResumeLayout(False)
        Me.pnlTopAccounts.ResumeLayout(False)
        CType(Me.splitAccountAnalysis.Panel1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splitAccountAnalysis.Panel1.ResumeLayout(False)
        CType(Me.splitAccountAnalysis.Panel2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splitAccountAnalysis.Panel2.ResumeLayout(False)
        CType(Me.splitAccountAnalysis, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splitAccountAnalysis.ResumeLayout(False)
        CType(Me.gcTopAccounts, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gvTopAccounts, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gcSecondaryAccounts, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gvSecondaryAccounts, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pnlMovement, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlMovement.ResumeLayout(False)
        CType(Me.gcMovement, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gvMovement, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pnlMovementHeader, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlMovementHeader.ResumeLayout(False)
        CType(Me.pnlPager, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlPager.ResumeLayout(False)
        CType(Me.pagerTable, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pagerTable.ResumeLayout(False)
        Me.flowPager.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
