Partial Class FrmSupplierPerformance
    Inherits DevExpress.XtraEditors.XtraForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmSupplierPerformance))
        HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Body = New Panel()
        Grid = New DevExpress.XtraGrid.GridControl()
        View = New DevExpress.XtraGrid.Views.Grid.GridView()
        FiltersGroup = New DevExpress.XtraEditors.GroupControl()
        Filters = New TableLayoutPanel()
        DateFromLabel = New DevExpress.XtraEditors.LabelControl()
        DateFrom = New DevExpress.XtraEditors.DateEdit()
        DateToLabel = New DevExpress.XtraEditors.LabelControl()
        DateTo = New DevExpress.XtraEditors.DateEdit()
        SupplierNameLabel = New DevExpress.XtraEditors.LabelControl()
        SupplierName = New DevExpress.XtraEditors.ComboBoxEdit()
        SupplierID = New DevExpress.XtraEditors.TextEdit()
        ItemNameLabel = New DevExpress.XtraEditors.LabelControl()
        ItemName = New DevExpress.XtraEditors.ComboBoxEdit()
        ItemID = New DevExpress.XtraEditors.TextEdit()
        GridGroup = New DevExpress.XtraEditors.GroupControl()
        CommandPanel = New DevExpress.XtraEditors.PanelControl()
        BtnPrint = New DevExpress.XtraEditors.SimpleButton()
        BtnExcel = New DevExpress.XtraEditors.SimpleButton()
        BtnSearch = New DevExpress.XtraEditors.SimpleButton()
        StatusLabel = New DevExpress.XtraEditors.LabelControl()
        colTreeID = New DevExpress.XtraGrid.Columns.GridColumn()
        colRank = New DevExpress.XtraGrid.Columns.GridColumn()
        colSupplierName = New DevExpress.XtraGrid.Columns.GridColumn()
        colScore = New DevExpress.XtraGrid.Columns.GridColumn()
        colOrders = New DevExpress.XtraGrid.Columns.GridColumn()
        colEvaluated = New DevExpress.XtraGrid.Columns.GridColumn()
        colOnTime = New DevExpress.XtraGrid.Columns.GridColumn()
        colOnTimePercent = New DevExpress.XtraGrid.Columns.GridColumn()
        colAvgDelayDays = New DevExpress.XtraGrid.Columns.GridColumn()
        colPartialPercent = New DevExpress.XtraGrid.Columns.GridColumn()
        colPurchaseValue = New DevExpress.XtraGrid.Columns.GridColumn()
        colReturnsValue = New DevExpress.XtraGrid.Columns.GridColumn()
        colReturnsPercent = New DevExpress.XtraGrid.Columns.GridColumn()
        colVariances = New DevExpress.XtraGrid.Columns.GridColumn()
        colOutOfTolerance = New DevExpress.XtraGrid.Columns.GridColumn()
        colVarianceValue = New DevExpress.XtraGrid.Columns.GridColumn()
        colVariancePercent = New DevExpress.XtraGrid.Columns.GridColumn()
        colLastPrices = New DevExpress.XtraGrid.Columns.GridColumn()
        CType(Grid, ComponentModel.ISupportInitialize).BeginInit()
        CType(View, ComponentModel.ISupportInitialize).BeginInit()
        CType(FiltersGroup, ComponentModel.ISupportInitialize).BeginInit()
        FiltersGroup.SuspendLayout()
        Filters.SuspendLayout()
        CType(DateFrom.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(DateTo.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(SupplierName.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(SupplierID.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(ItemName.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(ItemID.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(DateFrom.Properties.CalendarTimeProperties, ComponentModel.ISupportInitialize).BeginInit()
        CType(DateTo.Properties.CalendarTimeProperties, ComponentModel.ISupportInitialize).BeginInit()
        CType(GridGroup, ComponentModel.ISupportInitialize).BeginInit()
        GridGroup.SuspendLayout()
        CType(CommandPanel, ComponentModel.ISupportInitialize).BeginInit()
        CommandPanel.SuspendLayout()
        Body.SuspendLayout()
        SuspendLayout()
        ' 
        ' HeaderLabel
        ' 
        HeaderLabel.Name = "HeaderLabel"
        HeaderLabel.Dock = DockStyle.Top
        HeaderLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        HeaderLabel.Height = 34
        HeaderLabel.Padding = New Padding(10, 6, 10, 0)
        HeaderLabel.Appearance.Font = New Font("Segoe UI", 11F, FontStyle.Bold)
        HeaderLabel.Appearance.Options.UseFont = True
        HeaderLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        HeaderLabel.Appearance.Options.UseTextOptions = True
        HeaderLabel.Text = "أداء الموردين"
        ' 
        ' DescriptionLabel
        ' 
        DescriptionLabel.Name = "DescriptionLabel"
        DescriptionLabel.Dock = DockStyle.Top
        DescriptionLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        DescriptionLabel.Height = 26
        DescriptionLabel.Padding = New Padding(10, 0, 10, 4)
        DescriptionLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        DescriptionLabel.Appearance.Options.UseTextOptions = True
        DescriptionLabel.Text = "لكل مورد في الفترة: الأوامر والالتزام بالموعد ومتوسط التأخير والاستلام على دفعات والمشتريات والمرتجعات وفروق الشراء، ثم التقييم والترتيب."
        ' 
        ' Body
        ' 
        Body.Name = "Body"
        Body.Dock = DockStyle.Fill
        Body.Padding = New Padding(6, 2, 6, 2)
        ' 
        ' Grid
        ' 
        Grid.Name = "Grid"
        Grid.Dock = DockStyle.Fill
        Grid.MainView = View
        Grid.ViewCollection.Add(View)
        ' 
        ' View
        ' 
        View.Name = "View"
        View.GridControl = Grid
        View.OptionsBehavior.Editable = False
        View.OptionsView.ShowGroupPanel = False
        View.OptionsView.ShowIndicator = False
        View.OptionsView.ColumnAutoWidth = True
        View.OptionsView.ShowFooter = True
        View.OptionsSelection.EnableAppearanceFocusedCell = False
        View.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.CellFocus
        View.OptionsCustomization.AllowGroup = False
        View.OptionsFind.AlwaysVisible = True
        View.OptionsFind.Condition = DevExpress.Data.Filtering.FilterCondition.Contains
        View.OptionsFind.FindNullPrompt = "ابحث باسم المورد..."
        View.OptionsFind.ShowClearButton = True
        View.OptionsFind.ShowFindButton = False
        View.OptionsFind.FindFilterColumns = "SupplierName"
        View.RowHeight = 28
        View.Appearance.HeaderPanel.Options.UseTextOptions = True
        View.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        View.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        View.Appearance.Row.Options.UseTextOptions = True
        View.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        View.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        View.Appearance.FooterPanel.Options.UseTextOptions = True
        View.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        View.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ' 
        ' colTreeID
        ' 
        colTreeID.Name = "colTreeID"
        colTreeID.FieldName = "TreeID"
        colTreeID.Caption = "المفتاح"
        colTreeID.Visible = False
        colTreeID.Width = 60
        colTreeID.MinWidth = 50
        colTreeID.AppearanceHeader.Options.UseTextOptions = True
        colTreeID.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colTreeID.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colTreeID.AppearanceCell.Options.UseTextOptions = True
        colTreeID.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colTreeID.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ' 
        ' colRank
        ' 
        colRank.Name = "colRank"
        colRank.FieldName = "Rank"
        colRank.Caption = "الترتيب"
        colRank.Visible = True
        colRank.VisibleIndex = 0
        colRank.Width = 70
        colRank.MinWidth = 60
        colRank.AppearanceHeader.Options.UseTextOptions = True
        colRank.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colRank.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colRank.AppearanceCell.Options.UseTextOptions = True
        colRank.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colRank.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colRank.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        colRank.DisplayFormat.FormatString = "n0"
        ' 
        ' colSupplierName
        ' 
        colSupplierName.Name = "colSupplierName"
        colSupplierName.FieldName = "SupplierName"
        colSupplierName.Caption = "المورد"
        colSupplierName.Visible = True
        colSupplierName.VisibleIndex = 1
        colSupplierName.Width = 200
        colSupplierName.MinWidth = 140
        colSupplierName.AppearanceHeader.Options.UseTextOptions = True
        colSupplierName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colSupplierName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colSupplierName.AppearanceCell.Options.UseTextOptions = True
        colSupplierName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colSupplierName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colSupplierName.Summary.Add(New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Count, "SupplierName", "العدد: {0}"))
        ' 
        ' colScore
        ' 
        colScore.Name = "colScore"
        colScore.FieldName = "Score"
        colScore.Caption = "التقييم من 100"
        colScore.Visible = True
        colScore.VisibleIndex = 2
        colScore.Width = 100
        colScore.MinWidth = 90
        colScore.AppearanceHeader.Options.UseTextOptions = True
        colScore.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colScore.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colScore.AppearanceCell.Options.UseTextOptions = True
        colScore.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colScore.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colScore.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        colScore.DisplayFormat.FormatString = "n1"
        ' 
        ' colOrders
        ' 
        colOrders.Name = "colOrders"
        colOrders.FieldName = "Orders"
        colOrders.Caption = "الأوامر"
        colOrders.Visible = True
        colOrders.VisibleIndex = 3
        colOrders.Width = 70
        colOrders.MinWidth = 65
        colOrders.AppearanceHeader.Options.UseTextOptions = True
        colOrders.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colOrders.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colOrders.AppearanceCell.Options.UseTextOptions = True
        colOrders.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colOrders.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colOrders.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        colOrders.DisplayFormat.FormatString = "n0"
        colOrders.Summary.Add(New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "Orders", "{0:n0}"))
        ' 
        ' colEvaluated
        ' 
        colEvaluated.Name = "colEvaluated"
        colEvaluated.FieldName = "Evaluated"
        colEvaluated.Caption = "أوامر حلّ موعدها"
        colEvaluated.Visible = False
        colEvaluated.Width = 90
        colEvaluated.MinWidth = 80
        colEvaluated.AppearanceHeader.Options.UseTextOptions = True
        colEvaluated.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colEvaluated.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colEvaluated.AppearanceCell.Options.UseTextOptions = True
        colEvaluated.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colEvaluated.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colEvaluated.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        colEvaluated.DisplayFormat.FormatString = "n0"
        colEvaluated.Summary.Add(New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "Evaluated", "{0:n0}"))
        ' 
        ' colOnTime
        ' 
        colOnTime.Name = "colOnTime"
        colOnTime.FieldName = "OnTime"
        colOnTime.Caption = "في الموعد"
        colOnTime.Visible = False
        colOnTime.Width = 80
        colOnTime.MinWidth = 70
        colOnTime.AppearanceHeader.Options.UseTextOptions = True
        colOnTime.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colOnTime.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colOnTime.AppearanceCell.Options.UseTextOptions = True
        colOnTime.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colOnTime.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colOnTime.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        colOnTime.DisplayFormat.FormatString = "n0"
        colOnTime.Summary.Add(New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "OnTime", "{0:n0}"))
        ' 
        ' colOnTimePercent
        ' 
        colOnTimePercent.Name = "colOnTimePercent"
        colOnTimePercent.FieldName = "OnTimePercent"
        colOnTimePercent.Caption = "في الموعد %"
        colOnTimePercent.Visible = True
        colOnTimePercent.VisibleIndex = 4
        colOnTimePercent.Width = 95
        colOnTimePercent.MinWidth = 85
        colOnTimePercent.AppearanceHeader.Options.UseTextOptions = True
        colOnTimePercent.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colOnTimePercent.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colOnTimePercent.AppearanceCell.Options.UseTextOptions = True
        colOnTimePercent.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colOnTimePercent.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colOnTimePercent.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        colOnTimePercent.DisplayFormat.FormatString = "n2"
        ' 
        ' colAvgDelayDays
        ' 
        colAvgDelayDays.Name = "colAvgDelayDays"
        colAvgDelayDays.FieldName = "AvgDelayDays"
        colAvgDelayDays.Caption = "متوسط التأخير (يوم)"
        colAvgDelayDays.Visible = True
        colAvgDelayDays.VisibleIndex = 5
        colAvgDelayDays.Width = 115
        colAvgDelayDays.MinWidth = 100
        colAvgDelayDays.AppearanceHeader.Options.UseTextOptions = True
        colAvgDelayDays.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colAvgDelayDays.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colAvgDelayDays.AppearanceCell.Options.UseTextOptions = True
        colAvgDelayDays.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colAvgDelayDays.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colAvgDelayDays.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        colAvgDelayDays.DisplayFormat.FormatString = "n1"
        ' 
        ' colPartialPercent
        ' 
        colPartialPercent.Name = "colPartialPercent"
        colPartialPercent.FieldName = "PartialPercent"
        colPartialPercent.Caption = "على دفعات %"
        colPartialPercent.Visible = True
        colPartialPercent.VisibleIndex = 6
        colPartialPercent.Width = 95
        colPartialPercent.MinWidth = 85
        colPartialPercent.AppearanceHeader.Options.UseTextOptions = True
        colPartialPercent.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colPartialPercent.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colPartialPercent.AppearanceCell.Options.UseTextOptions = True
        colPartialPercent.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colPartialPercent.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colPartialPercent.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        colPartialPercent.DisplayFormat.FormatString = "n2"
        ' 
        ' colPurchaseValue
        ' 
        colPurchaseValue.Name = "colPurchaseValue"
        colPurchaseValue.FieldName = "PurchaseValue"
        colPurchaseValue.Caption = "قيمة المشتريات"
        colPurchaseValue.Visible = True
        colPurchaseValue.VisibleIndex = 7
        colPurchaseValue.Width = 115
        colPurchaseValue.MinWidth = 100
        colPurchaseValue.AppearanceHeader.Options.UseTextOptions = True
        colPurchaseValue.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colPurchaseValue.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colPurchaseValue.AppearanceCell.Options.UseTextOptions = True
        colPurchaseValue.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colPurchaseValue.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colPurchaseValue.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        colPurchaseValue.DisplayFormat.FormatString = "n3"
        colPurchaseValue.Summary.Add(New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "PurchaseValue", "{0:n3}"))
        ' 
        ' colReturnsValue
        ' 
        colReturnsValue.Name = "colReturnsValue"
        colReturnsValue.FieldName = "ReturnsValue"
        colReturnsValue.Caption = "قيمة المرتجعات"
        colReturnsValue.Visible = False
        colReturnsValue.Width = 110
        colReturnsValue.MinWidth = 95
        colReturnsValue.AppearanceHeader.Options.UseTextOptions = True
        colReturnsValue.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colReturnsValue.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colReturnsValue.AppearanceCell.Options.UseTextOptions = True
        colReturnsValue.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colReturnsValue.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colReturnsValue.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        colReturnsValue.DisplayFormat.FormatString = "n3"
        colReturnsValue.Summary.Add(New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "ReturnsValue", "{0:n3}"))
        ' 
        ' colReturnsPercent
        ' 
        colReturnsPercent.Name = "colReturnsPercent"
        colReturnsPercent.FieldName = "ReturnsPercent"
        colReturnsPercent.Caption = "المرتجعات %"
        colReturnsPercent.Visible = True
        colReturnsPercent.VisibleIndex = 8
        colReturnsPercent.Width = 95
        colReturnsPercent.MinWidth = 85
        colReturnsPercent.AppearanceHeader.Options.UseTextOptions = True
        colReturnsPercent.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colReturnsPercent.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colReturnsPercent.AppearanceCell.Options.UseTextOptions = True
        colReturnsPercent.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colReturnsPercent.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colReturnsPercent.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        colReturnsPercent.DisplayFormat.FormatString = "n2"
        ' 
        ' colVariances
        ' 
        colVariances.Name = "colVariances"
        colVariances.FieldName = "Variances"
        colVariances.Caption = "فروق الشراء"
        colVariances.Visible = True
        colVariances.VisibleIndex = 9
        colVariances.Width = 85
        colVariances.MinWidth = 75
        colVariances.AppearanceHeader.Options.UseTextOptions = True
        colVariances.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colVariances.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colVariances.AppearanceCell.Options.UseTextOptions = True
        colVariances.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colVariances.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colVariances.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        colVariances.DisplayFormat.FormatString = "n0"
        colVariances.Summary.Add(New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "Variances", "{0:n0}"))
        ' 
        ' colOutOfTolerance
        ' 
        colOutOfTolerance.Name = "colOutOfTolerance"
        colOutOfTolerance.FieldName = "OutOfTolerance"
        colOutOfTolerance.Caption = "فوق نسبة السماح"
        colOutOfTolerance.Visible = False
        colOutOfTolerance.Width = 100
        colOutOfTolerance.MinWidth = 90
        colOutOfTolerance.AppearanceHeader.Options.UseTextOptions = True
        colOutOfTolerance.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colOutOfTolerance.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colOutOfTolerance.AppearanceCell.Options.UseTextOptions = True
        colOutOfTolerance.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colOutOfTolerance.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colOutOfTolerance.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        colOutOfTolerance.DisplayFormat.FormatString = "n0"
        colOutOfTolerance.Summary.Add(New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "OutOfTolerance", "{0:n0}"))
        ' 
        ' colVarianceValue
        ' 
        colVarianceValue.Name = "colVarianceValue"
        colVarianceValue.FieldName = "VarianceValue"
        colVarianceValue.Caption = "قيمة الفروق"
        colVarianceValue.Visible = True
        colVarianceValue.VisibleIndex = 10
        colVarianceValue.Width = 100
        colVarianceValue.MinWidth = 90
        colVarianceValue.AppearanceHeader.Options.UseTextOptions = True
        colVarianceValue.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colVarianceValue.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colVarianceValue.AppearanceCell.Options.UseTextOptions = True
        colVarianceValue.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colVarianceValue.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colVarianceValue.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        colVarianceValue.DisplayFormat.FormatString = "n3"
        colVarianceValue.Summary.Add(New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "VarianceValue", "{0:n3}"))
        ' 
        ' colVariancePercent
        ' 
        colVariancePercent.Name = "colVariancePercent"
        colVariancePercent.FieldName = "VariancePercent"
        colVariancePercent.Caption = "سطور بفرق %"
        colVariancePercent.Visible = False
        colVariancePercent.Width = 95
        colVariancePercent.MinWidth = 85
        colVariancePercent.AppearanceHeader.Options.UseTextOptions = True
        colVariancePercent.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colVariancePercent.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colVariancePercent.AppearanceCell.Options.UseTextOptions = True
        colVariancePercent.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colVariancePercent.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colVariancePercent.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        colVariancePercent.DisplayFormat.FormatString = "n2"
        ' 
        ' colLastPrices
        ' 
        colLastPrices.Name = "colLastPrices"
        colLastPrices.FieldName = "LastPrices"
        colLastPrices.Caption = "آخر 5 أسعار للصنف"
        colLastPrices.Visible = True
        colLastPrices.VisibleIndex = 11
        colLastPrices.Width = 200
        colLastPrices.MinWidth = 150
        colLastPrices.AppearanceHeader.Options.UseTextOptions = True
        colLastPrices.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colLastPrices.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colLastPrices.AppearanceCell.Options.UseTextOptions = True
        colLastPrices.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colLastPrices.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        View.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {colTreeID, colRank, colSupplierName, colScore, colOrders, colEvaluated, colOnTime, colOnTimePercent, colAvgDelayDays, colPartialPercent, colPurchaseValue, colReturnsValue, colReturnsPercent, colVariances, colOutOfTolerance, colVarianceValue, colVariancePercent, colLastPrices})
        ' 
        ' GridGroup
        ' 
        GridGroup.Name = "GridGroup"
        GridGroup.Text = "الموردون"
        GridGroup.Padding = New Padding(2)
        GridGroup.AppearanceCaption.Font = New Font("Segoe UI", 9.5F, FontStyle.Bold)
        GridGroup.AppearanceCaption.Options.UseFont = True
        GridGroup.Dock = DockStyle.Fill
        GridGroup.Controls.Add(Grid)
        ' 
        ' FiltersGroup
        ' 
        FiltersGroup.Name = "FiltersGroup"
        FiltersGroup.Text = "خيارات العرض"
        FiltersGroup.Padding = New Padding(2)
        FiltersGroup.AppearanceCaption.Font = New Font("Segoe UI", 9.5F, FontStyle.Bold)
        FiltersGroup.AppearanceCaption.Options.UseFont = True
        FiltersGroup.Dock = DockStyle.Top
        FiltersGroup.Height = 106
        ' 
        ' Filters
        ' 
        Filters.Name = "Filters"
        Filters.Dock = DockStyle.Fill
        Filters.Padding = New Padding(8, 4, 8, 2)
        Filters.ColumnCount = 6
        Filters.RowCount = 2
        Filters.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 100F))
        Filters.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 33.3F))
        Filters.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 100F))
        Filters.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 33.3F))
        Filters.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 100F))
        Filters.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 33.4F))
        Filters.RowStyles.Add(New RowStyle(SizeType.Absolute, 34F))
        Filters.RowStyles.Add(New RowStyle(SizeType.Absolute, 34F))
        ' 
        ' DateFromLabel
        ' 
        DateFromLabel.Name = "DateFromLabel"
        DateFromLabel.Text = "من تاريخ :"
        DateFromLabel.Dock = DockStyle.Fill
        DateFromLabel.Margin = New Padding(3)
        DateFromLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        DateFromLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        DateFromLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        DateFromLabel.Appearance.Options.UseTextOptions = True
        ' 
        ' DateFrom
        ' 
        DateFrom.Name = "DateFrom"
        DateFrom.Dock = DockStyle.Fill
        DateFrom.Margin = New Padding(3, 4, 3, 4)
        DateFrom.Properties.AutoHeight = False
        DateFrom.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        DateFrom.Properties.Appearance.Options.UseTextOptions = True
        DateFrom.Properties.Buttons.Clear()
        DateFrom.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear))
        DateFrom.Properties.CalendarTimeProperties.Buttons.Clear()
        DateFrom.Properties.CalendarTimeProperties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear))
        DateFrom.EditValue = Nothing
        DateFrom.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        DateFrom.Properties.NullValuePrompt = "منذ البداية"
        DateFrom.Properties.Mask.EditMask = "yyyy-MM-dd"
        DateFrom.Properties.Mask.UseMaskAsDisplayFormat = True
        DateFrom.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        DateFrom.Properties.DisplayFormat.FormatString = "yyyy-MM-dd"
        DateFrom.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        DateFrom.Properties.EditFormat.FormatString = "yyyy-MM-dd"
        DateFrom.ToolTip = "تاريخ الفاتورة من"
        ' 
        ' DateToLabel
        ' 
        DateToLabel.Name = "DateToLabel"
        DateToLabel.Text = "إلى تاريخ :"
        DateToLabel.Dock = DockStyle.Fill
        DateToLabel.Margin = New Padding(3)
        DateToLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        DateToLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        DateToLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        DateToLabel.Appearance.Options.UseTextOptions = True
        ' 
        ' DateTo
        ' 
        DateTo.Name = "DateTo"
        DateTo.Dock = DockStyle.Fill
        DateTo.Margin = New Padding(3, 4, 3, 4)
        DateTo.Properties.AutoHeight = False
        DateTo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        DateTo.Properties.Appearance.Options.UseTextOptions = True
        DateTo.Properties.Buttons.Clear()
        DateTo.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear))
        DateTo.Properties.CalendarTimeProperties.Buttons.Clear()
        DateTo.Properties.CalendarTimeProperties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear))
        DateTo.EditValue = Nothing
        DateTo.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        DateTo.Properties.NullValuePrompt = "حتى اليوم"
        DateTo.Properties.Mask.EditMask = "yyyy-MM-dd"
        DateTo.Properties.Mask.UseMaskAsDisplayFormat = True
        DateTo.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        DateTo.Properties.DisplayFormat.FormatString = "yyyy-MM-dd"
        DateTo.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        DateTo.Properties.EditFormat.FormatString = "yyyy-MM-dd"
        DateTo.ToolTip = "تاريخ الفاتورة إلى"
        ' 
        ' SupplierNameLabel
        ' 
        SupplierNameLabel.Name = "SupplierNameLabel"
        SupplierNameLabel.Text = "المورد :"
        SupplierNameLabel.Dock = DockStyle.Fill
        SupplierNameLabel.Margin = New Padding(3)
        SupplierNameLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        SupplierNameLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        SupplierNameLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        SupplierNameLabel.Appearance.Options.UseTextOptions = True
        ' 
        ' SupplierName
        ' 
        SupplierName.Name = "SupplierName"
        SupplierName.Dock = DockStyle.Fill
        SupplierName.Margin = New Padding(3, 4, 3, 4)
        SupplierName.Properties.AutoHeight = False
        SupplierName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        SupplierName.Properties.Appearance.Options.UseTextOptions = True
        SupplierName.Properties.Buttons.Clear()
        SupplierName.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear))
        SupplierName.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        SupplierName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        SupplierName.ToolTip = "فارغ = كل الموردين"
        ' 
        ' SupplierID
        ' 
        SupplierID.Name = "SupplierID"
        SupplierID.Visible = False
        SupplierID.TabStop = False
        SupplierID.Properties.ReadOnly = True
        ' 
        ' ItemNameLabel
        ' 
        ItemNameLabel.Name = "ItemNameLabel"
        ItemNameLabel.Text = "صنف للأسعار :"
        ItemNameLabel.Dock = DockStyle.Fill
        ItemNameLabel.Margin = New Padding(3)
        ItemNameLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        ItemNameLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ItemNameLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        ItemNameLabel.Appearance.Options.UseTextOptions = True
        ' 
        ' ItemName
        ' 
        ItemName.Name = "ItemName"
        ItemName.Dock = DockStyle.Fill
        ItemName.Margin = New Padding(3, 4, 3, 4)
        ItemName.Properties.AutoHeight = False
        ItemName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        ItemName.Properties.Appearance.Options.UseTextOptions = True
        ItemName.Properties.Buttons.Clear()
        ItemName.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear))
        ItemName.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        ItemName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        ItemName.ToolTip = "اختياري: صنف تظهر له آخر خمسة أسعار شراء عند كل مورد"
        ' 
        ' ItemID
        ' 
        ItemID.Name = "ItemID"
        ItemID.Visible = False
        ItemID.TabStop = False
        ItemID.Properties.ReadOnly = True
        ' 
        ' Filters
        ' 
        Filters.Controls.Add(DateFromLabel, 0, 0)
        Filters.Controls.Add(DateFrom, 1, 0)
        Filters.Controls.Add(DateToLabel, 2, 0)
        Filters.Controls.Add(DateTo, 3, 0)
        Filters.Controls.Add(ItemNameLabel, 4, 0)
        Filters.Controls.Add(ItemName, 5, 0)
        Filters.Controls.Add(SupplierNameLabel, 0, 1)
        Filters.Controls.Add(SupplierName, 1, 1)
        FiltersGroup.Controls.Add(Filters)
        FiltersGroup.Controls.Add(SupplierID)
        FiltersGroup.Controls.Add(ItemID)
        ' 
        ' Body
        ' 
        Body.Controls.Add(GridGroup)
        Body.Controls.Add(FiltersGroup)
        ' 
        ' CommandPanel
        ' 
        CommandPanel.Name = "CommandPanel"
        CommandPanel.Dock = DockStyle.Bottom
        CommandPanel.MinimumSize = New Size(0, 45)
        CommandPanel.MaximumSize = New Size(0, 45)
        CommandPanel.Size = New Size(1180, 45)
        ' 
        ' BtnPrint
        ' 
        BtnPrint.Name = "BtnPrint"
        BtnPrint.AccessibleName = "طباعة أداء الموردين A4 (F12)"
        BtnPrint.ToolTip = "طباعة أداء الموردين A4 (F12)"
        BtnPrint.Dock = DockStyle.Right
        BtnPrint.Size = New Size(51, 41)
        BtnPrint.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnPrint.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        BtnPrint.ImageOptions.SvgImage = CType(resources.GetObject("BtnPrint.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BtnPrint.ImageOptions.SvgImageSize = New Size(24, 24)
        BtnPrint.TabStop = False
        ' 
        ' BtnExcel
        ' 
        BtnExcel.Name = "BtnExcel"
        BtnExcel.AccessibleName = "تصدير النتيجة إلى Excel (F8)"
        BtnExcel.ToolTip = "تصدير النتيجة إلى Excel (F8)"
        BtnExcel.Dock = DockStyle.Right
        BtnExcel.Size = New Size(51, 41)
        BtnExcel.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnExcel.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        BtnExcel.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("ExcelSvg"))))
        BtnExcel.ImageOptions.SvgImageSize = New Size(24, 24)
        BtnExcel.TabStop = False
        ' 
        ' BtnSearch
        ' 
        BtnSearch.Name = "BtnSearch"
        BtnSearch.AccessibleName = "بحث (F5)"
        BtnSearch.ToolTip = "بحث (F5)"
        BtnSearch.Dock = DockStyle.Right
        BtnSearch.Size = New Size(51, 41)
        BtnSearch.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnSearch.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        BtnSearch.ImageOptions.SvgImage = CType(resources.GetObject("BtnSearch.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BtnSearch.ImageOptions.SvgImageSize = New Size(24, 24)
        BtnSearch.TabStop = False
        BtnSearch.TabStop = True
        CommandPanel.Controls.Add(BtnPrint)
        CommandPanel.Controls.Add(BtnExcel)
        CommandPanel.Controls.Add(BtnSearch)
        ' 
        ' StatusLabel
        ' 
        StatusLabel.Name = "StatusLabel"
        StatusLabel.Dock = DockStyle.Bottom
        StatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        StatusLabel.Height = 32
        StatusLabel.Padding = New Padding(10, 3, 10, 3)
        StatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        StatusLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        StatusLabel.Appearance.Options.UseTextOptions = True
        StatusLabel.Text = "اختر الفترة ثم «بحث». التقييم: الالتزام بالموعد 50، المرتجعات 30، فروق الأسعار 20."
        ' 
        ' FrmSupplierPerformance
        ' 
        Font = New Font("Segoe UI", 9F)
        AutoScaleDimensions = New SizeF(7F, 15F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(1180, 680)
        MinimumSize = New Size(980, 560)
        KeyPreview = True
        Controls.Add(Body)
        Controls.Add(StatusLabel)
        Controls.Add(CommandPanel)
        Controls.Add(DescriptionLabel)
        Controls.Add(HeaderLabel)
        IconOptions.Image = My.Resources.Resources.OS_png
        Name = "FrmSupplierPerformance"
        RightToLeft = RightToLeft.Yes
        RightToLeftLayout = True
        StartPosition = FormStartPosition.CenterScreen
        Text = "المشتريات | أداء الموردين"
        Tag = "الفواتير"
        CType(View, ComponentModel.ISupportInitialize).EndInit()
        CType(Grid, ComponentModel.ISupportInitialize).EndInit()
        CType(DateTo.Properties.CalendarTimeProperties, ComponentModel.ISupportInitialize).EndInit()
        CType(DateFrom.Properties.CalendarTimeProperties, ComponentModel.ISupportInitialize).EndInit()
        CType(DateFrom.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(DateTo.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(SupplierName.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(SupplierID.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(ItemName.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(ItemID.Properties, ComponentModel.ISupportInitialize).EndInit()
        Filters.ResumeLayout(False)
        CType(FiltersGroup, ComponentModel.ISupportInitialize).EndInit()
        FiltersGroup.ResumeLayout(False)
        CType(GridGroup, ComponentModel.ISupportInitialize).EndInit()
        GridGroup.ResumeLayout(False)
        CType(CommandPanel, ComponentModel.ISupportInitialize).EndInit()
        CommandPanel.ResumeLayout(False)
        Body.ResumeLayout(False)
        ReportFilterLayout = New DevExpress.XtraLayout.LayoutControl()
        ReportFilterRoot = New DevExpress.XtraLayout.LayoutControlGroup()
        ReportQuickFilters = New DevExpress.XtraLayout.LayoutControlGroup()
        ReportLayoutFilterButton = New DevExpress.XtraLayout.LayoutControlItem()
        ReportAdvancedSummary = New DevExpress.XtraEditors.LabelControl()
        ReportLayoutSummary = New DevExpress.XtraLayout.LayoutControlItem()
        BtnReportFilters = New DevExpress.XtraEditors.SimpleButton()
        ReportResultsHost = New DevExpress.XtraEditors.PanelControl()
        ReportFilterDrawer = New DevExpress.XtraEditors.PanelControl()
        ReportDrawerHeader = New DevExpress.XtraEditors.PanelControl()
        ReportDrawerHeaderLayout = New TableLayoutPanel()
        ReportDrawerTitle = New DevExpress.XtraEditors.LabelControl()
        BtnPinReportFilters = New DevExpress.XtraEditors.CheckButton()
        ReportDrawerViewport = New DevExpress.XtraEditors.XtraScrollableControl()
        ReportDrawerLayout = New DevExpress.XtraLayout.LayoutControl()
        ReportDrawerRoot = New DevExpress.XtraLayout.LayoutControlGroup()
        ReportPrimaryFilters = New DevExpress.XtraLayout.LayoutControlGroup()
        ReportDrawerSpace = New DevExpress.XtraLayout.EmptySpaceItem()
        BranchName = New DevExpress.XtraEditors.ComboBoxEdit()
        BranchID = New DevExpress.XtraEditors.TextEdit()
        ReportLayoutDateFrom = New DevExpress.XtraLayout.LayoutControlItem()
        ReportLayoutDateTo = New DevExpress.XtraLayout.LayoutControlItem()
        ReportLayoutItemName = New DevExpress.XtraLayout.LayoutControlItem()
        ReportLayoutSupplierName = New DevExpress.XtraLayout.LayoutControlItem()
        ReportLayoutBranchName = New DevExpress.XtraLayout.LayoutControlItem()
        CType(ReportFilterLayout, ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportFilterRoot, ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportQuickFilters, ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutFilterButton, ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutSummary, ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportResultsHost, ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportFilterDrawer, ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportDrawerHeader, ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportDrawerLayout, ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportDrawerRoot, ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportPrimaryFilters, ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportDrawerSpace, ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutDateFrom, ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutDateTo, ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutItemName, ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutSupplierName, ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutBranchName, ComponentModel.ISupportInitialize).BeginInit()
        ReportFilterLayout.SuspendLayout()
        ReportDrawerLayout.SuspendLayout()
        ReportResultsHost.SuspendLayout()
        ReportFilterDrawer.SuspendLayout()
        ReportDrawerHeader.SuspendLayout()
        ReportDrawerViewport.SuspendLayout()
        CType(BranchName.Properties, ComponentModel.ISupportInitialize).BeginInit()
        ' 
        ' BranchName
        ' 
        BranchName.Name = "BranchName"
        BranchName.Margin = New Padding(3, 2, 3, 2)
        BranchName.RightToLeft = RightToLeft.Yes
        BranchName.Properties.Buttons.Clear()
        BranchName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        BranchName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        BranchName.Size = New Size(158, 22)
        BranchName.ToolTip = "فلتر الفرع: فارغ = كل الفروع لمن يملك ذلك، وإلا فرع الجلسة"
        CType(BranchName.Properties, ComponentModel.ISupportInitialize).EndInit()
        ' 
        ' BranchID
        ' 
        CType(BranchID.Properties, ComponentModel.ISupportInitialize).BeginInit()
        BranchID.Name = "BranchID"
        BranchID.Margin = New Padding(3, 2, 3, 2)
        BranchID.RightToLeft = RightToLeft.Yes
        BranchID.Size = New Size(12, 22)
        BranchID.Visible = False
        BranchID.TabStop = False
        FiltersGroup.Controls.Add(BranchID)
        CType(BranchID.Properties, ComponentModel.ISupportInitialize).EndInit()
        ' 
        ' ReportFilterLayout
        ' 
        ReportFilterLayout.Name = "ReportFilterLayout"
        ReportFilterLayout.Root = ReportFilterRoot
        ReportFilterLayout.OptionsFocus.EnableAutoTabOrder = False
        ReportFilterLayout.Dock = DockStyle.Top
        ReportFilterLayout.AutoSize = False
        ReportFilterLayout.Size = New Size(840, 82)
        ReportFilterLayout.RightToLeft = RightToLeft.Yes
        ReportFilterLayout.AllowCustomization = False
        ' 
        ' ReportFilterRoot
        ' 
        ReportFilterRoot.Name = "ReportFilterRoot"
        ReportFilterRoot.TextVisible = False
        ReportFilterRoot.GroupBordersVisible = False
        ReportFilterRoot.Padding = New DevExpress.XtraLayout.Utils.Padding(12, 12, 4, 4)
        ReportFilterRoot.LayoutMode = DevExpress.XtraLayout.Utils.LayoutMode.Table
        ReportFilterRoot.OptionsTableLayoutGroup.ColumnDefinitions.AddRange(New DevExpress.XtraLayout.ColumnDefinition() {New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = SizeType.Percent, .Width = 100.0R}})
        ReportFilterRoot.OptionsTableLayoutGroup.RowDefinitions.AddRange(New DevExpress.XtraLayout.RowDefinition() {New DevExpress.XtraLayout.RowDefinition() With {.SizeType = SizeType.Absolute, .Height = 40.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = SizeType.Absolute, .Height = 22.0R}})
        ' 
        ' ReportQuickFilters
        ' 
        ReportQuickFilters.Name = "ReportQuickFilters"
        ReportQuickFilters.Text = ""
        ReportQuickFilters.TextVisible = False
        ReportQuickFilters.GroupBordersVisible = False
        ReportQuickFilters.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        ReportQuickFilters.LayoutMode = DevExpress.XtraLayout.Utils.LayoutMode.Table
        ReportQuickFilters.OptionsTableLayoutGroup.ColumnDefinitions.AddRange(New DevExpress.XtraLayout.ColumnDefinition() {New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = SizeType.Percent, .Width = 33.3333R}, New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = SizeType.Percent, .Width = 33.3333R}, New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = SizeType.Percent, .Width = 33.3333R}, New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = SizeType.Absolute, .Width = 140.0R}})
        ReportQuickFilters.OptionsTableLayoutGroup.RowDefinitions.AddRange(New DevExpress.XtraLayout.RowDefinition() {New DevExpress.XtraLayout.RowDefinition() With {.SizeType = SizeType.Absolute, .Height = 34.0R}})
        ReportFilterLayout.Controls.Add(DateFrom)
        DateFrom.Dock = DockStyle.None
        DateFrom.Anchor = AnchorStyles.None
        DateFrom.TabIndex = 0
        DateFrom.TabStop = True
        ' 
        ' ReportLayoutDateFrom
        ' 
        ReportLayoutDateFrom.Name = "ReportLayoutDateFrom"
        ReportLayoutDateFrom.Control = DateFrom
        ReportLayoutDateFrom.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutDateFrom.Text = "من تاريخ :"
        ReportLayoutDateFrom.TextLocation = DevExpress.Utils.Locations.Left
        ReportLayoutDateFrom.TextToControlDistance = 6
        ReportLayoutDateFrom.AppearanceItemCaption.Options.UseTextOptions = True
        ReportLayoutDateFrom.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        ReportLayoutDateFrom.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutDateFrom.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        ReportLayoutDateFrom.TextSize = New Size(68, 18)
        DateFrom.Properties.Appearance.Options.UseTextOptions = True
        DateFrom.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        DateFrom.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutDateFrom.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 24, 2, 2)
        ReportLayoutDateFrom.OptionsTableLayoutItem.RowIndex = 0
        ReportLayoutDateFrom.OptionsTableLayoutItem.ColumnIndex = 0
        DateFrom.Visible = True
        DateFrom.Properties.AutoHeight = True
        ReportFilterLayout.Controls.Add(DateTo)
        DateTo.Dock = DockStyle.None
        DateTo.Anchor = AnchorStyles.None
        DateTo.TabIndex = 1
        DateTo.TabStop = True
        ' 
        ' ReportLayoutDateTo
        ' 
        ReportLayoutDateTo.Name = "ReportLayoutDateTo"
        ReportLayoutDateTo.Control = DateTo
        ReportLayoutDateTo.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutDateTo.Text = "إلى تاريخ :"
        ReportLayoutDateTo.TextLocation = DevExpress.Utils.Locations.Left
        ReportLayoutDateTo.TextToControlDistance = 6
        ReportLayoutDateTo.AppearanceItemCaption.Options.UseTextOptions = True
        ReportLayoutDateTo.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        ReportLayoutDateTo.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutDateTo.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        ReportLayoutDateTo.TextSize = New Size(68, 18)
        DateTo.Properties.Appearance.Options.UseTextOptions = True
        DateTo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        DateTo.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutDateTo.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        ReportLayoutDateTo.OptionsTableLayoutItem.RowIndex = 0
        ReportLayoutDateTo.OptionsTableLayoutItem.ColumnIndex = 1
        DateTo.Visible = True
        DateTo.Properties.AutoHeight = True
        ReportFilterLayout.Controls.Add(ItemName)
        ItemName.Dock = DockStyle.None
        ItemName.Anchor = AnchorStyles.None
        ItemName.TabIndex = 2
        ItemName.TabStop = True
        ' 
        ' ReportLayoutItemName
        ' 
        ReportLayoutItemName.Name = "ReportLayoutItemName"
        ReportLayoutItemName.Control = ItemName
        ReportLayoutItemName.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutItemName.Text = "صنف للأسعار :"
        ReportLayoutItemName.TextLocation = DevExpress.Utils.Locations.Left
        ReportLayoutItemName.TextToControlDistance = 6
        ReportLayoutItemName.AppearanceItemCaption.Options.UseTextOptions = True
        ReportLayoutItemName.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        ReportLayoutItemName.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutItemName.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        ReportLayoutItemName.TextSize = New Size(86, 18)
        ItemName.Properties.Appearance.Options.UseTextOptions = True
        ItemName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        ItemName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutItemName.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        ReportLayoutItemName.OptionsTableLayoutItem.RowIndex = 0
        ReportLayoutItemName.OptionsTableLayoutItem.ColumnIndex = 2
        ItemName.Visible = True
        ItemName.Properties.AutoHeight = True
        ReportFilterLayout.Controls.Add(BtnReportFilters)
        BtnReportFilters.Name = "BtnReportFilters"
        BtnReportFilters.Text = "الفلاتر"
        BtnReportFilters.ToolTip = "إظهار أو إخفاء فلاتر التقرير"
        BtnReportFilters.TabIndex = 3
        BtnReportFilters.TabStop = True
        BtnReportFilters.Size = New Size(126, 41)
        BtnReportFilters.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnReportFilters.ImageOptions.SvgImage = CType(resources.GetObject("ReportFilterImage"), DevExpress.Utils.Svg.SvgImage)
        BtnReportFilters.ImageOptions.SvgImageSize = New Size(24, 24)
        BtnReportFilters.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        BtnReportFilters.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        BtnReportFilters.ImageOptions.ImageToTextIndent = 6
        ' 
        ' ReportLayoutFilterButton
        ' 
        ReportLayoutFilterButton.Name = "ReportLayoutFilterButton"
        ReportLayoutFilterButton.Control = BtnReportFilters
        ReportLayoutFilterButton.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutFilterButton.TextVisible = False
        ReportLayoutFilterButton.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        ReportLayoutFilterButton.OptionsTableLayoutItem.RowIndex = 0
        ReportLayoutFilterButton.OptionsTableLayoutItem.ColumnIndex = 3
        ReportQuickFilters.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {ReportLayoutDateFrom, ReportLayoutDateTo, ReportLayoutItemName, ReportLayoutFilterButton})
        ReportQuickFilters.OptionsTableLayoutItem.RowIndex = 0
        ReportFilterLayout.Controls.Add(ReportAdvancedSummary)
        ReportAdvancedSummary.Name = "ReportAdvancedSummary"
        ReportAdvancedSummary.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        ReportAdvancedSummary.Appearance.Options.UseTextOptions = True
        ReportAdvancedSummary.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        ReportAdvancedSummary.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportAdvancedSummary.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        ReportAdvancedSummary.Text = "حدد الفلاتر ثم اضغط بحث"
        ReportAdvancedSummary.TabIndex = 4
        ' 
        ' ReportLayoutSummary
        ' 
        ReportLayoutSummary.Name = "ReportLayoutSummary"
        ReportLayoutSummary.Control = ReportAdvancedSummary
        ReportLayoutSummary.TextVisible = False
        ReportLayoutSummary.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 24, 0, 0)
        ReportLayoutSummary.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        ReportLayoutSummary.MinSize = New Size(80, 22)
        ReportLayoutSummary.MaxSize = New Size(0, 22)
        ReportLayoutSummary.OptionsTableLayoutItem.RowIndex = 1
        ReportFilterRoot.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {ReportQuickFilters, ReportLayoutSummary})
        ' 
        ' ReportPrimaryFilters
        ' 
        ReportPrimaryFilters.Name = "ReportPrimaryFilters"
        ReportPrimaryFilters.Text = "نطاق الموردين"
        ReportPrimaryFilters.TextVisible = True
        ReportPrimaryFilters.GroupBordersVisible = True
        ReportPrimaryFilters.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        ReportPrimaryFilters.LayoutMode = DevExpress.XtraLayout.Utils.LayoutMode.Table
        ReportPrimaryFilters.OptionsTableLayoutGroup.ColumnDefinitions.AddRange(New DevExpress.XtraLayout.ColumnDefinition() {New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = SizeType.Percent, .Width = 100.0R}})
        ReportPrimaryFilters.OptionsTableLayoutGroup.RowDefinitions.AddRange(New DevExpress.XtraLayout.RowDefinition() {New DevExpress.XtraLayout.RowDefinition() With {.SizeType = SizeType.Absolute, .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = SizeType.Absolute, .Height = 34.0R}})
        ReportDrawerLayout.Controls.Add(SupplierName)
        SupplierName.Dock = DockStyle.None
        SupplierName.Anchor = AnchorStyles.None
        SupplierName.TabIndex = 0
        SupplierName.TabStop = True
        ' 
        ' ReportLayoutSupplierName
        ' 
        ReportLayoutSupplierName.Name = "ReportLayoutSupplierName"
        ReportLayoutSupplierName.Control = SupplierName
        ReportLayoutSupplierName.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutSupplierName.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        ReportLayoutSupplierName.MinSize = New Size(80, 34)
        ReportLayoutSupplierName.MaxSize = New Size(0, 34)
        ReportLayoutSupplierName.Text = "المورد :"
        ReportLayoutSupplierName.TextLocation = DevExpress.Utils.Locations.Left
        ReportLayoutSupplierName.TextToControlDistance = 6
        ReportLayoutSupplierName.AppearanceItemCaption.Options.UseTextOptions = True
        ReportLayoutSupplierName.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        ReportLayoutSupplierName.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutSupplierName.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        ReportLayoutSupplierName.TextSize = New Size(88, 18)
        SupplierName.Properties.Appearance.Options.UseTextOptions = True
        SupplierName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        SupplierName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutSupplierName.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        ReportLayoutSupplierName.OptionsTableLayoutItem.RowIndex = 0
        ReportLayoutSupplierName.OptionsTableLayoutItem.ColumnIndex = 0
        SupplierName.Visible = True
        SupplierName.Properties.AutoHeight = True
        ReportDrawerLayout.Controls.Add(BranchName)
        BranchName.Dock = DockStyle.None
        BranchName.Anchor = AnchorStyles.None
        BranchName.TabIndex = 1
        BranchName.TabStop = True
        ' 
        ' ReportLayoutBranchName
        ' 
        ReportLayoutBranchName.Name = "ReportLayoutBranchName"
        ReportLayoutBranchName.Control = BranchName
        ReportLayoutBranchName.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutBranchName.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        ReportLayoutBranchName.MinSize = New Size(80, 34)
        ReportLayoutBranchName.MaxSize = New Size(0, 34)
        ReportLayoutBranchName.Text = "الفرع :"
        ReportLayoutBranchName.TextLocation = DevExpress.Utils.Locations.Left
        ReportLayoutBranchName.TextToControlDistance = 6
        ReportLayoutBranchName.AppearanceItemCaption.Options.UseTextOptions = True
        ReportLayoutBranchName.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        ReportLayoutBranchName.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutBranchName.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        ReportLayoutBranchName.TextSize = New Size(88, 18)
        BranchName.Properties.Appearance.Options.UseTextOptions = True
        BranchName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        BranchName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutBranchName.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        ReportLayoutBranchName.OptionsTableLayoutItem.RowIndex = 1
        ReportLayoutBranchName.OptionsTableLayoutItem.ColumnIndex = 0
        ReportLayoutBranchName.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Never
        BranchName.ToolTip = "الفرع"
        BranchName.Visible = True
        BranchName.Properties.AutoHeight = True
        ReportPrimaryFilters.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {ReportLayoutSupplierName, ReportLayoutBranchName})
        ' 
        ' ReportDrawerSpace
        ' 
        ReportDrawerSpace.Name = "ReportDrawerSpace"
        ReportDrawerSpace.AllowHotTrack = False
        ReportDrawerSpace.Size = New Size(360, 10)
        ' 
        ' ReportDrawerRoot
        ' 
        ReportDrawerRoot.Name = "ReportDrawerRoot"
        ReportDrawerRoot.Text = ""
        ReportDrawerRoot.TextVisible = False
        ReportDrawerRoot.GroupBordersVisible = False
        ReportDrawerRoot.Padding = New DevExpress.XtraLayout.Utils.Padding(12, 12, 4, 4)
        ReportDrawerRoot.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {ReportPrimaryFilters, ReportDrawerSpace})
        ' 
        ' ReportDrawerLayout
        ' 
        ReportDrawerLayout.Name = "ReportDrawerLayout"
        ReportDrawerLayout.Root = ReportDrawerRoot
        ReportDrawerLayout.OptionsFocus.EnableAutoTabOrder = False
        ReportDrawerLayout.AllowCustomization = False
        ReportDrawerLayout.AutoScroll = False
        ReportDrawerLayout.AutoSize = True
        ReportDrawerLayout.AutoSizeMode = AutoSizeMode.GrowAndShrink
        ReportDrawerLayout.RightToLeft = RightToLeft.Yes
        ReportDrawerLayout.Dock = DockStyle.Top
        ReportDrawerLayout.Size = New Size(360, 337)
        ' 
        ' ReportDrawerViewport
        ' 
        ReportDrawerViewport.Name = "ReportDrawerViewport"
        ReportDrawerViewport.AutoScroll = True
        ReportDrawerViewport.RightToLeft = RightToLeft.No
        ReportDrawerViewport.Dock = DockStyle.Fill
        ReportDrawerViewport.Size = New Size(368, 337)
        ReportDrawerViewport.Controls.Add(ReportDrawerLayout)
        ' 
        ' ReportDrawerTitle
        ' 
        ReportDrawerTitle.Name = "ReportDrawerTitle"
        ReportDrawerTitle.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Default
        ReportDrawerTitle.Appearance.Font = New Font("Segoe UI", 10F, FontStyle.Bold)
        ReportDrawerTitle.Appearance.Options.UseFont = True
        ReportDrawerTitle.Anchor = AnchorStyles.Right
        ReportDrawerTitle.Margin = New Padding(0)
        ReportDrawerTitle.Padding = New Padding(0)
        ReportDrawerTitle.Text = "فلاتر التقرير"
        ReportDrawerTitle.Appearance.Options.UseTextOptions = True
        ReportDrawerTitle.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        ReportDrawerTitle.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ' 
        ' BtnPinReportFilters
        ' 
        BtnPinReportFilters.Name = "BtnPinReportFilters"
        BtnPinReportFilters.Text = ""
        BtnPinReportFilters.AccessibleName = "تثبيت لوحة الفلاتر"
        BtnPinReportFilters.ToolTip = "إبقاء لوحة الفلاتر مفتوحة عند النقر خارجها"
        BtnPinReportFilters.Dock = DockStyle.Fill
        BtnPinReportFilters.Margin = New Padding(6, 2, 0, 2)
        BtnPinReportFilters.Size = New Size(28, 28)
        BtnPinReportFilters.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnPinReportFilters.ImageOptions.SvgImage = CType(resources.GetObject("ReportPinImage"), DevExpress.Utils.Svg.SvgImage)
        BtnPinReportFilters.ImageOptions.SvgImageSize = New Size(16, 16)
        BtnPinReportFilters.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        BtnPinReportFilters.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.None
        BtnPinReportFilters.ImageOptions.ImageToTextIndent = 0
        ' 
        ' ReportDrawerHeaderLayout
        ' 
        ReportDrawerHeaderLayout.Name = "ReportDrawerHeaderLayout"
        ReportDrawerHeaderLayout.Dock = DockStyle.Fill
        ReportDrawerHeaderLayout.RightToLeft = RightToLeft.Yes
        ReportDrawerHeaderLayout.Padding = New Padding(8, 0, 8, 0)
        ReportDrawerHeaderLayout.Margin = New Padding(0)
        ReportDrawerHeaderLayout.ColumnCount = 3
        ReportDrawerHeaderLayout.RowCount = 1
        ReportDrawerHeaderLayout.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        ReportDrawerHeaderLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 34F))
        ReportDrawerHeaderLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100F))
        ReportDrawerHeaderLayout.RowStyles.Add(New RowStyle(SizeType.Percent, 100F))
        ReportDrawerHeaderLayout.Controls.Add(ReportDrawerTitle, 0, 0)
        ReportDrawerHeaderLayout.Controls.Add(BtnPinReportFilters, 1, 0)
        ' 
        ' ReportDrawerHeader
        ' 
        ReportDrawerHeader.Name = "ReportDrawerHeader"
        ReportDrawerHeader.RightToLeft = RightToLeft.Yes
        ReportDrawerHeader.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        ReportDrawerHeader.Dock = DockStyle.Top
        ReportDrawerHeader.Size = New Size(368, 32)
        ReportDrawerHeader.Controls.Add(ReportDrawerHeaderLayout)
        ' 
        ' ReportFilterDrawer
        ' 
        ReportFilterDrawer.Name = "ReportFilterDrawer"
        ReportFilterDrawer.RightToLeft = RightToLeft.Yes
        ReportFilterDrawer.Dock = DockStyle.Left
        ReportFilterDrawer.Size = New Size(384, 384)
        ReportFilterDrawer.Padding = New Padding(8, 8, 8, 8)
        ReportFilterDrawer.Visible = False
        ReportFilterDrawer.Controls.Add(ReportDrawerViewport)
        ReportFilterDrawer.Controls.Add(ReportDrawerHeader)
        ' 
        ' ReportResultsHost
        ' 
        ReportResultsHost.Name = "ReportResultsHost"
        ReportResultsHost.RightToLeft = RightToLeft.Yes
        ReportResultsHost.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        ReportResultsHost.Dock = DockStyle.Fill
        ReportResultsHost.Size = New Size(840, 400)
        ReportResultsHost.Padding = New Padding(16, 16, 16, 16)
        ReportResultsHost.Controls.Add(Grid)
        Grid.Dock = DockStyle.Fill
        Grid.Visible = True
        ReportResultsHost.Controls.Add(ReportFilterDrawer)
        ' 
        ' CommandPanel
        ' 
        CommandPanel.Dock = DockStyle.Bottom
        CommandPanel.MinimumSize = New Size(0, 45)
        CommandPanel.MaximumSize = New Size(0, 45)
        CommandPanel.Height = 45
        ' 
        ' BtnSearch
        ' 
        BtnSearch.Visible = True
        BtnSearch.Dock = DockStyle.Right
        BtnSearch.Size = New Size(90, 41)
        BtnSearch.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnSearch.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        BtnSearch.ImageOptions.SvgImageSize = New Size(24, 24)
        BtnSearch.Text = "بحث"
        BtnSearch.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        BtnSearch.ImageOptions.ImageToTextIndent = 6
        BtnSearch.ToolTip = "بحث (F5)"
        ' 
        ' BtnPrint
        ' 
        BtnPrint.Visible = True
        BtnPrint.Dock = DockStyle.Right
        BtnPrint.Size = New Size(96, 41)
        BtnPrint.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnPrint.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        BtnPrint.ImageOptions.SvgImageSize = New Size(24, 24)
        BtnPrint.Text = "طباعة"
        BtnPrint.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        BtnPrint.ImageOptions.ImageToTextIndent = 6
        BtnPrint.ToolTip = "طباعة (F12)"
        ' 
        ' BtnExcel
        ' 
        BtnExcel.Visible = True
        BtnExcel.Dock = DockStyle.Right
        BtnExcel.Size = New Size(126, 41)
        BtnExcel.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnExcel.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        BtnExcel.ImageOptions.SvgImageSize = New Size(24, 24)
        BtnExcel.Text = "تصدير Excel"
        BtnExcel.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        BtnExcel.ImageOptions.ImageToTextIndent = 6
        BtnExcel.ToolTip = "تصدير Excel (F8)"
        CommandPanel.Controls.SetChildIndex(BtnSearch, 2)
        CommandPanel.Controls.SetChildIndex(BtnPrint, 1)
        CommandPanel.Controls.SetChildIndex(BtnExcel, 0)
        ' 
        ' Body
        ' 
        Body.Visible = False
        Body.Dock = DockStyle.None
        Body.Size = New Size(1, 1)
        ' 
        ' HeaderLabel
        ' 
        HeaderLabel.Visible = False
        HeaderLabel.Dock = DockStyle.None
        HeaderLabel.Size = New Size(1, 1)
        ' 
        ' DescriptionLabel
        ' 
        DescriptionLabel.Visible = False
        DescriptionLabel.Dock = DockStyle.None
        DescriptionLabel.Size = New Size(1, 1)
        ' 
        ' View
        ' 
        View.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.CellFocus
        View.OptionsSelection.EnableAppearanceFocusedCell = False
        View.GroupPanelText = "اسحب عنوان عمود هنا لتجميع النتائج"
        View.OptionsView.ColumnAutoWidth = True
        View.OptionsLayout.StoreVisualOptions = False
        View.HorzScrollVisibility = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Auto
        View.Appearance.HeaderPanel.Options.UseTextOptions = True
        View.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        View.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        View.Appearance.Row.Options.UseTextOptions = True
        View.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        View.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        View.Appearance.FooterPanel.Options.UseTextOptions = True
        View.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        View.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        View.Appearance.GroupRow.Options.UseTextOptions = True
        View.Appearance.GroupRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        View.Appearance.GroupRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        View.Appearance.GroupFooter.Options.UseTextOptions = True
        View.Appearance.GroupFooter.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        View.Appearance.GroupFooter.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ' 
        ' Column MinWidths
        ' 
        colTreeID.MinWidth = 70
        colRank.MinWidth = 90
        colOrders.MinWidth = 90
        colEvaluated.MinWidth = 90
        colOnTime.MinWidth = 90
        colOnTimePercent.MinWidth = 90
        colPartialPercent.MinWidth = 90
        colReturnsPercent.MinWidth = 90
        colVariances.MinWidth = 90
        colVariancePercent.MinWidth = 90
        Controls.Add(ReportFilterLayout)
        Controls.Add(ReportResultsHost)
        Controls.SetChildIndex(ReportFilterLayout, 1)
        Controls.SetChildIndex(ReportResultsHost, 0)
        CommandPanel.SendToBack()
        IconOptions.Image = My.Resources.Resources.OS_png
        Font = New Font("Segoe UI", 9F)
        RightToLeft = RightToLeft.Yes
        RightToLeftLayout = True
        KeyPreview = True
        MinimumSize = New Size(640, 400)
        ClientSize = New Size(840, 540)
        CType(ReportLayoutBranchName, ComponentModel.ISupportInitialize).EndInit()
        CType(ReportLayoutSupplierName, ComponentModel.ISupportInitialize).EndInit()
        CType(ReportLayoutItemName, ComponentModel.ISupportInitialize).EndInit()
        CType(ReportLayoutDateTo, ComponentModel.ISupportInitialize).EndInit()
        CType(ReportLayoutDateFrom, ComponentModel.ISupportInitialize).EndInit()
        CType(ReportDrawerSpace, ComponentModel.ISupportInitialize).EndInit()
        CType(ReportPrimaryFilters, ComponentModel.ISupportInitialize).EndInit()
        CType(ReportDrawerRoot, ComponentModel.ISupportInitialize).EndInit()
        CType(ReportDrawerLayout, ComponentModel.ISupportInitialize).EndInit()
        CType(ReportDrawerHeader, ComponentModel.ISupportInitialize).EndInit()
        CType(ReportFilterDrawer, ComponentModel.ISupportInitialize).EndInit()
        CType(ReportResultsHost, ComponentModel.ISupportInitialize).EndInit()
        CType(ReportLayoutSummary, ComponentModel.ISupportInitialize).EndInit()
        CType(ReportLayoutFilterButton, ComponentModel.ISupportInitialize).EndInit()
        CType(ReportQuickFilters, ComponentModel.ISupportInitialize).EndInit()
        CType(ReportFilterRoot, ComponentModel.ISupportInitialize).EndInit()
        CType(ReportFilterLayout, ComponentModel.ISupportInitialize).EndInit()
        ReportDrawerViewport.ResumeLayout(False)
        ReportDrawerHeader.ResumeLayout(False)
        ReportFilterDrawer.ResumeLayout(False)
        ReportResultsHost.ResumeLayout(False)
        ReportDrawerLayout.ResumeLayout(False)
        ReportDrawerLayout.PerformLayout()
        ReportFilterLayout.ResumeLayout(False)
        WindowState = FormWindowState.Maximized
        ResumeLayout(False)
    End Sub

End Class
