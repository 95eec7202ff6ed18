<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class UcWorkspaceInventoryDashboard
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UcWorkspaceInventoryDashboard))
        Dim ColumnDefinition1 As DevExpress.XtraLayout.ColumnDefinition = New DevExpress.XtraLayout.ColumnDefinition()
        Dim ColumnDefinition2 As DevExpress.XtraLayout.ColumnDefinition = New DevExpress.XtraLayout.ColumnDefinition()
        Dim ColumnDefinition3 As DevExpress.XtraLayout.ColumnDefinition = New DevExpress.XtraLayout.ColumnDefinition()
        Dim ColumnDefinition4 As DevExpress.XtraLayout.ColumnDefinition = New DevExpress.XtraLayout.ColumnDefinition()
        Dim ColumnDefinition5 As DevExpress.XtraLayout.ColumnDefinition = New DevExpress.XtraLayout.ColumnDefinition()
        Dim ColumnDefinition6 As DevExpress.XtraLayout.ColumnDefinition = New DevExpress.XtraLayout.ColumnDefinition()
        Dim RowDefinition1 As DevExpress.XtraLayout.RowDefinition = New DevExpress.XtraLayout.RowDefinition()
        Me.pnlFilters = New DevExpress.XtraEditors.PanelControl()
        Me.workspaceFilterBar = New TelvaBex.UcSilaWorkspaceFilterBar()
        Me.pnlError = New DevExpress.XtraEditors.PanelControl()
        Me.lblError = New DevExpress.XtraEditors.LabelControl()
        Me.btnRetry = New DevExpress.XtraEditors.SimpleButton()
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
        Me.pnlLowStock = New DevExpress.XtraEditors.PanelControl()
        Me.gcLowStock = New DevExpress.XtraGrid.GridControl()
        Me.gvLowStock = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colLowItem = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colLowBalance = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colLowLevel = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colLowShortage = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.lblLowStockTitle = New DevExpress.XtraEditors.LabelControl()
        Me.pnlChart = New DevExpress.XtraEditors.PanelControl()
        Me.chartInventory = New DevExpress.XtraCharts.ChartControl()
        Me.seriesIncoming = New DevExpress.XtraCharts.Series()
        Me.seriesOutgoing = New DevExpress.XtraCharts.Series()
        Me.pnlInventoryDimensions = New System.Windows.Forms.FlowLayoutPanel()
        Me.btnInventoryDaily = New DevExpress.XtraEditors.CheckButton()
        Me.btnInventoryMovementCount = New DevExpress.XtraEditors.CheckButton()
        Me.btnInventoryStore = New DevExpress.XtraEditors.CheckButton()
        Me.btnInventoryDocumentType = New DevExpress.XtraEditors.CheckButton()
        Me.btnInventoryItems = New DevExpress.XtraEditors.CheckButton()
        Me.btnInventoryStatus = New DevExpress.XtraEditors.CheckButton()
        Me.btnInventoryValue = New DevExpress.XtraEditors.CheckButton()
        Me.lblChartTitle = New DevExpress.XtraEditors.LabelControl()
        Me.pnlMovement = New DevExpress.XtraEditors.PanelControl()
        Me.gcMovement = New DevExpress.XtraGrid.GridControl()
        Me.gvMovement = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colRecordID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSheetID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colBaseType = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDocumentNo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDocumentDate = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDocumentType = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSheetName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colStoreName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colIncoming = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colOutgoing = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colMovementProject = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.pnlMovementHeader = New DevExpress.XtraEditors.PanelControl()
        Me.btnClearDrilldown = New DevExpress.XtraEditors.SimpleButton()
        Me.lblActiveDrilldown = New DevExpress.XtraEditors.LabelControl()
        Me.lblMovementTitle = New DevExpress.XtraEditors.LabelControl()
        Me.pnlPager = New DevExpress.XtraEditors.PanelControl()
        Me.lblRowsInfo = New DevExpress.XtraEditors.LabelControl()
        Me.flowPager = New System.Windows.Forms.FlowLayoutPanel()
        Me.btnFirst = New DevExpress.XtraEditors.SimpleButton()
        Me.btnPrevious = New DevExpress.XtraEditors.SimpleButton()
        Me.lblPageInfo = New DevExpress.XtraEditors.LabelControl()
        Me.btnNext = New DevExpress.XtraEditors.SimpleButton()
        Me.btnLast = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.pnlFilters, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlFilters.SuspendLayout()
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
        CType(Me.pnlLowStock, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlLowStock.SuspendLayout()
        CType(Me.gcLowStock, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gvLowStock, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pnlChart, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlChart.SuspendLayout()
        CType(Me.chartInventory, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.seriesIncoming, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.seriesOutgoing, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlInventoryDimensions.SuspendLayout()
        CType(Me.pnlMovement, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlMovement.SuspendLayout()
        CType(Me.gcMovement, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gvMovement, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pnlMovementHeader, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlMovementHeader.SuspendLayout()
        CType(Me.pnlPager, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlPager.SuspendLayout()
        Me.flowPager.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlFilters
        '
        Me.pnlFilters.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlFilters.Controls.Add(Me.workspaceFilterBar)
        Me.pnlFilters.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlFilters.Name = "pnlFilters"
        Me.pnlFilters.Size = New System.Drawing.Size(1280, 52)
        Me.pnlFilters.TabIndex = 0
        '
        'workspaceFilterBar
        '
        Me.workspaceFilterBar.Dock = System.Windows.Forms.DockStyle.Fill
        Me.workspaceFilterBar.Location = New System.Drawing.Point(0, 0)
        Me.workspaceFilterBar.Name = "workspaceFilterBar"
        Me.workspaceFilterBar.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.workspaceFilterBar.Size = New System.Drawing.Size(1280, 52)
        Me.workspaceFilterBar.TabIndex = 0
        '
        'pnlError
        '
        Me.pnlError.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(237, Byte), Integer))
        Me.pnlError.Appearance.Options.UseBackColor = True
        Me.pnlError.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlError.Controls.Add(Me.lblError)
        Me.pnlError.Controls.Add(Me.btnRetry)
        Me.pnlError.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlError.Location = New System.Drawing.Point(0, 52)
        Me.pnlError.Name = "pnlError"
        Me.pnlError.Padding = New System.Windows.Forms.Padding(14, 3, 14, 3)
        Me.pnlError.Size = New System.Drawing.Size(1280, 40)
        Me.pnlError.Visible = False
        '
        'lblError
        '
        Me.lblError.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(154, Byte), Integer), CType(CType(52, Byte), Integer), CType(CType(18, Byte), Integer))
        Me.lblError.Appearance.Options.UseForeColor = True
        Me.lblError.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.lblError.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblError.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblError.Name = "lblError"
        Me.lblError.TabIndex = 0
        '
        'btnRetry
        '
        Me.btnRetry.Dock = System.Windows.Forms.DockStyle.Left
        Me.btnRetry.ImageOptions.SvgImage = CType(resources.GetObject("btnRetry.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnRetry.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.btnRetry.Name = "btnRetry"
        Me.btnRetry.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btnRetry.Size = New System.Drawing.Size(116, 34)
        Me.btnRetry.TabIndex = 1
        Me.btnRetry.Text = "إعادة المحاولة"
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
        Me.kpiTable.TabIndex = 2
        Me.kpiTable.Text = "kpiTable"
        '
        'pnlMetric1
        '
        Me.pnlMetric1.AccentColor = System.Drawing.Color.FromArgb(CType(CType(37, Byte), Integer), CType(CType(117, Byte), Integer), CType(CType(188, Byte), Integer))
        Me.pnlMetric1.Caption = "عدد الأصناف المخزنية"
        Me.pnlMetric1.Location = New System.Drawing.Point(1072, 5)
        Me.pnlMetric1.MetricKey = "ItemCount"
        Me.pnlMetric1.Name = "pnlMetric1"
        Me.pnlMetric1.Size = New System.Drawing.Size(200, 118)
        Me.pnlMetric1.TabIndex = 0
        '
        'pnlMetric2
        '
        Me.pnlMetric2.AccentColor = System.Drawing.Color.FromArgb(CType(CType(18, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(116, Byte), Integer))
        Me.pnlMetric2.Caption = "أصناف ذات رصيد"
        Me.pnlMetric2.Location = New System.Drawing.Point(868, 5)
        Me.pnlMetric2.MetricKey = "StockedItemCount"
        Me.pnlMetric2.Name = "pnlMetric2"
        Me.pnlMetric2.Size = New System.Drawing.Size(200, 118)
        Me.pnlMetric2.TabIndex = 1
        '
        'pnlMetric3
        '
        Me.pnlMetric3.AccentColor = System.Drawing.Color.FromArgb(CType(CType(197, Byte), Integer), CType(CType(139, Byte), Integer), CType(CType(31, Byte), Integer))
        Me.pnlMetric3.Caption = "قيمة المخزون"
        Me.pnlMetric3.Location = New System.Drawing.Point(664, 5)
        Me.pnlMetric3.MetricKey = "InventoryValue"
        Me.pnlMetric3.Name = "pnlMetric3"
        Me.pnlMetric3.Size = New System.Drawing.Size(200, 118)
        Me.pnlMetric3.TabIndex = 2
        '
        'pnlMetric4
        '
        Me.pnlMetric4.AccentColor = System.Drawing.Color.FromArgb(CType(CType(219, Byte), Integer), CType(CType(145, Byte), Integer), CType(CType(45, Byte), Integer))
        Me.pnlMetric4.Caption = "تحت حد الطلب"
        Me.pnlMetric4.Location = New System.Drawing.Point(460, 5)
        Me.pnlMetric4.MetricKey = "LowStockCount"
        Me.pnlMetric4.Name = "pnlMetric4"
        Me.pnlMetric4.Size = New System.Drawing.Size(200, 118)
        Me.pnlMetric4.TabIndex = 3
        '
        'pnlMetric5
        '
        Me.pnlMetric5.AccentColor = System.Drawing.Color.FromArgb(CType(CType(198, Byte), Integer), CType(CType(82, Byte), Integer), CType(CType(72, Byte), Integer))
        Me.pnlMetric5.Caption = "صفرية أو سالبة"
        Me.pnlMetric5.Location = New System.Drawing.Point(256, 5)
        Me.pnlMetric5.MetricKey = "OutOfStockCount"
        Me.pnlMetric5.Name = "pnlMetric5"
        Me.pnlMetric5.Size = New System.Drawing.Size(200, 118)
        Me.pnlMetric5.TabIndex = 4
        '
        'pnlMetric6
        '
        Me.pnlMetric6.AccentColor = System.Drawing.Color.FromArgb(CType(CType(91, Byte), Integer), CType(CType(103, Byte), Integer), CType(CType(119, Byte), Integer))
        Me.pnlMetric6.Caption = "المخازن الفعلية"
        Me.pnlMetric6.Location = New System.Drawing.Point(52, 5)
        Me.pnlMetric6.MetricKey = "StoreCount"
        Me.pnlMetric6.Name = "pnlMetric6"
        Me.pnlMetric6.Size = New System.Drawing.Size(200, 118)
        Me.pnlMetric6.TabIndex = 5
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
        ColumnDefinition1.Width = 16.6666666666667R
        ColumnDefinition2.SizeType = System.Windows.Forms.SizeType.Percent
        ColumnDefinition2.Width = 16.6666666666667R
        ColumnDefinition3.SizeType = System.Windows.Forms.SizeType.Percent
        ColumnDefinition3.Width = 16.6666666666667R
        ColumnDefinition4.SizeType = System.Windows.Forms.SizeType.Percent
        ColumnDefinition4.Width = 16.6666666666667R
        ColumnDefinition5.SizeType = System.Windows.Forms.SizeType.Percent
        ColumnDefinition5.Width = 16.6666666666667R
        ColumnDefinition6.SizeType = System.Windows.Forms.SizeType.Percent
        ColumnDefinition6.Width = 16.6666666666667R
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
        Me.analyticsTable.Columns.AddRange(New DevExpress.Utils.Layout.TablePanelColumn() {New DevExpress.Utils.Layout.TablePanelColumn(DevExpress.Utils.Layout.TablePanelEntityStyle.Relative, 35.0!), New DevExpress.Utils.Layout.TablePanelColumn(DevExpress.Utils.Layout.TablePanelEntityStyle.Relative, 65.0!)})
        Me.analyticsTable.Controls.Add(Me.pnlLowStock)
        Me.analyticsTable.Controls.Add(Me.pnlChart)
        Me.analyticsTable.Dock = System.Windows.Forms.DockStyle.Top
        Me.analyticsTable.Name = "analyticsTable"
        Me.analyticsTable.Padding = New System.Windows.Forms.Padding(8, 0, 8, 8)
        Me.analyticsTable.Rows.Add(New DevExpress.Utils.Layout.TablePanelRow(DevExpress.Utils.Layout.TablePanelEntityStyle.Relative, 1.0!))
        Me.analyticsTable.Size = New System.Drawing.Size(1280, 252)
        Me.analyticsTable.TabIndex = 3
        Me.analyticsTable.SetColumn(Me.pnlLowStock, 0)
        Me.analyticsTable.SetRow(Me.pnlLowStock, 0)
        Me.analyticsTable.SetColumn(Me.pnlChart, 1)
        Me.analyticsTable.SetRow(Me.pnlChart, 0)
        '
        'pnlLowStock
        '
        Me.pnlLowStock.Appearance.BackColor = System.Drawing.Color.White
        Me.pnlLowStock.Appearance.Options.UseBackColor = True
        Me.pnlLowStock.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple
        Me.pnlLowStock.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlLowStock.Margin = New System.Windows.Forms.Padding(4)
        Me.pnlLowStock.Name = "pnlLowStock"
        Me.pnlLowStock.TabIndex = 0
        '
        'pnlChart
        '
        Me.pnlChart.Appearance.BackColor = System.Drawing.Color.White
        Me.pnlChart.Appearance.Options.UseBackColor = True
        Me.pnlChart.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple
        Me.pnlChart.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlChart.Margin = New System.Windows.Forms.Padding(4)
        Me.pnlChart.Name = "pnlChart"
        Me.pnlChart.TabIndex = 1
        '
        'pnlLowStock
        '
        Me.pnlLowStock.Controls.Add(Me.gcLowStock)
        Me.pnlLowStock.Controls.Add(Me.lblLowStockTitle)
        '
        'lblLowStockTitle
        '
        Me.lblLowStockTitle.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblLowStockTitle.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(30, Byte), Integer), CType(CType(41, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.lblLowStockTitle.Appearance.Options.UseFont = True
        Me.lblLowStockTitle.Appearance.Options.UseForeColor = True
        Me.lblLowStockTitle.Appearance.Options.UseTextOptions = True
        Me.lblLowStockTitle.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.lblLowStockTitle.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblLowStockTitle.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblLowStockTitle.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblLowStockTitle.Name = "lblLowStockTitle"
        Me.lblLowStockTitle.Padding = New System.Windows.Forms.Padding(8, 0, 8, 0)
        Me.lblLowStockTitle.Size = New System.Drawing.Size(430, 36)
        Me.lblLowStockTitle.TabIndex = 0
        Me.lblLowStockTitle.Text = "الأصناف تحت حد الطلب"
        '
        'gcLowStock
        '
        Me.gcLowStock.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gcLowStock.MainView = Me.gvLowStock
        Me.gcLowStock.Name = "gcLowStock"
        Me.gcLowStock.TabIndex = 1
        Me.gcLowStock.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.gvLowStock})
        '
        'gvLowStock
        '
        Me.gvLowStock.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colLowItem, Me.colLowBalance, Me.colLowLevel, Me.colLowShortage})
        Me.gvLowStock.Appearance.HeaderPanel.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.gvLowStock.Appearance.HeaderPanel.Options.UseFont = True
        Me.gvLowStock.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.gvLowStock.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.gvLowStock.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.gvLowStock.Appearance.Row.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.gvLowStock.Appearance.Row.Options.UseFont = True
        Me.gvLowStock.Appearance.Row.Options.UseTextOptions = True
        Me.gvLowStock.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.gvLowStock.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.gvLowStock.Appearance.FooterPanel.Options.UseTextOptions = True
        Me.gvLowStock.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.gvLowStock.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.gvLowStock.Appearance.GroupRow.Options.UseTextOptions = True
        Me.gvLowStock.Appearance.GroupRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.gvLowStock.Appearance.GroupRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.gvLowStock.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.CellFocus
        Me.gvLowStock.GridControl = Me.gcLowStock
        Me.gvLowStock.Name = "gvLowStock"
        Me.gvLowStock.OptionsBehavior.AutoPopulateColumns = False
        Me.gvLowStock.OptionsBehavior.Editable = False
        Me.gvLowStock.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.gvLowStock.OptionsView.ShowGroupPanel = False
        Me.gvLowStock.OptionsView.ShowIndicator = False
        Me.gvLowStock.RowHeight = 28
        '
        'colLowItem
        '
        Me.colLowItem.Caption = "الصنف"
        Me.colLowItem.AppearanceCell.Options.UseTextOptions = True
        Me.colLowItem.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colLowItem.AppearanceHeader.Options.UseTextOptions = True
        Me.colLowItem.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colLowItem.FieldName = "ItemName"
        Me.colLowItem.Name = "colLowItem"
        Me.colLowItem.Visible = True
        Me.colLowItem.VisibleIndex = 0
        Me.colLowItem.Width = 180
        '
        'colLowBalance
        '
        Me.colLowBalance.Caption = "الرصيد"
        Me.colLowBalance.AppearanceCell.Options.UseTextOptions = True
        Me.colLowBalance.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colLowBalance.AppearanceHeader.Options.UseTextOptions = True
        Me.colLowBalance.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colLowBalance.FieldName = "ItemBalance"
        Me.colLowBalance.Name = "colLowBalance"
        Me.colLowBalance.Visible = True
        Me.colLowBalance.VisibleIndex = 1
        Me.colLowBalance.Width = 70
        '
        'colLowLevel
        '
        Me.colLowLevel.Caption = "حد الطلب"
        Me.colLowLevel.AppearanceCell.Options.UseTextOptions = True
        Me.colLowLevel.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colLowLevel.AppearanceHeader.Options.UseTextOptions = True
        Me.colLowLevel.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colLowLevel.FieldName = "ReorderLevel"
        Me.colLowLevel.Name = "colLowLevel"
        Me.colLowLevel.Visible = True
        Me.colLowLevel.VisibleIndex = 2
        Me.colLowLevel.Width = 70
        '
        'colLowShortage
        '
        Me.colLowShortage.Caption = "النقص"
        Me.colLowShortage.AppearanceCell.Options.UseTextOptions = True
        Me.colLowShortage.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colLowShortage.AppearanceHeader.Options.UseTextOptions = True
        Me.colLowShortage.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colLowShortage.FieldName = "Shortage"
        Me.colLowShortage.Name = "colLowShortage"
        Me.colLowShortage.Visible = True
        Me.colLowShortage.VisibleIndex = 3
        Me.colLowShortage.Width = 70
        '
        'pnlChart
        '
        Me.pnlChart.Controls.Add(Me.chartInventory)
        Me.pnlChart.Controls.Add(Me.pnlInventoryDimensions)
        Me.pnlChart.Controls.Add(Me.lblChartTitle)
        '
        'lblChartTitle
        '
        Me.lblChartTitle.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblChartTitle.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(30, Byte), Integer), CType(CType(41, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.lblChartTitle.Appearance.Options.UseFont = True
        Me.lblChartTitle.Appearance.Options.UseForeColor = True
        Me.lblChartTitle.Appearance.Options.UseTextOptions = True
        Me.lblChartTitle.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.lblChartTitle.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblChartTitle.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblChartTitle.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblChartTitle.Name = "lblChartTitle"
        Me.lblChartTitle.Padding = New System.Windows.Forms.Padding(8, 0, 8, 0)
        Me.lblChartTitle.Size = New System.Drawing.Size(800, 36)
        Me.lblChartTitle.TabIndex = 0
        Me.lblChartTitle.Text = "عدد حركات الوارد والصادر يوميًا"
        '
        'pnlInventoryDimensions
        '
        Me.pnlInventoryDimensions.Controls.Add(Me.btnInventoryDaily)
        Me.pnlInventoryDimensions.Controls.Add(Me.btnInventoryMovementCount)
        Me.pnlInventoryDimensions.Controls.Add(Me.btnInventoryStore)
        Me.pnlInventoryDimensions.Controls.Add(Me.btnInventoryDocumentType)
        Me.pnlInventoryDimensions.Controls.Add(Me.btnInventoryItems)
        Me.pnlInventoryDimensions.Controls.Add(Me.btnInventoryStatus)
        Me.pnlInventoryDimensions.Controls.Add(Me.btnInventoryValue)
        Me.pnlInventoryDimensions.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlInventoryDimensions.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.pnlInventoryDimensions.Name = "pnlInventoryDimensions"
        Me.pnlInventoryDimensions.Padding = New System.Windows.Forms.Padding(8, 2, 8, 0)
        Me.pnlInventoryDimensions.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.pnlInventoryDimensions.Size = New System.Drawing.Size(800, 34)
        Me.pnlInventoryDimensions.TabIndex = 1
        Me.pnlInventoryDimensions.WrapContents = False
        '
        'btnInventoryDaily
        '
        Me.btnInventoryDaily.AllowAllUnchecked = False
        Me.btnInventoryDaily.Checked = True
        Me.btnInventoryDaily.GroupIndex = 4
        Me.btnInventoryDaily.Name = "btnInventoryDaily"
        Me.btnInventoryDaily.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btnInventoryDaily.Size = New System.Drawing.Size(104, 26)
        Me.btnInventoryDaily.TabIndex = 0
        Me.btnInventoryDaily.Text = "وارد / صادر"
        '
        'btnInventoryMovementCount
        '
        Me.btnInventoryMovementCount.AllowAllUnchecked = False
        Me.btnInventoryMovementCount.GroupIndex = 4
        Me.btnInventoryMovementCount.Name = "btnInventoryMovementCount"
        Me.btnInventoryMovementCount.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btnInventoryMovementCount.Size = New System.Drawing.Size(92, 26)
        Me.btnInventoryMovementCount.TabIndex = 1
        Me.btnInventoryMovementCount.Text = "عدد الحركات"
        '
        'btnInventoryStore
        '
        Me.btnInventoryStore.AllowAllUnchecked = False
        Me.btnInventoryStore.GroupIndex = 4
        Me.btnInventoryStore.Name = "btnInventoryStore"
        Me.btnInventoryStore.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btnInventoryStore.Size = New System.Drawing.Size(72, 26)
        Me.btnInventoryStore.TabIndex = 2
        Me.btnInventoryStore.Text = "المخزن"
        '
        'btnInventoryDocumentType
        '
        Me.btnInventoryDocumentType.AllowAllUnchecked = False
        Me.btnInventoryDocumentType.GroupIndex = 4
        Me.btnInventoryDocumentType.Name = "btnInventoryDocumentType"
        Me.btnInventoryDocumentType.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btnInventoryDocumentType.Size = New System.Drawing.Size(98, 26)
        Me.btnInventoryDocumentType.TabIndex = 3
        Me.btnInventoryDocumentType.Text = "نوع المستند"
        '
        'btnInventoryItems
        '
        Me.btnInventoryItems.AllowAllUnchecked = False
        Me.btnInventoryItems.GroupIndex = 4
        Me.btnInventoryItems.Name = "btnInventoryItems"
        Me.btnInventoryItems.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btnInventoryItems.Size = New System.Drawing.Size(74, 26)
        Me.btnInventoryItems.TabIndex = 4
        Me.btnInventoryItems.Text = "الأصناف"
        '
        'btnInventoryStatus
        '
        Me.btnInventoryStatus.AllowAllUnchecked = False
        Me.btnInventoryStatus.GroupIndex = 4
        Me.btnInventoryStatus.Name = "btnInventoryStatus"
        Me.btnInventoryStatus.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btnInventoryStatus.Size = New System.Drawing.Size(92, 26)
        Me.btnInventoryStatus.TabIndex = 5
        Me.btnInventoryStatus.Text = "حالة المخزون"
        '
        'btnInventoryValue
        '
        Me.btnInventoryValue.AllowAllUnchecked = False
        Me.btnInventoryValue.GroupIndex = 4
        Me.btnInventoryValue.Name = "btnInventoryValue"
        Me.btnInventoryValue.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btnInventoryValue.Size = New System.Drawing.Size(104, 26)
        Me.btnInventoryValue.TabIndex = 6
        Me.btnInventoryValue.Text = "القيمة / مخزن"
        '
        'chartInventory
        '
        Me.chartInventory.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chartInventory.Legend.AlignmentHorizontal = DevExpress.XtraCharts.LegendAlignmentHorizontal.Center
        Me.chartInventory.Legend.AlignmentVertical = DevExpress.XtraCharts.LegendAlignmentVertical.BottomOutside
        Me.chartInventory.Legend.Direction = DevExpress.XtraCharts.LegendDirection.LeftToRight
        Me.chartInventory.Name = "chartInventory"
        Me.chartInventory.SeriesSerializable = New DevExpress.XtraCharts.Series() {Me.seriesIncoming, Me.seriesOutgoing}
        Me.chartInventory.TabIndex = 1
        '
        'seriesIncoming
        '
        Me.seriesIncoming.ArgumentDataMember = "TrendArgument"
        Me.seriesIncoming.ArgumentScaleType = DevExpress.XtraCharts.ScaleType.Qualitative
        Me.seriesIncoming.Name = "حركات الوارد"
        Me.seriesIncoming.ValueDataMembersSerializable = "IncomingMovementCount"
        Me.seriesIncoming.View = New DevExpress.XtraCharts.LineSeriesView()
        CType(Me.seriesIncoming.View, DevExpress.XtraCharts.LineSeriesView).Color = System.Drawing.Color.FromArgb(CType(CType(18, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(116, Byte), Integer))
        '
        'seriesOutgoing
        '
        Me.seriesOutgoing.ArgumentDataMember = "TrendArgument"
        Me.seriesOutgoing.ArgumentScaleType = DevExpress.XtraCharts.ScaleType.Qualitative
        Me.seriesOutgoing.Name = "حركات الصادر"
        Me.seriesOutgoing.ValueDataMembersSerializable = "OutgoingMovementCount"
        Me.seriesOutgoing.View = New DevExpress.XtraCharts.LineSeriesView()
        CType(Me.seriesOutgoing.View, DevExpress.XtraCharts.LineSeriesView).Color = System.Drawing.Color.FromArgb(CType(CType(225, Byte), Integer), CType(CType(96, Byte), Integer), CType(CType(54, Byte), Integer))
        '
        'pnlMovement
        '
        Me.pnlMovement.Appearance.BackColor = System.Drawing.Color.White
        Me.pnlMovement.Appearance.Options.UseBackColor = True
        Me.pnlMovement.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlMovement.Controls.Add(Me.gcMovement)
        Me.pnlMovement.Controls.Add(Me.pnlMovementHeader)
        Me.pnlMovement.Controls.Add(Me.pnlPager)
        Me.pnlMovement.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlMovement.Name = "pnlMovement"
        Me.pnlMovement.Padding = New System.Windows.Forms.Padding(8, 0, 8, 8)
        Me.pnlMovement.TabIndex = 4
        '
        'pnlMovementHeader
        '
        Me.pnlMovementHeader.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlMovementHeader.Controls.Add(Me.btnClearDrilldown)
        Me.pnlMovementHeader.Controls.Add(Me.lblActiveDrilldown)
        Me.pnlMovementHeader.Controls.Add(Me.lblMovementTitle)
        Me.pnlMovementHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlMovementHeader.Name = "pnlMovementHeader"
        Me.pnlMovementHeader.Padding = New System.Windows.Forms.Padding(8, 6, 8, 6)
        Me.pnlMovementHeader.Size = New System.Drawing.Size(1264, 44)
        Me.pnlMovementHeader.TabIndex = 0
        '
        'btnClearDrilldown
        '
        Me.btnClearDrilldown.Dock = System.Windows.Forms.DockStyle.Left
        Me.btnClearDrilldown.ImageOptions.SvgImage = CType(resources.GetObject("btnClearDrilldown.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnClearDrilldown.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.btnClearDrilldown.Name = "btnClearDrilldown"
        Me.btnClearDrilldown.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btnClearDrilldown.Size = New System.Drawing.Size(82, 32)
        Me.btnClearDrilldown.TabIndex = 3
        Me.btnClearDrilldown.Text = "إلغاء"
        Me.btnClearDrilldown.Visible = False
        '
        'lblActiveDrilldown
        '
        Me.lblActiveDrilldown.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(18, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(116, Byte), Integer))
        Me.lblActiveDrilldown.Appearance.Options.UseForeColor = True
        Me.lblActiveDrilldown.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblActiveDrilldown.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblActiveDrilldown.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblActiveDrilldown.Dock = System.Windows.Forms.DockStyle.Left
        Me.lblActiveDrilldown.Name = "lblActiveDrilldown"
        Me.lblActiveDrilldown.Size = New System.Drawing.Size(150, 32)
        Me.lblActiveDrilldown.TabIndex = 2
        Me.lblActiveDrilldown.Visible = False
        '
        'lblMovementTitle
        '
        Me.lblMovementTitle.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblMovementTitle.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(30, Byte), Integer), CType(CType(41, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.lblMovementTitle.Appearance.Options.UseFont = True
        Me.lblMovementTitle.Appearance.Options.UseForeColor = True
        Me.lblMovementTitle.Appearance.Options.UseTextOptions = True
        Me.lblMovementTitle.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.lblMovementTitle.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblMovementTitle.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblMovementTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblMovementTitle.Name = "lblMovementTitle"
        Me.lblMovementTitle.Padding = New System.Windows.Forms.Padding(8, 0, 8, 0)
        Me.lblMovementTitle.TabIndex = 0
        Me.lblMovementTitle.Text = "أحدث حركات المخزون"
        '
        'gcMovement
        '
        Me.gcMovement.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gcMovement.MainView = Me.gvMovement
        Me.gcMovement.Name = "gcMovement"
        Me.gcMovement.TabIndex = 1
        Me.gcMovement.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.gvMovement})
        '
        'gvMovement
        '
        Me.gvMovement.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colRecordID, Me.colSheetID, Me.colBaseType, Me.colDocumentNo, Me.colDocumentDate, Me.colDocumentType, Me.colSheetName, Me.colItemName, Me.colStoreName, Me.colIncoming, Me.colOutgoing, Me.colMovementProject})
        Me.gvMovement.Appearance.HeaderPanel.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.gvMovement.Appearance.HeaderPanel.Options.UseFont = True
        Me.gvMovement.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.gvMovement.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.gvMovement.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.gvMovement.Appearance.Row.Font = New System.Drawing.Font("Segoe UI", 9.0!)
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
        Me.gvMovement.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.CellFocus
        Me.gvMovement.GridControl = Me.gcMovement
        Me.gvMovement.Name = "gvMovement"
        Me.gvMovement.OptionsBehavior.AutoPopulateColumns = False
        Me.gvMovement.OptionsBehavior.Editable = False
        Me.gvMovement.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.gvMovement.OptionsView.ShowGroupPanel = False
        Me.gvMovement.OptionsView.ShowIndicator = False
        Me.gvMovement.RowHeight = 28
        '
        'colRecordID
        '
        Me.colRecordID.FieldName = "RecordID"
        Me.colRecordID.Name = "colRecordID"
        Me.colRecordID.OptionsColumn.AllowShowHide = False
        Me.colRecordID.OptionsColumn.ShowInCustomizationForm = False
        '
        'colSheetID
        '
        Me.colSheetID.FieldName = "SheetID"
        Me.colSheetID.Name = "colSheetID"
        Me.colSheetID.OptionsColumn.AllowShowHide = False
        Me.colSheetID.OptionsColumn.ShowInCustomizationForm = False
        '
        'colBaseType
        '
        Me.colBaseType.FieldName = "BaseDocumentType"
        Me.colBaseType.Name = "colBaseType"
        Me.colBaseType.OptionsColumn.AllowShowHide = False
        Me.colBaseType.OptionsColumn.ShowInCustomizationForm = False
        '
        'colDocumentNo
        '
        Me.colDocumentNo.Caption = "الرقم"
        Me.colDocumentNo.AppearanceCell.Options.UseTextOptions = True
        Me.colDocumentNo.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocumentNo.AppearanceHeader.Options.UseTextOptions = True
        Me.colDocumentNo.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocumentNo.FieldName = "DocumentNo"
        Me.colDocumentNo.Name = "colDocumentNo"
        Me.colDocumentNo.Visible = True
        Me.colDocumentNo.VisibleIndex = 0
        Me.colDocumentNo.Width = 85
        '
        'colDocumentDate
        '
        Me.colDocumentDate.Caption = "التاريخ"
        Me.colDocumentDate.AppearanceCell.Options.UseTextOptions = True
        Me.colDocumentDate.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocumentDate.AppearanceHeader.Options.UseTextOptions = True
        Me.colDocumentDate.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocumentDate.FieldName = "DocumentDate"
        Me.colDocumentDate.Name = "colDocumentDate"
        Me.colDocumentDate.Visible = True
        Me.colDocumentDate.VisibleIndex = 1
        Me.colDocumentDate.Width = 95
        Me.colDocumentDate.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.colDocumentDate.DisplayFormat.FormatString = "dd/MM/yyyy"
        '
        'colDocumentType
        '
        Me.colDocumentType.Caption = "نوع الحركة"
        Me.colDocumentType.AppearanceCell.Options.UseTextOptions = True
        Me.colDocumentType.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocumentType.AppearanceHeader.Options.UseTextOptions = True
        Me.colDocumentType.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocumentType.FieldName = "DocumentTypeName"
        Me.colDocumentType.Name = "colDocumentType"
        Me.colDocumentType.Visible = True
        Me.colDocumentType.VisibleIndex = 2
        Me.colDocumentType.Width = 125
        '
        'colSheetName
        '
        Me.colSheetName.Caption = "الدفتر"
        Me.colSheetName.AppearanceCell.Options.UseTextOptions = True
        Me.colSheetName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSheetName.AppearanceHeader.Options.UseTextOptions = True
        Me.colSheetName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSheetName.FieldName = "SheetName"
        Me.colSheetName.Name = "colSheetName"
        Me.colSheetName.Visible = True
        Me.colSheetName.VisibleIndex = 3
        Me.colSheetName.Width = 130
        '
        'colItemName
        '
        Me.colItemName.Caption = "الصنف"
        Me.colItemName.AppearanceCell.Options.UseTextOptions = True
        Me.colItemName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemName.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemName.FieldName = "ItemName"
        Me.colItemName.Name = "colItemName"
        Me.colItemName.Visible = True
        Me.colItemName.VisibleIndex = 4
        Me.colItemName.Width = 180
        '
        'colStoreName
        '
        Me.colStoreName.Caption = "المخزن"
        Me.colStoreName.AppearanceCell.Options.UseTextOptions = True
        Me.colStoreName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colStoreName.AppearanceHeader.Options.UseTextOptions = True
        Me.colStoreName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colStoreName.FieldName = "StoreName"
        Me.colStoreName.Name = "colStoreName"
        Me.colStoreName.Visible = True
        Me.colStoreName.VisibleIndex = 5
        Me.colStoreName.Width = 120
        '
        'colIncoming
        '
        Me.colIncoming.Caption = "وارد"
        Me.colIncoming.AppearanceCell.Options.UseTextOptions = True
        Me.colIncoming.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colIncoming.AppearanceHeader.Options.UseTextOptions = True
        Me.colIncoming.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colIncoming.FieldName = "IncomingQuantity"
        Me.colIncoming.Name = "colIncoming"
        Me.colIncoming.Visible = True
        Me.colIncoming.VisibleIndex = 6
        Me.colIncoming.Width = 80
        '
        'colOutgoing
        '
        Me.colOutgoing.Caption = "صادر"
        Me.colOutgoing.AppearanceCell.Options.UseTextOptions = True
        Me.colOutgoing.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colOutgoing.AppearanceHeader.Options.UseTextOptions = True
        Me.colOutgoing.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colOutgoing.FieldName = "OutgoingQuantity"
        Me.colOutgoing.Name = "colOutgoing"
        Me.colOutgoing.Visible = True
        Me.colOutgoing.VisibleIndex = 7
        Me.colOutgoing.Width = 80
        '
        'colMovementProject
        '
        Me.colMovementProject.Caption = "المشروع"
        Me.colMovementProject.FieldName = "ProjectName"
        Me.colMovementProject.Name = "colMovementProject"
        Me.colMovementProject.Width = 160
        '
        'pnlPager
        '
        Me.pnlPager.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlPager.Controls.Add(Me.lblRowsInfo)
        Me.pnlPager.Controls.Add(Me.flowPager)
        Me.pnlPager.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlPager.Name = "pnlPager"
        Me.pnlPager.Size = New System.Drawing.Size(1264, 38)
        Me.pnlPager.TabIndex = 2
        '
        'lblRowsInfo
        '
        Me.lblRowsInfo.Dock = System.Windows.Forms.DockStyle.Left
        Me.lblRowsInfo.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblRowsInfo.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblRowsInfo.Name = "lblRowsInfo"
        Me.lblRowsInfo.Size = New System.Drawing.Size(210, 38)
        Me.lblRowsInfo.TabIndex = 0
        '
        'flowPager
        '
        Me.flowPager.Controls.Add(Me.btnFirst)
        Me.flowPager.Controls.Add(Me.btnPrevious)
        Me.flowPager.Controls.Add(Me.lblPageInfo)
        Me.flowPager.Controls.Add(Me.btnNext)
        Me.flowPager.Controls.Add(Me.btnLast)
        Me.flowPager.Dock = System.Windows.Forms.DockStyle.Right
        Me.flowPager.FlowDirection = System.Windows.Forms.FlowDirection.LeftToRight
        Me.flowPager.Name = "flowPager"
        Me.flowPager.TabIndex = 1
        Me.flowPager.WrapContents = False
        '
        'btnFirst
        '
        Me.btnFirst.AllowFocus = False
        Me.btnFirst.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.btnFirst.ImageOptions.SvgImage = CType(resources.GetObject("btnFirst.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnFirst.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.btnFirst.Name = "btnFirst"
        Me.btnFirst.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btnFirst.Size = New System.Drawing.Size(42, 32)
        Me.btnFirst.TabIndex = 0
        Me.btnFirst.ToolTip = "الصفحة الأولى"
        '
        'btnPrevious
        '
        Me.btnPrevious.AllowFocus = False
        Me.btnPrevious.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.btnPrevious.ImageOptions.SvgImage = CType(resources.GetObject("btnPrevious.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnPrevious.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.btnPrevious.Name = "btnPrevious"
        Me.btnPrevious.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btnPrevious.Size = New System.Drawing.Size(42, 32)
        Me.btnPrevious.TabIndex = 1
        Me.btnPrevious.ToolTip = "الصفحة السابقة"
        '
        'btnNext
        '
        Me.btnNext.AllowFocus = False
        Me.btnNext.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.btnNext.ImageOptions.SvgImage = CType(resources.GetObject("btnNext.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnNext.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.btnNext.Name = "btnNext"
        Me.btnNext.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btnNext.Size = New System.Drawing.Size(42, 32)
        Me.btnNext.TabIndex = 3
        Me.btnNext.ToolTip = "الصفحة التالية"
        '
        'btnLast
        '
        Me.btnLast.AllowFocus = False
        Me.btnLast.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.btnLast.ImageOptions.SvgImage = CType(resources.GetObject("btnLast.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnLast.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.btnLast.Name = "btnLast"
        Me.btnLast.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btnLast.Size = New System.Drawing.Size(42, 32)
        Me.btnLast.TabIndex = 4
        Me.btnLast.ToolTip = "الصفحة الأخيرة"
        '
        'lblPageInfo
        '
        Me.lblPageInfo.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblPageInfo.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblPageInfo.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblPageInfo.Name = "lblPageInfo"
        Me.lblPageInfo.Size = New System.Drawing.Size(120, 32)
        Me.lblPageInfo.TabIndex = 2
        Me.lblPageInfo.Text = "صفحة 1 / 1"
        '
        'UcWorkspaceInventoryDashboard
        '
        Me.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(246, Byte), Integer), CType(CType(249, Byte), Integer))
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.Controls.Add(Me.pnlMovement)
        Me.Controls.Add(Me.analyticsTable)
        Me.Controls.Add(Me.kpiTable)
        Me.Controls.Add(Me.pnlError)
        Me.Controls.Add(Me.pnlFilters)
        Me.Name = "UcWorkspaceInventoryDashboard"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.Size = New System.Drawing.Size(1280, 700)
        CType(Me.pnlFilters, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlFilters.ResumeLayout(False)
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
        CType(Me.pnlLowStock, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlLowStock.ResumeLayout(False)
        CType(Me.gcLowStock, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gvLowStock, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pnlChart, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlChart.ResumeLayout(False)
        CType(Me.seriesIncoming, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.seriesOutgoing, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chartInventory, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlInventoryDimensions.ResumeLayout(False)
        CType(Me.pnlMovement, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlMovement.ResumeLayout(False)
        CType(Me.gcMovement, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gvMovement, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pnlMovementHeader, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlMovementHeader.ResumeLayout(False)
        CType(Me.pnlPager, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlPager.ResumeLayout(False)
        Me.flowPager.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents pnlFilters As DevExpress.XtraEditors.PanelControl
    Friend WithEvents workspaceFilterBar As UcSilaWorkspaceFilterBar
    Friend WithEvents pnlError As DevExpress.XtraEditors.PanelControl
    Friend WithEvents lblError As DevExpress.XtraEditors.LabelControl
    Friend WithEvents btnRetry As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents kpiTable As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents pnlMetric1 As UcSilaWorkspaceMetricCard
    Friend WithEvents pnlMetric2 As UcSilaWorkspaceMetricCard
    Friend WithEvents pnlMetric3 As UcSilaWorkspaceMetricCard
    Friend WithEvents pnlMetric4 As UcSilaWorkspaceMetricCard
    Friend WithEvents pnlMetric5 As UcSilaWorkspaceMetricCard
    Friend WithEvents pnlMetric6 As UcSilaWorkspaceMetricCard
    Friend WithEvents kpiRoot As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents kpiFlowGroup As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents layoutMetric1 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents layoutMetric2 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents layoutMetric3 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents layoutMetric4 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents layoutMetric5 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents layoutMetric6 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents analyticsTable As DevExpress.Utils.Layout.TablePanel
    Friend WithEvents pnlLowStock As DevExpress.XtraEditors.PanelControl
    Friend WithEvents gcLowStock As DevExpress.XtraGrid.GridControl
    Friend WithEvents gvLowStock As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colLowItem As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colLowBalance As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colLowLevel As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colLowShortage As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents lblLowStockTitle As DevExpress.XtraEditors.LabelControl
    Friend WithEvents pnlChart As DevExpress.XtraEditors.PanelControl
    Friend WithEvents chartInventory As DevExpress.XtraCharts.ChartControl
    Friend WithEvents seriesIncoming As DevExpress.XtraCharts.Series
    Friend WithEvents seriesOutgoing As DevExpress.XtraCharts.Series
    Friend WithEvents pnlInventoryDimensions As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents btnInventoryDaily As DevExpress.XtraEditors.CheckButton
    Friend WithEvents btnInventoryMovementCount As DevExpress.XtraEditors.CheckButton
    Friend WithEvents btnInventoryStore As DevExpress.XtraEditors.CheckButton
    Friend WithEvents btnInventoryDocumentType As DevExpress.XtraEditors.CheckButton
    Friend WithEvents btnInventoryItems As DevExpress.XtraEditors.CheckButton
    Friend WithEvents btnInventoryStatus As DevExpress.XtraEditors.CheckButton
    Friend WithEvents btnInventoryValue As DevExpress.XtraEditors.CheckButton
    Friend WithEvents lblChartTitle As DevExpress.XtraEditors.LabelControl
    Friend WithEvents pnlMovement As DevExpress.XtraEditors.PanelControl
    Friend WithEvents gcMovement As DevExpress.XtraGrid.GridControl
    Friend WithEvents gvMovement As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colRecordID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colSheetID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colBaseType As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDocumentNo As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDocumentDate As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDocumentType As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colSheetName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colStoreName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colIncoming As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colOutgoing As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colMovementProject As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents pnlMovementHeader As DevExpress.XtraEditors.PanelControl
    Friend WithEvents btnClearDrilldown As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents lblActiveDrilldown As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblMovementTitle As DevExpress.XtraEditors.LabelControl
    Friend WithEvents pnlPager As DevExpress.XtraEditors.PanelControl
    Friend WithEvents lblRowsInfo As DevExpress.XtraEditors.LabelControl
    Friend WithEvents flowPager As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents btnFirst As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnPrevious As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents lblPageInfo As DevExpress.XtraEditors.LabelControl
    Friend WithEvents btnNext As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnLast As DevExpress.XtraEditors.SimpleButton
End Class
