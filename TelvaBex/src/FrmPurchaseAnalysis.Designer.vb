Partial Class FrmPurchaseAnalysis
    Inherits DevExpress.XtraEditors.XtraForm

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmPurchaseAnalysis))
        HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Body = New Panel()
        Grid = New DevExpress.XtraGrid.GridControl()
        View = New DevExpress.XtraGrid.Views.Grid.GridView()
        FiltersGroup = New DevExpress.XtraEditors.GroupControl()
        Filters = New TableLayoutPanel()
        DimensionLabel = New DevExpress.XtraEditors.LabelControl()
        DimensionEditor = New DevExpress.XtraEditors.ComboBoxEdit()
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
        CategoryLabel = New DevExpress.XtraEditors.LabelControl()
        CategoryEditor = New DevExpress.XtraEditors.LookUpEdit()
        ProjectNameLabel = New DevExpress.XtraEditors.LabelControl()
        ProjectName = New DevExpress.XtraEditors.ComboBoxEdit()
        ProjectID = New DevExpress.XtraEditors.TextEdit()
        IncludeReturns = New DevExpress.XtraEditors.CheckEdit()
        GridGroup = New DevExpress.XtraEditors.GroupControl()
        CommandPanel = New DevExpress.XtraEditors.PanelControl()
        BtnPrint = New DevExpress.XtraEditors.SimpleButton()
        BtnExcel = New DevExpress.XtraEditors.SimpleButton()
        BtnSearch = New DevExpress.XtraEditors.SimpleButton()
        StatusLabel = New DevExpress.XtraEditors.LabelControl()
        colDimKey = New DevExpress.XtraGrid.Columns.GridColumn()
        colDimName = New DevExpress.XtraGrid.Columns.GridColumn()
        colQty = New DevExpress.XtraGrid.Columns.GridColumn()
        colValue = New DevExpress.XtraGrid.Columns.GridColumn()
        colAvgPrice = New DevExpress.XtraGrid.Columns.GridColumn()
        colReturnsValue = New DevExpress.XtraGrid.Columns.GridColumn()
        colExpenses = New DevExpress.XtraGrid.Columns.GridColumn()
        colActualCost = New DevExpress.XtraGrid.Columns.GridColumn()
        colInvoiceCount = New DevExpress.XtraGrid.Columns.GridColumn()
        colOrderCount = New DevExpress.XtraGrid.Columns.GridColumn()
        colVsLastPercent = New DevExpress.XtraGrid.Columns.GridColumn()
        colVsLastValue = New DevExpress.XtraGrid.Columns.GridColumn()
        colVsOrderValue = New DevExpress.XtraGrid.Columns.GridColumn()
        colVsOrderPercent = New DevExpress.XtraGrid.Columns.GridColumn()
        colVsCostPercent = New DevExpress.XtraGrid.Columns.GridColumn()
        colVsCostValue = New DevExpress.XtraGrid.Columns.GridColumn()
        colValueShare = New DevExpress.XtraGrid.Columns.GridColumn()
        CType(Grid, ComponentModel.ISupportInitialize).BeginInit()
        CType(View, ComponentModel.ISupportInitialize).BeginInit()
        CType(FiltersGroup, ComponentModel.ISupportInitialize).BeginInit()
        FiltersGroup.SuspendLayout()
        Filters.SuspendLayout()
        CType(DimensionEditor.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(DateFrom.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(DateTo.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(SupplierName.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(SupplierID.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(ItemName.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(ItemID.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(CategoryEditor.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(ProjectName.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(ProjectID.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(IncludeReturns.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(DateFrom.Properties.CalendarTimeProperties, ComponentModel.ISupportInitialize).BeginInit()
        CType(DateTo.Properties.CalendarTimeProperties, ComponentModel.ISupportInitialize).BeginInit()
        CType(GridGroup, ComponentModel.ISupportInitialize).BeginInit()
        GridGroup.SuspendLayout()
        CType(CommandPanel, ComponentModel.ISupportInitialize).BeginInit()
        CommandPanel.SuspendLayout()
        Body.SuspendLayout()
        SuspendLayout()

        HeaderLabel.Name = "HeaderLabel"
        HeaderLabel.Dock = DockStyle.Top
        HeaderLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        HeaderLabel.Height = 34
        HeaderLabel.Padding = New Padding(10, 6, 10, 0)
        HeaderLabel.Appearance.Font = New Font("Segoe UI", 11.0F, FontStyle.Bold)
        HeaderLabel.Appearance.Options.UseFont = True
        HeaderLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        HeaderLabel.Appearance.Options.UseTextOptions = True
        HeaderLabel.Text = "تحليل المشتريات"

        DescriptionLabel.Name = "DescriptionLabel"
        DescriptionLabel.Dock = DockStyle.Top
        DescriptionLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        DescriptionLabel.Height = 26
        DescriptionLabel.Padding = New Padding(10, 0, 10, 4)
        DescriptionLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        DescriptionLabel.Appearance.Options.UseTextOptions = True
        DescriptionLabel.Text = "مشتريات الفترة حسب البُعد الذي تختاره: الكمية والقيمة ومتوسط السعر والمرتجعات والمصاريف وفروق الأسعار عن آخر شراء وعن أمر الشراء وعن متوسط التكلفة."

        Body.Name = "Body"
        Body.Dock = DockStyle.Fill
        Body.Padding = New Padding(6, 2, 6, 2)

        Grid.Name = "Grid"
        Grid.Dock = DockStyle.Fill
        Grid.MainView = View
        Grid.ViewCollection.Add(View)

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
        View.OptionsFind.FindNullPrompt = "ابحث بالاسم..."
        View.OptionsFind.ShowClearButton = True
        View.OptionsFind.ShowFindButton = False
        View.OptionsFind.FindFilterColumns = "DimName;DimKey"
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

        colDimKey.Name = "colDimKey"
        colDimKey.FieldName = "DimKey"
        colDimKey.Caption = "المفتاح"
        colDimKey.Visible = False
        colDimKey.Width = 60
        colDimKey.MinWidth = 50
        colDimKey.AppearanceHeader.Options.UseTextOptions = True
        colDimKey.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colDimKey.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colDimKey.AppearanceCell.Options.UseTextOptions = True
        colDimKey.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colDimKey.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center

        colDimName.Name = "colDimName"
        colDimName.FieldName = "DimName"
        colDimName.Caption = "المورد"
        colDimName.Visible = True
        colDimName.VisibleIndex = 0
        colDimName.Width = 220
        colDimName.MinWidth = 150
        colDimName.AppearanceHeader.Options.UseTextOptions = True
        colDimName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colDimName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colDimName.AppearanceCell.Options.UseTextOptions = True
        colDimName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colDimName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colDimName.Summary.Add(New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Count, "DimName", "العدد: {0}"))

        colQty.Name = "colQty"
        colQty.FieldName = "Qty"
        colQty.Caption = "الكمية"
        colQty.Visible = True
        colQty.VisibleIndex = 1
        colQty.Width = 90
        colQty.MinWidth = 80
        colQty.AppearanceHeader.Options.UseTextOptions = True
        colQty.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colQty.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colQty.AppearanceCell.Options.UseTextOptions = True
        colQty.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colQty.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colQty.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        colQty.DisplayFormat.FormatString = "n3"
        colQty.Summary.Add(New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "Qty", "{0:n3}"))

        colValue.Name = "colValue"
        colValue.FieldName = "Value"
        colValue.Caption = "القيمة"
        colValue.Visible = True
        colValue.VisibleIndex = 2
        colValue.Width = 110
        colValue.MinWidth = 95
        colValue.AppearanceHeader.Options.UseTextOptions = True
        colValue.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colValue.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colValue.AppearanceCell.Options.UseTextOptions = True
        colValue.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colValue.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colValue.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        colValue.DisplayFormat.FormatString = "n3"
        colValue.Summary.Add(New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "Value", "{0:n3}"))

        colAvgPrice.Name = "colAvgPrice"
        colAvgPrice.FieldName = "AvgPrice"
        colAvgPrice.Caption = "متوسط السعر"
        colAvgPrice.Visible = True
        colAvgPrice.VisibleIndex = 3
        colAvgPrice.Width = 95
        colAvgPrice.MinWidth = 85
        colAvgPrice.AppearanceHeader.Options.UseTextOptions = True
        colAvgPrice.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colAvgPrice.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colAvgPrice.AppearanceCell.Options.UseTextOptions = True
        colAvgPrice.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colAvgPrice.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colAvgPrice.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        colAvgPrice.DisplayFormat.FormatString = "n3"

        colReturnsValue.Name = "colReturnsValue"
        colReturnsValue.FieldName = "ReturnsValue"
        colReturnsValue.Caption = "المرتجعات"
        colReturnsValue.Visible = True
        colReturnsValue.VisibleIndex = 4
        colReturnsValue.Width = 95
        colReturnsValue.MinWidth = 85
        colReturnsValue.AppearanceHeader.Options.UseTextOptions = True
        colReturnsValue.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colReturnsValue.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colReturnsValue.AppearanceCell.Options.UseTextOptions = True
        colReturnsValue.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colReturnsValue.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colReturnsValue.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        colReturnsValue.DisplayFormat.FormatString = "n3"
        colReturnsValue.Summary.Add(New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "ReturnsValue", "{0:n3}"))

        colExpenses.Name = "colExpenses"
        colExpenses.FieldName = "Expenses"
        colExpenses.Caption = "المصاريف المحمّلة"
        colExpenses.Visible = True
        colExpenses.VisibleIndex = 5
        colExpenses.Width = 105
        colExpenses.MinWidth = 95
        colExpenses.AppearanceHeader.Options.UseTextOptions = True
        colExpenses.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colExpenses.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colExpenses.AppearanceCell.Options.UseTextOptions = True
        colExpenses.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colExpenses.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colExpenses.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        colExpenses.DisplayFormat.FormatString = "n3"
        colExpenses.Summary.Add(New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "Expenses", "{0:n3}"))

        colActualCost.Name = "colActualCost"
        colActualCost.FieldName = "ActualCost"
        colActualCost.Caption = "التكلفة الفعلية"
        colActualCost.Visible = True
        colActualCost.VisibleIndex = 6
        colActualCost.Width = 110
        colActualCost.MinWidth = 95
        colActualCost.AppearanceHeader.Options.UseTextOptions = True
        colActualCost.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colActualCost.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colActualCost.AppearanceCell.Options.UseTextOptions = True
        colActualCost.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colActualCost.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colActualCost.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        colActualCost.DisplayFormat.FormatString = "n3"
        colActualCost.Summary.Add(New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "ActualCost", "{0:n3}"))

        colInvoiceCount.Name = "colInvoiceCount"
        colInvoiceCount.FieldName = "InvoiceCount"
        colInvoiceCount.Caption = "الفواتير"
        colInvoiceCount.Visible = True
        colInvoiceCount.VisibleIndex = 7
        colInvoiceCount.Width = 70
        colInvoiceCount.MinWidth = 65
        colInvoiceCount.AppearanceHeader.Options.UseTextOptions = True
        colInvoiceCount.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colInvoiceCount.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colInvoiceCount.AppearanceCell.Options.UseTextOptions = True
        colInvoiceCount.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colInvoiceCount.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colInvoiceCount.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        colInvoiceCount.DisplayFormat.FormatString = "n0"
        colInvoiceCount.Summary.Add(New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "InvoiceCount", "{0:n0}"))

        colOrderCount.Name = "colOrderCount"
        colOrderCount.FieldName = "OrderCount"
        colOrderCount.Caption = "الأوامر"
        colOrderCount.Visible = True
        colOrderCount.VisibleIndex = 8
        colOrderCount.Width = 70
        colOrderCount.MinWidth = 65
        colOrderCount.AppearanceHeader.Options.UseTextOptions = True
        colOrderCount.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colOrderCount.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colOrderCount.AppearanceCell.Options.UseTextOptions = True
        colOrderCount.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colOrderCount.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colOrderCount.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        colOrderCount.DisplayFormat.FormatString = "n0"
        colOrderCount.Summary.Add(New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "OrderCount", "{0:n0}"))

        colVsLastPercent.Name = "colVsLastPercent"
        colVsLastPercent.FieldName = "VsLastPercent"
        colVsLastPercent.Caption = "عن آخر شراء %"
        colVsLastPercent.Visible = True
        colVsLastPercent.VisibleIndex = 9
        colVsLastPercent.Width = 100
        colVsLastPercent.MinWidth = 90
        colVsLastPercent.AppearanceHeader.Options.UseTextOptions = True
        colVsLastPercent.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colVsLastPercent.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colVsLastPercent.AppearanceCell.Options.UseTextOptions = True
        colVsLastPercent.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colVsLastPercent.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colVsLastPercent.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        colVsLastPercent.DisplayFormat.FormatString = "n2"

        colVsLastValue.Name = "colVsLastValue"
        colVsLastValue.FieldName = "VsLastValue"
        colVsLastValue.Caption = "فرق آخر شراء"
        colVsLastValue.Visible = False
        colVsLastValue.Width = 100
        colVsLastValue.MinWidth = 90
        colVsLastValue.AppearanceHeader.Options.UseTextOptions = True
        colVsLastValue.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colVsLastValue.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colVsLastValue.AppearanceCell.Options.UseTextOptions = True
        colVsLastValue.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colVsLastValue.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colVsLastValue.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        colVsLastValue.DisplayFormat.FormatString = "n3"
        colVsLastValue.Summary.Add(New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "VsLastValue", "{0:n3}"))

        colVsOrderValue.Name = "colVsOrderValue"
        colVsOrderValue.FieldName = "VsOrderValue"
        colVsOrderValue.Caption = "فرق عن الأمر"
        colVsOrderValue.Visible = True
        colVsOrderValue.VisibleIndex = 10
        colVsOrderValue.Width = 100
        colVsOrderValue.MinWidth = 90
        colVsOrderValue.AppearanceHeader.Options.UseTextOptions = True
        colVsOrderValue.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colVsOrderValue.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colVsOrderValue.AppearanceCell.Options.UseTextOptions = True
        colVsOrderValue.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colVsOrderValue.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colVsOrderValue.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        colVsOrderValue.DisplayFormat.FormatString = "n3"
        colVsOrderValue.Summary.Add(New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "VsOrderValue", "{0:n3}"))

        colVsOrderPercent.Name = "colVsOrderPercent"
        colVsOrderPercent.FieldName = "VsOrderPercent"
        colVsOrderPercent.Caption = "عن الأمر %"
        colVsOrderPercent.Visible = False
        colVsOrderPercent.Width = 100
        colVsOrderPercent.MinWidth = 90
        colVsOrderPercent.AppearanceHeader.Options.UseTextOptions = True
        colVsOrderPercent.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colVsOrderPercent.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colVsOrderPercent.AppearanceCell.Options.UseTextOptions = True
        colVsOrderPercent.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colVsOrderPercent.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colVsOrderPercent.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        colVsOrderPercent.DisplayFormat.FormatString = "n2"

        colVsCostPercent.Name = "colVsCostPercent"
        colVsCostPercent.FieldName = "VsCostPercent"
        colVsCostPercent.Caption = "عن متوسط التكلفة %"
        colVsCostPercent.Visible = True
        colVsCostPercent.VisibleIndex = 11
        colVsCostPercent.Width = 115
        colVsCostPercent.MinWidth = 100
        colVsCostPercent.AppearanceHeader.Options.UseTextOptions = True
        colVsCostPercent.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colVsCostPercent.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colVsCostPercent.AppearanceCell.Options.UseTextOptions = True
        colVsCostPercent.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colVsCostPercent.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colVsCostPercent.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        colVsCostPercent.DisplayFormat.FormatString = "n2"

        colVsCostValue.Name = "colVsCostValue"
        colVsCostValue.FieldName = "VsCostValue"
        colVsCostValue.Caption = "فرق متوسط التكلفة"
        colVsCostValue.Visible = False
        colVsCostValue.Width = 110
        colVsCostValue.MinWidth = 95
        colVsCostValue.AppearanceHeader.Options.UseTextOptions = True
        colVsCostValue.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colVsCostValue.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colVsCostValue.AppearanceCell.Options.UseTextOptions = True
        colVsCostValue.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colVsCostValue.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colVsCostValue.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        colVsCostValue.DisplayFormat.FormatString = "n3"
        colVsCostValue.Summary.Add(New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "VsCostValue", "{0:n3}"))

        colValueShare.Name = "colValueShare"
        colValueShare.FieldName = "ValueShare"
        colValueShare.Caption = "من الإجمالي %"
        colValueShare.Visible = True
        colValueShare.VisibleIndex = 12
        colValueShare.Width = 95
        colValueShare.MinWidth = 85
        colValueShare.AppearanceHeader.Options.UseTextOptions = True
        colValueShare.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colValueShare.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colValueShare.AppearanceCell.Options.UseTextOptions = True
        colValueShare.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colValueShare.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colValueShare.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        colValueShare.DisplayFormat.FormatString = "n2"

        View.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {colDimKey, colDimName, colQty, colValue, colAvgPrice, colReturnsValue, colExpenses, colActualCost, colInvoiceCount, colOrderCount, colVsLastPercent, colVsLastValue, colVsOrderValue, colVsOrderPercent, colVsCostPercent, colVsCostValue, colValueShare})

        GridGroup.Name = "GridGroup"
        GridGroup.Text = "نتيجة التحليل"
        GridGroup.Padding = New Padding(2)
        GridGroup.AppearanceCaption.Font = New Font("Segoe UI", 9.5F, FontStyle.Bold)
        GridGroup.AppearanceCaption.Options.UseFont = True
        GridGroup.Dock = DockStyle.Fill
        GridGroup.Controls.Add(Grid)

        FiltersGroup.Name = "FiltersGroup"
        FiltersGroup.Text = "خيارات التحليل"
        FiltersGroup.Padding = New Padding(2)
        FiltersGroup.AppearanceCaption.Font = New Font("Segoe UI", 9.5F, FontStyle.Bold)
        FiltersGroup.AppearanceCaption.Options.UseFont = True
        FiltersGroup.Dock = DockStyle.Top
        FiltersGroup.Height = 140

        Filters.Name = "Filters"
        Filters.Dock = DockStyle.Fill
        Filters.Padding = New Padding(8, 4, 8, 2)
        Filters.ColumnCount = 6
        Filters.RowCount = 3
        Filters.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 100F))
        Filters.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 33.3F))
        Filters.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 100F))
        Filters.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 33.3F))
        Filters.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 100F))
        Filters.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 33.4F))
        Filters.RowStyles.Add(New RowStyle(SizeType.Absolute, 34F))
        Filters.RowStyles.Add(New RowStyle(SizeType.Absolute, 34F))
        Filters.RowStyles.Add(New RowStyle(SizeType.Absolute, 34F))

        DimensionLabel.Name = "DimensionLabel"
        DimensionLabel.Text = "حسب :"
        DimensionLabel.Dock = DockStyle.Fill
        DimensionLabel.Margin = New Padding(3)
        DimensionLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        DimensionLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        DimensionLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        DimensionLabel.Appearance.Options.UseTextOptions = True

        DimensionEditor.Name = "DimensionEditor"
        DimensionEditor.Dock = DockStyle.Fill
        DimensionEditor.Margin = New Padding(3, 4, 3, 4)
        DimensionEditor.Properties.AutoHeight = False
        DimensionEditor.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        DimensionEditor.Properties.Appearance.Options.UseTextOptions = True
        DimensionEditor.Properties.Buttons.Clear()
        DimensionEditor.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        DimensionEditor.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        DimensionEditor.Properties.Items.Add("المورد")
        DimensionEditor.Properties.Items.Add("الصنف")
        DimensionEditor.Properties.Items.Add("الفئة")
        DimensionEditor.Properties.Items.Add("الشهر")
        DimensionEditor.Properties.Items.Add("الفرع")
        DimensionEditor.Properties.Items.Add("مركز التكلفة")
        DimensionEditor.Properties.Items.Add("المشروع")
        DimensionEditor.ToolTip = "البُعد الذي تُجمع عليه المشتريات"

        DateFromLabel.Name = "DateFromLabel"
        DateFromLabel.Text = "من تاريخ :"
        DateFromLabel.Dock = DockStyle.Fill
        DateFromLabel.Margin = New Padding(3)
        DateFromLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        DateFromLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        DateFromLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        DateFromLabel.Appearance.Options.UseTextOptions = True

        DateFrom.Name = "DateFrom"
        DateFrom.Dock = DockStyle.Fill
        DateFrom.Margin = New Padding(3, 4, 3, 4)
        DateFrom.Properties.AutoHeight = False
        DateFrom.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        DateFrom.Properties.Appearance.Options.UseTextOptions = True
        DateFrom.Properties.Buttons.Clear()
        DateFrom.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        DateFrom.Properties.CalendarTimeProperties.Buttons.Clear()
        DateFrom.Properties.CalendarTimeProperties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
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

        DateToLabel.Name = "DateToLabel"
        DateToLabel.Text = "إلى تاريخ :"
        DateToLabel.Dock = DockStyle.Fill
        DateToLabel.Margin = New Padding(3)
        DateToLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        DateToLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        DateToLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        DateToLabel.Appearance.Options.UseTextOptions = True

        DateTo.Name = "DateTo"
        DateTo.Dock = DockStyle.Fill
        DateTo.Margin = New Padding(3, 4, 3, 4)
        DateTo.Properties.AutoHeight = False
        DateTo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        DateTo.Properties.Appearance.Options.UseTextOptions = True
        DateTo.Properties.Buttons.Clear()
        DateTo.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        DateTo.Properties.CalendarTimeProperties.Buttons.Clear()
        DateTo.Properties.CalendarTimeProperties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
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

        SupplierNameLabel.Name = "SupplierNameLabel"
        SupplierNameLabel.Text = "المورد :"
        SupplierNameLabel.Dock = DockStyle.Fill
        SupplierNameLabel.Margin = New Padding(3)
        SupplierNameLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        SupplierNameLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        SupplierNameLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        SupplierNameLabel.Appearance.Options.UseTextOptions = True

        SupplierName.Name = "SupplierName"
        SupplierName.Dock = DockStyle.Fill
        SupplierName.Margin = New Padding(3, 4, 3, 4)
        SupplierName.Properties.AutoHeight = False
        SupplierName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        SupplierName.Properties.Appearance.Options.UseTextOptions = True
        SupplierName.Properties.Buttons.Clear()
        SupplierName.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        SupplierName.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Ellipsis))
        SupplierName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        SupplierName.ToolTip = "فارغ = كل الموردين"

        SupplierID.Name = "SupplierID"
        SupplierID.Visible = False
        SupplierID.TabStop = False
        SupplierID.Properties.ReadOnly = True

        ItemNameLabel.Name = "ItemNameLabel"
        ItemNameLabel.Text = "الصنف :"
        ItemNameLabel.Dock = DockStyle.Fill
        ItemNameLabel.Margin = New Padding(3)
        ItemNameLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        ItemNameLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ItemNameLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        ItemNameLabel.Appearance.Options.UseTextOptions = True

        ItemName.Name = "ItemName"
        ItemName.Dock = DockStyle.Fill
        ItemName.Margin = New Padding(3, 4, 3, 4)
        ItemName.Properties.AutoHeight = False
        ItemName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        ItemName.Properties.Appearance.Options.UseTextOptions = True
        ItemName.Properties.Buttons.Clear()
        ItemName.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        ItemName.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Ellipsis))
        ItemName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        ItemName.ToolTip = "فارغ = كل الأصناف"

        ItemID.Name = "ItemID"
        ItemID.Visible = False
        ItemID.TabStop = False
        ItemID.Properties.ReadOnly = True

        CategoryLabel.Name = "CategoryLabel"
        CategoryLabel.Text = "الفئة :"
        CategoryLabel.Dock = DockStyle.Fill
        CategoryLabel.Margin = New Padding(3)
        CategoryLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        CategoryLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        CategoryLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        CategoryLabel.Appearance.Options.UseTextOptions = True

        CategoryEditor.Name = "CategoryEditor"
        CategoryEditor.Dock = DockStyle.Fill
        CategoryEditor.Margin = New Padding(3, 4, 3, 4)
        CategoryEditor.Properties.AutoHeight = False
        CategoryEditor.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        CategoryEditor.Properties.Appearance.Options.UseTextOptions = True
        CategoryEditor.Properties.Buttons.Clear()
        CategoryEditor.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        CategoryEditor.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Ellipsis))
        CategoryEditor.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        CategoryEditor.Properties.ValueMember = "CategoryID"
        CategoryEditor.Properties.DisplayMember = "CategoryName"
        CategoryEditor.Properties.NullText = "كل الفئات"
        CategoryEditor.Properties.ShowHeader = False
        CategoryEditor.Properties.ShowFooter = False
        CategoryEditor.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("CategoryName", "كل الفئات"))
        CategoryEditor.ToolTip = "فئة الأصناف؛ فارغ = كل الفئات"

        ProjectNameLabel.Name = "ProjectNameLabel"
        ProjectNameLabel.Text = "المشروع :"
        ProjectNameLabel.Dock = DockStyle.Fill
        ProjectNameLabel.Margin = New Padding(3)
        ProjectNameLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        ProjectNameLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ProjectNameLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        ProjectNameLabel.Appearance.Options.UseTextOptions = True

        ProjectName.Name = "ProjectName"
        ProjectName.Dock = DockStyle.Fill
        ProjectName.Margin = New Padding(3, 4, 3, 4)
        ProjectName.Properties.AutoHeight = False
        ProjectName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        ProjectName.Properties.Appearance.Options.UseTextOptions = True
        ProjectName.Properties.Buttons.Clear()
        ProjectName.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        ProjectName.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Ellipsis))
        ProjectName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        ProjectName.ToolTip = "فارغ = كل المشاريع"

        ProjectID.Name = "ProjectID"
        ProjectID.Visible = False
        ProjectID.TabStop = False
        ProjectID.Properties.ReadOnly = True

        IncludeReturns.Name = "IncludeReturns"
        IncludeReturns.Size = New Size(220, 22)
        IncludeReturns.EditValue = True
        IncludeReturns.Properties.Caption = "خصم المردودات من المشتريات"
        IncludeReturns.ToolTip = "مردودات المشتريات تُطرح من الكمية والقيمة وتظهر في عمود «المرتجعات»"

        Filters.Controls.Add(DimensionLabel, 0, 0)
        Filters.Controls.Add(DimensionEditor, 1, 0)
        Filters.Controls.Add(DateFromLabel, 2, 0)
        Filters.Controls.Add(DateFrom, 3, 0)
        Filters.Controls.Add(DateToLabel, 4, 0)
        Filters.Controls.Add(DateTo, 5, 0)
        Filters.Controls.Add(SupplierNameLabel, 0, 1)
        Filters.Controls.Add(SupplierName, 1, 1)
        Filters.Controls.Add(ItemNameLabel, 2, 1)
        Filters.Controls.Add(ItemName, 3, 1)
        Filters.Controls.Add(CategoryLabel, 4, 1)
        Filters.Controls.Add(CategoryEditor, 5, 1)
        Filters.Controls.Add(ProjectNameLabel, 0, 2)
        Filters.Controls.Add(ProjectName, 1, 2)

        FiltersGroup.Controls.Add(Filters)
        FiltersGroup.Controls.Add(SupplierID)
        FiltersGroup.Controls.Add(ItemID)
        FiltersGroup.Controls.Add(ProjectID)
        FiltersGroup.Controls.Add(IncludeReturns)

        Body.Controls.Add(GridGroup)
        Body.Controls.Add(FiltersGroup)

        CommandPanel.Name = "CommandPanel"
        CommandPanel.Dock = DockStyle.Bottom
        CommandPanel.MinimumSize = New Size(0, 45)
        CommandPanel.MaximumSize = New Size(0, 45)
        CommandPanel.Size = New Size(1180, 45)

        BtnPrint.Name = "BtnPrint"
        BtnPrint.AccessibleName = "طباعة التحليل A4 (F12)"
        BtnPrint.ToolTip = "طباعة التحليل A4 (F12)"
        BtnPrint.Dock = DockStyle.Right
        BtnPrint.Size = New Size(51, 41)
        BtnPrint.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnPrint.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        BtnPrint.ImageOptions.SvgImage = CType(resources.GetObject("BtnPrint.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BtnPrint.ImageOptions.SvgImageSize = New Size(24, 24)
        BtnPrint.TabStop = False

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

        StatusLabel.Name = "StatusLabel"
        StatusLabel.Dock = DockStyle.Bottom
        StatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        StatusLabel.Height = 32
        StatusLabel.Padding = New Padding(10, 3, 10, 3)
        StatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        StatusLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        StatusLabel.Appearance.Options.UseTextOptions = True
        StatusLabel.Text = "اختر البُعد والفترة ثم «بحث». القيم بعملة الأساس وللوحدة الأساسية، قبل خصم رأس الفاتورة."

        Font = New Font("Segoe UI", 9.0F)
        AutoScaleDimensions = New SizeF(7.0F, 15.0F)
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
        Name = "FrmPurchaseAnalysis"
        RightToLeft = RightToLeft.Yes
        RightToLeftLayout = True
        StartPosition = FormStartPosition.CenterScreen
        Text = "المشتريات | تحليل المشتريات"
        Tag = "الفواتير"
        CType(View, ComponentModel.ISupportInitialize).EndInit()
        CType(Grid, ComponentModel.ISupportInitialize).EndInit()
        CType(DateTo.Properties.CalendarTimeProperties, ComponentModel.ISupportInitialize).EndInit()
        CType(DateFrom.Properties.CalendarTimeProperties, ComponentModel.ISupportInitialize).EndInit()
        CType(DimensionEditor.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(DateFrom.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(DateTo.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(SupplierName.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(SupplierID.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(ItemName.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(ItemID.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(CategoryEditor.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(ProjectName.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(ProjectID.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(IncludeReturns.Properties, ComponentModel.ISupportInitialize).EndInit()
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
        ReportLayoutDimensionEditor = New DevExpress.XtraLayout.LayoutControlItem()
        ReportLayoutDateFrom = New DevExpress.XtraLayout.LayoutControlItem()
        ReportLayoutDateTo = New DevExpress.XtraLayout.LayoutControlItem()
        ReportLayoutSupplierName = New DevExpress.XtraLayout.LayoutControlItem()
        ReportLayoutItemName = New DevExpress.XtraLayout.LayoutControlItem()
        ReportLayoutCategoryEditor = New DevExpress.XtraLayout.LayoutControlItem()
        ReportLayoutBranchName = New DevExpress.XtraLayout.LayoutControlItem()
        ReportLayoutProjectName = New DevExpress.XtraLayout.LayoutControlItem()
        ReportLayoutIncludeReturns = New DevExpress.XtraLayout.LayoutControlItem()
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
        CType(ReportLayoutDimensionEditor, ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutDateFrom, ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutDateTo, ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutSupplierName, ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutItemName, ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutCategoryEditor, ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutBranchName, ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutProjectName, ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutIncludeReturns, ComponentModel.ISupportInitialize).BeginInit()
        ReportFilterLayout.SuspendLayout()
        ReportDrawerLayout.SuspendLayout()
        ReportResultsHost.SuspendLayout()
        ReportFilterDrawer.SuspendLayout()
        ReportDrawerHeader.SuspendLayout()
        ReportDrawerViewport.SuspendLayout()
        CType(BranchName.Properties, ComponentModel.ISupportInitialize).BeginInit()
        BranchName.Name = "BranchName"
        BranchName.Margin = New Padding(3, 2, 3, 2)
        BranchName.RightToLeft = RightToLeft.Yes
        BranchName.Properties.Buttons.Clear()
        BranchName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Ellipsis)})
        BranchName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        BranchName.Size = New Size(158, 22)
        BranchName.ToolTip = "فلتر الفرع: فارغ = كل الفروع لمن يملك ذلك، وإلا فرع الجلسة"
        CType(BranchName.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(BranchID.Properties, ComponentModel.ISupportInitialize).BeginInit()
        BranchID.Name = "BranchID"
        BranchID.Margin = New Padding(3, 2, 3, 2)
        BranchID.RightToLeft = RightToLeft.Yes
        BranchID.Size = New Size(12, 22)
        BranchID.Visible = False
        BranchID.TabStop = False
        FiltersGroup.Controls.Add(BranchID)
        CType(BranchID.Properties, ComponentModel.ISupportInitialize).EndInit()
        ReportFilterLayout.Name = "ReportFilterLayout"
        ReportFilterLayout.Root = ReportFilterRoot
        ReportFilterLayout.OptionsFocus.EnableAutoTabOrder = False
        ReportFilterLayout.Dock = DockStyle.Top
        ReportFilterLayout.AutoSize = False
        ReportFilterLayout.Size = New Size(840, 82)
        ReportFilterLayout.RightToLeft = RightToLeft.Yes
        ReportFilterLayout.AllowCustomization = False
        ReportFilterRoot.Name = "ReportFilterRoot"
        ReportFilterRoot.TextVisible = False
        ReportFilterRoot.GroupBordersVisible = False
        ReportFilterRoot.Padding = New DevExpress.XtraLayout.Utils.Padding(12, 12, 4, 4)
        ReportFilterRoot.LayoutMode = DevExpress.XtraLayout.Utils.LayoutMode.Table
        ReportFilterRoot.OptionsTableLayoutGroup.ColumnDefinitions.AddRange(New DevExpress.XtraLayout.ColumnDefinition() {New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = SizeType.Percent, .Width = 100.0R}})
        ReportFilterRoot.OptionsTableLayoutGroup.RowDefinitions.AddRange(New DevExpress.XtraLayout.RowDefinition() {New DevExpress.XtraLayout.RowDefinition() With {.SizeType = SizeType.Absolute, .Height = 40.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = SizeType.Absolute, .Height = 22.0R}})
        ReportQuickFilters.Name = "ReportQuickFilters"
        ReportQuickFilters.Text = ""
        ReportQuickFilters.TextVisible = False
        ReportQuickFilters.GroupBordersVisible = False
        ReportQuickFilters.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        ReportQuickFilters.LayoutMode = DevExpress.XtraLayout.Utils.LayoutMode.Table
        ReportQuickFilters.OptionsTableLayoutGroup.ColumnDefinitions.AddRange(New DevExpress.XtraLayout.ColumnDefinition() {New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = SizeType.Percent, .Width = 33.3333R}, New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = SizeType.Percent, .Width = 33.3333R}, New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = SizeType.Percent, .Width = 33.3333R}, New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = SizeType.Absolute, .Width = 140.0R}})
        ReportQuickFilters.OptionsTableLayoutGroup.RowDefinitions.AddRange(New DevExpress.XtraLayout.RowDefinition() {New DevExpress.XtraLayout.RowDefinition() With {.SizeType = SizeType.Absolute, .Height = 34.0R}})
        ReportFilterLayout.Controls.Add(DimensionEditor)
        DimensionEditor.Dock = DockStyle.None
        DimensionEditor.Anchor = AnchorStyles.None
        DimensionEditor.TabIndex = 0
        DimensionEditor.TabStop = True
        ReportLayoutDimensionEditor.Name = "ReportLayoutDimensionEditor"
        ReportLayoutDimensionEditor.Control = DimensionEditor
        ReportLayoutDimensionEditor.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutDimensionEditor.Text = "حسب :"
        ReportLayoutDimensionEditor.TextLocation = DevExpress.Utils.Locations.Left
        ReportLayoutDimensionEditor.TextToControlDistance = 6
        ReportLayoutDimensionEditor.AppearanceItemCaption.Options.UseTextOptions = True
        ReportLayoutDimensionEditor.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        ReportLayoutDimensionEditor.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutDimensionEditor.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        ReportLayoutDimensionEditor.TextSize = New Size(68, 18)
        DimensionEditor.Properties.Appearance.Options.UseTextOptions = True
        DimensionEditor.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        DimensionEditor.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutDimensionEditor.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 24, 2, 2)
        ReportLayoutDimensionEditor.OptionsTableLayoutItem.RowIndex = 0
        ReportLayoutDimensionEditor.OptionsTableLayoutItem.ColumnIndex = 0
        DimensionEditor.Visible = True
        DimensionEditor.Properties.AutoHeight = True
        ReportFilterLayout.Controls.Add(DateFrom)
        DateFrom.Dock = DockStyle.None
        DateFrom.Anchor = AnchorStyles.None
        DateFrom.TabIndex = 1
        DateFrom.TabStop = True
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
        ReportLayoutDateFrom.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        ReportLayoutDateFrom.OptionsTableLayoutItem.RowIndex = 0
        ReportLayoutDateFrom.OptionsTableLayoutItem.ColumnIndex = 1
        DateFrom.Visible = True
        DateFrom.Properties.AutoHeight = True
        ReportFilterLayout.Controls.Add(DateTo)
        DateTo.Dock = DockStyle.None
        DateTo.Anchor = AnchorStyles.None
        DateTo.TabIndex = 2
        DateTo.TabStop = True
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
        ReportLayoutDateTo.OptionsTableLayoutItem.ColumnIndex = 2
        DateTo.Visible = True
        DateTo.Properties.AutoHeight = True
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
        BtnReportFilters.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        BtnReportFilters.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        BtnReportFilters.ImageOptions.ImageToTextIndent = 6
        ReportLayoutFilterButton.Name = "ReportLayoutFilterButton"
        ReportLayoutFilterButton.Control = BtnReportFilters
        ReportLayoutFilterButton.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutFilterButton.TextVisible = False
        ReportLayoutFilterButton.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        ReportLayoutFilterButton.OptionsTableLayoutItem.RowIndex = 0
        ReportLayoutFilterButton.OptionsTableLayoutItem.ColumnIndex = 3
        ReportQuickFilters.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {ReportLayoutDimensionEditor, ReportLayoutDateFrom, ReportLayoutDateTo, ReportLayoutFilterButton})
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
        ReportLayoutSummary.Name = "ReportLayoutSummary"
        ReportLayoutSummary.Control = ReportAdvancedSummary
        ReportLayoutSummary.TextVisible = False
        ReportLayoutSummary.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 24, 0, 0)
        ReportLayoutSummary.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        ReportLayoutSummary.MinSize = New Size(80, 22)
        ReportLayoutSummary.MaxSize = New Size(0, 22)
        ReportLayoutSummary.OptionsTableLayoutItem.RowIndex = 1
        ReportFilterRoot.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {ReportQuickFilters, ReportLayoutSummary})
        ReportPrimaryFilters.Name = "ReportPrimaryFilters"
        ReportPrimaryFilters.Text = "نطاق التحليل"
        ReportPrimaryFilters.TextVisible = True
        ReportPrimaryFilters.GroupBordersVisible = True
        ReportPrimaryFilters.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        ReportPrimaryFilters.LayoutMode = DevExpress.XtraLayout.Utils.LayoutMode.Table
        ReportPrimaryFilters.OptionsTableLayoutGroup.ColumnDefinitions.AddRange(New DevExpress.XtraLayout.ColumnDefinition() {New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = SizeType.Percent, .Width = 100.0R}})
        ReportPrimaryFilters.OptionsTableLayoutGroup.RowDefinitions.AddRange(New DevExpress.XtraLayout.RowDefinition() {New DevExpress.XtraLayout.RowDefinition() With {.SizeType = SizeType.Absolute, .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = SizeType.Absolute, .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = SizeType.Absolute, .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = SizeType.Absolute, .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = SizeType.Absolute, .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = SizeType.Absolute, .Height = 34.0R}})
        ReportDrawerLayout.Controls.Add(SupplierName)
        SupplierName.Dock = DockStyle.None
        SupplierName.Anchor = AnchorStyles.None
        SupplierName.TabIndex = 0
        SupplierName.TabStop = True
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
        ReportDrawerLayout.Controls.Add(ItemName)
        ItemName.Dock = DockStyle.None
        ItemName.Anchor = AnchorStyles.None
        ItemName.TabIndex = 1
        ItemName.TabStop = True
        ReportLayoutItemName.Name = "ReportLayoutItemName"
        ReportLayoutItemName.Control = ItemName
        ReportLayoutItemName.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutItemName.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        ReportLayoutItemName.MinSize = New Size(80, 34)
        ReportLayoutItemName.MaxSize = New Size(0, 34)
        ReportLayoutItemName.Text = "الصنف :"
        ReportLayoutItemName.TextLocation = DevExpress.Utils.Locations.Left
        ReportLayoutItemName.TextToControlDistance = 6
        ReportLayoutItemName.AppearanceItemCaption.Options.UseTextOptions = True
        ReportLayoutItemName.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        ReportLayoutItemName.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutItemName.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        ReportLayoutItemName.TextSize = New Size(88, 18)
        ItemName.Properties.Appearance.Options.UseTextOptions = True
        ItemName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        ItemName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutItemName.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        ReportLayoutItemName.OptionsTableLayoutItem.RowIndex = 1
        ReportLayoutItemName.OptionsTableLayoutItem.ColumnIndex = 0
        ItemName.Visible = True
        ItemName.Properties.AutoHeight = True
        ReportDrawerLayout.Controls.Add(CategoryEditor)
        CategoryEditor.Dock = DockStyle.None
        CategoryEditor.Anchor = AnchorStyles.None
        CategoryEditor.TabIndex = 2
        CategoryEditor.TabStop = True
        ReportLayoutCategoryEditor.Name = "ReportLayoutCategoryEditor"
        ReportLayoutCategoryEditor.Control = CategoryEditor
        ReportLayoutCategoryEditor.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutCategoryEditor.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        ReportLayoutCategoryEditor.MinSize = New Size(80, 34)
        ReportLayoutCategoryEditor.MaxSize = New Size(0, 34)
        ReportLayoutCategoryEditor.Text = "الفئة :"
        ReportLayoutCategoryEditor.TextLocation = DevExpress.Utils.Locations.Left
        ReportLayoutCategoryEditor.TextToControlDistance = 6
        ReportLayoutCategoryEditor.AppearanceItemCaption.Options.UseTextOptions = True
        ReportLayoutCategoryEditor.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        ReportLayoutCategoryEditor.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutCategoryEditor.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        ReportLayoutCategoryEditor.TextSize = New Size(88, 18)
        CategoryEditor.Properties.Appearance.Options.UseTextOptions = True
        CategoryEditor.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        CategoryEditor.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutCategoryEditor.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        ReportLayoutCategoryEditor.OptionsTableLayoutItem.RowIndex = 2
        ReportLayoutCategoryEditor.OptionsTableLayoutItem.ColumnIndex = 0
        CategoryEditor.Visible = True
        CategoryEditor.Properties.AutoHeight = True
        ReportDrawerLayout.Controls.Add(BranchName)
        BranchName.Dock = DockStyle.None
        BranchName.Anchor = AnchorStyles.None
        BranchName.TabIndex = 3
        BranchName.TabStop = True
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
        ReportLayoutBranchName.OptionsTableLayoutItem.RowIndex = 3
        ReportLayoutBranchName.OptionsTableLayoutItem.ColumnIndex = 0
        ReportLayoutBranchName.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Never
        BranchName.ToolTip = "الفرع"
        BranchName.Visible = True
        BranchName.Properties.AutoHeight = True
        ReportDrawerLayout.Controls.Add(ProjectName)
        ProjectName.Dock = DockStyle.None
        ProjectName.Anchor = AnchorStyles.None
        ProjectName.TabIndex = 4
        ProjectName.TabStop = True
        ReportLayoutProjectName.Name = "ReportLayoutProjectName"
        ReportLayoutProjectName.Control = ProjectName
        ReportLayoutProjectName.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutProjectName.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        ReportLayoutProjectName.MinSize = New Size(80, 34)
        ReportLayoutProjectName.MaxSize = New Size(0, 34)
        ReportLayoutProjectName.Text = "المشروع :"
        ReportLayoutProjectName.TextLocation = DevExpress.Utils.Locations.Left
        ReportLayoutProjectName.TextToControlDistance = 6
        ReportLayoutProjectName.AppearanceItemCaption.Options.UseTextOptions = True
        ReportLayoutProjectName.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        ReportLayoutProjectName.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutProjectName.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        ReportLayoutProjectName.TextSize = New Size(88, 18)
        ProjectName.Properties.Appearance.Options.UseTextOptions = True
        ProjectName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        ProjectName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutProjectName.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        ReportLayoutProjectName.OptionsTableLayoutItem.RowIndex = 4
        ReportLayoutProjectName.OptionsTableLayoutItem.ColumnIndex = 0
        ReportLayoutProjectName.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Never
        ProjectName.Visible = True
        ProjectName.Properties.AutoHeight = True
        ReportDrawerLayout.Controls.Add(IncludeReturns)
        IncludeReturns.Dock = DockStyle.None
        IncludeReturns.Anchor = AnchorStyles.None
        IncludeReturns.TabIndex = 5
        IncludeReturns.TabStop = True
        ReportLayoutIncludeReturns.Name = "ReportLayoutIncludeReturns"
        ReportLayoutIncludeReturns.Control = IncludeReturns
        ReportLayoutIncludeReturns.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutIncludeReturns.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        ReportLayoutIncludeReturns.MinSize = New Size(80, 34)
        ReportLayoutIncludeReturns.MaxSize = New Size(0, 34)
        ReportLayoutIncludeReturns.Text = "خصم المردودات من المشتريات"
        ReportLayoutIncludeReturns.TextLocation = DevExpress.Utils.Locations.Left
        ReportLayoutIncludeReturns.TextVisible = False
        IncludeReturns.RightToLeft = RightToLeft.Yes
        IncludeReturns.Properties.Caption = "خصم المردودات من المشتريات"
        IncludeReturns.Properties.GlyphAlignment = DevExpress.Utils.HorzAlignment.Near
        IncludeReturns.Properties.ContentAlignment = DevExpress.Utils.HorzAlignment.Near
        IncludeReturns.Properties.AutoWidth = False
        ReportLayoutIncludeReturns.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        ReportLayoutIncludeReturns.OptionsTableLayoutItem.RowIndex = 5
        ReportLayoutIncludeReturns.OptionsTableLayoutItem.ColumnIndex = 0
        ReportPrimaryFilters.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {ReportLayoutSupplierName, ReportLayoutItemName, ReportLayoutCategoryEditor, ReportLayoutBranchName, ReportLayoutProjectName, ReportLayoutIncludeReturns})
        ReportDrawerSpace.Name = "ReportDrawerSpace"
        ReportDrawerSpace.AllowHotTrack = False
        ReportDrawerSpace.Size = New Size(360, 10)
        ReportDrawerRoot.Name = "ReportDrawerRoot"
        ReportDrawerRoot.Text = ""
        ReportDrawerRoot.TextVisible = False
        ReportDrawerRoot.GroupBordersVisible = False
        ReportDrawerRoot.Padding = New DevExpress.XtraLayout.Utils.Padding(12, 12, 4, 4)
        ReportDrawerRoot.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {ReportPrimaryFilters, ReportDrawerSpace})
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
        ReportDrawerViewport.Name = "ReportDrawerViewport"
        ReportDrawerViewport.AutoScroll = True
        ReportDrawerViewport.RightToLeft = RightToLeft.No
        ReportDrawerViewport.Dock = DockStyle.Fill
        ReportDrawerViewport.Size = New Size(368, 337)
        ReportDrawerViewport.Controls.Add(ReportDrawerLayout)
        ReportDrawerTitle.Name = "ReportDrawerTitle"
        ReportDrawerTitle.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Default
        ReportDrawerTitle.Appearance.Font = New Font("Segoe UI", 10.0F, FontStyle.Bold)
        ReportDrawerTitle.Appearance.Options.UseFont = True
        ReportDrawerTitle.Anchor = AnchorStyles.Right
        ReportDrawerTitle.Margin = New Padding(0)
        ReportDrawerTitle.Padding = New Padding(0)
        ReportDrawerTitle.Text = "فلاتر التقرير"
        ReportDrawerTitle.Appearance.Options.UseTextOptions = True
        ReportDrawerTitle.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        ReportDrawerTitle.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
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
        ReportDrawerHeaderLayout.Name = "ReportDrawerHeaderLayout"
        ReportDrawerHeaderLayout.Dock = DockStyle.Fill
        ReportDrawerHeaderLayout.RightToLeft = RightToLeft.Yes
        ReportDrawerHeaderLayout.Padding = New Padding(8, 0, 8, 0)
        ReportDrawerHeaderLayout.Margin = New Padding(0)
        ReportDrawerHeaderLayout.ColumnCount = 3
        ReportDrawerHeaderLayout.RowCount = 1
        ReportDrawerHeaderLayout.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        ReportDrawerHeaderLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 34.0F))
        ReportDrawerHeaderLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0F))
        ReportDrawerHeaderLayout.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))
        ReportDrawerHeaderLayout.Controls.Add(ReportDrawerTitle, 0, 0)
        ReportDrawerHeaderLayout.Controls.Add(BtnPinReportFilters, 1, 0)
        ReportDrawerHeader.Name = "ReportDrawerHeader"
        ReportDrawerHeader.RightToLeft = RightToLeft.Yes
        ReportDrawerHeader.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        ReportDrawerHeader.Dock = DockStyle.Top
        ReportDrawerHeader.Size = New Size(368, 32)
        ReportDrawerHeader.Controls.Add(ReportDrawerHeaderLayout)
        ReportFilterDrawer.Name = "ReportFilterDrawer"
        ReportFilterDrawer.RightToLeft = RightToLeft.Yes
        ReportFilterDrawer.Dock = DockStyle.Left
        ReportFilterDrawer.Size = New Size(384, 384)
        ReportFilterDrawer.Padding = New Padding(8, 8, 8, 8)
        ReportFilterDrawer.Visible = False
        ReportFilterDrawer.Controls.Add(ReportDrawerViewport)
        ReportFilterDrawer.Controls.Add(ReportDrawerHeader)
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
        CommandPanel.Dock = DockStyle.Bottom
        CommandPanel.MinimumSize = New Size(0, 45)
        CommandPanel.MaximumSize = New Size(0, 45)
        CommandPanel.Height = 45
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
        Body.Visible = False
        Body.Dock = DockStyle.None
        Body.Size = New Size(1, 1)
        HeaderLabel.Visible = False
        HeaderLabel.Dock = DockStyle.None
        HeaderLabel.Size = New Size(1, 1)
        DescriptionLabel.Visible = False
        DescriptionLabel.Dock = DockStyle.None
        DescriptionLabel.Size = New Size(1, 1)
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
        colDimKey.MinWidth = 90
        colQty.MinWidth = 90
        colReturnsValue.MinWidth = 90
        colInvoiceCount.MinWidth = 70
        colOrderCount.MinWidth = 70
        colValueShare.MinWidth = 90
        Controls.Add(ReportFilterLayout)
        Controls.Add(ReportResultsHost)
        Controls.SetChildIndex(ReportFilterLayout, 1)
        Controls.SetChildIndex(ReportResultsHost, 0)
        CommandPanel.SendToBack()
        IconOptions.Image = My.Resources.Resources.OS_png
        Font = New Font("Segoe UI", 9.0F)
        RightToLeft = RightToLeft.Yes
        RightToLeftLayout = True
        KeyPreview = True
        MinimumSize = New Size(640, 400)
        ClientSize = New Size(840, 540)
        CType(ReportLayoutIncludeReturns, ComponentModel.ISupportInitialize).EndInit()
        CType(ReportLayoutProjectName, ComponentModel.ISupportInitialize).EndInit()
        CType(ReportLayoutBranchName, ComponentModel.ISupportInitialize).EndInit()
        CType(ReportLayoutCategoryEditor, ComponentModel.ISupportInitialize).EndInit()
        CType(ReportLayoutItemName, ComponentModel.ISupportInitialize).EndInit()
        CType(ReportLayoutSupplierName, ComponentModel.ISupportInitialize).EndInit()
        CType(ReportLayoutDateTo, ComponentModel.ISupportInitialize).EndInit()
        CType(ReportLayoutDateFrom, ComponentModel.ISupportInitialize).EndInit()
        CType(ReportLayoutDimensionEditor, ComponentModel.ISupportInitialize).EndInit()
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
