<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class UcWorkspaceModuleDashboard
    Inherits DevExpress.XtraEditors.XtraUserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UcWorkspaceModuleDashboard))
        Dim ColumnDefinition21 As DevExpress.XtraLayout.ColumnDefinition = New DevExpress.XtraLayout.ColumnDefinition()
        Dim ColumnDefinition22 As DevExpress.XtraLayout.ColumnDefinition = New DevExpress.XtraLayout.ColumnDefinition()
        Dim ColumnDefinition23 As DevExpress.XtraLayout.ColumnDefinition = New DevExpress.XtraLayout.ColumnDefinition()
        Dim ColumnDefinition24 As DevExpress.XtraLayout.ColumnDefinition = New DevExpress.XtraLayout.ColumnDefinition()
        Dim ColumnDefinition25 As DevExpress.XtraLayout.ColumnDefinition = New DevExpress.XtraLayout.ColumnDefinition()
        Dim ColumnDefinition26 As DevExpress.XtraLayout.ColumnDefinition = New DevExpress.XtraLayout.ColumnDefinition()
        Dim RowDefinition3 As DevExpress.XtraLayout.RowDefinition = New DevExpress.XtraLayout.RowDefinition()
        Dim XyDiagram1 As DevExpress.XtraCharts.XYDiagram = New DevExpress.XtraCharts.XYDiagram()
        Dim Series2 As DevExpress.XtraCharts.Series = New DevExpress.XtraCharts.Series()
        Dim SideBySideBarSeriesView2 As DevExpress.XtraCharts.SideBySideBarSeriesView = New DevExpress.XtraCharts.SideBySideBarSeriesView()
        Me.pnlTop = New DevExpress.XtraEditors.PanelControl()
        Me.workspaceFilterBar = New TelvaBex.UcSilaWorkspaceFilterBar()
        Me.pnlError = New DevExpress.XtraEditors.PanelControl()
        Me.lblError = New DevExpress.XtraEditors.LabelControl()
        Me.pnlDrilldown = New DevExpress.XtraEditors.PanelControl()
        Me.btnClearDrilldown = New DevExpress.XtraEditors.SimpleButton()
        Me.lblActiveDrilldown = New DevExpress.XtraEditors.LabelControl()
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
        Me.splitMain = New DevExpress.XtraEditors.SplitContainerControl()
        Me.pnlChart = New DevExpress.XtraEditors.PanelControl()
        Me.lblChartEmpty = New DevExpress.XtraEditors.LabelControl()
        Me.chartSummary = New DevExpress.XtraCharts.ChartControl()
        Me.lblChartTitle = New DevExpress.XtraEditors.LabelControl()
        Me.pnlAlerts = New DevExpress.XtraEditors.PanelControl()
        Me.lblAlertsEmpty = New DevExpress.XtraEditors.LabelControl()
        Me.gcAlerts = New DevExpress.XtraGrid.GridControl()
        Me.gvAlerts = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colAlertTitle = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colAlertText = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colAlertCategory = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.lblAlertsTitle = New DevExpress.XtraEditors.LabelControl()
        Me.pnlDetails = New DevExpress.XtraEditors.PanelControl()
        Me.lblEmpty = New DevExpress.XtraEditors.LabelControl()
        Me.gcDetails = New DevExpress.XtraGrid.GridControl()
        Me.gvDetails = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colDetail01 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDetail02 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDetail03 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDetail04 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDetail05 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDetail06 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDetail07 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDetail08 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDetail09 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDetail10 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDetail11 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDetail12 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.pnlPager = New DevExpress.XtraEditors.PanelControl()
        Me.lblRowsInfo = New DevExpress.XtraEditors.LabelControl()
        Me.flowPager = New System.Windows.Forms.FlowLayoutPanel()
        Me.btnFirst = New DevExpress.XtraEditors.SimpleButton()
        Me.btnPrevious = New DevExpress.XtraEditors.SimpleButton()
        Me.lblPageInfo = New DevExpress.XtraEditors.LabelControl()
        Me.btnNext = New DevExpress.XtraEditors.SimpleButton()
        Me.btnLast = New DevExpress.XtraEditors.SimpleButton()
        Me.lblDetailsTitle = New DevExpress.XtraEditors.LabelControl()
        CType(Me.pnlTop, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlTop.SuspendLayout()
        CType(Me.pnlError, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlError.SuspendLayout()
        CType(Me.pnlDrilldown, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlDrilldown.SuspendLayout()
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
        CType(Me.splitMain, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.splitMain.Panel1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splitMain.Panel1.SuspendLayout()
        CType(Me.splitMain.Panel2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splitMain.Panel2.SuspendLayout()
        Me.splitMain.SuspendLayout()
        CType(Me.pnlChart, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlChart.SuspendLayout()
        CType(Me.chartSummary, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(XyDiagram1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Series2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(SideBySideBarSeriesView2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pnlAlerts, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlAlerts.SuspendLayout()
        CType(Me.gcAlerts, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gvAlerts, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pnlDetails, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlDetails.SuspendLayout()
        CType(Me.gcDetails, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gvDetails, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pnlPager, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlPager.SuspendLayout()
        Me.flowPager.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlTop
        '
        Me.pnlTop.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlTop.Controls.Add(Me.workspaceFilterBar)
        Me.pnlTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlTop.Location = New System.Drawing.Point(0, 0)
        Me.pnlTop.Name = "pnlTop"
        Me.pnlTop.Size = New System.Drawing.Size(1180, 52)
        Me.pnlTop.TabIndex = 0
        '
        'workspaceFilterBar
        '
        Me.workspaceFilterBar.Dock = System.Windows.Forms.DockStyle.Fill
        Me.workspaceFilterBar.Location = New System.Drawing.Point(0, 0)
        Me.workspaceFilterBar.Name = "workspaceFilterBar"
        Me.workspaceFilterBar.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.workspaceFilterBar.Size = New System.Drawing.Size(1180, 52)
        Me.workspaceFilterBar.TabIndex = 0
        '
        'pnlError
        '
        Me.pnlError.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(246, Byte), Integer), CType(CType(230, Byte), Integer))
        Me.pnlError.Appearance.Options.UseBackColor = True
        Me.pnlError.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlError.Controls.Add(Me.lblError)
        Me.pnlError.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlError.Location = New System.Drawing.Point(0, 52)
        Me.pnlError.Name = "pnlError"
        Me.pnlError.Padding = New System.Windows.Forms.Padding(12, 7, 12, 7)
        Me.pnlError.Size = New System.Drawing.Size(1180, 34)
        Me.pnlError.TabIndex = 1
        Me.pnlError.Visible = False
        '
        'lblError
        '
        Me.lblError.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(176, Byte), Integer), CType(CType(94, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblError.Appearance.Options.UseForeColor = True
        Me.lblError.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblError.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblError.Location = New System.Drawing.Point(12, 7)
        Me.lblError.Name = "lblError"
        Me.lblError.Size = New System.Drawing.Size(1156, 20)
        Me.lblError.TabIndex = 0
        '
        'pnlDrilldown
        '
        Me.pnlDrilldown.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(232, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.pnlDrilldown.Appearance.Options.UseBackColor = True
        Me.pnlDrilldown.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlDrilldown.Controls.Add(Me.btnClearDrilldown)
        Me.pnlDrilldown.Controls.Add(Me.lblActiveDrilldown)
        Me.pnlDrilldown.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlDrilldown.Location = New System.Drawing.Point(0, 86)
        Me.pnlDrilldown.Name = "pnlDrilldown"
        Me.pnlDrilldown.Padding = New System.Windows.Forms.Padding(12, 5, 12, 5)
        Me.pnlDrilldown.Size = New System.Drawing.Size(1180, 34)
        Me.pnlDrilldown.TabIndex = 2
        Me.pnlDrilldown.Visible = False
        '
        'btnClearDrilldown
        '
        Me.btnClearDrilldown.Dock = System.Windows.Forms.DockStyle.Left
        Me.btnClearDrilldown.ImageOptions.SvgImage = CType(resources.GetObject("btnClearDrilldown.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnClearDrilldown.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.btnClearDrilldown.Location = New System.Drawing.Point(12, 5)
        Me.btnClearDrilldown.Name = "btnClearDrilldown"
        Me.btnClearDrilldown.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btnClearDrilldown.Size = New System.Drawing.Size(110, 24)
        Me.btnClearDrilldown.TabIndex = 1
        Me.btnClearDrilldown.Text = "إلغاء المرشح"
        '
        'lblActiveDrilldown
        '
        Me.lblActiveDrilldown.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(18, Byte), Integer), CType(CType(112, Byte), Integer), CType(CType(92, Byte), Integer))
        Me.lblActiveDrilldown.Appearance.Options.UseForeColor = True
        Me.lblActiveDrilldown.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblActiveDrilldown.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblActiveDrilldown.Location = New System.Drawing.Point(104, 5)
        Me.lblActiveDrilldown.Name = "lblActiveDrilldown"
        Me.lblActiveDrilldown.Size = New System.Drawing.Size(1064, 24)
        Me.lblActiveDrilldown.TabIndex = 0
        Me.lblActiveDrilldown.Text = "المرشح النشط"
        '
        'kpiTable
        '
        Me.kpiTable.Appearance.Control.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(246, Byte), Integer), CType(CType(248, Byte), Integer))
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
        Me.kpiTable.Size = New System.Drawing.Size(1180, 136)
        Me.kpiTable.TabIndex = 2
        '
        'pnlMetric1
        '
        Me.pnlMetric1.AccentColor = System.Drawing.Color.FromArgb(CType(CType(18, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(116, Byte), Integer))
        Me.pnlMetric1.Caption = "مؤشر"
        Me.pnlMetric1.Margin = New System.Windows.Forms.Padding(5)
        Me.pnlMetric1.MetricKey = "MetricSlot1"
        Me.pnlMetric1.Name = "pnlMetric1"
        Me.pnlMetric1.Size = New System.Drawing.Size(184, 118)
        Me.pnlMetric1.TabIndex = 0
        '
        'pnlMetric2
        '
        Me.pnlMetric2.AccentColor = System.Drawing.Color.FromArgb(CType(CType(18, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(116, Byte), Integer))
        Me.pnlMetric2.Caption = "مؤشر"
        Me.pnlMetric2.Margin = New System.Windows.Forms.Padding(5)
        Me.pnlMetric2.MetricKey = "MetricSlot2"
        Me.pnlMetric2.Name = "pnlMetric2"
        Me.pnlMetric2.Size = New System.Drawing.Size(184, 118)
        Me.pnlMetric2.TabIndex = 1
        '
        'pnlMetric3
        '
        Me.pnlMetric3.AccentColor = System.Drawing.Color.FromArgb(CType(CType(18, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(116, Byte), Integer))
        Me.pnlMetric3.Caption = "مؤشر"
        Me.pnlMetric3.Margin = New System.Windows.Forms.Padding(5)
        Me.pnlMetric3.MetricKey = "MetricSlot3"
        Me.pnlMetric3.Name = "pnlMetric3"
        Me.pnlMetric3.Size = New System.Drawing.Size(184, 118)
        Me.pnlMetric3.TabIndex = 2
        '
        'pnlMetric4
        '
        Me.pnlMetric4.AccentColor = System.Drawing.Color.FromArgb(CType(CType(18, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(116, Byte), Integer))
        Me.pnlMetric4.Caption = "مؤشر"
        Me.pnlMetric4.Margin = New System.Windows.Forms.Padding(5)
        Me.pnlMetric4.MetricKey = "MetricSlot4"
        Me.pnlMetric4.Name = "pnlMetric4"
        Me.pnlMetric4.Size = New System.Drawing.Size(184, 118)
        Me.pnlMetric4.TabIndex = 3
        '
        'pnlMetric5
        '
        Me.pnlMetric5.AccentColor = System.Drawing.Color.FromArgb(CType(CType(18, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(116, Byte), Integer))
        Me.pnlMetric5.Caption = "مؤشر"
        Me.pnlMetric5.Margin = New System.Windows.Forms.Padding(5)
        Me.pnlMetric5.MetricKey = "MetricSlot5"
        Me.pnlMetric5.Name = "pnlMetric5"
        Me.pnlMetric5.Size = New System.Drawing.Size(184, 118)
        Me.pnlMetric5.TabIndex = 4
        '
        'pnlMetric6
        '
        Me.pnlMetric6.AccentColor = System.Drawing.Color.FromArgb(CType(CType(18, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(116, Byte), Integer))
        Me.pnlMetric6.Caption = "مؤشر"
        Me.pnlMetric6.Margin = New System.Windows.Forms.Padding(5)
        Me.pnlMetric6.MetricKey = "MetricSlot6"
        Me.pnlMetric6.Name = "pnlMetric6"
        Me.pnlMetric6.Size = New System.Drawing.Size(184, 118)
        Me.pnlMetric6.TabIndex = 5
        '
        'kpiRoot
        '
        Me.kpiRoot.EnableIndentsWithoutBorders = DevExpress.Utils.DefaultBoolean.[False]
        Me.kpiRoot.GroupBordersVisible = False
        Me.kpiRoot.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.kpiFlowGroup})
        Me.kpiRoot.Name = "kpiRoot"
        Me.kpiRoot.Size = New System.Drawing.Size(1180, 112)
        Me.kpiRoot.TextVisible = False
        '
        'kpiFlowGroup
        '
        Me.kpiFlowGroup.GroupBordersVisible = False
        Me.kpiFlowGroup.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.layoutMetric1, Me.layoutMetric2, Me.layoutMetric3, Me.layoutMetric4, Me.layoutMetric5, Me.layoutMetric6})
        Me.kpiFlowGroup.LayoutMode = DevExpress.XtraLayout.Utils.LayoutMode.Table
        Me.kpiFlowGroup.Location = New System.Drawing.Point(0, 0)
        Me.kpiFlowGroup.Name = "kpiFlowGroup"
        ColumnDefinition21.SizeType = System.Windows.Forms.SizeType.Percent
        ColumnDefinition21.Width = 16.666666666666668R
        ColumnDefinition22.SizeType = System.Windows.Forms.SizeType.Percent
        ColumnDefinition22.Width = 16.666666666666668R
        ColumnDefinition23.SizeType = System.Windows.Forms.SizeType.Percent
        ColumnDefinition23.Width = 16.666666666666668R
        ColumnDefinition24.SizeType = System.Windows.Forms.SizeType.Percent
        ColumnDefinition24.Width = 16.666666666666668R
        ColumnDefinition25.SizeType = System.Windows.Forms.SizeType.Percent
        ColumnDefinition25.Width = 16.666666666666668R
        ColumnDefinition26.SizeType = System.Windows.Forms.SizeType.Percent
        ColumnDefinition26.Width = 16.666666666666668R
        RowDefinition3.Height = 100.0R
        RowDefinition3.SizeType = System.Windows.Forms.SizeType.Percent
        Me.kpiFlowGroup.OptionsTableLayoutGroup.ColumnDefinitions.AddRange(New DevExpress.XtraLayout.ColumnDefinition() {ColumnDefinition21, ColumnDefinition22, ColumnDefinition23, ColumnDefinition24, ColumnDefinition25, ColumnDefinition26})
        Me.kpiFlowGroup.OptionsTableLayoutGroup.RowDefinitions.AddRange(New DevExpress.XtraLayout.RowDefinition() {RowDefinition3})
        Me.kpiFlowGroup.Size = New System.Drawing.Size(1160, 132)
        Me.kpiFlowGroup.TextVisible = False
        '
        'layoutMetric1
        '
        Me.layoutMetric1.Control = Me.pnlMetric1
        Me.layoutMetric1.Location = New System.Drawing.Point(0, 0)
        Me.layoutMetric1.Name = "layoutMetric1"
        Me.layoutMetric1.OptionsTableLayoutItem.ColumnIndex = 5
        Me.layoutMetric1.Size = New System.Drawing.Size(194, 128)
        Me.layoutMetric1.TextVisible = False
        '
        'layoutMetric2
        '
        Me.layoutMetric2.Control = Me.pnlMetric2
        Me.layoutMetric2.Location = New System.Drawing.Point(194, 0)
        Me.layoutMetric2.Name = "layoutMetric2"
        Me.layoutMetric2.OptionsTableLayoutItem.ColumnIndex = 4
        Me.layoutMetric2.Size = New System.Drawing.Size(194, 128)
        Me.layoutMetric2.TextVisible = False
        '
        'layoutMetric3
        '
        Me.layoutMetric3.Control = Me.pnlMetric3
        Me.layoutMetric3.Location = New System.Drawing.Point(388, 0)
        Me.layoutMetric3.Name = "layoutMetric3"
        Me.layoutMetric3.OptionsTableLayoutItem.ColumnIndex = 3
        Me.layoutMetric3.Size = New System.Drawing.Size(194, 128)
        Me.layoutMetric3.TextVisible = False
        '
        'layoutMetric4
        '
        Me.layoutMetric4.Control = Me.pnlMetric4
        Me.layoutMetric4.Location = New System.Drawing.Point(582, 0)
        Me.layoutMetric4.Name = "layoutMetric4"
        Me.layoutMetric4.OptionsTableLayoutItem.ColumnIndex = 2
        Me.layoutMetric4.Size = New System.Drawing.Size(194, 128)
        Me.layoutMetric4.TextVisible = False
        '
        'layoutMetric5
        '
        Me.layoutMetric5.Control = Me.pnlMetric5
        Me.layoutMetric5.Location = New System.Drawing.Point(776, 0)
        Me.layoutMetric5.Name = "layoutMetric5"
        Me.layoutMetric5.OptionsTableLayoutItem.ColumnIndex = 1
        Me.layoutMetric5.Size = New System.Drawing.Size(194, 128)
        Me.layoutMetric5.TextVisible = False
        '
        'layoutMetric6
        '
        Me.layoutMetric6.Control = Me.pnlMetric6
        Me.layoutMetric6.Location = New System.Drawing.Point(970, 0)
        Me.layoutMetric6.Name = "layoutMetric6"
        Me.layoutMetric6.OptionsTableLayoutItem.ColumnIndex = 0
        Me.layoutMetric6.Size = New System.Drawing.Size(194, 128)
        Me.layoutMetric6.TextVisible = False
        '
        'splitMain
        '
        Me.splitMain.Dock = System.Windows.Forms.DockStyle.Top
        Me.splitMain.Location = New System.Drawing.Point(0, 204)
        Me.splitMain.Name = "splitMain"
        '
        'splitMain.Panel1
        '
        Me.splitMain.Panel1.Controls.Add(Me.pnlChart)
        '
        'splitMain.Panel2
        '
        Me.splitMain.Panel2.Controls.Add(Me.pnlAlerts)
        Me.splitMain.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.splitMain.Size = New System.Drawing.Size(1180, 250)
        Me.splitMain.SplitterPosition = 720
        Me.splitMain.TabIndex = 3
        '
        'pnlChart
        '
        Me.pnlChart.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlChart.Controls.Add(Me.lblChartEmpty)
        Me.pnlChart.Controls.Add(Me.chartSummary)
        Me.pnlChart.Controls.Add(Me.lblChartTitle)
        Me.pnlChart.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlChart.Location = New System.Drawing.Point(0, 0)
        Me.pnlChart.Name = "pnlChart"
        Me.pnlChart.Padding = New System.Windows.Forms.Padding(10)
        Me.pnlChart.Size = New System.Drawing.Size(720, 250)
        Me.pnlChart.TabIndex = 0
        '
        'lblChartEmpty
        '
        Me.lblChartEmpty.Appearance.ForeColor = System.Drawing.Color.Gray
        Me.lblChartEmpty.Appearance.Options.UseForeColor = True
        Me.lblChartEmpty.Appearance.Options.UseTextOptions = True
        Me.lblChartEmpty.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblChartEmpty.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblChartEmpty.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblChartEmpty.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblChartEmpty.Location = New System.Drawing.Point(10, 42)
        Me.lblChartEmpty.Name = "lblChartEmpty"
        Me.lblChartEmpty.Size = New System.Drawing.Size(700, 198)
        Me.lblChartEmpty.TabIndex = 2
        Me.lblChartEmpty.Text = "لا توجد بيانات للرسم ضمن الفترة المحددة."
        '
        'chartSummary
        '
        XyDiagram1.AxisX.VisibleInPanesSerializable = "-1"
        XyDiagram1.AxisY.VisibleInPanesSerializable = "-1"
        XyDiagram1.Rotated = True
        Me.chartSummary.Diagram = XyDiagram1
        Me.chartSummary.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chartSummary.Legend.Visibility = DevExpress.Utils.DefaultBoolean.[False]
        Me.chartSummary.Location = New System.Drawing.Point(10, 42)
        Me.chartSummary.Name = "chartSummary"
        Series2.ArgumentDataMember = "Argument"
        Series2.Name = "البيانات"
        Series2.ValueDataMembersSerializable = "MetricValue"
        SideBySideBarSeriesView2.Color = System.Drawing.Color.FromArgb(CType(CType(57, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(173, Byte), Integer))
        Series2.View = SideBySideBarSeriesView2
        Me.chartSummary.SeriesSerializable = New DevExpress.XtraCharts.Series() {Series2}
        Me.chartSummary.Size = New System.Drawing.Size(700, 198)
        Me.chartSummary.TabIndex = 1
        '
        'lblChartTitle
        '
        Me.lblChartTitle.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblChartTitle.Appearance.Options.UseFont = True
        Me.lblChartTitle.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblChartTitle.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblChartTitle.Location = New System.Drawing.Point(10, 10)
        Me.lblChartTitle.Name = "lblChartTitle"
        Me.lblChartTitle.Size = New System.Drawing.Size(700, 32)
        Me.lblChartTitle.TabIndex = 0
        Me.lblChartTitle.Text = "التحليل"
        '
        'pnlAlerts
        '
        Me.pnlAlerts.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlAlerts.Controls.Add(Me.lblAlertsEmpty)
        Me.pnlAlerts.Controls.Add(Me.gcAlerts)
        Me.pnlAlerts.Controls.Add(Me.lblAlertsTitle)
        Me.pnlAlerts.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlAlerts.Location = New System.Drawing.Point(0, 0)
        Me.pnlAlerts.Name = "pnlAlerts"
        Me.pnlAlerts.Padding = New System.Windows.Forms.Padding(10)
        Me.pnlAlerts.Size = New System.Drawing.Size(450, 250)
        Me.pnlAlerts.TabIndex = 0
        '
        'lblAlertsEmpty
        '
        Me.lblAlertsEmpty.Appearance.ForeColor = System.Drawing.Color.Gray
        Me.lblAlertsEmpty.Appearance.Options.UseForeColor = True
        Me.lblAlertsEmpty.Appearance.Options.UseTextOptions = True
        Me.lblAlertsEmpty.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblAlertsEmpty.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblAlertsEmpty.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblAlertsEmpty.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblAlertsEmpty.Location = New System.Drawing.Point(10, 42)
        Me.lblAlertsEmpty.Name = "lblAlertsEmpty"
        Me.lblAlertsEmpty.Size = New System.Drawing.Size(430, 198)
        Me.lblAlertsEmpty.TabIndex = 2
        Me.lblAlertsEmpty.Text = "لا توجد تنبيهات تتطلب المتابعة."
        '
        'gcAlerts
        '
        Me.gcAlerts.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gcAlerts.Location = New System.Drawing.Point(10, 42)
        Me.gcAlerts.MainView = Me.gvAlerts
        Me.gcAlerts.Name = "gcAlerts"
        Me.gcAlerts.Size = New System.Drawing.Size(430, 198)
        Me.gcAlerts.TabIndex = 1
        Me.gcAlerts.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.gvAlerts})
        '
        'gvAlerts
        '
        Me.gvAlerts.Appearance.FooterPanel.Options.UseTextOptions = True
        Me.gvAlerts.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.gvAlerts.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.gvAlerts.Appearance.GroupRow.Options.UseTextOptions = True
        Me.gvAlerts.Appearance.GroupRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.gvAlerts.Appearance.GroupRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.gvAlerts.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.gvAlerts.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.gvAlerts.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.gvAlerts.Appearance.Row.Options.UseTextOptions = True
        Me.gvAlerts.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.gvAlerts.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.gvAlerts.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colAlertTitle, Me.colAlertText, Me.colAlertCategory})
        Me.gvAlerts.GridControl = Me.gcAlerts
        Me.gvAlerts.Name = "gvAlerts"
        Me.gvAlerts.OptionsBehavior.AutoPopulateColumns = False
        Me.gvAlerts.OptionsBehavior.Editable = False
        Me.gvAlerts.OptionsView.ShowColumnHeaders = False
        Me.gvAlerts.OptionsView.ShowGroupPanel = False
        Me.gvAlerts.OptionsView.ShowIndicator = False
        '
        'colAlertTitle
        '
        Me.colAlertTitle.Caption = "العنوان"
        Me.colAlertTitle.AppearanceCell.Options.UseTextOptions = True
        Me.colAlertTitle.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colAlertTitle.AppearanceHeader.Options.UseTextOptions = True
        Me.colAlertTitle.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colAlertTitle.FieldName = "Title"
        Me.colAlertTitle.Name = "colAlertTitle"
        Me.colAlertTitle.OptionsColumn.AllowEdit = False
        Me.colAlertTitle.OptionsColumn.ReadOnly = True
        Me.colAlertTitle.Visible = True
        Me.colAlertTitle.VisibleIndex = 0
        Me.colAlertTitle.Width = 120
        '
        'colAlertText
        '
        Me.colAlertText.Caption = "التنبيه"
        Me.colAlertText.AppearanceCell.Options.UseTextOptions = True
        Me.colAlertText.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colAlertText.AppearanceHeader.Options.UseTextOptions = True
        Me.colAlertText.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colAlertText.FieldName = "AlertText"
        Me.colAlertText.Name = "colAlertText"
        Me.colAlertText.OptionsColumn.AllowEdit = False
        Me.colAlertText.OptionsColumn.ReadOnly = True
        Me.colAlertText.Visible = True
        Me.colAlertText.VisibleIndex = 1
        Me.colAlertText.Width = 220
        '
        'colAlertCategory
        '
        Me.colAlertCategory.Caption = "التصنيف"
        Me.colAlertCategory.AppearanceCell.Options.UseTextOptions = True
        Me.colAlertCategory.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colAlertCategory.AppearanceHeader.Options.UseTextOptions = True
        Me.colAlertCategory.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colAlertCategory.FieldName = "CategoryName"
        Me.colAlertCategory.Name = "colAlertCategory"
        Me.colAlertCategory.OptionsColumn.AllowEdit = False
        Me.colAlertCategory.OptionsColumn.ReadOnly = True
        Me.colAlertCategory.Visible = True
        Me.colAlertCategory.VisibleIndex = 2
        Me.colAlertCategory.Width = 100
        '
        'lblAlertsTitle
        '
        Me.lblAlertsTitle.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblAlertsTitle.Appearance.Options.UseFont = True
        Me.lblAlertsTitle.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblAlertsTitle.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblAlertsTitle.Location = New System.Drawing.Point(10, 10)
        Me.lblAlertsTitle.Name = "lblAlertsTitle"
        Me.lblAlertsTitle.Size = New System.Drawing.Size(430, 32)
        Me.lblAlertsTitle.TabIndex = 0
        Me.lblAlertsTitle.Text = "تنبيهات تحتاج متابعة"
        '
        'pnlDetails
        '
        Me.pnlDetails.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlDetails.Controls.Add(Me.lblEmpty)
        Me.pnlDetails.Controls.Add(Me.gcDetails)
        Me.pnlDetails.Controls.Add(Me.pnlPager)
        Me.pnlDetails.Controls.Add(Me.lblDetailsTitle)
        Me.pnlDetails.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlDetails.Location = New System.Drawing.Point(0, 454)
        Me.pnlDetails.Name = "pnlDetails"
        Me.pnlDetails.Padding = New System.Windows.Forms.Padding(10)
        Me.pnlDetails.Size = New System.Drawing.Size(1180, 166)
        Me.pnlDetails.TabIndex = 0
        '
        'lblEmpty
        '
        Me.lblEmpty.Appearance.ForeColor = System.Drawing.Color.Gray
        Me.lblEmpty.Appearance.Options.UseForeColor = True
        Me.lblEmpty.Appearance.Options.UseTextOptions = True
        Me.lblEmpty.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblEmpty.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblEmpty.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblEmpty.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblEmpty.Location = New System.Drawing.Point(10, 42)
        Me.lblEmpty.Name = "lblEmpty"
        Me.lblEmpty.Size = New System.Drawing.Size(1160, 74)
        Me.lblEmpty.TabIndex = 2
        Me.lblEmpty.Text = "لا توجد بيانات ضمن الفترة المحددة."
        '
        'gcDetails
        '
        Me.gcDetails.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gcDetails.Location = New System.Drawing.Point(10, 42)
        Me.gcDetails.MainView = Me.gvDetails
        Me.gcDetails.Name = "gcDetails"
        Me.gcDetails.Size = New System.Drawing.Size(1160, 74)
        Me.gcDetails.TabIndex = 1
        Me.gcDetails.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.gvDetails})
        '
        'gvDetails
        '
        Me.gvDetails.Appearance.FooterPanel.Options.UseTextOptions = True
        Me.gvDetails.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.gvDetails.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.gvDetails.Appearance.GroupRow.Options.UseTextOptions = True
        Me.gvDetails.Appearance.GroupRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.gvDetails.Appearance.GroupRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.gvDetails.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.gvDetails.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.gvDetails.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.gvDetails.Appearance.Row.Options.UseTextOptions = True
        Me.gvDetails.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.gvDetails.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.gvDetails.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colDetail01, Me.colDetail02, Me.colDetail03, Me.colDetail04, Me.colDetail05, Me.colDetail06, Me.colDetail07, Me.colDetail08, Me.colDetail09, Me.colDetail10, Me.colDetail11, Me.colDetail12})
        Me.gvDetails.GridControl = Me.gcDetails
        Me.gvDetails.Name = "gvDetails"
        Me.gvDetails.OptionsBehavior.AutoPopulateColumns = False
        Me.gvDetails.OptionsBehavior.Editable = False
        Me.gvDetails.OptionsView.ShowAutoFilterRow = True
        Me.gvDetails.OptionsView.ShowGroupPanel = False
        Me.gvDetails.OptionsView.ShowIndicator = False
        '
        'colDetail01
        '
        Me.colDetail01.Caption = "البيان 1"
        Me.colDetail01.AppearanceCell.Options.UseTextOptions = True
        Me.colDetail01.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDetail01.AppearanceHeader.Options.UseTextOptions = True
        Me.colDetail01.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDetail01.Name = "colDetail01"
        Me.colDetail01.OptionsColumn.AllowEdit = False
        Me.colDetail01.OptionsColumn.ReadOnly = True
        Me.colDetail01.OptionsColumn.ShowInCustomizationForm = False
        Me.colDetail01.VisibleIndex = 0
        Me.colDetail01.Width = 90
        '
        'colDetail02
        '
        Me.colDetail02.Caption = "البيان 2"
        Me.colDetail02.AppearanceCell.Options.UseTextOptions = True
        Me.colDetail02.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDetail02.AppearanceHeader.Options.UseTextOptions = True
        Me.colDetail02.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDetail02.Name = "colDetail02"
        Me.colDetail02.OptionsColumn.AllowEdit = False
        Me.colDetail02.OptionsColumn.ReadOnly = True
        Me.colDetail02.OptionsColumn.ShowInCustomizationForm = False
        Me.colDetail02.VisibleIndex = 1
        Me.colDetail02.Width = 160
        '
        'colDetail03
        '
        Me.colDetail03.Caption = "البيان 3"
        Me.colDetail03.AppearanceCell.Options.UseTextOptions = True
        Me.colDetail03.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDetail03.AppearanceHeader.Options.UseTextOptions = True
        Me.colDetail03.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDetail03.Name = "colDetail03"
        Me.colDetail03.OptionsColumn.AllowEdit = False
        Me.colDetail03.OptionsColumn.ReadOnly = True
        Me.colDetail03.OptionsColumn.ShowInCustomizationForm = False
        Me.colDetail03.VisibleIndex = 2
        Me.colDetail03.Width = 130
        '
        'colDetail04
        '
        Me.colDetail04.Caption = "البيان 4"
        Me.colDetail04.AppearanceCell.Options.UseTextOptions = True
        Me.colDetail04.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDetail04.AppearanceHeader.Options.UseTextOptions = True
        Me.colDetail04.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDetail04.Name = "colDetail04"
        Me.colDetail04.OptionsColumn.AllowEdit = False
        Me.colDetail04.OptionsColumn.ReadOnly = True
        Me.colDetail04.OptionsColumn.ShowInCustomizationForm = False
        Me.colDetail04.VisibleIndex = 3
        Me.colDetail04.Width = 130
        '
        'colDetail05
        '
        Me.colDetail05.Caption = "البيان 5"
        Me.colDetail05.AppearanceCell.Options.UseTextOptions = True
        Me.colDetail05.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDetail05.AppearanceHeader.Options.UseTextOptions = True
        Me.colDetail05.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDetail05.Name = "colDetail05"
        Me.colDetail05.OptionsColumn.AllowEdit = False
        Me.colDetail05.OptionsColumn.ReadOnly = True
        Me.colDetail05.OptionsColumn.ShowInCustomizationForm = False
        Me.colDetail05.VisibleIndex = 4
        Me.colDetail05.Width = 110
        '
        'colDetail06
        '
        Me.colDetail06.Caption = "البيان 6"
        Me.colDetail06.AppearanceCell.Options.UseTextOptions = True
        Me.colDetail06.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDetail06.AppearanceHeader.Options.UseTextOptions = True
        Me.colDetail06.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDetail06.Name = "colDetail06"
        Me.colDetail06.OptionsColumn.AllowEdit = False
        Me.colDetail06.OptionsColumn.ReadOnly = True
        Me.colDetail06.OptionsColumn.ShowInCustomizationForm = False
        Me.colDetail06.VisibleIndex = 5
        Me.colDetail06.Width = 110
        '
        'colDetail07
        '
        Me.colDetail07.Caption = "البيان 7"
        Me.colDetail07.AppearanceCell.Options.UseTextOptions = True
        Me.colDetail07.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDetail07.AppearanceHeader.Options.UseTextOptions = True
        Me.colDetail07.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDetail07.Name = "colDetail07"
        Me.colDetail07.OptionsColumn.AllowEdit = False
        Me.colDetail07.OptionsColumn.ReadOnly = True
        Me.colDetail07.OptionsColumn.ShowInCustomizationForm = False
        Me.colDetail07.VisibleIndex = 6
        Me.colDetail07.Width = 100
        '
        'colDetail08
        '
        Me.colDetail08.Caption = "البيان 8"
        Me.colDetail08.AppearanceCell.Options.UseTextOptions = True
        Me.colDetail08.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDetail08.AppearanceHeader.Options.UseTextOptions = True
        Me.colDetail08.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDetail08.Name = "colDetail08"
        Me.colDetail08.OptionsColumn.AllowEdit = False
        Me.colDetail08.OptionsColumn.ReadOnly = True
        Me.colDetail08.OptionsColumn.ShowInCustomizationForm = False
        Me.colDetail08.VisibleIndex = 7
        Me.colDetail08.Width = 100
        '
        'colDetail09
        '
        Me.colDetail09.Caption = "البيان 9"
        Me.colDetail09.AppearanceCell.Options.UseTextOptions = True
        Me.colDetail09.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDetail09.AppearanceHeader.Options.UseTextOptions = True
        Me.colDetail09.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDetail09.Name = "colDetail09"
        Me.colDetail09.OptionsColumn.AllowEdit = False
        Me.colDetail09.OptionsColumn.ReadOnly = True
        Me.colDetail09.OptionsColumn.ShowInCustomizationForm = False
        Me.colDetail09.VisibleIndex = 8
        Me.colDetail09.Width = 100
        '
        'colDetail10
        '
        Me.colDetail10.Caption = "البيان 10"
        Me.colDetail10.AppearanceCell.Options.UseTextOptions = True
        Me.colDetail10.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDetail10.AppearanceHeader.Options.UseTextOptions = True
        Me.colDetail10.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDetail10.Name = "colDetail10"
        Me.colDetail10.OptionsColumn.AllowEdit = False
        Me.colDetail10.OptionsColumn.ReadOnly = True
        Me.colDetail10.OptionsColumn.ShowInCustomizationForm = False
        Me.colDetail10.VisibleIndex = 9
        Me.colDetail10.Width = 100
        '
        'colDetail11
        '
        Me.colDetail11.Caption = "البيان 11"
        Me.colDetail11.AppearanceCell.Options.UseTextOptions = True
        Me.colDetail11.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDetail11.AppearanceHeader.Options.UseTextOptions = True
        Me.colDetail11.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDetail11.Name = "colDetail11"
        Me.colDetail11.OptionsColumn.AllowEdit = False
        Me.colDetail11.OptionsColumn.ReadOnly = True
        Me.colDetail11.OptionsColumn.ShowInCustomizationForm = False
        Me.colDetail11.VisibleIndex = 10
        Me.colDetail11.Width = 100
        '
        'colDetail12
        '
        Me.colDetail12.Caption = "البيان 12"
        Me.colDetail12.AppearanceCell.Options.UseTextOptions = True
        Me.colDetail12.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDetail12.AppearanceHeader.Options.UseTextOptions = True
        Me.colDetail12.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDetail12.Name = "colDetail12"
        Me.colDetail12.OptionsColumn.AllowEdit = False
        Me.colDetail12.OptionsColumn.ReadOnly = True
        Me.colDetail12.OptionsColumn.ShowInCustomizationForm = False
        Me.colDetail12.VisibleIndex = 11
        Me.colDetail12.Width = 100
        '
        'pnlPager
        '
        Me.pnlPager.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlPager.Controls.Add(Me.lblRowsInfo)
        Me.pnlPager.Controls.Add(Me.flowPager)
        Me.pnlPager.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlPager.Location = New System.Drawing.Point(10, 116)
        Me.pnlPager.Name = "pnlPager"
        Me.pnlPager.Size = New System.Drawing.Size(1160, 40)
        Me.pnlPager.TabIndex = 3
        Me.pnlPager.Visible = False
        '
        'lblRowsInfo
        '
        Me.lblRowsInfo.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(92, Byte), Integer), CType(CType(105, Byte), Integer), CType(CType(121, Byte), Integer))
        Me.lblRowsInfo.Appearance.Options.UseForeColor = True
        Me.lblRowsInfo.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblRowsInfo.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblRowsInfo.Dock = System.Windows.Forms.DockStyle.Left
        Me.lblRowsInfo.Location = New System.Drawing.Point(0, 0)
        Me.lblRowsInfo.Name = "lblRowsInfo"
        Me.lblRowsInfo.Size = New System.Drawing.Size(220, 40)
        Me.lblRowsInfo.TabIndex = 1
        Me.lblRowsInfo.Text = "إجمالي السجلات: 0"
        '
        'flowPager
        '
        Me.flowPager.Controls.Add(Me.btnFirst)
        Me.flowPager.Controls.Add(Me.btnPrevious)
        Me.flowPager.Controls.Add(Me.lblPageInfo)
        Me.flowPager.Controls.Add(Me.btnNext)
        Me.flowPager.Controls.Add(Me.btnLast)
        Me.flowPager.Dock = System.Windows.Forms.DockStyle.Fill
        Me.flowPager.FlowDirection = System.Windows.Forms.FlowDirection.LeftToRight
        Me.flowPager.Location = New System.Drawing.Point(220, 0)
        Me.flowPager.Name = "flowPager"
        Me.flowPager.Padding = New System.Windows.Forms.Padding(8, 5, 8, 3)
        Me.flowPager.Size = New System.Drawing.Size(940, 40)
        Me.flowPager.TabIndex = 0
        Me.flowPager.WrapContents = False
        '
        'btnFirst
        '
        Me.btnFirst.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(55, Byte), Integer), CType(CType(65, Byte), Integer), CType(CType(81, Byte), Integer))
        Me.btnFirst.Appearance.Options.UseForeColor = True
        Me.btnFirst.ImageOptions.SvgImage = CType(resources.GetObject("btnFirst.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnFirst.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.btnFirst.Margin = New System.Windows.Forms.Padding(3)
        Me.btnFirst.Name = "btnFirst"
        Me.btnFirst.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btnFirst.Size = New System.Drawing.Size(80, 28)
        Me.btnFirst.TabIndex = 0
        Me.btnFirst.Text = "الأول"
        '
        'btnPrevious
        '
        Me.btnPrevious.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(55, Byte), Integer), CType(CType(65, Byte), Integer), CType(CType(81, Byte), Integer))
        Me.btnPrevious.Appearance.Options.UseForeColor = True
        Me.btnPrevious.ImageOptions.SvgImage = CType(resources.GetObject("btnPrevious.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnPrevious.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.btnPrevious.Margin = New System.Windows.Forms.Padding(3)
        Me.btnPrevious.Name = "btnPrevious"
        Me.btnPrevious.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btnPrevious.Size = New System.Drawing.Size(80, 28)
        Me.btnPrevious.TabIndex = 1
        Me.btnPrevious.Text = "السابق"
        '
        'lblPageInfo
        '
        Me.lblPageInfo.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblPageInfo.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblPageInfo.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblPageInfo.Margin = New System.Windows.Forms.Padding(8, 3, 8, 3)
        Me.lblPageInfo.Name = "lblPageInfo"
        Me.lblPageInfo.Size = New System.Drawing.Size(120, 28)
        Me.lblPageInfo.Text = "صفحة 1 / 1"
        '
        'btnNext
        '
        Me.btnNext.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(55, Byte), Integer), CType(CType(65, Byte), Integer), CType(CType(81, Byte), Integer))
        Me.btnNext.Appearance.Options.UseForeColor = True
        Me.btnNext.ImageOptions.SvgImage = CType(resources.GetObject("btnNext.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnNext.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.btnNext.Margin = New System.Windows.Forms.Padding(3)
        Me.btnNext.Name = "btnNext"
        Me.btnNext.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btnNext.Size = New System.Drawing.Size(80, 28)
        Me.btnNext.TabIndex = 3
        Me.btnNext.Text = "التالي"
        '
        'btnLast
        '
        Me.btnLast.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(55, Byte), Integer), CType(CType(65, Byte), Integer), CType(CType(81, Byte), Integer))
        Me.btnLast.Appearance.Options.UseForeColor = True
        Me.btnLast.ImageOptions.SvgImage = CType(resources.GetObject("btnLast.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnLast.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.btnLast.Margin = New System.Windows.Forms.Padding(3)
        Me.btnLast.Name = "btnLast"
        Me.btnLast.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btnLast.Size = New System.Drawing.Size(80, 28)
        Me.btnLast.TabIndex = 4
        Me.btnLast.Text = "الأخير"
        '
        'lblDetailsTitle
        '
        Me.lblDetailsTitle.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblDetailsTitle.Appearance.Options.UseFont = True
        Me.lblDetailsTitle.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblDetailsTitle.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblDetailsTitle.Location = New System.Drawing.Point(10, 10)
        Me.lblDetailsTitle.Name = "lblDetailsTitle"
        Me.lblDetailsTitle.Size = New System.Drawing.Size(1160, 32)
        Me.lblDetailsTitle.TabIndex = 0
        Me.lblDetailsTitle.Text = "أحدث البيانات"
        '
        'UcWorkspaceModuleDashboard
        '
        Me.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(246, Byte), Integer), CType(CType(248, Byte), Integer))
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.Controls.Add(Me.pnlDetails)
        Me.Controls.Add(Me.splitMain)
        Me.Controls.Add(Me.kpiTable)
        Me.Controls.Add(Me.pnlDrilldown)
        Me.Controls.Add(Me.pnlError)
        Me.Controls.Add(Me.pnlTop)
        Me.Name = "UcWorkspaceModuleDashboard"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.Size = New System.Drawing.Size(1180, 620)
        CType(Me.pnlTop, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlTop.ResumeLayout(False)
        CType(Me.pnlError, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlError.ResumeLayout(False)
        CType(Me.pnlDrilldown, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlDrilldown.ResumeLayout(False)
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
        CType(Me.splitMain.Panel1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splitMain.Panel1.ResumeLayout(False)
        CType(Me.splitMain.Panel2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splitMain.Panel2.ResumeLayout(False)
        CType(Me.splitMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splitMain.ResumeLayout(False)
        CType(Me.pnlChart, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlChart.ResumeLayout(False)
        CType(SideBySideBarSeriesView2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Series2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(XyDiagram1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chartSummary, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pnlAlerts, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlAlerts.ResumeLayout(False)
        CType(Me.gcAlerts, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gvAlerts, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pnlDetails, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlDetails.ResumeLayout(False)
        CType(Me.gcDetails, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gvDetails, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pnlPager, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlPager.ResumeLayout(False)
        Me.flowPager.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Protected Friend WithEvents pnlTop As DevExpress.XtraEditors.PanelControl
    Protected Friend WithEvents workspaceFilterBar As UcSilaWorkspaceFilterBar
    Protected Friend WithEvents pnlError As DevExpress.XtraEditors.PanelControl
    Protected Friend WithEvents lblError As DevExpress.XtraEditors.LabelControl
    Protected Friend WithEvents pnlDrilldown As DevExpress.XtraEditors.PanelControl
    Protected Friend WithEvents btnClearDrilldown As DevExpress.XtraEditors.SimpleButton
    Protected Friend WithEvents lblActiveDrilldown As DevExpress.XtraEditors.LabelControl
    Protected Friend WithEvents kpiTable As DevExpress.XtraLayout.LayoutControl
    Protected Friend WithEvents pnlMetric1 As UcSilaWorkspaceMetricCard
    Protected Friend WithEvents pnlMetric2 As UcSilaWorkspaceMetricCard
    Protected Friend WithEvents pnlMetric3 As UcSilaWorkspaceMetricCard
    Protected Friend WithEvents pnlMetric4 As UcSilaWorkspaceMetricCard
    Protected Friend WithEvents pnlMetric5 As UcSilaWorkspaceMetricCard
    Protected Friend WithEvents pnlMetric6 As UcSilaWorkspaceMetricCard
    Protected Friend WithEvents kpiRoot As DevExpress.XtraLayout.LayoutControlGroup
    Protected Friend WithEvents kpiFlowGroup As DevExpress.XtraLayout.LayoutControlGroup
    Protected Friend WithEvents layoutMetric1 As DevExpress.XtraLayout.LayoutControlItem
    Protected Friend WithEvents layoutMetric2 As DevExpress.XtraLayout.LayoutControlItem
    Protected Friend WithEvents layoutMetric3 As DevExpress.XtraLayout.LayoutControlItem
    Protected Friend WithEvents layoutMetric4 As DevExpress.XtraLayout.LayoutControlItem
    Protected Friend WithEvents layoutMetric5 As DevExpress.XtraLayout.LayoutControlItem
    Protected Friend WithEvents layoutMetric6 As DevExpress.XtraLayout.LayoutControlItem
    Protected Friend WithEvents splitMain As DevExpress.XtraEditors.SplitContainerControl
    Protected Friend WithEvents pnlChart As DevExpress.XtraEditors.PanelControl
    Protected Friend WithEvents lblChartEmpty As DevExpress.XtraEditors.LabelControl
    Protected Friend WithEvents chartSummary As DevExpress.XtraCharts.ChartControl
    Protected Friend WithEvents lblChartTitle As DevExpress.XtraEditors.LabelControl
    Protected Friend WithEvents pnlAlerts As DevExpress.XtraEditors.PanelControl
    Protected Friend WithEvents lblAlertsEmpty As DevExpress.XtraEditors.LabelControl
    Protected Friend WithEvents gcAlerts As DevExpress.XtraGrid.GridControl
    Protected Friend WithEvents gvAlerts As DevExpress.XtraGrid.Views.Grid.GridView
    Protected Friend WithEvents colAlertTitle As DevExpress.XtraGrid.Columns.GridColumn
    Protected Friend WithEvents colAlertText As DevExpress.XtraGrid.Columns.GridColumn
    Protected Friend WithEvents colAlertCategory As DevExpress.XtraGrid.Columns.GridColumn
    Protected Friend WithEvents lblAlertsTitle As DevExpress.XtraEditors.LabelControl
    Protected Friend WithEvents pnlDetails As DevExpress.XtraEditors.PanelControl
    Protected Friend WithEvents lblEmpty As DevExpress.XtraEditors.LabelControl
    Protected Friend WithEvents gcDetails As DevExpress.XtraGrid.GridControl
    Protected Friend WithEvents gvDetails As DevExpress.XtraGrid.Views.Grid.GridView
    Protected Friend WithEvents colDetail01 As DevExpress.XtraGrid.Columns.GridColumn
    Protected Friend WithEvents colDetail02 As DevExpress.XtraGrid.Columns.GridColumn
    Protected Friend WithEvents colDetail03 As DevExpress.XtraGrid.Columns.GridColumn
    Protected Friend WithEvents colDetail04 As DevExpress.XtraGrid.Columns.GridColumn
    Protected Friend WithEvents colDetail05 As DevExpress.XtraGrid.Columns.GridColumn
    Protected Friend WithEvents colDetail06 As DevExpress.XtraGrid.Columns.GridColumn
    Protected Friend WithEvents colDetail07 As DevExpress.XtraGrid.Columns.GridColumn
    Protected Friend WithEvents colDetail08 As DevExpress.XtraGrid.Columns.GridColumn
    Protected Friend WithEvents colDetail09 As DevExpress.XtraGrid.Columns.GridColumn
    Protected Friend WithEvents colDetail10 As DevExpress.XtraGrid.Columns.GridColumn
    Protected Friend WithEvents colDetail11 As DevExpress.XtraGrid.Columns.GridColumn
    Protected Friend WithEvents colDetail12 As DevExpress.XtraGrid.Columns.GridColumn
    Protected Friend WithEvents pnlPager As DevExpress.XtraEditors.PanelControl
    Protected Friend WithEvents lblRowsInfo As DevExpress.XtraEditors.LabelControl
    Protected Friend WithEvents flowPager As System.Windows.Forms.FlowLayoutPanel
    Protected Friend WithEvents btnFirst As DevExpress.XtraEditors.SimpleButton
    Protected Friend WithEvents btnPrevious As DevExpress.XtraEditors.SimpleButton
    Protected Friend WithEvents lblPageInfo As DevExpress.XtraEditors.LabelControl
    Protected Friend WithEvents btnNext As DevExpress.XtraEditors.SimpleButton
    Protected Friend WithEvents btnLast As DevExpress.XtraEditors.SimpleButton
    Protected Friend WithEvents lblDetailsTitle As DevExpress.XtraEditors.LabelControl

End Class
