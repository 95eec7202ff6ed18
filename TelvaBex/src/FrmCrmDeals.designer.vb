Partial Class FrmCrmDeals
    Inherits DevExpress.XtraEditors.XtraForm

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmCrmDeals))
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Toolbar = New System.Windows.Forms.TableLayoutPanel()
        Me.BtnNewDeal = New DevExpress.XtraEditors.SimpleButton()
        Me.SearchEdit = New DevExpress.XtraEditors.ButtonEdit()
        Me.BtnFilters = New DevExpress.XtraEditors.SimpleButton()
        Me.ViewBoard = New DevExpress.XtraEditors.CheckButton()
        Me.ViewList = New DevExpress.XtraEditors.CheckButton()
        Me.ViewAnalysis = New DevExpress.XtraEditors.CheckButton()
        Me.BtnRefresh = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnExport = New DevExpress.XtraEditors.SimpleButton()
        Me.Filters = New System.Windows.Forms.FlowLayoutPanel()
        Me.OwnerFilter = New DevExpress.XtraEditors.LookUpEdit()
        Me.SourceFilter = New DevExpress.XtraEditors.LookUpEdit()
        Me.TagFilter = New DevExpress.XtraEditors.LookUpEdit()
        Me.NoNextCheck = New DevExpress.XtraEditors.CheckEdit()
        Me.SavedFilterCombo = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.SaveFilterButton = New DevExpress.XtraEditors.SimpleButton()
        Me.DeleteFilterButton = New DevExpress.XtraEditors.SimpleButton()
        Me.ClearFilterButton = New DevExpress.XtraEditors.SimpleButton()
        Me.Details = New DevExpress.XtraEditors.PanelControl()
        Me.DetailsLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.DetailsClose = New DevExpress.XtraEditors.SimpleButton()
        Me.DetailTitle = New DevExpress.XtraEditors.LabelControl()
        Me.DetailCustomer = New DevExpress.XtraEditors.LabelControl()
        Me.DetailStageCaption = New DevExpress.XtraEditors.LabelControl()
        Me.DetailStage = New DevExpress.XtraEditors.LabelControl()
        Me.DetailValueCaption = New DevExpress.XtraEditors.LabelControl()
        Me.DetailValue = New DevExpress.XtraEditors.LabelControl()
        Me.DetailOwnerCaption = New DevExpress.XtraEditors.LabelControl()
        Me.DetailOwner = New DevExpress.XtraEditors.LabelControl()
        Me.DetailNextCaption = New DevExpress.XtraEditors.LabelControl()
        Me.DetailNext = New DevExpress.XtraEditors.LabelControl()
        Me.DetailTagCaption = New DevExpress.XtraEditors.LabelControl()
        Me.DetailTag = New DevExpress.XtraEditors.LabelControl()
        Me.BtnOpen = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnFollowup = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnAssign = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnFile = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnQuotation = New DevExpress.XtraEditors.SimpleButton()
        Me.Tabs = New DevExpress.XtraTab.XtraTabControl()
        Me.BoardPage = New DevExpress.XtraTab.XtraTabPage()
        Me.Board = New TelvaBex.UcCrmDealBoard()
        Me.ListPage = New DevExpress.XtraTab.XtraTabPage()
        Me.DealsGrid = New DevExpress.XtraGrid.GridControl()
        Me.DealsView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ColL_Name = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColL_Customer = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColL_Stage = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColL_Value = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColL_Currency = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColL_Owner = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColL_Next = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColL_Tag = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.AnalysisPage = New DevExpress.XtraTab.XtraTabPage()
        Me.ChartsTable = New System.Windows.Forms.TableLayoutPanel()
        Me.FunnelGroup = New DevExpress.XtraEditors.GroupControl()
        Me.FunnelChart = New DevExpress.XtraCharts.ChartControl()
        Me.SourcesGroup = New DevExpress.XtraEditors.GroupControl()
        Me.SourcesChart = New DevExpress.XtraCharts.ChartControl()
        Me.OwnersGroup = New DevExpress.XtraEditors.GroupControl()
        Me.OwnersChart = New DevExpress.XtraCharts.ChartControl()
        Me.ValuesGroup = New DevExpress.XtraEditors.GroupControl()
        Me.ValuesHintLabel = New DevExpress.XtraEditors.LabelControl()
        Me.ValuesGrid = New DevExpress.XtraGrid.GridControl()
        Me.ValuesView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ColAn_ValCurrName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColAn_ValDealCount = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColAn_ValExpectedValue = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.MetricsTable = New System.Windows.Forms.TableLayoutPanel()
        Me.OpenMetric = New DevExpress.XtraEditors.PanelControl()
        Me.OpenCaption = New DevExpress.XtraEditors.LabelControl()
        Me.OpenValueLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DeferredMetric = New DevExpress.XtraEditors.PanelControl()
        Me.DeferredCaption = New DevExpress.XtraEditors.LabelControl()
        Me.DeferredValueLabel = New DevExpress.XtraEditors.LabelControl()
        Me.NoNextMetric = New DevExpress.XtraEditors.PanelControl()
        Me.NoNextCaption = New DevExpress.XtraEditors.LabelControl()
        Me.NoNextValueLabel = New DevExpress.XtraEditors.LabelControl()
        Me.WinRateMetric = New DevExpress.XtraEditors.PanelControl()
        Me.WinRateCaption = New DevExpress.XtraEditors.LabelControl()
        Me.WinRateValueLabel = New DevExpress.XtraEditors.LabelControl()
        Me.OverdueMetric = New DevExpress.XtraEditors.PanelControl()
        Me.OverdueCaption = New DevExpress.XtraEditors.LabelControl()
        Me.OverdueValueLabel = New DevExpress.XtraEditors.LabelControl()
        Me.PeriodPanel = New System.Windows.Forms.FlowLayoutPanel()
        Me.LblFrom = New DevExpress.XtraEditors.LabelControl()
        Me.FromDate = New DevExpress.XtraEditors.DateEdit()
        Me.LblTo = New DevExpress.XtraEditors.LabelControl()
        Me.ToDate = New DevExpress.XtraEditors.DateEdit()
        Me.ThisMonthButton = New DevExpress.XtraEditors.SimpleButton()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Toolbar.SuspendLayout()
        CType(Me.SearchEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Filters.SuspendLayout()
        CType(Me.OwnerFilter.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SourceFilter.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TagFilter.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NoNextCheck.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SavedFilterCombo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Details, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Details.SuspendLayout()
        Me.DetailsLayout.SuspendLayout()
        CType(Me.Tabs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Tabs.SuspendLayout()
        Me.BoardPage.SuspendLayout()
        Me.ListPage.SuspendLayout()
        CType(Me.DealsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DealsView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.AnalysisPage.SuspendLayout()
        Me.ChartsTable.SuspendLayout()
        CType(Me.FunnelGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.FunnelGroup.SuspendLayout()
        CType(Me.FunnelChart, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SourcesGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SourcesGroup.SuspendLayout()
        CType(Me.SourcesChart, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.OwnersGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.OwnersGroup.SuspendLayout()
        CType(Me.OwnersChart, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ValuesGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ValuesGroup.SuspendLayout()
        CType(Me.ValuesGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ValuesView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MetricsTable.SuspendLayout()
        CType(Me.OpenMetric, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.OpenMetric.SuspendLayout()
        CType(Me.DeferredMetric, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DeferredMetric.SuspendLayout()
        CType(Me.NoNextMetric, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.NoNextMetric.SuspendLayout()
        CType(Me.WinRateMetric, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.WinRateMetric.SuspendLayout()
        CType(Me.OverdueMetric, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.OverdueMetric.SuspendLayout()
        Me.PeriodPanel.SuspendLayout()
        CType(Me.FromDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FromDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ToDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ToDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'HeaderLabel
        '
        Me.HeaderLabel.Name = "HeaderLabel"
        Me.HeaderLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.HeaderLabel.Height = 38
        Me.HeaderLabel.Padding = New System.Windows.Forms.Padding(16, 10, 16, 0)
        Me.HeaderLabel.Appearance.Font = New System.Drawing.Font("Segoe UI Semibold", 15.0!)
        Me.HeaderLabel.Appearance.Options.UseFont = True
        Me.HeaderLabel.Text = "الفرص"
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Name = "DescriptionLabel"
        Me.DescriptionLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.DescriptionLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.DescriptionLabel.Height = 24
        Me.DescriptionLabel.Padding = New System.Windows.Forms.Padding(16, 0, 16, 4)
        Me.DescriptionLabel.Appearance.Options.UseTextOptions = True
        Me.DescriptionLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.DescriptionLabel.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        Me.DescriptionLabel.Text = "مراحل البيع من الاستفسار حتى الاتفاق: اسحب البطاقة بين المراحل، وانقر عليها لتفا" &
    "صيلها وإجراءاتها."
        '
        'Toolbar
        '
        Me.Toolbar.Name = "Toolbar"
        Me.Toolbar.Dock = System.Windows.Forms.DockStyle.Top
        Me.Toolbar.Height = 52
        Me.Toolbar.Padding = New System.Windows.Forms.Padding(12, 6, 12, 6)
        Me.Toolbar.ColumnCount = 9
        Me.Toolbar.RowCount = 1
        Me.Toolbar.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 140.0!))
        Me.Toolbar.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 340.0!))
        Me.Toolbar.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 118.0!))
        Me.Toolbar.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.Toolbar.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 92.0!))
        Me.Toolbar.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 96.0!))
        Me.Toolbar.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
        Me.Toolbar.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 48.0!))
        Me.Toolbar.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 48.0!))
        Me.Toolbar.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.Toolbar.Controls.Add(Me.BtnNewDeal, 0, 0)
        Me.Toolbar.Controls.Add(Me.SearchEdit, 1, 0)
        Me.Toolbar.Controls.Add(Me.BtnFilters, 2, 0)
        Me.Toolbar.Controls.Add(Me.ViewBoard, 4, 0)
        Me.Toolbar.Controls.Add(Me.ViewList, 5, 0)
        Me.Toolbar.Controls.Add(Me.ViewAnalysis, 6, 0)
        Me.Toolbar.Controls.Add(Me.BtnRefresh, 7, 0)
        Me.Toolbar.Controls.Add(Me.BtnExport, 8, 0)
        '
        'BtnNewDeal
        '
        Me.BtnNewDeal.Name = "BtnNewDeal"
        Me.BtnNewDeal.Text = "فرصة جديدة"
        Me.BtnNewDeal.AccessibleName = "فرصة جديدة"
        Me.BtnNewDeal.ToolTip = "تسجيل فرصة بيع جديدة (Ctrl+N)"
        Me.BtnNewDeal.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BtnNewDeal.Margin = New System.Windows.Forms.Padding(0, 0, 8, 0)
        Me.BtnNewDeal.Appearance.Font = New System.Drawing.Font("Segoe UI Semibold", 10.0!)
        Me.BtnNewDeal.Appearance.Options.UseFont = True
        Me.BtnNewDeal.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("NewDealSvg"))))
        Me.BtnNewDeal.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnNewDeal.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        '
        'SearchEdit
        '
        Me.SearchEdit.Name = "SearchEdit"
        Me.SearchEdit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SearchEdit.Margin = New System.Windows.Forms.Padding(0, 4, 8, 4)
        Me.SearchEdit.Properties.AutoHeight = False
        Me.SearchEdit.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.SearchEdit.Properties.Appearance.Options.UseFont = True
        Me.SearchEdit.Properties.NullValuePrompt = "ابحث باسم الفرصة أو العميل…"
        Me.SearchEdit.Properties.Buttons.Clear()
        Me.SearchEdit.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete))
        '
        'BtnFilters
        '
        Me.BtnFilters.Name = "BtnFilters"
        Me.BtnFilters.Text = "الفلاتر"
        Me.BtnFilters.AccessibleName = "الفلاتر"
        Me.BtnFilters.ToolTip = "تصفية اللوح بالمسؤول والمصدر والتصنيف والفلاتر المحفوظة"
        Me.BtnFilters.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BtnFilters.Margin = New System.Windows.Forms.Padding(0, 0, 8, 0)
        Me.BtnFilters.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnFilters.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("FilterSvg"))))
        Me.BtnFilters.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.BtnFilters.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        '
        'ViewBoard
        '
        Me.ViewBoard.Name = "ViewBoard"
        Me.ViewBoard.Text = "اللوح"
        Me.ViewBoard.ToolTip = "عرض المراحل كأعمدة"
        Me.ViewBoard.GroupIndex = 1
        Me.ViewBoard.Checked = True
        Me.ViewBoard.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ViewBoard.Margin = New System.Windows.Forms.Padding(0, 0, 2, 0)
        Me.ViewBoard.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("BoardSvg"))))
        Me.ViewBoard.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.ViewBoard.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        '
        'ViewList
        '
        Me.ViewList.Name = "ViewList"
        Me.ViewList.Text = "القائمة"
        Me.ViewList.ToolTip = "كل الفرص المفتوحة والمؤجلة في جدول"
        Me.ViewList.GroupIndex = 1
        Me.ViewList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ViewList.Margin = New System.Windows.Forms.Padding(0, 0, 2, 0)
        Me.ViewList.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("ListSvg"))))
        Me.ViewList.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.ViewList.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        '
        'ViewAnalysis
        '
        Me.ViewAnalysis.Name = "ViewAnalysis"
        Me.ViewAnalysis.Text = "التحليل"
        Me.ViewAnalysis.ToolTip = "مؤشرات ومخططات الفترة"
        Me.ViewAnalysis.GroupIndex = 1
        Me.ViewAnalysis.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ViewAnalysis.Margin = New System.Windows.Forms.Padding(0, 0, 8, 0)
        Me.ViewAnalysis.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("AnalysisSvg"))))
        Me.ViewAnalysis.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.ViewAnalysis.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        '
        'BtnRefresh
        '
        Me.BtnRefresh.Name = "BtnRefresh"
        Me.BtnRefresh.AccessibleName = "تحديث"
        Me.BtnRefresh.ToolTip = "تحديث (F5)"
        Me.BtnRefresh.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BtnRefresh.Margin = New System.Windows.Forms.Padding(0, 0, 4, 0)
        Me.BtnRefresh.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnRefresh.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("RefreshSvg"))))
        Me.BtnRefresh.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnRefresh.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        '
        'BtnExport
        '
        Me.BtnExport.Name = "BtnExport"
        Me.BtnExport.AccessibleName = "تصدير"
        Me.BtnExport.ToolTip = "تصدير الفرص المعروضة إلى Excel"
        Me.BtnExport.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BtnExport.Margin = New System.Windows.Forms.Padding(0)
        Me.BtnExport.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnExport.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("ExportSvg"))))
        Me.BtnExport.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnExport.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        '
        'Filters
        '
        Me.Filters.Name = "Filters"
        Me.Filters.Dock = System.Windows.Forms.DockStyle.Top
        Me.Filters.Height = 44
        Me.Filters.Padding = New System.Windows.Forms.Padding(12, 2, 12, 6)
        Me.Filters.WrapContents = False
        Me.Filters.Visible = False
        Me.Filters.Controls.Add(Me.OwnerFilter)
        Me.Filters.Controls.Add(Me.SourceFilter)
        Me.Filters.Controls.Add(Me.TagFilter)
        Me.Filters.Controls.Add(Me.NoNextCheck)
        Me.Filters.Controls.Add(Me.SavedFilterCombo)
        Me.Filters.Controls.Add(Me.SaveFilterButton)
        Me.Filters.Controls.Add(Me.DeleteFilterButton)
        Me.Filters.Controls.Add(Me.ClearFilterButton)
        '
        'OwnerFilter
        '
        Me.OwnerFilter.Name = "OwnerFilter"
        Me.OwnerFilter.Size = New System.Drawing.Size(170, 30)
        Me.OwnerFilter.Margin = New System.Windows.Forms.Padding(0, 3, 8, 3)
        Me.OwnerFilter.Properties.AutoHeight = False
        Me.OwnerFilter.Properties.NullText = "كل المسؤولين"
        Me.OwnerFilter.Properties.ShowHeader = False
        Me.OwnerFilter.Properties.ShowFooter = False
        Me.OwnerFilter.Properties.DisplayMember = "Name"
        Me.OwnerFilter.Properties.ValueMember = "ID"
        Me.OwnerFilter.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Name", "المسؤول"))
        Me.OwnerFilter.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        '
        'SourceFilter
        '
        Me.SourceFilter.Name = "SourceFilter"
        Me.SourceFilter.Size = New System.Drawing.Size(160, 30)
        Me.SourceFilter.Margin = New System.Windows.Forms.Padding(0, 3, 8, 3)
        Me.SourceFilter.Properties.AutoHeight = False
        Me.SourceFilter.Properties.NullText = "كل المصادر"
        Me.SourceFilter.Properties.ShowHeader = False
        Me.SourceFilter.Properties.ShowFooter = False
        Me.SourceFilter.Properties.DisplayMember = "Name"
        Me.SourceFilter.Properties.ValueMember = "ID"
        Me.SourceFilter.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Name", "المصدر"))
        Me.SourceFilter.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        '
        'TagFilter
        '
        Me.TagFilter.Name = "TagFilter"
        Me.TagFilter.Size = New System.Drawing.Size(160, 30)
        Me.TagFilter.Margin = New System.Windows.Forms.Padding(0, 3, 8, 3)
        Me.TagFilter.Properties.AutoHeight = False
        Me.TagFilter.Properties.NullText = "كل التصنيفات"
        Me.TagFilter.Properties.ShowHeader = False
        Me.TagFilter.Properties.ShowFooter = False
        Me.TagFilter.Properties.DisplayMember = "Name"
        Me.TagFilter.Properties.ValueMember = "ID"
        Me.TagFilter.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Name", "التصنيف"))
        Me.TagFilter.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        '
        'NoNextCheck
        '
        Me.NoNextCheck.Name = "NoNextCheck"
        Me.NoNextCheck.Properties.AutoHeight = False
        Me.NoNextCheck.Size = New System.Drawing.Size(140, 30)
        Me.NoNextCheck.Margin = New System.Windows.Forms.Padding(0, 3, 12, 3)
        Me.NoNextCheck.Properties.Caption = "بلا متابعة قادمة"
        '
        'SavedFilterCombo
        '
        Me.SavedFilterCombo.Name = "SavedFilterCombo"
        Me.SavedFilterCombo.Size = New System.Drawing.Size(170, 30)
        Me.SavedFilterCombo.Margin = New System.Windows.Forms.Padding(0, 3, 4, 3)
        Me.SavedFilterCombo.Properties.AutoHeight = False
        Me.SavedFilterCombo.Properties.NullValuePrompt = "الفلاتر المحفوظة…"
        Me.SavedFilterCombo.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        '
        'SaveFilterButton
        '
        Me.SaveFilterButton.Name = "SaveFilterButton"
        Me.SaveFilterButton.Text = "حفظ الفلتر"
        Me.SaveFilterButton.ToolTip = "حفظ الفلاتر الحالية باسم لتعود إليها"
        Me.SaveFilterButton.Size = New System.Drawing.Size(104, 30)
        Me.SaveFilterButton.Margin = New System.Windows.Forms.Padding(0, 3, 4, 3)
        Me.SaveFilterButton.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.SaveFilterButton.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("SaveFilterSvg"))))
        Me.SaveFilterButton.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.SaveFilterButton.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        '
        'DeleteFilterButton
        '
        Me.DeleteFilterButton.Name = "DeleteFilterButton"
        Me.DeleteFilterButton.ToolTip = "حذف الفلتر المحفوظ المختار"
        Me.DeleteFilterButton.AccessibleName = "حذف الفلتر"
        Me.DeleteFilterButton.Size = New System.Drawing.Size(34, 30)
        Me.DeleteFilterButton.Margin = New System.Windows.Forms.Padding(0, 3, 12, 3)
        Me.DeleteFilterButton.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.DeleteFilterButton.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("CloseSvg"))))
        Me.DeleteFilterButton.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.DeleteFilterButton.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        '
        'ClearFilterButton
        '
        Me.ClearFilterButton.Name = "ClearFilterButton"
        Me.ClearFilterButton.Text = "مسح الفلاتر"
        Me.ClearFilterButton.ToolTip = "إظهار كل الفرص"
        Me.ClearFilterButton.Size = New System.Drawing.Size(108, 30)
        Me.ClearFilterButton.Margin = New System.Windows.Forms.Padding(0, 3, 0, 3)
        Me.ClearFilterButton.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.ClearFilterButton.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("ClearFilterSvg"))))
        Me.ClearFilterButton.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.ClearFilterButton.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        '
        'Details
        '
        Me.Details.Name = "Details"
        Me.Details.Dock = System.Windows.Forms.DockStyle.Right
        Me.Details.Width = 300
        Me.Details.Visible = False
        Me.Details.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.Details.Padding = New System.Windows.Forms.Padding(14, 8, 14, 8)
        Me.Details.Controls.Add(Me.DetailsLayout)
        '
        'DetailsLayout
        '
        Me.DetailsLayout.Name = "DetailsLayout"
        Me.DetailsLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DetailsLayout.ColumnCount = 1
        Me.DetailsLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.DetailsLayout.RowCount = 20
        For i As Integer = 0 To 19
            Me.DetailsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Next
        Me.DetailsLayout.Controls.Add(Me.DetailsClose, 0, 0)
        Me.DetailsLayout.Controls.Add(Me.DetailTitle, 0, 1)
        Me.DetailsLayout.Controls.Add(Me.DetailCustomer, 0, 2)
        Me.DetailsLayout.Controls.Add(Me.DetailStageCaption, 0, 3)
        Me.DetailsLayout.Controls.Add(Me.DetailStage, 0, 4)
        Me.DetailsLayout.Controls.Add(Me.DetailValueCaption, 0, 5)
        Me.DetailsLayout.Controls.Add(Me.DetailValue, 0, 6)
        Me.DetailsLayout.Controls.Add(Me.DetailOwnerCaption, 0, 7)
        Me.DetailsLayout.Controls.Add(Me.DetailOwner, 0, 8)
        Me.DetailsLayout.Controls.Add(Me.DetailNextCaption, 0, 9)
        Me.DetailsLayout.Controls.Add(Me.DetailNext, 0, 10)
        Me.DetailsLayout.Controls.Add(Me.DetailTagCaption, 0, 11)
        Me.DetailsLayout.Controls.Add(Me.DetailTag, 0, 12)
        Me.DetailsLayout.Controls.Add(Me.BtnOpen, 0, 14)
        Me.DetailsLayout.Controls.Add(Me.BtnFollowup, 0, 15)
        Me.DetailsLayout.Controls.Add(Me.BtnAssign, 0, 16)
        Me.DetailsLayout.Controls.Add(Me.BtnFile, 0, 17)
        Me.DetailsLayout.Controls.Add(Me.BtnQuotation, 0, 18)
        '
        'DetailsClose
        '
        Me.DetailsClose.Name = "DetailsClose"
        Me.DetailsClose.AccessibleName = "إغلاق التفاصيل"
        Me.DetailsClose.ToolTip = "إخفاء التفاصيل"
        Me.DetailsClose.Size = New System.Drawing.Size(30, 30)
        Me.DetailsClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.DetailsClose.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.DetailsClose.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("CloseSvg"))))
        Me.DetailsClose.ImageOptions.SvgImageSize = New System.Drawing.Size(14, 14)
        Me.DetailsClose.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        '
        'DetailTitle
        '
        Me.DetailTitle.Name = "DetailTitle"
        Me.DetailTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DetailTitle.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.DetailTitle.Margin = New System.Windows.Forms.Padding(0, 4, 0, 2)
        Me.DetailTitle.Appearance.Font = New System.Drawing.Font("Segoe UI Semibold", 13.0!)
        Me.DetailTitle.Appearance.Options.UseFont = True
        Me.DetailTitle.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.DetailTitle.Appearance.Options.UseTextOptions = True
        '
        'DetailCustomer
        '
        Me.DetailCustomer.Name = "DetailCustomer"
        Me.DetailCustomer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DetailCustomer.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.DetailCustomer.Margin = New System.Windows.Forms.Padding(0, 0, 0, 12)
        Me.DetailCustomer.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.DetailCustomer.Appearance.Options.UseFont = True
        Me.DetailCustomer.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.DetailCustomer.Appearance.Options.UseTextOptions = True
        '
        'DetailStageCaption
        '
        Me.DetailStageCaption.Name = "DetailStageCaption"
        Me.DetailStageCaption.Text = "المرحلة"
        Me.DetailStageCaption.Margin = New System.Windows.Forms.Padding(0, 6, 0, 0)
        Me.DetailStageCaption.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.5!)
        Me.DetailStageCaption.Appearance.Options.UseFont = True
        '
        'DetailStage
        '
        Me.DetailStage.Name = "DetailStage"
        Me.DetailStage.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DetailStage.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.DetailStage.Margin = New System.Windows.Forms.Padding(0, 0, 0, 2)
        Me.DetailStage.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.5!)
        Me.DetailStage.Appearance.Options.UseFont = True
        Me.DetailStage.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.DetailStage.Appearance.Options.UseTextOptions = True
        '
        'DetailValueCaption
        '
        Me.DetailValueCaption.Name = "DetailValueCaption"
        Me.DetailValueCaption.Text = "القيمة المتوقعة"
        Me.DetailValueCaption.Margin = New System.Windows.Forms.Padding(0, 6, 0, 0)
        Me.DetailValueCaption.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.5!)
        Me.DetailValueCaption.Appearance.Options.UseFont = True
        '
        'DetailValue
        '
        Me.DetailValue.Name = "DetailValue"
        Me.DetailValue.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DetailValue.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.DetailValue.Margin = New System.Windows.Forms.Padding(0, 0, 0, 2)
        Me.DetailValue.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.5!)
        Me.DetailValue.Appearance.Options.UseFont = True
        Me.DetailValue.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.DetailValue.Appearance.Options.UseTextOptions = True
        '
        'DetailOwnerCaption
        '
        Me.DetailOwnerCaption.Name = "DetailOwnerCaption"
        Me.DetailOwnerCaption.Text = "المسؤول"
        Me.DetailOwnerCaption.Margin = New System.Windows.Forms.Padding(0, 6, 0, 0)
        Me.DetailOwnerCaption.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.5!)
        Me.DetailOwnerCaption.Appearance.Options.UseFont = True
        '
        'DetailOwner
        '
        Me.DetailOwner.Name = "DetailOwner"
        Me.DetailOwner.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DetailOwner.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.DetailOwner.Margin = New System.Windows.Forms.Padding(0, 0, 0, 2)
        Me.DetailOwner.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.5!)
        Me.DetailOwner.Appearance.Options.UseFont = True
        Me.DetailOwner.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.DetailOwner.Appearance.Options.UseTextOptions = True
        '
        'DetailNextCaption
        '
        Me.DetailNextCaption.Name = "DetailNextCaption"
        Me.DetailNextCaption.Text = "المتابعة القادمة"
        Me.DetailNextCaption.Margin = New System.Windows.Forms.Padding(0, 6, 0, 0)
        Me.DetailNextCaption.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.5!)
        Me.DetailNextCaption.Appearance.Options.UseFont = True
        '
        'DetailNext
        '
        Me.DetailNext.Name = "DetailNext"
        Me.DetailNext.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DetailNext.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.DetailNext.Margin = New System.Windows.Forms.Padding(0, 0, 0, 2)
        Me.DetailNext.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.5!)
        Me.DetailNext.Appearance.Options.UseFont = True
        Me.DetailNext.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.DetailNext.Appearance.Options.UseTextOptions = True
        '
        'DetailTagCaption
        '
        Me.DetailTagCaption.Name = "DetailTagCaption"
        Me.DetailTagCaption.Text = "التصنيف"
        Me.DetailTagCaption.Margin = New System.Windows.Forms.Padding(0, 6, 0, 0)
        Me.DetailTagCaption.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.5!)
        Me.DetailTagCaption.Appearance.Options.UseFont = True
        '
        'DetailTag
        '
        Me.DetailTag.Name = "DetailTag"
        Me.DetailTag.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DetailTag.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.DetailTag.Margin = New System.Windows.Forms.Padding(0, 0, 0, 2)
        Me.DetailTag.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.5!)
        Me.DetailTag.Appearance.Options.UseFont = True
        Me.DetailTag.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.DetailTag.Appearance.Options.UseTextOptions = True
        '
        'BtnOpen
        '
        Me.BtnOpen.Name = "BtnOpen"
        Me.BtnOpen.Text = "فتح الفرصة"
        Me.BtnOpen.ToolTip = "فتح بطاقة الفرصة لتعديلها أو توثيق الربح والخسارة والتأجيل (Enter)"
        Me.BtnOpen.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("OpenSvg"))))
        '
        'BtnFollowup
        '
        Me.BtnFollowup.Name = "BtnFollowup"
        Me.BtnFollowup.Text = "متابعة جديدة"
        Me.BtnFollowup.ToolTip = "جدولة الخطوة التالية مع العميل لهذه الفرصة"
        Me.BtnFollowup.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("FollowupSvg"))))
        '
        'BtnAssign
        '
        Me.BtnAssign.Name = "BtnAssign"
        Me.BtnAssign.Text = "تكليف"
        Me.BtnAssign.ToolTip = "إسناد الخطوة التالية لمندوب على عميل هذه الفرصة ويصله تنبيه فورًا — لمديري علاقا" &
    "ت العملاء"
        Me.BtnAssign.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("AssignSvg"))))
        '
        'BtnFile
        '
        Me.BtnFile.Name = "BtnFile"
        Me.BtnFile.Text = "ملف العميل"
        Me.BtnFile.ToolTip = "كل ما يخص عميل هذه الفرصة"
        Me.BtnFile.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("CustomerSvg"))))
        '
        'BtnQuotation
        '
        Me.BtnQuotation.Name = "BtnQuotation"
        Me.BtnQuotation.Text = "عرض سعر"
        Me.BtnQuotation.ToolTip = "فتح عرض سعر سيلا مرتبطًا بهذه الفرصة"
        Me.BtnQuotation.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("QuotationSvg"))))
        '
        'BtnOpen
        '
        Me.BtnOpen.AccessibleName = Me.BtnOpen.Text
        Me.BtnOpen.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BtnOpen.Height = 38
        Me.BtnOpen.Margin = New System.Windows.Forms.Padding(0, 0, 0, 6)
        Me.BtnOpen.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnOpen.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.BtnOpen.Appearance.Options.UseFont = True
        Me.BtnOpen.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.BtnOpen.Appearance.Options.UseTextOptions = True
        Me.BtnOpen.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnOpen.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        '
        'BtnFollowup
        '
        Me.BtnFollowup.AccessibleName = Me.BtnFollowup.Text
        Me.BtnFollowup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BtnFollowup.Height = 38
        Me.BtnFollowup.Margin = New System.Windows.Forms.Padding(0, 0, 0, 6)
        Me.BtnFollowup.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnFollowup.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.BtnFollowup.Appearance.Options.UseFont = True
        Me.BtnFollowup.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.BtnFollowup.Appearance.Options.UseTextOptions = True
        Me.BtnFollowup.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnFollowup.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        '
        'BtnAssign
        '
        Me.BtnAssign.AccessibleName = Me.BtnAssign.Text
        Me.BtnAssign.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BtnAssign.Height = 38
        Me.BtnAssign.Margin = New System.Windows.Forms.Padding(0, 0, 0, 6)
        Me.BtnAssign.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnAssign.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.BtnAssign.Appearance.Options.UseFont = True
        Me.BtnAssign.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.BtnAssign.Appearance.Options.UseTextOptions = True
        Me.BtnAssign.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnAssign.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        '
        'BtnFile
        '
        Me.BtnFile.AccessibleName = Me.BtnFile.Text
        Me.BtnFile.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BtnFile.Height = 38
        Me.BtnFile.Margin = New System.Windows.Forms.Padding(0, 0, 0, 6)
        Me.BtnFile.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnFile.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.BtnFile.Appearance.Options.UseFont = True
        Me.BtnFile.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.BtnFile.Appearance.Options.UseTextOptions = True
        Me.BtnFile.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnFile.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        '
        'BtnQuotation
        '
        Me.BtnQuotation.AccessibleName = Me.BtnQuotation.Text
        Me.BtnQuotation.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BtnQuotation.Height = 38
        Me.BtnQuotation.Margin = New System.Windows.Forms.Padding(0, 0, 0, 6)
        Me.BtnQuotation.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnQuotation.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.BtnQuotation.Appearance.Options.UseFont = True
        Me.BtnQuotation.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.BtnQuotation.Appearance.Options.UseTextOptions = True
        Me.BtnQuotation.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnQuotation.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        '
        'BtnOpen
        '
        Me.BtnOpen.Appearance.Font = New System.Drawing.Font("Segoe UI Semibold", 10.0!)
        Me.BtnOpen.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Default
        '
        'Tabs
        '
        Me.Tabs.Name = "Tabs"
        Me.Tabs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Tabs.ShowTabHeader = DevExpress.Utils.DefaultBoolean.[False]
        Me.Tabs.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.Tabs.BorderStylePage = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.Tabs.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.BoardPage, Me.ListPage, Me.AnalysisPage})
        '
        'BoardPage
        '
        Me.BoardPage.Name = "BoardPage"
        Me.BoardPage.Text = "اللوح"
        Me.BoardPage.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("BoardSvg"))))
        Me.BoardPage.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.BoardPage.Controls.Add(Me.Board)
        '
        'Board
        '
        Me.Board.Name = "Board"
        Me.Board.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Board.RightToLeft = System.Windows.Forms.RightToLeft.No
        '
        'ListPage
        '
        Me.ListPage.Name = "ListPage"
        Me.ListPage.Text = "القائمة"
        Me.ListPage.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("ListSvg"))))
        Me.ListPage.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.ListPage.Padding = New System.Windows.Forms.Padding(12, 4, 12, 8)
        Me.ListPage.Controls.Add(Me.DealsGrid)
        '
        'DealsGrid
        '
        Me.DealsGrid.Name = "DealsGrid"
        Me.DealsGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DealsGrid.MainView = Me.DealsView
        Me.DealsGrid.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.DealsView})
        '
        'DealsView
        '
        Me.DealsView.Name = "DealsView"
        Me.DealsView.GridControl = Me.DealsGrid
        Me.DealsView.OptionsBehavior.Editable = False
        Me.DealsView.OptionsBehavior.AutoPopulateColumns = False
        Me.DealsView.OptionsView.ShowGroupPanel = False
        Me.DealsView.OptionsView.ShowIndicator = False
        Me.DealsView.OptionsView.ShowVerticalLines = DevExpress.Utils.DefaultBoolean.[False]
        Me.DealsView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.DealsView.RowHeight = 34
        '
        'ColL_Name
        '
        Me.ColL_Name.Name = "ColL_Name"
        Me.ColL_Name.FieldName = "Name"
        Me.ColL_Name.Caption = "الفرصة"
        Me.ColL_Name.Width = 260
        Me.ColL_Name.Visible = True
        Me.ColL_Name.VisibleIndex = 0
        SilaGridAlignment.CenterColumn(Me.ColL_Name)
        '
        'ColL_Customer
        '
        Me.ColL_Customer.Name = "ColL_Customer"
        Me.ColL_Customer.FieldName = "CustomerName"
        Me.ColL_Customer.Caption = "العميل"
        Me.ColL_Customer.Width = 200
        Me.ColL_Customer.Visible = True
        Me.ColL_Customer.VisibleIndex = 1
        SilaGridAlignment.CenterColumn(Me.ColL_Customer)
        '
        'ColL_Stage
        '
        Me.ColL_Stage.Name = "ColL_Stage"
        Me.ColL_Stage.FieldName = "StageName"
        Me.ColL_Stage.Caption = "المرحلة"
        Me.ColL_Stage.Width = 140
        Me.ColL_Stage.Visible = True
        Me.ColL_Stage.VisibleIndex = 2
        SilaGridAlignment.CenterColumn(Me.ColL_Stage)
        '
        'ColL_Value
        '
        Me.ColL_Value.Name = "ColL_Value"
        Me.ColL_Value.FieldName = "ExpectedValue"
        Me.ColL_Value.Caption = "القيمة المتوقعة"
        Me.ColL_Value.Width = 120
        Me.ColL_Value.Visible = True
        Me.ColL_Value.VisibleIndex = 3
        SilaGridAlignment.CenterColumn(Me.ColL_Value)
        Me.ColL_Value.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.ColL_Value.DisplayFormat.FormatString = "N2"
        '
        'ColL_Currency
        '
        Me.ColL_Currency.Name = "ColL_Currency"
        Me.ColL_Currency.FieldName = "CurrName"
        Me.ColL_Currency.Caption = "العملة"
        Me.ColL_Currency.Width = 90
        Me.ColL_Currency.Visible = True
        Me.ColL_Currency.VisibleIndex = 4
        SilaGridAlignment.CenterColumn(Me.ColL_Currency)
        '
        'ColL_Owner
        '
        Me.ColL_Owner.Name = "ColL_Owner"
        Me.ColL_Owner.FieldName = "OwnerName"
        Me.ColL_Owner.Caption = "المسؤول"
        Me.ColL_Owner.Width = 140
        Me.ColL_Owner.Visible = True
        Me.ColL_Owner.VisibleIndex = 5
        SilaGridAlignment.CenterColumn(Me.ColL_Owner)
        '
        'ColL_Next
        '
        Me.ColL_Next.Name = "ColL_Next"
        Me.ColL_Next.FieldName = "NextDueLocal"
        Me.ColL_Next.Caption = "المتابعة القادمة"
        Me.ColL_Next.Width = 140
        Me.ColL_Next.Visible = True
        Me.ColL_Next.VisibleIndex = 6
        SilaGridAlignment.CenterColumn(Me.ColL_Next)
        Me.ColL_Next.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.ColL_Next.DisplayFormat.FormatString = "yyyy/MM/dd HH:mm"
        '
        'ColL_Tag
        '
        Me.ColL_Tag.Name = "ColL_Tag"
        Me.ColL_Tag.FieldName = "TagName"
        Me.ColL_Tag.Caption = "التصنيف"
        Me.ColL_Tag.Width = 120
        Me.ColL_Tag.Visible = True
        Me.ColL_Tag.VisibleIndex = 7
        SilaGridAlignment.CenterColumn(Me.ColL_Tag)
        '
        'DealsView
        '
        Me.DealsView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.ColL_Name, Me.ColL_Customer, Me.ColL_Stage, Me.ColL_Value, Me.ColL_Currency, Me.ColL_Owner, Me.ColL_Next, Me.ColL_Tag})
        '
        'AnalysisPage
        '
        Me.AnalysisPage.Name = "AnalysisPage"
        Me.AnalysisPage.Text = "التحليل"
        Me.AnalysisPage.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("AnalysisSvg"))))
        Me.AnalysisPage.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.AnalysisPage.Padding = New System.Windows.Forms.Padding(12, 0, 12, 8)
        Me.AnalysisPage.Controls.Add(Me.ChartsTable)
        Me.AnalysisPage.Controls.Add(Me.MetricsTable)
        Me.AnalysisPage.Controls.Add(Me.PeriodPanel)
        '
        'PeriodPanel
        '
        Me.PeriodPanel.Name = "PeriodPanel"
        Me.PeriodPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.PeriodPanel.Height = 44
        Me.PeriodPanel.WrapContents = False
        Me.PeriodPanel.Controls.AddRange(New System.Windows.Forms.Control() {Me.LblFrom, Me.FromDate, Me.LblTo, Me.ToDate, Me.ThisMonthButton})
        '
        'LblFrom
        '
        Me.LblFrom.Name = "LblFrom"
        Me.LblFrom.Text = "الفترة من"
        Me.LblFrom.Margin = New System.Windows.Forms.Padding(0, 12, 6, 0)
        '
        'FromDate
        '
        Me.FromDate.Name = "FromDate"
        Me.FromDate.Size = New System.Drawing.Size(130, 30)
        Me.FromDate.Margin = New System.Windows.Forms.Padding(0, 6, 12, 0)
        Me.FromDate.Properties.AutoHeight = False
        Me.FromDate.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.DropDown))
        Me.FromDate.Properties.CalendarTimeProperties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.DropDown))
        Me.FromDate.Properties.DisplayFormat.FormatString = "yyyy/MM/dd"
        Me.FromDate.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.FromDate.Properties.EditFormat.FormatString = "yyyy/MM/dd"
        Me.FromDate.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        '
        'LblTo
        '
        Me.LblTo.Name = "LblTo"
        Me.LblTo.Text = "إلى"
        Me.LblTo.Margin = New System.Windows.Forms.Padding(0, 12, 6, 0)
        '
        'ToDate
        '
        Me.ToDate.Name = "ToDate"
        Me.ToDate.Size = New System.Drawing.Size(130, 30)
        Me.ToDate.Margin = New System.Windows.Forms.Padding(0, 6, 12, 0)
        Me.ToDate.Properties.AutoHeight = False
        Me.ToDate.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.DropDown))
        Me.ToDate.Properties.CalendarTimeProperties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.DropDown))
        Me.ToDate.Properties.DisplayFormat.FormatString = "yyyy/MM/dd"
        Me.ToDate.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.ToDate.Properties.EditFormat.FormatString = "yyyy/MM/dd"
        Me.ToDate.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        '
        'ThisMonthButton
        '
        Me.ThisMonthButton.Name = "ThisMonthButton"
        Me.ThisMonthButton.Text = "هذا الشهر"
        Me.ThisMonthButton.ToolTip = "من أول الشهر حتى اليوم"
        Me.ThisMonthButton.Size = New System.Drawing.Size(108, 30)
        Me.ThisMonthButton.Margin = New System.Windows.Forms.Padding(0, 6, 0, 0)
        Me.ThisMonthButton.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.ThisMonthButton.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("ThisMonthSvg"))))
        Me.ThisMonthButton.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.ThisMonthButton.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        '
        'MetricsTable
        '
        Me.MetricsTable.Name = "MetricsTable"
        Me.MetricsTable.Dock = System.Windows.Forms.DockStyle.Top
        Me.MetricsTable.Height = 96
        Me.MetricsTable.ColumnCount = 5
        Me.MetricsTable.RowCount = 1
        For i As Integer = 0 To 4
            Me.MetricsTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Next
        Me.MetricsTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Dim metricSpec As Object() = New Object() {Me.OpenMetric, Me.OpenCaption, Me.OpenValueLabel, "فرص مفتوحة", "OpenMetric", Me.DeferredMetric, Me.DeferredCaption, Me.DeferredValueLabel, "مؤجلة", "DeferredMetric", Me.NoNextMetric, Me.NoNextCaption, Me.NoNextValueLabel, "بلا متابعة قادمة", "NoNextMetric", Me.WinRateMetric, Me.WinRateCaption, Me.WinRateValueLabel, "نسبة الفوز في الفترة", "WinRateMetric", Me.OverdueMetric, Me.OverdueCaption, Me.OverdueValueLabel, "متابعات متأخرة في نطاقك", "OverdueMetric"}
        For i As Integer = 0 To metricSpec.Length - 1 Step 5
            Dim panel As DevExpress.XtraEditors.PanelControl = CType(metricSpec(i), DevExpress.XtraEditors.PanelControl)
            Dim caption As DevExpress.XtraEditors.LabelControl = CType(metricSpec(i + 1), DevExpress.XtraEditors.LabelControl)
            Dim value As DevExpress.XtraEditors.LabelControl = CType(metricSpec(i + 2), DevExpress.XtraEditors.LabelControl)
            panel.Name = CStr(metricSpec(i + 4))
            panel.Dock = System.Windows.Forms.DockStyle.Fill
            panel.Margin = New System.Windows.Forms.Padding(0, 4, 10, 8)
            panel.Padding = New System.Windows.Forms.Padding(14, 8, 14, 6)
            caption.Name = panel.Name.Replace("Metric", "Caption")
            caption.Text = CStr(metricSpec(i + 3))
            caption.Dock = System.Windows.Forms.DockStyle.Top
            caption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
            caption.Height = 22
            caption.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
            caption.Appearance.Options.UseFont = True
            value.Name = panel.Name.Replace("Metric", "ValueLabel")
            value.Text = "0"
            value.Dock = System.Windows.Forms.DockStyle.Fill
            value.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
            value.Appearance.Font = New System.Drawing.Font("Segoe UI Semibold", 22.0!)
            value.Appearance.Options.UseFont = True
            value.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
            value.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
            value.Appearance.Options.UseTextOptions = True
            panel.Controls.Add(value)
            panel.Controls.Add(caption)
            Me.MetricsTable.Controls.Add(panel, i \ 5, 0)
        Next
        '
        'ChartsTable
        '
        Me.ChartsTable.Name = "ChartsTable"
        Me.ChartsTable.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ChartsTable.ColumnCount = 2
        Me.ChartsTable.RowCount = 2
        Me.ChartsTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ChartsTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ChartsTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 55.0!))
        Me.ChartsTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 45.0!))
        Me.ChartsTable.Controls.Add(Me.FunnelGroup, 0, 0)
        Me.ChartsTable.Controls.Add(Me.SourcesGroup, 1, 0)
        Me.ChartsTable.Controls.Add(Me.OwnersGroup, 0, 1)
        Me.ChartsTable.Controls.Add(Me.ValuesGroup, 1, 1)
        Dim chartSpec As Object() = New Object() {Me.FunnelGroup, "FunnelGroup", "قمع المراحل — عدد الفرص المفتوحة في كل مرحلة", Me.FunnelChart, "FunnelChart", Me.SourcesGroup, "SourcesGroup", "مصادر الفرص في الفترة", Me.SourcesChart, "SourcesChart", Me.OwnersGroup, "OwnersGroup", "توزيع العمل على المسؤولين", Me.OwnersChart, "OwnersChart"}
        For i As Integer = 0 To chartSpec.Length - 1 Step 5
            Dim group As DevExpress.XtraEditors.GroupControl = CType(chartSpec(i), DevExpress.XtraEditors.GroupControl)
            Dim chart As DevExpress.XtraCharts.ChartControl = CType(chartSpec(i + 3), DevExpress.XtraCharts.ChartControl)
            group.Name = CStr(chartSpec(i + 1))
            group.Text = CStr(chartSpec(i + 2))
            group.Dock = System.Windows.Forms.DockStyle.Fill
            group.Margin = New System.Windows.Forms.Padding(0, 0, 10, 10)
            chart.Name = CStr(chartSpec(i + 4))
            chart.Dock = System.Windows.Forms.DockStyle.Fill
            chart.BorderOptions.Visibility = DevExpress.Utils.DefaultBoolean.[False]
            chart.Legend.Visibility = DevExpress.Utils.DefaultBoolean.[False]
            chart.EmptyChartText.Text = "لا بيانات في الفترة المختارة"
            group.Controls.Add(chart)
        Next
        '
        'ValuesGroup
        '
        Me.ValuesGroup.Name = "ValuesGroup"
        Me.ValuesGroup.Text = "القيمة المتوقعة حسب العملة — ليست إيرادًا"
        Me.ValuesGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ValuesGroup.Margin = New System.Windows.Forms.Padding(0, 0, 10, 10)
        Me.ValuesGroup.Controls.Add(Me.ValuesGrid)
        Me.ValuesGroup.Controls.Add(Me.ValuesHintLabel)
        '
        'ValuesHintLabel
        '
        Me.ValuesHintLabel.Name = "ValuesHintLabel"
        Me.ValuesHintLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ValuesHintLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.ValuesHintLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ValuesHintLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.ValuesHintLabel.Appearance.Options.UseTextOptions = True
        Me.ValuesHintLabel.Text = "المبالغ تظهر لمن يملك صلاحية عرض المبالغ في علاقات العملاء."
        '
        'ValuesGrid
        '
        Me.ValuesGrid.Name = "ValuesGrid"
        Me.ValuesGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ValuesGrid.MainView = Me.ValuesView
        Me.ValuesGrid.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.ValuesView})
        '
        'ValuesView
        '
        Me.ValuesView.Name = "ValuesView"
        Me.ValuesView.GridControl = Me.ValuesGrid
        Me.ValuesView.OptionsBehavior.Editable = False
        Me.ValuesView.OptionsBehavior.AutoPopulateColumns = False
        Me.ValuesView.OptionsView.ShowGroupPanel = False
        Me.ValuesView.OptionsView.ShowIndicator = False
        '
        'ColAn_ValCurrName
        '
        Me.ColAn_ValCurrName.Name = "ColAn_ValCurrName"
        Me.ColAn_ValCurrName.FieldName = "CurrName"
        Me.ColAn_ValCurrName.Caption = "العملة"
        Me.ColAn_ValCurrName.AppearanceCell.Options.UseTextOptions = True
        Me.ColAn_ValCurrName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColAn_ValCurrName.AppearanceHeader.Options.UseTextOptions = True
        Me.ColAn_ValCurrName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColAn_ValCurrName.Visible = True
        Me.ColAn_ValCurrName.VisibleIndex = 0
        '
        'ColAn_ValDealCount
        '
        Me.ColAn_ValDealCount.Name = "ColAn_ValDealCount"
        Me.ColAn_ValDealCount.FieldName = "DealCount"
        Me.ColAn_ValDealCount.Caption = "عدد الفرص"
        Me.ColAn_ValDealCount.AppearanceCell.Options.UseTextOptions = True
        Me.ColAn_ValDealCount.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColAn_ValDealCount.AppearanceHeader.Options.UseTextOptions = True
        Me.ColAn_ValDealCount.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColAn_ValDealCount.Visible = True
        Me.ColAn_ValDealCount.VisibleIndex = 1
        '
        'ColAn_ValExpectedValue
        '
        Me.ColAn_ValExpectedValue.Name = "ColAn_ValExpectedValue"
        Me.ColAn_ValExpectedValue.FieldName = "ExpectedValue"
        Me.ColAn_ValExpectedValue.Caption = "القيمة المتوقعة"
        Me.ColAn_ValExpectedValue.AppearanceCell.Options.UseTextOptions = True
        Me.ColAn_ValExpectedValue.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColAn_ValExpectedValue.AppearanceHeader.Options.UseTextOptions = True
        Me.ColAn_ValExpectedValue.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColAn_ValExpectedValue.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.ColAn_ValExpectedValue.DisplayFormat.FormatString = "N2"
        Me.ColAn_ValExpectedValue.Visible = True
        Me.ColAn_ValExpectedValue.VisibleIndex = 2
        '
        'ValuesView
        '
        Me.ValuesView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.ColAn_ValCurrName, Me.ColAn_ValDealCount, Me.ColAn_ValExpectedValue})
        '
        'StatusLabel
        '
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.StatusLabel.Height = 28
        Me.StatusLabel.Padding = New System.Windows.Forms.Padding(16, 3, 16, 3)
        Me.StatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.StatusLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.75!)
        Me.StatusLabel.Appearance.Options.UseFont = True
        Me.StatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StatusLabel.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        Me.StatusLabel.Appearance.Options.UseTextOptions = True
        Me.StatusLabel.Text = "تُجهّز الفرص…"
        '
        'FrmCrmDeals
        '
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1300, 740)
        Me.MinimumSize = New System.Drawing.Size(1120, 620)
        Me.Controls.Add(Me.Tabs)
        Me.Controls.Add(Me.Details)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.Filters)
        Me.Controls.Add(Me.Toolbar)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.KeyPreview = True
        Me.Name = "FrmCrmDeals"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "علاقات العملاء | الفرص"
        CType(Me.ToDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ToDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FromDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FromDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PeriodPanel.ResumeLayout(False)
        Me.PeriodPanel.PerformLayout()
        CType(Me.OverdueMetric, System.ComponentModel.ISupportInitialize).EndInit()
        Me.OverdueMetric.ResumeLayout(False)
        CType(Me.WinRateMetric, System.ComponentModel.ISupportInitialize).EndInit()
        Me.WinRateMetric.ResumeLayout(False)
        CType(Me.NoNextMetric, System.ComponentModel.ISupportInitialize).EndInit()
        Me.NoNextMetric.ResumeLayout(False)
        CType(Me.DeferredMetric, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DeferredMetric.ResumeLayout(False)
        CType(Me.OpenMetric, System.ComponentModel.ISupportInitialize).EndInit()
        Me.OpenMetric.ResumeLayout(False)
        Me.MetricsTable.ResumeLayout(False)
        CType(Me.ValuesView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ValuesGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ValuesGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ValuesGroup.ResumeLayout(False)
        CType(Me.OwnersChart, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.OwnersGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.OwnersGroup.ResumeLayout(False)
        CType(Me.SourcesChart, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SourcesGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SourcesGroup.ResumeLayout(False)
        CType(Me.FunnelChart, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FunnelGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.FunnelGroup.ResumeLayout(False)
        Me.ChartsTable.ResumeLayout(False)
        Me.AnalysisPage.ResumeLayout(False)
        CType(Me.DealsView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DealsGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ListPage.ResumeLayout(False)
        Me.BoardPage.ResumeLayout(False)
        CType(Me.Tabs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Tabs.ResumeLayout(False)
        Me.DetailsLayout.ResumeLayout(False)
        Me.DetailsLayout.PerformLayout()
        CType(Me.Details, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Details.ResumeLayout(False)
        CType(Me.SavedFilterCombo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NoNextCheck.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TagFilter.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SourceFilter.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.OwnerFilter.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Filters.ResumeLayout(False)
        CType(Me.SearchEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Toolbar.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
