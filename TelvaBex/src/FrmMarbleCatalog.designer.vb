Partial Class FrmMarbleCatalog
    Inherits DevExpress.XtraEditors.XtraForm

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmMarbleCatalog))
        Me.components = New System.ComponentModel.Container()
        Me.UnitIcons = New DevExpress.Utils.SvgImageCollection(Me.components)
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.CatalogSplit = New DevExpress.XtraEditors.SplitContainerControl()
        Me.GroupServices = New DevExpress.XtraEditors.GroupControl()
        Me.GridControlServices = New DevExpress.XtraGrid.GridControl()
        Me.GridViewServices = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colServiceID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colServiceName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSalesUnit = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSellingPrice = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCategory = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colServiceEnabled = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colAddedAt = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ServiceNameRepository = New DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit()
        Me.ServiceNameTextRepository = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        Me.UnitRepository = New DevExpress.XtraEditors.Repository.RepositoryItemImageComboBox()
        Me.PriceRepository = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        Me.CategoryRepository = New DevExpress.XtraEditors.Repository.RepositoryItemComboBox()
        Me.ServiceEnabledRepository = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit()
        Me.GroupRates = New DevExpress.XtraEditors.GroupControl()
        Me.GridControlRates = New DevExpress.XtraGrid.GridControl()
        Me.GridViewRates = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colRateServiceID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTechnicianName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colRateText = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colWageUnit = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colRateEnabled = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.TechnicianLookup = New DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit()
        Me.TechnicianReadOnlyLookup = New DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit()
        Me.RateTextRepository = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        Me.WageUnitRepository = New DevExpress.XtraEditors.Repository.RepositoryItemImageComboBox()
        Me.RateEnabledRepository = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit()
        Me.GroupCopy = New DevExpress.XtraEditors.GroupControl()
        Me.GridControlCopy = New DevExpress.XtraGrid.GridControl()
        Me.GridViewCopy = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colCopyServiceID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCopyService = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCopyCount = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.CopyButtons = New System.Windows.Forms.FlowLayoutPanel()
        Me.BtnCopyDo = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnCopyCancel = New DevExpress.XtraEditors.SimpleButton()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Commands = New System.Windows.Forms.FlowLayoutPanel()
        Me.BtnSave = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnNewService = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnNewRate = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnDelete = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnCopyRates = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnRefresh = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnClose = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.UnitIcons, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CatalogSplit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupServices, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridControlServices, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridViewServices, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ServiceNameRepository, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ServiceNameTextRepository, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UnitRepository, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PriceRepository, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CategoryRepository, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ServiceEnabledRepository, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupRates, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridControlRates, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridViewRates, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TechnicianLookup, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TechnicianReadOnlyLookup, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RateTextRepository, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.WageUnitRepository, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RateEnabledRepository, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupCopy, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridControlCopy, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridViewCopy, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CatalogSplit.Panel1.SuspendLayout()
        Me.CatalogSplit.Panel2.SuspendLayout()
        Me.CatalogSplit.SuspendLayout()
        Me.GroupServices.SuspendLayout()
        Me.GroupRates.SuspendLayout()
        Me.GroupCopy.SuspendLayout()
        Me.CopyButtons.SuspendLayout()
        Me.Commands.SuspendLayout()
        Me.SuspendLayout()
        'UnitIcons
        Me.UnitIcons.ImageSize = New System.Drawing.Size(16, 16)
        Me.UnitIcons.Add("linear", CType(resources.GetObject("UnitIcon.linear"), DevExpress.Utils.Svg.SvgImage))
        Me.UnitIcons.Add("area", CType(resources.GetObject("UnitIcon.area"), DevExpress.Utils.Svg.SvgImage))
        Me.UnitIcons.Add("piece", CType(resources.GetObject("UnitIcon.piece"), DevExpress.Utils.Svg.SvgImage))
        Me.UnitIcons.Add("operation", CType(resources.GetObject("UnitIcon.operation"), DevExpress.Utils.Svg.SvgImage))
        'HeaderLabel
        Me.HeaderLabel.Name = "HeaderLabel"
        Me.HeaderLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.HeaderLabel.Height = 34
        Me.HeaderLabel.Padding = New System.Windows.Forms.Padding(10, 6, 10, 0)
        Me.HeaderLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.HeaderLabel.Appearance.Options.UseFont = True
        Me.HeaderLabel.Appearance.Options.UseTextOptions = True
        Me.HeaderLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.HeaderLabel.Text = "تعريف المصنعيات وفنييها"
        'DescriptionLabel
        Me.DescriptionLabel.Name = "DescriptionLabel"
        Me.DescriptionLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.DescriptionLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.DescriptionLabel.Height = 26
        Me.DescriptionLabel.Padding = New System.Windows.Forms.Padding(10, 0, 10, 4)
        Me.DescriptionLabel.Appearance.Options.UseTextOptions = True
        Me.DescriptionLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.DescriptionLabel.Text = "اختر المصنعية من اليمين فتظهر فنيوها على اليسار. عدّل في الخانات مباشرة؛ يُحفظ " &
    "السطر عند مغادرته."
        'CatalogSplit
        Me.CatalogSplit.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.CatalogSplit.Appearance.Options.UseFont = True
        Me.CatalogSplit.Name = "CatalogSplit"
        Me.CatalogSplit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CatalogSplit.FixedPanel = DevExpress.XtraEditors.SplitFixedPanel.Panel1
        Me.CatalogSplit.SplitterPosition = 590
        Me.CatalogSplit.Panel1.Controls.Add(Me.GroupServices)
        Me.CatalogSplit.Panel2.Controls.Add(Me.GroupRates)
        'GroupServices
        Me.GroupServices.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.GroupServices.Appearance.Options.UseFont = True
        Me.GroupServices.AppearanceCaption.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.GroupServices.AppearanceCaption.Options.UseFont = True
        Me.GroupServices.Name = "GroupServices"
        Me.GroupServices.Text = "المصنعيات"
        Me.GroupServices.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupServices.Controls.Add(Me.GridControlServices)
        'GridControlServices
        Me.GridControlServices.Name = "GridControlServices"
        Me.GridControlServices.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControlServices.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.ServiceNameRepository, Me.ServiceNameTextRepository, Me.UnitRepository, Me.PriceRepository, Me.CategoryRepository, Me.ServiceEnabledRepository})
        'ServiceNameRepository
        Me.ServiceNameRepository.Name = "ServiceNameRepository"
        Me.ServiceNameRepository.AutoHeight = False
        Me.ServiceNameRepository.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.ServiceNameRepository.NullText = ""
        Me.ServiceNameRepository.Buttons.Clear()
        Me.ServiceNameRepository.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Ellipsis))
        Me.ServiceNameRepository.Appearance.Options.UseTextOptions = True
        Me.ServiceNameRepository.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        'ServiceNameTextRepository
        Me.ServiceNameTextRepository.Name = "ServiceNameTextRepository"
        Me.ServiceNameTextRepository.AutoHeight = False
        Me.ServiceNameTextRepository.ReadOnly = True
        Me.ServiceNameTextRepository.Appearance.Options.UseTextOptions = True
        Me.ServiceNameTextRepository.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        'UnitRepository
        Me.UnitRepository.Name = "UnitRepository"
        Me.UnitRepository.AutoHeight = False
        Me.UnitRepository.SmallImages = Me.UnitIcons
        Me.UnitRepository.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.UnitRepository.NullText = ""
        Me.UnitRepository.Buttons.Clear()
        Me.UnitRepository.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.UnitRepository.Items.AddRange(New DevExpress.XtraEditors.Controls.ImageComboBoxItem() {New DevExpress.XtraEditors.Controls.ImageComboBoxItem("متر طولي", 0, 0), New DevExpress.XtraEditors.Controls.ImageComboBoxItem("م²", 1, 1), New DevExpress.XtraEditors.Controls.ImageComboBoxItem("قطعة", 2, 2), New DevExpress.XtraEditors.Controls.ImageComboBoxItem("عملية", 3, 3)})
        'PriceRepository
        Me.PriceRepository.Name = "PriceRepository"
        Me.PriceRepository.AutoHeight = False
        Me.PriceRepository.MaxLength = 18
        Me.PriceRepository.Appearance.Options.UseTextOptions = True
        Me.PriceRepository.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        'CategoryRepository
        Me.CategoryRepository.Name = "CategoryRepository"
        Me.CategoryRepository.AutoHeight = False
        Me.CategoryRepository.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard
        Me.CategoryRepository.MaxLength = 40
        Me.CategoryRepository.NullText = ""
        Me.CategoryRepository.Buttons.Clear()
        Me.CategoryRepository.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.CategoryRepository.Items.AddRange(New Object() {"قص", "مصنعيات", "خارجي", "نقل", "تنزيل", "تركيب"})
        Me.CategoryRepository.Appearance.Options.UseTextOptions = True
        Me.CategoryRepository.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        'ServiceEnabledRepository
        Me.ServiceEnabledRepository.Name = "ServiceEnabledRepository"
        Me.ServiceEnabledRepository.AutoHeight = False
        Me.ServiceEnabledRepository.Caption = ""
        Me.ServiceEnabledRepository.GlyphAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ServiceEnabledRepository.Appearance.Options.UseTextOptions = True
        Me.ServiceEnabledRepository.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        'GridViewServices
        Me.GridViewServices.Appearance.Row.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.GridViewServices.Appearance.Row.Options.UseFont = True
        Me.GridViewServices.Appearance.HeaderPanel.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.GridViewServices.Appearance.HeaderPanel.Options.UseFont = True
        Me.GridViewServices.Appearance.FooterPanel.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.GridViewServices.Appearance.FooterPanel.Options.UseFont = True
        Me.GridViewServices.Appearance.GroupRow.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.GridViewServices.Appearance.GroupRow.Options.UseFont = True
        Me.GridViewServices.Appearance.GroupRow.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.GridViewServices.Appearance.GroupFooter.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.GridViewServices.Appearance.GroupFooter.Options.UseFont = True
        Me.GridViewServices.Appearance.GroupFooter.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.GridViewServices.Appearance.GroupPanel.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.GridViewServices.Appearance.GroupPanel.Options.UseFont = True
        Me.GridViewServices.Appearance.GroupPanel.Options.UseTextOptions = True
        Me.GridViewServices.Appearance.GroupPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewServices.Appearance.GroupPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewServices.Appearance.GroupPanel.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.GridViewServices.Appearance.GroupButton.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.GridViewServices.Appearance.GroupButton.Options.UseFont = True
        Me.GridViewServices.Appearance.GroupButton.Options.UseTextOptions = True
        Me.GridViewServices.Appearance.GroupButton.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewServices.Appearance.GroupButton.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewServices.Appearance.GroupButton.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.GridViewServices.Appearance.FilterPanel.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.GridViewServices.Appearance.FilterPanel.Options.UseFont = True
        Me.GridViewServices.Appearance.FilterPanel.Options.UseTextOptions = True
        Me.GridViewServices.Appearance.FilterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewServices.Appearance.FilterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewServices.Appearance.FilterPanel.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.GridViewServices.Appearance.FocusedRow.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.GridViewServices.Appearance.FocusedRow.Options.UseFont = True
        Me.GridViewServices.Appearance.FocusedRow.Options.UseTextOptions = True
        Me.GridViewServices.Appearance.FocusedRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewServices.Appearance.FocusedRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewServices.Appearance.FocusedRow.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.GridViewServices.Appearance.SelectedRow.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.GridViewServices.Appearance.SelectedRow.Options.UseFont = True
        Me.GridViewServices.Appearance.SelectedRow.Options.UseTextOptions = True
        Me.GridViewServices.Appearance.SelectedRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewServices.Appearance.SelectedRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewServices.Appearance.SelectedRow.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.GridViewServices.RowHeight = 26
        Me.GridViewServices.ColumnPanelRowHeight = 26
        Me.GridViewServices.GroupRowHeight = 26
        Me.GridViewServices.OptionsView.ColumnHeaderAutoHeight = DevExpress.Utils.DefaultBoolean.False
        Me.GridViewServices.Appearance.Row.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.GridViewServices.Appearance.HeaderPanel.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.GridViewServices.Name = "GridViewServices"
        Me.GridControlServices.MainView = Me.GridViewServices
        Me.GridViewServices.GridControl = Me.GridControlServices
        Me.GridControlServices.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridViewServices})
        Me.GridViewServices.OptionsBehavior.Editable = True
        Me.GridViewServices.OptionsBehavior.AllowDeleteRows = DevExpress.Utils.DefaultBoolean.False
        Me.GridViewServices.OptionsNavigation.EnterMoveNextColumn = False
        Me.GridViewServices.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.GridViewServices.OptionsSelection.MultiSelect = False
        Me.GridViewServices.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.CellFocus
        Me.GridViewServices.OptionsView.ColumnAutoWidth = True
        Me.GridViewServices.HorzScrollVisibility = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Auto
        Me.GridViewServices.OptionsView.ShowGroupPanel = False
        Me.GridViewServices.OptionsView.ShowIndicator = False
        Me.GridViewServices.OptionsView.ShowAutoFilterRow = False
        Me.GridViewServices.OptionsView.ShowFooter = False
        Me.GridViewServices.OptionsCustomization.AllowGroup = False
        Me.GridViewServices.OptionsFind.AlwaysVisible = True
        Me.GridViewServices.OptionsFind.ShowCloseButton = False
        Me.GridViewServices.OptionsFind.ShowFindButton = False
        Me.GridViewServices.OptionsFind.ShowClearButton = False
        Me.GridViewServices.OptionsFind.FindNullPrompt = "بحث في المصنعيات..."
        Me.GridViewServices.OptionsFind.FindDelay = 300
        Me.GridViewServices.OptionsView.NewItemRowPosition = DevExpress.XtraGrid.Views.Grid.NewItemRowPosition.Top
        Me.GridViewServices.NewItemRowText = "انقر هنا لإضافة مصنعية"
        Me.GridViewServices.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.GridViewServices.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewServices.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewServices.Appearance.Row.Options.UseTextOptions = True
        Me.GridViewServices.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewServices.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewServices.Appearance.FooterPanel.Options.UseTextOptions = True
        Me.GridViewServices.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewServices.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewServices.Appearance.GroupRow.Options.UseTextOptions = True
        Me.GridViewServices.Appearance.GroupRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewServices.Appearance.GroupRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewServices.Appearance.GroupFooter.Options.UseTextOptions = True
        Me.GridViewServices.Appearance.GroupFooter.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewServices.Appearance.GroupFooter.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        'colServiceID
        Me.colServiceID.Name = "colServiceID"
        Me.colServiceID.FieldName = "ServiceItemID"
        Me.colServiceID.Caption = "الهوية"
        Me.colServiceID.Width = 40
        Me.colServiceID.MinWidth = 40
        Me.colServiceID.OptionsColumn.AllowEdit = False
        Me.colServiceID.OptionsColumn.ReadOnly = True
        Me.colServiceID.Visible = False
        Me.colServiceID.OptionsColumn.ShowInCustomizationForm = False
        Me.colServiceID.VisibleIndex = -1
        Me.colServiceID.AppearanceCell.Options.UseTextOptions = True
        Me.colServiceID.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colServiceID.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colServiceID.AppearanceHeader.Options.UseTextOptions = True
        Me.colServiceID.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colServiceID.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        'colServiceName
        Me.colServiceName.Name = "colServiceName"
        Me.colServiceName.FieldName = "ServiceName"
        Me.colServiceName.Caption = "المصنعية"
        Me.colServiceName.ColumnEdit = Me.ServiceNameRepository
        Me.colServiceName.Width = 200
        Me.colServiceName.MinWidth = 130
        Me.colServiceName.OptionsColumn.AllowEdit = True
        Me.colServiceName.OptionsColumn.ReadOnly = False
        Me.colServiceName.Visible = True
        Me.colServiceName.OptionsColumn.ShowInCustomizationForm = True
        Me.colServiceName.VisibleIndex = 0
        Me.colServiceName.AppearanceCell.Options.UseTextOptions = True
        Me.colServiceName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colServiceName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colServiceName.AppearanceHeader.Options.UseTextOptions = True
        Me.colServiceName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colServiceName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colServiceName.SortOrder = DevExpress.Data.ColumnSortOrder.Ascending
        Me.colServiceName.ToolTip = "صنف الخدمة؛ في السطر الجديد يفتح البحث (Enter) ويعرض أصناف الخدمات فقط"
        'colSalesUnit
        Me.colSalesUnit.Name = "colSalesUnit"
        Me.colSalesUnit.FieldName = "SalesUnit"
        Me.colSalesUnit.Caption = "الوحدة"
        Me.colSalesUnit.ColumnEdit = Me.UnitRepository
        Me.colSalesUnit.Width = 110
        Me.colSalesUnit.MinWidth = 90
        Me.colSalesUnit.OptionsColumn.AllowEdit = True
        Me.colSalesUnit.OptionsColumn.ReadOnly = False
        Me.colSalesUnit.Visible = True
        Me.colSalesUnit.OptionsColumn.ShowInCustomizationForm = True
        Me.colSalesUnit.VisibleIndex = 1
        Me.colSalesUnit.AppearanceCell.Options.UseTextOptions = True
        Me.colSalesUnit.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSalesUnit.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSalesUnit.AppearanceHeader.Options.UseTextOptions = True
        Me.colSalesUnit.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSalesUnit.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        'colSellingPrice
        Me.colSellingPrice.Name = "colSellingPrice"
        Me.colSellingPrice.FieldName = "SellingPrice"
        Me.colSellingPrice.Caption = "سعر الزبون"
        Me.colSellingPrice.ColumnEdit = Me.PriceRepository
        Me.colSellingPrice.Width = 100
        Me.colSellingPrice.MinWidth = 85
        Me.colSellingPrice.OptionsColumn.AllowEdit = True
        Me.colSellingPrice.OptionsColumn.ReadOnly = False
        Me.colSellingPrice.Visible = True
        Me.colSellingPrice.OptionsColumn.ShowInCustomizationForm = True
        Me.colSellingPrice.VisibleIndex = 2
        Me.colSellingPrice.AppearanceCell.Options.UseTextOptions = True
        Me.colSellingPrice.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSellingPrice.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSellingPrice.AppearanceHeader.Options.UseTextOptions = True
        Me.colSellingPrice.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSellingPrice.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSellingPrice.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colSellingPrice.DisplayFormat.FormatString = "n3"
        Me.colSellingPrice.ToolTip = "سعر بيع المصنعية للزبون؛ لا يُكتب في بطاقة الصنف إلا إذا غيّرته هنا"
        'colCategory
        Me.colCategory.Name = "colCategory"
        Me.colCategory.FieldName = "CategoryText"
        Me.colCategory.Caption = "التصنيف"
        Me.colCategory.ColumnEdit = Me.CategoryRepository
        Me.colCategory.Width = 110
        Me.colCategory.MinWidth = 90
        Me.colCategory.OptionsColumn.AllowEdit = True
        Me.colCategory.OptionsColumn.ReadOnly = False
        Me.colCategory.Visible = True
        Me.colCategory.OptionsColumn.ShowInCustomizationForm = True
        Me.colCategory.VisibleIndex = 3
        Me.colCategory.AppearanceCell.Options.UseTextOptions = True
        Me.colCategory.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCategory.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCategory.AppearanceHeader.Options.UseTextOptions = True
        Me.colCategory.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCategory.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCategory.ToolTip = "تصنيف المصنعية؛ اختر من القائمة أو اكتب تصنيفًا جديدًا. الرمادي = مستنتج من اسم " &
    "المصنعية."
        'colServiceEnabled
        Me.colServiceEnabled.Name = "colServiceEnabled"
        Me.colServiceEnabled.FieldName = "Enabled"
        Me.colServiceEnabled.Caption = "مفعّلة"
        Me.colServiceEnabled.ColumnEdit = Me.ServiceEnabledRepository
        Me.colServiceEnabled.Width = 80
        Me.colServiceEnabled.MinWidth = 70
        Me.colServiceEnabled.OptionsColumn.AllowEdit = True
        Me.colServiceEnabled.OptionsColumn.ReadOnly = False
        Me.colServiceEnabled.Visible = True
        Me.colServiceEnabled.OptionsColumn.ShowInCustomizationForm = True
        Me.colServiceEnabled.VisibleIndex = 4
        Me.colServiceEnabled.AppearanceCell.Options.UseTextOptions = True
        Me.colServiceEnabled.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colServiceEnabled.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colServiceEnabled.AppearanceHeader.Options.UseTextOptions = True
        Me.colServiceEnabled.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colServiceEnabled.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colServiceEnabled.ToolTip = "مصنعية مفعّلة تظهر في الفواتير الجديدة؛ الموقوفة لا تظهر ولا تتغير بها الفواتير ا" &
    "لسابقة"
        'colAddedAt
        Me.colAddedAt.Name = "colAddedAt"
        Me.colAddedAt.FieldName = "AddedAt"
        Me.colAddedAt.Caption = "أضيفت"
        Me.colAddedAt.Visible = False
        Me.colAddedAt.VisibleIndex = -1
        Me.colAddedAt.OptionsColumn.AllowEdit = False
        Me.colAddedAt.OptionsColumn.ReadOnly = True
        Me.colAddedAt.OptionsColumn.ShowInCustomizationForm = False
        Me.colAddedAt.AppearanceCell.Options.UseTextOptions = True
        Me.colAddedAt.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colAddedAt.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colAddedAt.AppearanceHeader.Options.UseTextOptions = True
        Me.colAddedAt.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colAddedAt.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colAddedAt.SortOrder = DevExpress.Data.ColumnSortOrder.Descending
        Me.colServiceName.SortIndex = 1
        Me.colAddedAt.SortIndex = 0
        Me.GridViewServices.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colServiceID, Me.colServiceName, Me.colSalesUnit, Me.colSellingPrice, Me.colCategory, Me.colServiceEnabled, Me.colAddedAt})
        'GroupRates
        Me.GroupRates.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.GroupRates.Appearance.Options.UseFont = True
        Me.GroupRates.AppearanceCaption.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.GroupRates.AppearanceCaption.Options.UseFont = True
        Me.GroupRates.Name = "GroupRates"
        Me.GroupRates.Text = "فنيو المصنعية"
        Me.GroupRates.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupRates.Controls.Add(Me.GridControlRates)
        'GridControlRates
        Me.GridControlRates.Name = "GridControlRates"
        Me.GridControlRates.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControlRates.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.TechnicianLookup, Me.TechnicianReadOnlyLookup, Me.RateTextRepository, Me.WageUnitRepository, Me.RateEnabledRepository})
        'TechnicianLookup
        Me.TechnicianLookup.Name = "TechnicianLookup"
        Me.TechnicianLookup.AutoHeight = False
        Me.TechnicianLookup.DisplayMember = "TechnicianName"
        Me.TechnicianLookup.ValueMember = "TechnicianTreeID"
        Me.TechnicianLookup.NullText = ""
        Me.TechnicianLookup.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard
        Me.TechnicianLookup.SearchMode = DevExpress.XtraEditors.Controls.SearchMode.AutoComplete
        Me.TechnicianLookup.ImmediatePopup = True
        Me.TechnicianLookup.ShowHeader = False
        Me.TechnicianLookup.DropDownRows = 8
        Me.TechnicianLookup.AllowNullInput = DevExpress.Utils.DefaultBoolean.False
        Me.TechnicianLookup.Buttons.Clear()
        Me.TechnicianLookup.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.TechnicianLookup.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Ellipsis))
        Me.TechnicianLookup.Buttons(1).ToolTip = "حساب آخر من دليل الحسابات"
        Me.TechnicianLookup.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("TechnicianName", "الفني", 200))
        Me.TechnicianLookup.Appearance.Options.UseTextOptions = True
        Me.TechnicianLookup.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        'TechnicianReadOnlyLookup
        Me.TechnicianReadOnlyLookup.Name = "TechnicianReadOnlyLookup"
        Me.TechnicianReadOnlyLookup.AutoHeight = False
        Me.TechnicianReadOnlyLookup.DisplayMember = "TechnicianName"
        Me.TechnicianReadOnlyLookup.ValueMember = "TechnicianTreeID"
        Me.TechnicianReadOnlyLookup.NullText = ""
        Me.TechnicianReadOnlyLookup.ReadOnly = True
        Me.TechnicianReadOnlyLookup.Buttons.Clear()
        Me.TechnicianReadOnlyLookup.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("TechnicianName", "الفني", 200))
        Me.TechnicianReadOnlyLookup.Appearance.Options.UseTextOptions = True
        Me.TechnicianReadOnlyLookup.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        'RateTextRepository
        Me.RateTextRepository.Name = "RateTextRepository"
        Me.RateTextRepository.AutoHeight = False
        Me.RateTextRepository.MaxLength = 20
        Me.RateTextRepository.Appearance.Options.UseTextOptions = True
        Me.RateTextRepository.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        'WageUnitRepository
        Me.WageUnitRepository.Name = "WageUnitRepository"
        Me.WageUnitRepository.AutoHeight = False
        Me.WageUnitRepository.SmallImages = Me.UnitIcons
        Me.WageUnitRepository.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.WageUnitRepository.NullText = ""
        Me.WageUnitRepository.Buttons.Clear()
        Me.WageUnitRepository.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.WageUnitRepository.Items.AddRange(New DevExpress.XtraEditors.Controls.ImageComboBoxItem() {New DevExpress.XtraEditors.Controls.ImageComboBoxItem("متر طولي", 0, 0), New DevExpress.XtraEditors.Controls.ImageComboBoxItem("م²", 1, 1), New DevExpress.XtraEditors.Controls.ImageComboBoxItem("قطعة", 2, 2), New DevExpress.XtraEditors.Controls.ImageComboBoxItem("عملية", 3, 3)})
        'RateEnabledRepository
        Me.RateEnabledRepository.Name = "RateEnabledRepository"
        Me.RateEnabledRepository.AutoHeight = False
        Me.RateEnabledRepository.Caption = ""
        Me.RateEnabledRepository.GlyphAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.RateEnabledRepository.Appearance.Options.UseTextOptions = True
        Me.RateEnabledRepository.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        'GridViewRates
        Me.GridViewRates.Appearance.Row.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.GridViewRates.Appearance.Row.Options.UseFont = True
        Me.GridViewRates.Appearance.HeaderPanel.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.GridViewRates.Appearance.HeaderPanel.Options.UseFont = True
        Me.GridViewRates.Appearance.FooterPanel.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.GridViewRates.Appearance.FooterPanel.Options.UseFont = True
        Me.GridViewRates.Appearance.GroupRow.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.GridViewRates.Appearance.GroupRow.Options.UseFont = True
        Me.GridViewRates.Appearance.GroupRow.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.GridViewRates.Appearance.GroupFooter.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.GridViewRates.Appearance.GroupFooter.Options.UseFont = True
        Me.GridViewRates.Appearance.GroupFooter.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.GridViewRates.Appearance.GroupPanel.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.GridViewRates.Appearance.GroupPanel.Options.UseFont = True
        Me.GridViewRates.Appearance.GroupPanel.Options.UseTextOptions = True
        Me.GridViewRates.Appearance.GroupPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewRates.Appearance.GroupPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewRates.Appearance.GroupPanel.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.GridViewRates.Appearance.GroupButton.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.GridViewRates.Appearance.GroupButton.Options.UseFont = True
        Me.GridViewRates.Appearance.GroupButton.Options.UseTextOptions = True
        Me.GridViewRates.Appearance.GroupButton.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewRates.Appearance.GroupButton.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewRates.Appearance.GroupButton.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.GridViewRates.Appearance.FilterPanel.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.GridViewRates.Appearance.FilterPanel.Options.UseFont = True
        Me.GridViewRates.Appearance.FilterPanel.Options.UseTextOptions = True
        Me.GridViewRates.Appearance.FilterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewRates.Appearance.FilterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewRates.Appearance.FilterPanel.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.GridViewRates.Appearance.FocusedRow.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.GridViewRates.Appearance.FocusedRow.Options.UseFont = True
        Me.GridViewRates.Appearance.FocusedRow.Options.UseTextOptions = True
        Me.GridViewRates.Appearance.FocusedRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewRates.Appearance.FocusedRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewRates.Appearance.FocusedRow.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.GridViewRates.Appearance.SelectedRow.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.GridViewRates.Appearance.SelectedRow.Options.UseFont = True
        Me.GridViewRates.Appearance.SelectedRow.Options.UseTextOptions = True
        Me.GridViewRates.Appearance.SelectedRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewRates.Appearance.SelectedRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewRates.Appearance.SelectedRow.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.GridViewRates.RowHeight = 26
        Me.GridViewRates.ColumnPanelRowHeight = 26
        Me.GridViewRates.GroupRowHeight = 26
        Me.GridViewRates.OptionsView.ColumnHeaderAutoHeight = DevExpress.Utils.DefaultBoolean.False
        Me.GridViewRates.Appearance.Row.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.GridViewRates.Appearance.HeaderPanel.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.GridViewRates.Name = "GridViewRates"
        Me.GridControlRates.MainView = Me.GridViewRates
        Me.GridViewRates.GridControl = Me.GridControlRates
        Me.GridControlRates.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridViewRates})
        Me.GridViewRates.OptionsBehavior.Editable = True
        Me.GridViewRates.OptionsBehavior.AllowDeleteRows = DevExpress.Utils.DefaultBoolean.False
        Me.GridViewRates.OptionsNavigation.EnterMoveNextColumn = False
        Me.GridViewRates.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.GridViewRates.OptionsSelection.MultiSelect = False
        Me.GridViewRates.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.CellFocus
        Me.GridViewRates.OptionsView.ColumnAutoWidth = True
        Me.GridViewRates.HorzScrollVisibility = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Auto
        Me.GridViewRates.OptionsView.ShowGroupPanel = False
        Me.GridViewRates.OptionsView.ShowIndicator = False
        Me.GridViewRates.OptionsView.ShowAutoFilterRow = False
        Me.GridViewRates.OptionsView.ShowFooter = False
        Me.GridViewRates.OptionsCustomization.AllowGroup = False
        Me.GridViewRates.OptionsFind.AlwaysVisible = True
        Me.GridViewRates.OptionsFind.ShowCloseButton = False
        Me.GridViewRates.OptionsFind.ShowFindButton = False
        Me.GridViewRates.OptionsFind.ShowClearButton = False
        Me.GridViewRates.OptionsFind.FindNullPrompt = "بحث في الفنيين..."
        Me.GridViewRates.OptionsFind.FindDelay = 300
        Me.GridViewRates.OptionsView.NewItemRowPosition = DevExpress.XtraGrid.Views.Grid.NewItemRowPosition.Top
        Me.GridViewRates.NewItemRowText = "انقر هنا لإضافة فني"
        Me.GridViewRates.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.GridViewRates.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewRates.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewRates.Appearance.Row.Options.UseTextOptions = True
        Me.GridViewRates.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewRates.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewRates.Appearance.FooterPanel.Options.UseTextOptions = True
        Me.GridViewRates.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewRates.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewRates.Appearance.GroupRow.Options.UseTextOptions = True
        Me.GridViewRates.Appearance.GroupRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewRates.Appearance.GroupRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewRates.Appearance.GroupFooter.Options.UseTextOptions = True
        Me.GridViewRates.Appearance.GroupFooter.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewRates.Appearance.GroupFooter.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        'colRateServiceID
        Me.colRateServiceID.Name = "colRateServiceID"
        Me.colRateServiceID.FieldName = "ServiceItemID"
        Me.colRateServiceID.Caption = "المصنعية"
        Me.colRateServiceID.Width = 40
        Me.colRateServiceID.MinWidth = 40
        Me.colRateServiceID.OptionsColumn.AllowEdit = False
        Me.colRateServiceID.OptionsColumn.ReadOnly = True
        Me.colRateServiceID.Visible = False
        Me.colRateServiceID.OptionsColumn.ShowInCustomizationForm = False
        Me.colRateServiceID.VisibleIndex = -1
        Me.colRateServiceID.AppearanceCell.Options.UseTextOptions = True
        Me.colRateServiceID.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colRateServiceID.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colRateServiceID.AppearanceHeader.Options.UseTextOptions = True
        Me.colRateServiceID.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colRateServiceID.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        'colTechnicianName
        Me.colTechnicianName.Name = "colTechnicianName"
        Me.colTechnicianName.FieldName = "TechnicianTreeID"
        Me.colTechnicianName.Caption = "الفني"
        Me.colTechnicianName.ColumnEdit = Me.TechnicianLookup
        Me.colTechnicianName.Width = 210
        Me.colTechnicianName.MinWidth = 140
        Me.colTechnicianName.OptionsColumn.AllowEdit = True
        Me.colTechnicianName.OptionsColumn.ReadOnly = False
        Me.colTechnicianName.Visible = True
        Me.colTechnicianName.OptionsColumn.ShowInCustomizationForm = True
        Me.colTechnicianName.VisibleIndex = 0
        Me.colTechnicianName.AppearanceCell.Options.UseTextOptions = True
        Me.colTechnicianName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTechnicianName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTechnicianName.AppearanceHeader.Options.UseTextOptions = True
        Me.colTechnicianName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTechnicianName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTechnicianName.ToolTip = "في السطر الجديد اكتب أول حروف اسم الفني ثم Enter؛ الزر الثاني يفتح دليل الحسابات" &
    " لحساب آخر"
        'colRateText
        Me.colRateText.Name = "colRateText"
        Me.colRateText.FieldName = "WageRateText"
        Me.colRateText.Caption = "تعريفة الأجر"
        Me.colRateText.ColumnEdit = Me.RateTextRepository
        Me.colRateText.Width = 120
        Me.colRateText.MinWidth = 90
        Me.colRateText.OptionsColumn.AllowEdit = True
        Me.colRateText.OptionsColumn.ReadOnly = False
        Me.colRateText.Visible = True
        Me.colRateText.OptionsColumn.ShowInCustomizationForm = True
        Me.colRateText.VisibleIndex = 1
        Me.colRateText.AppearanceCell.Options.UseTextOptions = True
        Me.colRateText.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colRateText.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colRateText.AppearanceHeader.Options.UseTextOptions = True
        Me.colRateText.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colRateText.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colRateText.ToolTip = "قيمة مثل 15، أو نسبة من صافي المصنعية مثل 10%"
        'colWageUnit
        Me.colWageUnit.Name = "colWageUnit"
        Me.colWageUnit.FieldName = "WageUnit"
        Me.colWageUnit.Caption = "وحدة الأجر"
        Me.colWageUnit.ColumnEdit = Me.WageUnitRepository
        Me.colWageUnit.Width = 120
        Me.colWageUnit.MinWidth = 95
        Me.colWageUnit.OptionsColumn.AllowEdit = True
        Me.colWageUnit.OptionsColumn.ReadOnly = False
        Me.colWageUnit.Visible = True
        Me.colWageUnit.OptionsColumn.ShowInCustomizationForm = True
        Me.colWageUnit.VisibleIndex = 2
        Me.colWageUnit.AppearanceCell.Options.UseTextOptions = True
        Me.colWageUnit.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colWageUnit.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colWageUnit.AppearanceHeader.Options.UseTextOptions = True
        Me.colWageUnit.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colWageUnit.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colWageUnit.ToolTip = "وحدة احتساب أجر القيمة؛ تختفي للنسبة"
        'colRateEnabled
        Me.colRateEnabled.Name = "colRateEnabled"
        Me.colRateEnabled.FieldName = "Enabled"
        Me.colRateEnabled.Caption = "مفعّل"
        Me.colRateEnabled.ColumnEdit = Me.RateEnabledRepository
        Me.colRateEnabled.Width = 80
        Me.colRateEnabled.MinWidth = 65
        Me.colRateEnabled.OptionsColumn.AllowEdit = True
        Me.colRateEnabled.OptionsColumn.ReadOnly = False
        Me.colRateEnabled.Visible = True
        Me.colRateEnabled.OptionsColumn.ShowInCustomizationForm = True
        Me.colRateEnabled.VisibleIndex = 3
        Me.colRateEnabled.AppearanceCell.Options.UseTextOptions = True
        Me.colRateEnabled.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colRateEnabled.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colRateEnabled.AppearanceHeader.Options.UseTextOptions = True
        Me.colRateEnabled.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colRateEnabled.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colRateEnabled.ToolTip = "أهلية الفني لهذه المصنعية"
        Me.GridViewRates.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colRateServiceID, Me.colTechnicianName, Me.colRateText, Me.colWageUnit, Me.colRateEnabled})
        'GroupCopy
        Me.GroupCopy.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.GroupCopy.Appearance.Options.UseFont = True
        Me.GroupCopy.AppearanceCaption.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.GroupCopy.AppearanceCaption.Options.UseFont = True
        Me.GroupCopy.Name = "GroupCopy"
        Me.GroupCopy.Text = "انسخ الفنيين من مصنعية أخرى"
        Me.GroupCopy.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GroupCopy.Height = 230
        Me.GroupCopy.Visible = False
        Me.GroupCopy.Controls.Add(Me.GridControlCopy)
        Me.GroupCopy.Controls.Add(Me.CopyButtons)
        'GridControlCopy
        Me.GridControlCopy.Name = "GridControlCopy"
        Me.GridControlCopy.Dock = System.Windows.Forms.DockStyle.Fill
        'GridViewCopy
        Me.GridViewCopy.Appearance.Row.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.GridViewCopy.Appearance.Row.Options.UseFont = True
        Me.GridViewCopy.Appearance.HeaderPanel.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.GridViewCopy.Appearance.HeaderPanel.Options.UseFont = True
        Me.GridViewCopy.Appearance.FooterPanel.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.GridViewCopy.Appearance.FooterPanel.Options.UseFont = True
        Me.GridViewCopy.Appearance.GroupRow.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.GridViewCopy.Appearance.GroupRow.Options.UseFont = True
        Me.GridViewCopy.Appearance.GroupRow.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.GridViewCopy.Appearance.GroupFooter.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.GridViewCopy.Appearance.GroupFooter.Options.UseFont = True
        Me.GridViewCopy.Appearance.GroupFooter.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.GridViewCopy.Appearance.GroupPanel.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.GridViewCopy.Appearance.GroupPanel.Options.UseFont = True
        Me.GridViewCopy.Appearance.GroupPanel.Options.UseTextOptions = True
        Me.GridViewCopy.Appearance.GroupPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewCopy.Appearance.GroupPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewCopy.Appearance.GroupPanel.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.GridViewCopy.Appearance.GroupButton.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.GridViewCopy.Appearance.GroupButton.Options.UseFont = True
        Me.GridViewCopy.Appearance.GroupButton.Options.UseTextOptions = True
        Me.GridViewCopy.Appearance.GroupButton.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewCopy.Appearance.GroupButton.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewCopy.Appearance.GroupButton.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.GridViewCopy.Appearance.FilterPanel.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.GridViewCopy.Appearance.FilterPanel.Options.UseFont = True
        Me.GridViewCopy.Appearance.FilterPanel.Options.UseTextOptions = True
        Me.GridViewCopy.Appearance.FilterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewCopy.Appearance.FilterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewCopy.Appearance.FilterPanel.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.GridViewCopy.Appearance.FocusedRow.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.GridViewCopy.Appearance.FocusedRow.Options.UseFont = True
        Me.GridViewCopy.Appearance.FocusedRow.Options.UseTextOptions = True
        Me.GridViewCopy.Appearance.FocusedRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewCopy.Appearance.FocusedRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewCopy.Appearance.FocusedRow.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.GridViewCopy.Appearance.SelectedRow.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.GridViewCopy.Appearance.SelectedRow.Options.UseFont = True
        Me.GridViewCopy.Appearance.SelectedRow.Options.UseTextOptions = True
        Me.GridViewCopy.Appearance.SelectedRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewCopy.Appearance.SelectedRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewCopy.Appearance.SelectedRow.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.GridViewCopy.RowHeight = 26
        Me.GridViewCopy.ColumnPanelRowHeight = 26
        Me.GridViewCopy.GroupRowHeight = 26
        Me.GridViewCopy.OptionsView.ColumnHeaderAutoHeight = DevExpress.Utils.DefaultBoolean.False
        Me.GridViewCopy.Appearance.Row.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.GridViewCopy.Appearance.HeaderPanel.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.GridViewCopy.Name = "GridViewCopy"
        Me.GridControlCopy.MainView = Me.GridViewCopy
        Me.GridViewCopy.GridControl = Me.GridControlCopy
        Me.GridControlCopy.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridViewCopy})
        Me.GridViewCopy.OptionsBehavior.Editable = False
        Me.GridViewCopy.OptionsBehavior.AllowDeleteRows = DevExpress.Utils.DefaultBoolean.False
        Me.GridViewCopy.OptionsNavigation.EnterMoveNextColumn = False
        Me.GridViewCopy.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.GridViewCopy.OptionsSelection.MultiSelect = False
        Me.GridViewCopy.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.CellFocus
        Me.GridViewCopy.OptionsView.ColumnAutoWidth = True
        Me.GridViewCopy.HorzScrollVisibility = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Auto
        Me.GridViewCopy.OptionsView.ShowGroupPanel = False
        Me.GridViewCopy.OptionsView.ShowIndicator = False
        Me.GridViewCopy.OptionsView.ShowAutoFilterRow = False
        Me.GridViewCopy.OptionsView.ShowFooter = False
        Me.GridViewCopy.OptionsCustomization.AllowGroup = False
        Me.GridViewCopy.OptionsFind.AlwaysVisible = True
        Me.GridViewCopy.OptionsFind.ShowCloseButton = False
        Me.GridViewCopy.OptionsFind.ShowFindButton = False
        Me.GridViewCopy.OptionsFind.ShowClearButton = False
        Me.GridViewCopy.OptionsFind.FindNullPrompt = "بحث في المصنعيات..."
        Me.GridViewCopy.OptionsFind.FindDelay = 300
        Me.GridViewCopy.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.GridViewCopy.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewCopy.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewCopy.Appearance.Row.Options.UseTextOptions = True
        Me.GridViewCopy.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewCopy.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewCopy.Appearance.FooterPanel.Options.UseTextOptions = True
        Me.GridViewCopy.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewCopy.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewCopy.Appearance.GroupRow.Options.UseTextOptions = True
        Me.GridViewCopy.Appearance.GroupRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewCopy.Appearance.GroupRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewCopy.Appearance.GroupFooter.Options.UseTextOptions = True
        Me.GridViewCopy.Appearance.GroupFooter.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewCopy.Appearance.GroupFooter.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        'colCopyServiceID
        Me.colCopyServiceID.Name = "colCopyServiceID"
        Me.colCopyServiceID.FieldName = "ServiceItemID"
        Me.colCopyServiceID.Caption = "الهوية"
        Me.colCopyServiceID.Width = 40
        Me.colCopyServiceID.MinWidth = 40
        Me.colCopyServiceID.OptionsColumn.AllowEdit = False
        Me.colCopyServiceID.OptionsColumn.ReadOnly = True
        Me.colCopyServiceID.Visible = False
        Me.colCopyServiceID.OptionsColumn.ShowInCustomizationForm = False
        Me.colCopyServiceID.VisibleIndex = -1
        Me.colCopyServiceID.AppearanceCell.Options.UseTextOptions = True
        Me.colCopyServiceID.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCopyServiceID.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCopyServiceID.AppearanceHeader.Options.UseTextOptions = True
        Me.colCopyServiceID.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCopyServiceID.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        'colCopyService
        Me.colCopyService.Name = "colCopyService"
        Me.colCopyService.FieldName = "ServiceName"
        Me.colCopyService.Caption = "المصنعية"
        Me.colCopyService.Width = 320
        Me.colCopyService.MinWidth = 150
        Me.colCopyService.OptionsColumn.AllowEdit = False
        Me.colCopyService.OptionsColumn.ReadOnly = True
        Me.colCopyService.Visible = True
        Me.colCopyService.OptionsColumn.ShowInCustomizationForm = True
        Me.colCopyService.VisibleIndex = 0
        Me.colCopyService.AppearanceCell.Options.UseTextOptions = True
        Me.colCopyService.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCopyService.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCopyService.AppearanceHeader.Options.UseTextOptions = True
        Me.colCopyService.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCopyService.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        'colCopyCount
        Me.colCopyCount.Name = "colCopyCount"
        Me.colCopyCount.FieldName = "TechnicianCount"
        Me.colCopyCount.Caption = "عدد الفنيين"
        Me.colCopyCount.Width = 110
        Me.colCopyCount.MinWidth = 90
        Me.colCopyCount.OptionsColumn.AllowEdit = False
        Me.colCopyCount.OptionsColumn.ReadOnly = True
        Me.colCopyCount.Visible = True
        Me.colCopyCount.OptionsColumn.ShowInCustomizationForm = True
        Me.colCopyCount.VisibleIndex = 1
        Me.colCopyCount.AppearanceCell.Options.UseTextOptions = True
        Me.colCopyCount.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCopyCount.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCopyCount.AppearanceHeader.Options.UseTextOptions = True
        Me.colCopyCount.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCopyCount.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewCopy.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colCopyServiceID, Me.colCopyService, Me.colCopyCount})
        'CopyButtons
        Me.CopyButtons.Name = "CopyButtons"
        Me.CopyButtons.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.CopyButtons.Height = 49
        Me.CopyButtons.Padding = New System.Windows.Forms.Padding(4)
        Me.CopyButtons.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.CopyButtons.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CopyButtons.WrapContents = False
        'BtnCopyDo
        Me.BtnCopyDo.Name = "BtnCopyDo"
        Me.BtnCopyDo.AccessibleName = "نسخ"
        Me.BtnCopyDo.Text = "نسخ"
        Me.BtnCopyDo.ToolTip = "نسخ فنيي المصنعية المحددة وأجورهم إلى المصنعية الحالية (يضيف الناقص فقط) — Enter"
        Me.BtnCopyDo.Size = New System.Drawing.Size(124, 41)
        Me.BtnCopyDo.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnCopyDo.TabIndex = 30
        Me.BtnCopyDo.TabStop = False
        Me.BtnCopyDo.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnCopyDo.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnCopyDo.Appearance.Options.UseFont = True
        Me.BtnCopyDo.ImageOptions.SvgImage = LoadSvg(resources, "CopyRatesSvg")
        Me.BtnCopyDo.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnCopyDo.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        'BtnCopyCancel
        Me.BtnCopyCancel.Name = "BtnCopyCancel"
        Me.BtnCopyCancel.AccessibleName = "إلغاء"
        Me.BtnCopyCancel.Text = "إلغاء"
        Me.BtnCopyCancel.ToolTip = "إغلاق هذه القائمة دون نسخ — Esc"
        Me.BtnCopyCancel.Size = New System.Drawing.Size(124, 41)
        Me.BtnCopyCancel.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnCopyCancel.TabIndex = 31
        Me.BtnCopyCancel.TabStop = False
        Me.BtnCopyCancel.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnCopyCancel.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnCopyCancel.Appearance.Options.UseFont = True
        Me.BtnCopyCancel.ImageOptions.SvgImage = LoadSvg(resources, "CloseSvg")
        Me.BtnCopyCancel.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnCopyCancel.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.CopyButtons.Controls.Add(Me.BtnCopyDo)
        Me.CopyButtons.Controls.Add(Me.BtnCopyCancel)
        'StatusLabel
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.StatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.StatusLabel.Height = 32
        Me.StatusLabel.Padding = New System.Windows.Forms.Padding(10, 3, 10, 3)
        Me.StatusLabel.Appearance.Options.UseTextOptions = True
        Me.StatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StatusLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.StatusLabel.Text = "المصنعيات : 0"
        'Commands
        Me.Commands.Name = "Commands"
        Me.Commands.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Commands.Height = 49
        Me.Commands.Padding = New System.Windows.Forms.Padding(4)
        Me.Commands.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.Commands.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Commands.WrapContents = False
        'BtnSave
        Me.BtnSave.Name = "BtnSave"
        Me.BtnSave.AccessibleName = "حفظ (F10)"
        Me.BtnSave.Text = "حفظ (F10)"
        Me.BtnSave.ToolTip = "حفظ السطور التي لم تُحفظ بعد أو أعاد حفظها المحاولة — F10"
        Me.BtnSave.Size = New System.Drawing.Size(124, 41)
        Me.BtnSave.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnSave.TabIndex = 0
        Me.BtnSave.TabStop = False
        Me.BtnSave.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSave.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnSave.Appearance.Options.UseFont = True
        Me.BtnSave.ImageOptions.SvgImage = LoadSvg(resources, "SaveSvg")
        Me.BtnSave.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnSave.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        'BtnNewService
        Me.BtnNewService.Name = "BtnNewService"
        Me.BtnNewService.AccessibleName = "مصنعية جديدة"
        Me.BtnNewService.Text = "مصنعية جديدة"
        Me.BtnNewService.ToolTip = "تعريف مصنعية جديدة: يفتح البحث في أصناف الخدمات"
        Me.BtnNewService.Size = New System.Drawing.Size(124, 41)
        Me.BtnNewService.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnNewService.TabIndex = 1
        Me.BtnNewService.TabStop = False
        Me.BtnNewService.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnNewService.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnNewService.Appearance.Options.UseFont = True
        Me.BtnNewService.ImageOptions.SvgImage = LoadSvg(resources, "NewServiceSvg")
        Me.BtnNewService.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnNewService.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        'BtnNewRate
        Me.BtnNewRate.Name = "BtnNewRate"
        Me.BtnNewRate.AccessibleName = "فني جديد"
        Me.BtnNewRate.Text = "فني جديد"
        Me.BtnNewRate.ToolTip = "إضافة فني للمصنعية المحددة"
        Me.BtnNewRate.Size = New System.Drawing.Size(124, 41)
        Me.BtnNewRate.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnNewRate.TabIndex = 2
        Me.BtnNewRate.TabStop = False
        Me.BtnNewRate.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnNewRate.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnNewRate.Appearance.Options.UseFont = True
        Me.BtnNewRate.ImageOptions.SvgImage = LoadSvg(resources, "NewRateSvg")
        Me.BtnNewRate.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnNewRate.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        'BtnDelete
        Me.BtnDelete.Name = "BtnDelete"
        Me.BtnDelete.AccessibleName = "حذف (Delete)"
        Me.BtnDelete.Text = "حذف (Delete)"
        Me.BtnDelete.ToolTip = "حذف الفني أو المصنعية المحددة (المصنعية المستعملة في فواتير تُوقف ولا تُحذف) — De" &
    "lete"
        Me.BtnDelete.Size = New System.Drawing.Size(124, 41)
        Me.BtnDelete.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnDelete.TabIndex = 3
        Me.BtnDelete.TabStop = False
        Me.BtnDelete.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnDelete.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnDelete.Appearance.Options.UseFont = True
        Me.BtnDelete.ImageOptions.SvgImage = LoadSvg(resources, "DeleteSvg")
        Me.BtnDelete.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnDelete.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        'BtnCopyRates
        Me.BtnCopyRates.Name = "BtnCopyRates"
        Me.BtnCopyRates.AccessibleName = "نسخ الفنيين"
        Me.BtnCopyRates.Text = "نسخ الفنيين"
        Me.BtnCopyRates.ToolTip = "نسخ فنيي مصنعية أخرى وأجورهم إلى المصنعية المحددة"
        Me.BtnCopyRates.Size = New System.Drawing.Size(124, 41)
        Me.BtnCopyRates.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnCopyRates.TabIndex = 4
        Me.BtnCopyRates.TabStop = False
        Me.BtnCopyRates.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnCopyRates.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnCopyRates.Appearance.Options.UseFont = True
        Me.BtnCopyRates.ImageOptions.SvgImage = LoadSvg(resources, "CopyRatesSvg")
        Me.BtnCopyRates.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnCopyRates.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        'BtnRefresh
        Me.BtnRefresh.Name = "BtnRefresh"
        Me.BtnRefresh.AccessibleName = "تحديث (F5)"
        Me.BtnRefresh.Text = "تحديث (F5)"
        Me.BtnRefresh.ToolTip = "إعادة قراءة المصنعيات من قاعدة البيانات — F5"
        Me.BtnRefresh.Size = New System.Drawing.Size(124, 41)
        Me.BtnRefresh.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnRefresh.TabIndex = 5
        Me.BtnRefresh.TabStop = False
        Me.BtnRefresh.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnRefresh.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnRefresh.Appearance.Options.UseFont = True
        Me.BtnRefresh.ImageOptions.SvgImage = LoadSvg(resources, "RefreshSvg")
        Me.BtnRefresh.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnRefresh.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        'BtnClose
        Me.BtnClose.Name = "BtnClose"
        Me.BtnClose.AccessibleName = "إغلاق (Esc)"
        Me.BtnClose.Text = "إغلاق (Esc)"
        Me.BtnClose.ToolTip = "إغلاق الشاشة بعد إنهاء الحفظ — Esc"
        Me.BtnClose.Size = New System.Drawing.Size(124, 41)
        Me.BtnClose.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnClose.TabIndex = 6
        Me.BtnClose.TabStop = False
        Me.BtnClose.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnClose.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnClose.Appearance.Options.UseFont = True
        Me.BtnClose.ImageOptions.SvgImage = LoadSvg(resources, "CloseSvg")
        Me.BtnClose.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnClose.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.Commands.Controls.Add(Me.BtnSave)
        Me.Commands.Controls.Add(Me.BtnNewService)
        Me.Commands.Controls.Add(Me.BtnNewRate)
        Me.Commands.Controls.Add(Me.BtnDelete)
        Me.Commands.Controls.Add(Me.BtnCopyRates)
        Me.Commands.Controls.Add(Me.BtnRefresh)
        Me.Commands.Controls.Add(Me.BtnClose)
        'FrmMarbleCatalog
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1120, 640)
        Me.MinimumSize = New System.Drawing.Size(1040, 560)
        Me.Controls.Add(Me.CatalogSplit)
        Me.Controls.Add(Me.GroupCopy)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.KeyPreview = True
        Me.Name = "FrmMarbleCatalog"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "الرخام | تعريف المصنعيات"
        CType(Me.GridViewCopy, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridControlCopy, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupCopy, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RateEnabledRepository, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WageUnitRepository, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RateTextRepository, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TechnicianReadOnlyLookup, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TechnicianLookup, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridViewRates, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridControlRates, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupRates, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ServiceEnabledRepository, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CategoryRepository, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PriceRepository, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UnitRepository, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ServiceNameTextRepository, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ServiceNameRepository, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridViewServices, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridControlServices, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupServices, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CatalogSplit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UnitIcons, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Commands.ResumeLayout(False)
        Me.CopyButtons.ResumeLayout(False)
        Me.GroupCopy.ResumeLayout(False)
        Me.GroupRates.ResumeLayout(False)
        Me.GroupServices.ResumeLayout(False)
        Me.CatalogSplit.Panel1.ResumeLayout(False)
        Me.CatalogSplit.Panel2.ResumeLayout(False)
        Me.CatalogSplit.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
