Imports System.ComponentModel
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraLayout
Imports DevExpress.XtraTab
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.Utils
Imports System.IO
Imports System.Text

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmBranchReports
    Inherits DevExpress.XtraEditors.XtraForm

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Body As System.Windows.Forms.Panel
    Friend WithEvents FiltersGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents Filters As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents DateFromLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DateFrom As DevExpress.XtraEditors.DateEdit
    Friend WithEvents DateToLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DateTo As DevExpress.XtraEditors.DateEdit
    Friend WithEvents ExcludeInterBranch As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents Tabs As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents ComparePage As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents CompareGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents CompareView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents ReconcilePage As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents ReconcileGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents ReconcileView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents CommandPanel As DevExpress.XtraEditors.PanelControl
    Friend WithEvents BtnPrint As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSearch As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ReportFilterLayout As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents ReportFilterRoot As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents ReportQuickFilters As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents ReportLayoutFilterButton As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportAdvancedSummary As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ReportLayoutSummary As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents BtnReportFilters As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents ReportResultsHost As DevExpress.XtraEditors.PanelControl
    Friend WithEvents ReportFilterDrawer As DevExpress.XtraEditors.PanelControl
    Friend WithEvents ReportDrawerHeader As DevExpress.XtraEditors.PanelControl
    Friend WithEvents ReportDrawerHeaderLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ReportDrawerTitle As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BtnPinReportFilters As DevExpress.XtraEditors.CheckButton
    Friend WithEvents ReportDrawerViewport As DevExpress.XtraEditors.XtraScrollableControl
    Friend WithEvents ReportDrawerLayout As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents ReportDrawerRoot As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents ReportPrimaryFilters As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents ReportDrawerSpace As DevExpress.XtraLayout.EmptySpaceItem
    Friend WithEvents ReportLayoutDateFrom As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutDateTo As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutExcludeInterBranch As DevExpress.XtraLayout.LayoutControlItem

    Private Sub InitializeComponent()
        Dim resources As New ComponentModel.ComponentResourceManager(GetType(FrmBranchReports))
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Body = New System.Windows.Forms.Panel()
        Me.FiltersGroup = New DevExpress.XtraEditors.GroupControl()
        Me.Filters = New System.Windows.Forms.TableLayoutPanel()
        Me.DateFromLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DateFrom = New DevExpress.XtraEditors.DateEdit()
        Me.DateToLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DateTo = New DevExpress.XtraEditors.DateEdit()
        Me.ExcludeInterBranch = New DevExpress.XtraEditors.CheckEdit()
        Me.Tabs = New DevExpress.XtraTab.XtraTabControl()
        Me.ComparePage = New DevExpress.XtraTab.XtraTabPage()
        Me.CompareGrid = New DevExpress.XtraGrid.GridControl()
        Me.CompareView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ReconcilePage = New DevExpress.XtraTab.XtraTabPage()
        Me.ReconcileGrid = New DevExpress.XtraGrid.GridControl()
        Me.ReconcileView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.CommandPanel = New DevExpress.XtraEditors.PanelControl()
        Me.BtnPrint = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSearch = New DevExpress.XtraEditors.SimpleButton()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        CType(Me.FiltersGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.FiltersGroup.SuspendLayout()
        Me.Filters.SuspendLayout()
        CType(Me.Tabs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Tabs.SuspendLayout()
        Me.ComparePage.SuspendLayout()
        Me.ReconcilePage.SuspendLayout()
        CType(Me.CompareGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CompareView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReconcileGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReconcileView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CommandPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CommandPanel.SuspendLayout()
        Me.Body.SuspendLayout()
        Me.SuspendLayout()
        '
        'HeaderLabel
        '
        Me.HeaderLabel.Name = "HeaderLabel"
        Me.HeaderLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderLabel.Height = 34
        Me.HeaderLabel.Padding = New System.Windows.Forms.Padding(10, 6, 10, 0)
        Me.HeaderLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.HeaderLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.HeaderLabel.Appearance.Options.UseFont = True
        Me.HeaderLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.HeaderLabel.Appearance.Options.UseTextOptions = True
        Me.HeaderLabel.Text = "تقارير الفروع"
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Name = "DescriptionLabel"
        Me.DescriptionLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.DescriptionLabel.Height = 26
        Me.DescriptionLabel.Padding = New System.Windows.Forms.Padding(10, 0, 10, 4)
        Me.DescriptionLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.DescriptionLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.DescriptionLabel.Appearance.Options.UseTextOptions = True
        Me.DescriptionLabel.Text = "ربحية كل فرع في فترة بقواعد كشف المشروع نفسها، ومطابقة الحسابات الجارية بين كل فرعين. المستند بلا فرع يُعد من الفرع الرئيسي."
        '
        'Body
        '
        Me.Body.Name = "Body"
        Me.Body.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Body.Padding = New System.Windows.Forms.Padding(6, 2, 6, 2)
        '
        'CompareGrid
        '
        Me.CompareGrid.Name = "CompareGrid"
        Me.CompareGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CompareGrid.MainView = Me.CompareView
        Me.CompareGrid.ViewCollection.Add(Me.CompareView)
        '
        'CompareView
        '
        Me.CompareView.Name = "CompareView"
        Me.CompareView.GridControl = Me.CompareGrid
        ConfigureView(Me.CompareView, "ابحث باسم الفرع...", "BranchName;BranchNo")
        AddColumn(Me.CompareView, "colCompareBranchID", "BranchID", "", -1, 0)
        AddColumn(Me.CompareView, "colCompareBranchNo", "BranchNo", "الكود", 0, 60)
        AddColumn(Me.CompareView, "colCompareBranchName", "BranchName", "الفرع", 1, 150)
        AddColumn(Me.CompareView, "colCompareSales", "Sales", "المبيعات", -1, 100)
        AddColumn(Me.CompareView, "colCompareSalesReturns", "SalesReturns", "المردودات", -1, 100)
        AddColumn(Me.CompareView, "colCompareNetRevenue", "NetRevenue", "صافي الإيرادات", 2, 105)
        AddColumn(Me.CompareView, "colCompareCostOfSales", "CostOfSales", "تكلفة المبيعات", 3, 105)
        AddColumn(Me.CompareView, "colCompareMaterials", "Materials", "مواد مصروفة", 4, 95)
        AddColumn(Me.CompareView, "colCompareGrossProfit", "GrossProfit", "مجمل الربح", 5, 100)
        AddColumn(Me.CompareView, "colCompareExpenses", "Expenses", "المصروفات", 6, 100)
        AddColumn(Me.CompareView, "colCompareNetProfit", "NetProfit", "صافي الربح", 7, 105)
        AddColumn(Me.CompareView, "colCompareMargin", "Margin", "الهامش %", 8, 75)
        AddColumn(Me.CompareView, "colComparePurchases", "Purchases", "صافي المشتريات", 9, 105)
        AddColumn(Me.CompareView, "colCompareReceipts", "Receipts", "المقبوضات", 10, 100)
        AddColumn(Me.CompareView, "colComparePayments", "Payments", "المدفوعات", 11, 100)
        AddColumn(Me.CompareView, "colCompareNetCash", "NetCash", "صافي التدفق", -1, 100)
        AddColumn(Me.CompareView, "colCompareDocumentCount", "DocumentCount", "المستندات", 12, 75)
        For Each amountField As String In {"Sales", "SalesReturns", "NetRevenue", "CostOfSales", "Materials", "GrossProfit", "Expenses", "NetProfit", "Purchases", "Receipts", "Payments", "NetCash"}
            FormatAmount(Me.CompareView.Columns(amountField), True)
        Next

        Me.CompareView.Columns("Margin").DisplayFormat.FormatType = FormatType.Numeric
        Me.CompareView.Columns("Margin").DisplayFormat.FormatString = "0.0"
        Me.CompareView.Columns("DocumentCount").Summary.Add(New GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "DocumentCount", "{0:#,##0}"))
        Me.CompareView.Columns("BranchName").Summary.Add(New GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Count, "BranchName", "كل الفروع: {0}"))
        CenterColumns(Me.CompareView)
        '
        'ComparePage
        '
        Me.ComparePage.ImageOptions.SvgImage = LoadSvg(resources, "TabCompareSvg")
        Me.ComparePage.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.ComparePage.Name = "ComparePage"
        Me.ComparePage.Text = "مقارنة الفروع"
        Me.ComparePage.Padding = New System.Windows.Forms.Padding(2)
        Me.ComparePage.Controls.Add(Me.CompareGrid)
        '
        'ReconcileGrid
        '
        Me.ReconcileGrid.Name = "ReconcileGrid"
        Me.ReconcileGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReconcileGrid.MainView = Me.ReconcileView
        Me.ReconcileGrid.ViewCollection.Add(Me.ReconcileView)
        '
        'ReconcileView
        '
        Me.ReconcileView.Name = "ReconcileView"
        Me.ReconcileView.GridControl = Me.ReconcileGrid
        ConfigureView(Me.ReconcileView, "ابحث باسم الفرع أو الحساب...", "BranchAName;BranchBName;AccountAName;AccountBName;StatusName")
        AddColumn(Me.ReconcileView, "colReconcileBranchAID", "BranchAID", "", -1, 0)
        AddColumn(Me.ReconcileView, "colReconcileBranchBID", "BranchBID", "", -1, 0)
        AddColumn(Me.ReconcileView, "colReconcileBranchAName", "BranchAName", "الفرع (أ)", 0, 120)
        AddColumn(Me.ReconcileView, "colReconcileAccountBName", "AccountBName", "حساب جاري (ب) في دفاتر (أ)", 1, 170)
        AddColumn(Me.ReconcileView, "colReconcileBalanceInA", "BalanceInA", "رصيده في (أ)", 2, 105)
        AddColumn(Me.ReconcileView, "colReconcileBranchBName", "BranchBName", "الفرع (ب)", 3, 120)
        AddColumn(Me.ReconcileView, "colReconcileAccountAName", "AccountAName", "حساب جاري (أ) في دفاتر (ب)", 4, 170)
        AddColumn(Me.ReconcileView, "colReconcileBalanceInB", "BalanceInB", "رصيده في (ب)", 5, 105)
        AddColumn(Me.ReconcileView, "colReconcileDifference", "Difference", "الفرق", 6, 100)
        AddColumn(Me.ReconcileView, "colReconcileStatusName", "StatusName", "الحالة", 7, 200)
        FormatAmount(Me.ReconcileView.Columns("BalanceInA"), False)
        FormatAmount(Me.ReconcileView.Columns("BalanceInB"), False)
        FormatAmount(Me.ReconcileView.Columns("Difference"), True)
        CenterColumns(Me.ReconcileView)
        '
        'ReconcilePage
        '
        Me.ReconcilePage.ImageOptions.SvgImage = LoadSvg(resources, "TabReconcileSvg")
        Me.ReconcilePage.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.ReconcilePage.Name = "ReconcilePage"
        Me.ReconcilePage.Text = "مطابقة جاري الفروع"
        Me.ReconcilePage.Padding = New System.Windows.Forms.Padding(2)
        Me.ReconcilePage.Controls.Add(Me.ReconcileGrid)
        '
        'Tabs
        '
        Me.Tabs.Name = "Tabs"
        Me.Tabs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Tabs.AppearancePage.Header.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        Me.Tabs.AppearancePage.Header.Options.UseFont = True
        Me.Tabs.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.ComparePage, Me.ReconcilePage})
        Me.Tabs.SelectedTabPage = Me.ComparePage
        '
        'FiltersGroup
        '
        ConfigureGroup(Me.FiltersGroup, "FiltersGroup", "خيارات البحث")
        Me.FiltersGroup.Dock = System.Windows.Forms.DockStyle.Top
        Me.FiltersGroup.Height = 70
        '
        'Filters
        '
        Me.Filters.Name = "Filters"
        Me.Filters.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Filters.Padding = New System.Windows.Forms.Padding(8, 4, 8, 2)
        Me.Filters.ColumnCount = 5
        Me.Filters.RowCount = 1
        Me.Filters.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
        Me.Filters.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.Filters.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 60.0!))
        Me.Filters.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.Filters.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.Filters.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        ConfigureLabel(Me.DateFromLabel, "DateFromLabel", "الفترة من :")
        ConfigureDate(Me.DateFrom, "DateFrom", "بداية السجلات")
        ConfigureLabel(Me.DateToLabel, "DateToLabel", "إلى :")
        ConfigureDate(Me.DateTo, "DateTo", "حتى اليوم")
        '
        'ExcludeInterBranch
        '
        Me.ExcludeInterBranch.Name = "ExcludeInterBranch"
        Me.ExcludeInterBranch.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ExcludeInterBranch.Margin = New System.Windows.Forms.Padding(12, 6, 3, 4)
        Me.ExcludeInterBranch.Properties.Caption = "استبعاد الحركات بين الفروع (طرفها حساب جاري فرع)"
        Me.ExcludeInterBranch.Properties.AutoWidth = False
        Me.ExcludeInterBranch.ToolTip = "في المقارنة: لا تُحسب الفواتير والإيصالات بين الفروع كي لا تتضخم المبيعات والمشتريات في المجموع."
        '
        'Filters container
        '
        Me.Filters.Controls.Add(Me.DateFromLabel, 0, 0)
        Me.Filters.Controls.Add(Me.DateFrom, 1, 0)
        Me.Filters.Controls.Add(Me.DateToLabel, 2, 0)
        Me.Filters.Controls.Add(Me.DateTo, 3, 0)
        Me.Filters.Controls.Add(Me.ExcludeInterBranch, 4, 0)
        Me.FiltersGroup.Controls.Add(Me.Filters)
        '
        'Body
        '
        Me.Body.Controls.Add(Me.Tabs)
        Me.Body.Controls.Add(Me.FiltersGroup)
        '
        'CommandPanel
        '
        Me.CommandPanel.Name = "CommandPanel"
        Me.CommandPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.CommandPanel.MinimumSize = New System.Drawing.Size(0, 45)
        Me.CommandPanel.MaximumSize = New System.Drawing.Size(0, 45)
        Me.CommandPanel.Size = New System.Drawing.Size(1080, 45)
        ConfigureIconCommand(Me.BtnPrint, "BtnPrint", "طباعة التبويب المعروض (F12)", resources)
        ConfigureIconCommand(Me.BtnSearch, "BtnSearch", "بحث (F5)", resources)
        Me.BtnSearch.TabStop = True
        Me.CommandPanel.Controls.Add(Me.BtnPrint)
        Me.CommandPanel.Controls.Add(Me.BtnSearch)
        '
        'StatusLabel
        '
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.StatusLabel.Height = 32
        Me.StatusLabel.Padding = New System.Windows.Forms.Padding(10, 3, 10, 3)
        Me.StatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.StatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StatusLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.StatusLabel.Appearance.Options.UseTextOptions = True
        Me.StatusLabel.Text = "حدّد الفترة ثم «بحث». المطابقة تحسب الأرصدة حتى تاريخ النهاية، وتحتاج حساب جاري لكل فرع في «الفروع»."
        '
        'FrmBranchReports
        '
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1180, 640)
        Me.MinimumSize = New System.Drawing.Size(980, 560)
        Me.KeyPreview = True
        Me.Controls.Add(Me.Body)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.CommandPanel)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.Name = "FrmBranchReports"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "الحسابات | تقارير الفروع"
        CType(Me.CompareView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CompareGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReconcileView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReconcileGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ComparePage.ResumeLayout(False)
        Me.ReconcilePage.ResumeLayout(False)
        CType(Me.Tabs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Tabs.ResumeLayout(False)
        Me.Filters.ResumeLayout(False)
        CType(Me.FiltersGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.FiltersGroup.ResumeLayout(False)
        CType(Me.CommandPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CommandPanel.ResumeLayout(False)
        Me.Body.ResumeLayout(False)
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
        Me.ReportLayoutDateFrom = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutDateTo = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutExcludeInterBranch = New DevExpress.XtraLayout.LayoutControlItem()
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
        CType(Me.ReportLayoutDateFrom, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutDateTo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutExcludeInterBranch, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.ReportFilterRoot.OptionsTableLayoutGroup.ColumnDefinitions.AddRange(New DevExpress.XtraLayout.ColumnDefinition() {New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 100.0R}})
        Me.ReportFilterRoot.OptionsTableLayoutGroup.RowDefinitions.AddRange(New DevExpress.XtraLayout.RowDefinition() {New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 40.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 22.0R}})
        '
        'ReportQuickFilters
        '
        Me.ReportQuickFilters.Name = "ReportQuickFilters"
        Me.ReportQuickFilters.Text = ""
        Me.ReportQuickFilters.TextVisible = False
        Me.ReportQuickFilters.GroupBordersVisible = False
        Me.ReportQuickFilters.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.ReportQuickFilters.LayoutMode = DevExpress.XtraLayout.Utils.LayoutMode.Table
        Me.ReportQuickFilters.OptionsTableLayoutGroup.ColumnDefinitions.AddRange(New DevExpress.XtraLayout.ColumnDefinition() {New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 50.0R}, New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 50.0R}, New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Width = 140.0R}})
        Me.ReportQuickFilters.OptionsTableLayoutGroup.RowDefinitions.AddRange(New DevExpress.XtraLayout.RowDefinition() {New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 34.0R}})
        Me.ReportFilterLayout.Controls.Add(Me.DateFrom)
        Me.DateFrom.Dock = System.Windows.Forms.DockStyle.None
        Me.DateFrom.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.DateFrom.TabIndex = 0
        Me.DateFrom.TabStop = True
        '
        'ReportLayoutDateFrom
        '
        Me.ReportLayoutDateFrom.Name = "ReportLayoutDateFrom"
        Me.ReportLayoutDateFrom.Control = Me.DateFrom
        Me.ReportLayoutDateFrom.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutDateFrom.Text = "من تاريخ :"
        Me.ReportLayoutDateFrom.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportLayoutDateFrom.TextToControlDistance = 6
        Me.ReportLayoutDateFrom.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutDateFrom.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutDateFrom.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutDateFrom.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutDateFrom.TextSize = New System.Drawing.Size(68, 18)
        Me.DateFrom.Properties.Appearance.Options.UseTextOptions = True
        Me.DateFrom.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.DateFrom.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutDateFrom.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 24, 2, 2)
        Me.ReportLayoutDateFrom.OptionsTableLayoutItem.RowIndex = 0
        Me.ReportLayoutDateFrom.OptionsTableLayoutItem.ColumnIndex = 0
        Me.DateFrom.ToolTip = "من تاريخ"
        Me.DateFrom.Visible = True
        Me.DateFrom.Properties.AutoHeight = True
        Me.ReportFilterLayout.Controls.Add(Me.DateTo)
        Me.DateTo.Dock = System.Windows.Forms.DockStyle.None
        Me.DateTo.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.DateTo.TabIndex = 1
        Me.DateTo.TabStop = True
        '
        'ReportLayoutDateTo
        '
        Me.ReportLayoutDateTo.Name = "ReportLayoutDateTo"
        Me.ReportLayoutDateTo.Control = Me.DateTo
        Me.ReportLayoutDateTo.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutDateTo.Text = "إلى تاريخ :"
        Me.ReportLayoutDateTo.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportLayoutDateTo.TextToControlDistance = 6
        Me.ReportLayoutDateTo.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutDateTo.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutDateTo.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutDateTo.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutDateTo.TextSize = New System.Drawing.Size(68, 18)
        Me.DateTo.Properties.Appearance.Options.UseTextOptions = True
        Me.DateTo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.DateTo.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutDateTo.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutDateTo.OptionsTableLayoutItem.RowIndex = 0
        Me.ReportLayoutDateTo.OptionsTableLayoutItem.ColumnIndex = 1
        Me.DateTo.ToolTip = "إلى تاريخ"
        Me.DateTo.Visible = True
        Me.DateTo.Properties.AutoHeight = True
        Me.ReportFilterLayout.Controls.Add(Me.BtnReportFilters)
        Me.BtnReportFilters.Name = "BtnReportFilters"
        Me.BtnReportFilters.Text = "الفلاتر"
        Me.BtnReportFilters.ToolTip = "إظهار أو إخفاء فلاتر التقرير"
        Me.BtnReportFilters.TabIndex = 2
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
        Me.ReportLayoutFilterButton.OptionsTableLayoutItem.ColumnIndex = 2
        Me.ReportQuickFilters.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ReportLayoutDateFrom, Me.ReportLayoutDateTo, Me.ReportLayoutFilterButton})
        Me.ReportQuickFilters.OptionsTableLayoutItem.RowIndex = 0
        Me.ReportFilterLayout.Controls.Add(Me.ReportAdvancedSummary)
        Me.ReportAdvancedSummary.Name = "ReportAdvancedSummary"
        Me.ReportAdvancedSummary.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.ReportAdvancedSummary.Appearance.Options.UseTextOptions = True
        Me.ReportAdvancedSummary.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ReportAdvancedSummary.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportAdvancedSummary.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        Me.ReportAdvancedSummary.Text = "حدد الفلاتر ثم اضغط بحث"
        Me.ReportAdvancedSummary.TabIndex = 3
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
        Me.ReportFilterRoot.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ReportQuickFilters, Me.ReportLayoutSummary})
        '
        'ReportPrimaryFilters
        '
        Me.ReportPrimaryFilters.Name = "ReportPrimaryFilters"
        Me.ReportPrimaryFilters.Text = "خيارات المقارنة"
        Me.ReportPrimaryFilters.TextVisible = True
        Me.ReportPrimaryFilters.GroupBordersVisible = True
        Me.ReportPrimaryFilters.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.ReportPrimaryFilters.LayoutMode = DevExpress.XtraLayout.Utils.LayoutMode.Table
        Me.ReportPrimaryFilters.OptionsTableLayoutGroup.ColumnDefinitions.AddRange(New DevExpress.XtraLayout.ColumnDefinition() {New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 100.0R}})
        Me.ReportPrimaryFilters.OptionsTableLayoutGroup.RowDefinitions.AddRange(New DevExpress.XtraLayout.RowDefinition() {New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 34.0R}})
        Me.ReportDrawerLayout.Controls.Add(Me.ExcludeInterBranch)
        Me.ExcludeInterBranch.Dock = System.Windows.Forms.DockStyle.None
        Me.ExcludeInterBranch.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.ExcludeInterBranch.TabIndex = 0
        Me.ExcludeInterBranch.TabStop = True
        '
        'ReportLayoutExcludeInterBranch
        '
        Me.ReportLayoutExcludeInterBranch.Name = "ReportLayoutExcludeInterBranch"
        Me.ReportLayoutExcludeInterBranch.Control = Me.ExcludeInterBranch
        Me.ReportLayoutExcludeInterBranch.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutExcludeInterBranch.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutExcludeInterBranch.MinSize = New System.Drawing.Size(80, 40)
        Me.ReportLayoutExcludeInterBranch.MaxSize = New System.Drawing.Size(0, 40)
        Me.ReportLayoutExcludeInterBranch.Text = "استبعاد الحركات بين الفروع :"
        Me.ReportLayoutExcludeInterBranch.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportLayoutExcludeInterBranch.TextVisible = False
        Me.ExcludeInterBranch.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ExcludeInterBranch.Properties.Caption = "استبعاد الحركات بين الفروع"
        Me.ExcludeInterBranch.Properties.GlyphAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ExcludeInterBranch.Properties.ContentAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ExcludeInterBranch.Properties.AutoWidth = False
        Me.ReportLayoutExcludeInterBranch.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutExcludeInterBranch.OptionsTableLayoutItem.RowIndex = 0
        Me.ReportLayoutExcludeInterBranch.OptionsTableLayoutItem.ColumnIndex = 0
        Me.ReportPrimaryFilters.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ReportLayoutExcludeInterBranch})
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
        Me.ReportDrawerTitle.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Default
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
        Me.BtnPinReportFilters.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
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
        Me.ReportResultsHost.Controls.Add(Me.Tabs)
        Me.Tabs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Tabs.Visible = True
        Me.ReportResultsHost.Controls.Add(Me.ReportFilterDrawer)
        '
        'CommandPanel
        '
        Me.CommandPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.CommandPanel.MinimumSize = New System.Drawing.Size(0, 45)
        Me.CommandPanel.MaximumSize = New System.Drawing.Size(0, 45)
        Me.CommandPanel.Height = 45
        '
        'BtnSearch
        '
        Me.BtnSearch.ImageOptions.Image = Nothing
        Me.BtnSearch.ImageOptions.SvgImage = CType(resources.GetObject("ReportSearchImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnSearch.Visible = True
        Me.BtnSearch.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnSearch.Size = New System.Drawing.Size(90, 41)
        Me.BtnSearch.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSearch.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnSearch.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnSearch.Text = "بحث"
        Me.BtnSearch.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.BtnSearch.ImageOptions.ImageToTextIndent = 6
        Me.BtnSearch.ToolTip = "بحث"
        '
        'BtnPrint
        '
        Me.BtnPrint.ImageOptions.Image = Nothing
        Me.BtnPrint.ImageOptions.SvgImage = CType(resources.GetObject("ReportPrintImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnPrint.Visible = True
        Me.BtnPrint.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnPrint.Size = New System.Drawing.Size(96, 41)
        Me.BtnPrint.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnPrint.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnPrint.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnPrint.Text = "طباعة"
        Me.BtnPrint.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.BtnPrint.ImageOptions.ImageToTextIndent = 6
        Me.BtnPrint.ToolTip = "طباعة"
        Me.CommandPanel.Controls.SetChildIndex(Me.BtnSearch, 1)
        Me.CommandPanel.Controls.SetChildIndex(Me.BtnPrint, 0)
        Me.Body.Visible = False
        Me.Body.Dock = System.Windows.Forms.DockStyle.None
        Me.Body.Size = New System.Drawing.Size(1, 1)
        Me.HeaderLabel.Visible = False
        Me.HeaderLabel.Dock = System.Windows.Forms.DockStyle.None
        Me.HeaderLabel.Size = New System.Drawing.Size(1, 1)
        Me.DescriptionLabel.Visible = False
        Me.DescriptionLabel.Dock = System.Windows.Forms.DockStyle.None
        Me.DescriptionLabel.Size = New System.Drawing.Size(1, 1)
        Me.Controls.Add(Me.ReportFilterLayout)
        Me.Controls.Add(Me.ReportResultsHost)
        Me.Controls.SetChildIndex(Me.ReportFilterLayout, 1)
        Me.Controls.SetChildIndex(Me.ReportResultsHost, 0)
        Me.CommandPanel.SendToBack()
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.KeyPreview = True
        Me.MinimumSize = New System.Drawing.Size(640, 400)
        Me.ClientSize = New System.Drawing.Size(840, 540)
        CType(Me.ReportLayoutExcludeInterBranch, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutDateTo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutDateFrom, System.ComponentModel.ISupportInitialize).EndInit()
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
        Me.ResumeLayout(False)
    End Sub

    Private Shared Function LoadSvg(resources As ComponentModel.ComponentResourceManager, key As String) As SvgImage
        Return SvgImage.FromStream(New MemoryStream(Encoding.UTF8.GetBytes(resources.GetString(key))))
    End Function

    Private Shared Sub ConfigureView(view As GridView, findPrompt As String, findColumns As String)
        view.OptionsBehavior.Editable = False
        view.OptionsView.ShowGroupPanel = False
        view.OptionsView.ShowIndicator = False
        view.OptionsView.ColumnAutoWidth = True
        view.OptionsView.ShowFooter = True
        view.OptionsSelection.EnableAppearanceFocusedCell = False
        view.FocusRectStyle = DrawFocusRectStyle.RowFocus
        view.OptionsCustomization.AllowGroup = False
        view.OptionsFind.AlwaysVisible = True
        view.OptionsFind.Condition = DevExpress.Data.Filtering.FilterCondition.Contains
        view.OptionsFind.FindNullPrompt = findPrompt
        view.OptionsFind.ShowClearButton = True
        view.OptionsFind.ShowFindButton = False
        view.OptionsFind.FindFilterColumns = findColumns
        view.RowHeight = 28
    End Sub

    Private Shared Sub AddColumn(view As GridView, name As String, fieldName As String, caption As String, visibleIndex As Integer, width As Integer)
        Dim column As New GridColumn With {.Name = name, .FieldName = fieldName, .Caption = caption}
        If visibleIndex >= 0 Then
            column.Visible = True
            column.VisibleIndex = visibleIndex
            column.Width = width
            column.MinWidth = Math.Max(55, width - 30)
        Else
            column.Visible = False
            column.OptionsColumn.ShowInCustomizationForm = caption.Length > 0
        End If

        view.Columns.Add(column)
    End Sub

    Private Shared Sub FormatAmount(column As GridColumn, withTotal As Boolean)
        column.DisplayFormat.FormatType = FormatType.Numeric
        column.DisplayFormat.FormatString = "#,##0.000"
        If withTotal Then
            column.Summary.Add(New GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, column.FieldName, "{0:#,##0.000}"))
        End If
    End Sub

    Private Shared Sub CenterColumns(view As GridView)
        For Each appearance As AppearanceObject In {view.Appearance.HeaderPanel, view.Appearance.Row, view.Appearance.FooterPanel}
            appearance.Options.UseTextOptions = True
            appearance.TextOptions.HAlignment = HorzAlignment.Center
            appearance.TextOptions.VAlignment = VertAlignment.Center
        Next

        For Each column As GridColumn In view.Columns
            For Each appearance As AppearanceObject In New AppearanceObject() {column.AppearanceHeader, column.AppearanceCell}
                appearance.Options.UseTextOptions = True
                appearance.TextOptions.HAlignment = HorzAlignment.Center
                appearance.TextOptions.VAlignment = VertAlignment.Center
            Next
        Next
    End Sub

    Private Shared Sub ConfigureGroup(group As GroupControl, name As String, caption As String)
        group.Name = name
        group.Text = caption
        group.Padding = New System.Windows.Forms.Padding(2)
        group.AppearanceCaption.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        group.AppearanceCaption.Options.UseFont = True
    End Sub

    Private Shared Sub ConfigureLabel(label As LabelControl, name As String, text As String)
        label.Name = name
        label.Text = text
        label.Dock = System.Windows.Forms.DockStyle.Fill
        label.Margin = New System.Windows.Forms.Padding(3)
        label.AutoSizeMode = LabelAutoSizeMode.None
        label.Appearance.TextOptions.VAlignment = VertAlignment.Center
        label.Appearance.TextOptions.HAlignment = HorzAlignment.Far
        label.Appearance.Options.UseTextOptions = True
    End Sub

    Private Shared Sub ConfigureDate(editor As DateEdit, name As String, prompt As String)
        editor.Name = name
        editor.Dock = System.Windows.Forms.DockStyle.Fill
        editor.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        editor.Properties.AutoHeight = False
        editor.Properties.Appearance.TextOptions.HAlignment = HorzAlignment.Center
        editor.Properties.Appearance.Options.UseTextOptions = True
        editor.EditValue = Nothing
        editor.Properties.AllowNullInput = DefaultBoolean.True
        editor.Properties.NullValuePrompt = prompt
        editor.Properties.Mask.EditMask = "yyyy-MM-dd"
        editor.Properties.Mask.UseMaskAsDisplayFormat = True
        editor.Properties.DisplayFormat.FormatType = FormatType.DateTime
        editor.Properties.DisplayFormat.FormatString = "yyyy-MM-dd"
        editor.Properties.EditFormat.FormatType = FormatType.DateTime
        editor.Properties.EditFormat.FormatString = "yyyy-MM-dd"
    End Sub

    Private Shared Sub ConfigureIconCommand(button As SimpleButton, name As String, hint As String, resources As ComponentModel.ComponentResourceManager)
        button.Name = name
        button.AccessibleName = hint
        button.ToolTip = hint
        button.Dock = System.Windows.Forms.DockStyle.Right
        button.Size = New System.Drawing.Size(51, 41)
        button.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        button.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        button.ImageOptions.SvgImage = CType(resources.GetObject(name & ".ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        button.TabStop = False
    End Sub


End Class
