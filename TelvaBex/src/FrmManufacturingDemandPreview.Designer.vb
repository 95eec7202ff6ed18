Partial Class FrmManufacturingDemandPreview
    Inherits DevExpress.XtraEditors.XtraForm

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmManufacturingDemandPreview))
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.ManufacturingDemandModeHint = New DevExpress.XtraEditors.LabelControl()
        Me.ManufacturingDemandEditorsGroup = New DevExpress.XtraEditors.GroupControl()
        Me.ManufacturingDemandEditorsTable = New System.Windows.Forms.TableLayoutPanel()
        Me.BookCaption = New DevExpress.XtraEditors.LabelControl()
        Me.ManufacturingDemandBook = New DevExpress.XtraEditors.LookUpEdit()
        Me.ProductionDateCaption = New DevExpress.XtraEditors.LabelControl()
        Me.ManufacturingDemandProductionDate = New DevExpress.XtraEditors.DateEdit()
        Me.CutoffDateCaption = New DevExpress.XtraEditors.LabelControl()
        Me.ManufacturingDemandCutoffDate = New DevExpress.XtraEditors.DateEdit()
        Me.ModeCaption = New DevExpress.XtraEditors.LabelControl()
        Me.ManufacturingDemandMode = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.AllocationCaption = New DevExpress.XtraEditors.LabelControl()
        Me.ManufacturingDemandAllocationMode = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.RawStoreCaption = New DevExpress.XtraEditors.LabelControl()
        Me.ManufacturingDemandRawStore = New DevExpress.XtraEditors.LookUpEdit()
        Me.ManufacturingDemandTabs = New DevExpress.XtraTab.XtraTabControl()
        Me.ManufacturingDemandProductsPage = New DevExpress.XtraTab.XtraTabPage()
        Me.ManufacturingDemandReturnsPage = New DevExpress.XtraTab.XtraTabPage()
        Me.ManufacturingDemandProductsGrid = New DevExpress.XtraGrid.GridControl()
        Me.ManufacturingDemandProductsView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ManufacturingDemandSourcesView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ManufacturingDemandSourcesLevel = New DevExpress.XtraGrid.GridLevelNode()
        Me.ManufacturingDemandStoreEditor = New DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit()
        Me.ManufacturingDemandUnitEditor = New DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit()
        Me.ManufacturingDemandProductsMemo = New DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit()
        Me.ManufacturingDemandReturnsGrid = New DevExpress.XtraGrid.GridControl()
        Me.ManufacturingDemandReturnsView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ManufacturingDemandReturnsMemo = New DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit()
        Me.ManufacturingDemandSkipNote = New DevExpress.XtraEditors.LabelControl()
        Me.ManufacturingDemandStatus = New DevExpress.XtraEditors.LabelControl()
        Me.ManufacturingDemandCommands = New System.Windows.Forms.FlowLayoutPanel()
        Me.ManufacturingDemandCreateDraft = New DevExpress.XtraEditors.SimpleButton()
        Me.ManufacturingDemandRefresh = New DevExpress.XtraEditors.SimpleButton()
        Me.ManufacturingDemandApplyReturnMap = New DevExpress.XtraEditors.SimpleButton()
        Me.ManufacturingDemandAddReturnSource = New DevExpress.XtraEditors.SimpleButton()
        Me.ManufacturingDemandCancel = New DevExpress.XtraEditors.SimpleButton()
        Me.colDemandInclude = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDemandItemName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDemandSourceStore = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDemandGross = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDemandReturn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDemandCovered = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDemandReserved = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDemandAvailable = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDemandUnit = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDemandQuantity = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDemandOutputStore = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDemandOverhead = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDemandStatus = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSourceSheet = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSourceInvoice = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSourceDate = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSourceItem = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSourceStore = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSourceUnit = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSourceSold = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSourceReturned = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSourceCovered = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSourceReserved = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSourceAvailable = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colReturnDescription = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colReturnQuantity = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colReturnSource = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colReturnSourceQuantity = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colReturnAllocated = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colReturnStatus = New DevExpress.XtraGrid.Columns.GridColumn()
        CType(Me.ManufacturingDemandEditorsGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ManufacturingDemandEditorsGroup.SuspendLayout()
        Me.ManufacturingDemandEditorsTable.SuspendLayout()
        CType(Me.ManufacturingDemandBook.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ManufacturingDemandProductionDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ManufacturingDemandCutoffDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ManufacturingDemandMode.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ManufacturingDemandAllocationMode.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ManufacturingDemandRawStore.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ManufacturingDemandCutoffDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ManufacturingDemandProductionDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ManufacturingDemandTabs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ManufacturingDemandTabs.SuspendLayout()
        Me.ManufacturingDemandProductsPage.SuspendLayout()
        Me.ManufacturingDemandReturnsPage.SuspendLayout()
        CType(Me.ManufacturingDemandProductsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ManufacturingDemandProductsView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ManufacturingDemandSourcesView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ManufacturingDemandStoreEditor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ManufacturingDemandUnitEditor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ManufacturingDemandProductsMemo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ManufacturingDemandReturnsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ManufacturingDemandReturnsView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ManufacturingDemandReturnsMemo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ManufacturingDemandCommands.SuspendLayout()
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
        Me.HeaderLabel.Text = "إنشاء مذكرة تصنيع مجمعة"
        '
        'ManufacturingDemandModeHint
        '
        Me.ManufacturingDemandModeHint.Name = "ManufacturingDemandModeHint"
        Me.ManufacturingDemandModeHint.Dock = System.Windows.Forms.DockStyle.Top
        Me.ManufacturingDemandModeHint.Height = 40
        Me.ManufacturingDemandModeHint.Padding = New System.Windows.Forms.Padding(10, 0, 10, 4)
        Me.ManufacturingDemandModeHint.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.ManufacturingDemandModeHint.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ManufacturingDemandModeHint.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.ManufacturingDemandModeHint.Appearance.Options.UseTextOptions = True
        '
        'ManufacturingDemandEditorsGroup
        '
        Me.ManufacturingDemandEditorsGroup.Name = "ManufacturingDemandEditorsGroup"
        Me.ManufacturingDemandEditorsGroup.Dock = System.Windows.Forms.DockStyle.Top
        Me.ManufacturingDemandEditorsGroup.Height = 112
        Me.ManufacturingDemandEditorsGroup.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.ManufacturingDemandEditorsGroup.AppearanceCaption.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        Me.ManufacturingDemandEditorsGroup.AppearanceCaption.Options.UseFont = True
        Me.ManufacturingDemandEditorsGroup.Text = "بيانات المذكرة"
        Me.ManufacturingDemandEditorsGroup.Controls.Add(Me.ManufacturingDemandEditorsTable)
        '
        'ManufacturingDemandEditorsTable
        '
        Me.ManufacturingDemandEditorsTable.Name = "ManufacturingDemandEditorsTable"
        Me.ManufacturingDemandEditorsTable.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ManufacturingDemandEditorsTable.Padding = New System.Windows.Forms.Padding(8, 4, 8, 2)
        Me.ManufacturingDemandEditorsTable.ColumnCount = 6
        Me.ManufacturingDemandEditorsTable.RowCount = 3
        Me.ManufacturingDemandEditorsTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 110.0!))
        Me.ManufacturingDemandEditorsTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33!))
        Me.ManufacturingDemandEditorsTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 110.0!))
        Me.ManufacturingDemandEditorsTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33!))
        Me.ManufacturingDemandEditorsTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 110.0!))
        Me.ManufacturingDemandEditorsTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33!))
        Me.ManufacturingDemandEditorsTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.ManufacturingDemandEditorsTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.ManufacturingDemandEditorsTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ManufacturingDemandEditorsTable.Controls.Add(Me.BookCaption, 0, 0)
        Me.ManufacturingDemandEditorsTable.Controls.Add(Me.ManufacturingDemandBook, 1, 0)
        Me.ManufacturingDemandEditorsTable.Controls.Add(Me.ProductionDateCaption, 2, 0)
        Me.ManufacturingDemandEditorsTable.Controls.Add(Me.ManufacturingDemandProductionDate, 3, 0)
        Me.ManufacturingDemandEditorsTable.Controls.Add(Me.CutoffDateCaption, 4, 0)
        Me.ManufacturingDemandEditorsTable.Controls.Add(Me.ManufacturingDemandCutoffDate, 5, 0)
        Me.ManufacturingDemandEditorsTable.Controls.Add(Me.ModeCaption, 0, 1)
        Me.ManufacturingDemandEditorsTable.Controls.Add(Me.ManufacturingDemandMode, 1, 1)
        Me.ManufacturingDemandEditorsTable.Controls.Add(Me.AllocationCaption, 2, 1)
        Me.ManufacturingDemandEditorsTable.Controls.Add(Me.ManufacturingDemandAllocationMode, 3, 1)
        Me.ManufacturingDemandEditorsTable.Controls.Add(Me.RawStoreCaption, 4, 1)
        Me.ManufacturingDemandEditorsTable.Controls.Add(Me.ManufacturingDemandRawStore, 5, 1)
        '
        'BookCaption
        '
        Me.BookCaption.Name = "BookCaption"
        Me.BookCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BookCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.BookCaption.Appearance.Options.UseTextOptions = True
        Me.BookCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.BookCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.BookCaption.Text = "دفتر التصنيع:"
        '
        'ProductionDateCaption
        '
        Me.ProductionDateCaption.Name = "ProductionDateCaption"
        Me.ProductionDateCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ProductionDateCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.ProductionDateCaption.Appearance.Options.UseTextOptions = True
        Me.ProductionDateCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ProductionDateCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ProductionDateCaption.Text = "تاريخ الإنتاج:"
        '
        'CutoffDateCaption
        '
        Me.CutoffDateCaption.Name = "CutoffDateCaption"
        Me.CutoffDateCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CutoffDateCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.CutoffDateCaption.Appearance.Options.UseTextOptions = True
        Me.CutoffDateCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.CutoffDateCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CutoffDateCaption.Text = "حتى تاريخ:"
        '
        'ModeCaption
        '
        Me.ModeCaption.Name = "ModeCaption"
        Me.ModeCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ModeCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.ModeCaption.Appearance.Options.UseTextOptions = True
        Me.ModeCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ModeCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ModeCaption.Text = "أساس الاقتراح:"
        '
        'AllocationCaption
        '
        Me.AllocationCaption.Name = "AllocationCaption"
        Me.AllocationCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AllocationCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.AllocationCaption.Appearance.Options.UseTextOptions = True
        Me.AllocationCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.AllocationCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.AllocationCaption.Text = "توزيع المشترك:"
        '
        'RawStoreCaption
        '
        Me.RawStoreCaption.Name = "RawStoreCaption"
        Me.RawStoreCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RawStoreCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.RawStoreCaption.Appearance.Options.UseTextOptions = True
        Me.RawStoreCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.RawStoreCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.RawStoreCaption.Text = "مخزن صرف الخام:"
        '
        'ManufacturingDemandBook
        '
        Me.ManufacturingDemandBook.Name = "ManufacturingDemandBook"
        Me.ManufacturingDemandBook.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ManufacturingDemandBook.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.ManufacturingDemandBook.TabIndex = 1
        CType(Me.ManufacturingDemandBook.Properties, DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit).Buttons.Clear()
        CType(Me.ManufacturingDemandBook.Properties, DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit).Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ManufacturingDemandBook.Properties.Columns.AddRange(New DevExpress.XtraEditors.Controls.LookUpColumnInfo() {New DevExpress.XtraEditors.Controls.LookUpColumnInfo("SheetName")})
        CType(Me.ManufacturingDemandBook.Properties, DevExpress.XtraEditors.Repository.RepositoryItemLookUpEditBase).DisplayMember = "SheetName"
        CType(Me.ManufacturingDemandBook.Properties, DevExpress.XtraEditors.Repository.RepositoryItem).NullText = "اختر دفتر التصنيع"
        CType(Me.ManufacturingDemandBook.Properties, DevExpress.XtraEditors.Repository.RepositoryItemLookUpEditBase).ShowFooter = False
        Me.ManufacturingDemandBook.Properties.ShowHeader = False
        Me.ManufacturingDemandBook.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        CType(Me.ManufacturingDemandBook.Properties, DevExpress.XtraEditors.Repository.RepositoryItemLookUpEditBase).ValueMember = "SheetID"
        '
        'ManufacturingDemandRawStore
        '
        Me.ManufacturingDemandRawStore.Name = "ManufacturingDemandRawStore"
        Me.ManufacturingDemandRawStore.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ManufacturingDemandRawStore.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.ManufacturingDemandRawStore.TabIndex = 11
        CType(Me.ManufacturingDemandRawStore.Properties, DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit).Buttons.Clear()
        CType(Me.ManufacturingDemandRawStore.Properties, DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit).Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ManufacturingDemandRawStore.Properties.Columns.AddRange(New DevExpress.XtraEditors.Controls.LookUpColumnInfo() {New DevExpress.XtraEditors.Controls.LookUpColumnInfo("StoreName")})
        CType(Me.ManufacturingDemandRawStore.Properties, DevExpress.XtraEditors.Repository.RepositoryItemLookUpEditBase).DisplayMember = "StoreName"
        CType(Me.ManufacturingDemandRawStore.Properties, DevExpress.XtraEditors.Repository.RepositoryItem).NullText = ""
        CType(Me.ManufacturingDemandRawStore.Properties, DevExpress.XtraEditors.Repository.RepositoryItemLookUpEditBase).ShowFooter = False
        Me.ManufacturingDemandRawStore.Properties.ShowHeader = False
        Me.ManufacturingDemandRawStore.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        CType(Me.ManufacturingDemandRawStore.Properties, DevExpress.XtraEditors.Repository.RepositoryItemLookUpEditBase).ValueMember = "StoreID"
        '
        'ManufacturingDemandProductionDate
        '
        Me.ManufacturingDemandProductionDate.Name = "ManufacturingDemandProductionDate"
        Me.ManufacturingDemandProductionDate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ManufacturingDemandProductionDate.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.ManufacturingDemandProductionDate.TabIndex = 3
        Me.ManufacturingDemandProductionDate.RightToLeft = System.Windows.Forms.RightToLeft.No
        CType(Me.ManufacturingDemandProductionDate.Properties, DevExpress.XtraEditors.Repository.RepositoryItem).Appearance.Options.UseTextOptions = True
        CType(Me.ManufacturingDemandProductionDate.Properties, DevExpress.XtraEditors.Repository.RepositoryItem).Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        CType(Me.ManufacturingDemandProductionDate.Properties, DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit).Buttons.Clear()
        CType(Me.ManufacturingDemandProductionDate.Properties, DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit).Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        CType(Me.ManufacturingDemandProductionDate.Properties.CalendarTimeProperties, DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit).Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.ManufacturingDemandProductionDate.Properties.DisplayFormat.FormatString = "yyyy-MM-dd"
        Me.ManufacturingDemandProductionDate.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.ManufacturingDemandProductionDate.Properties.EditFormat.FormatString = "yyyy-MM-dd"
        Me.ManufacturingDemandProductionDate.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        CType(Me.ManufacturingDemandProductionDate.Properties, DevExpress.XtraEditors.Repository.RepositoryItemTextEdit).Mask.EditMask = "yyyy-MM-dd"
        '
        'ManufacturingDemandCutoffDate
        '
        Me.ManufacturingDemandCutoffDate.Name = "ManufacturingDemandCutoffDate"
        Me.ManufacturingDemandCutoffDate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ManufacturingDemandCutoffDate.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.ManufacturingDemandCutoffDate.TabIndex = 5
        Me.ManufacturingDemandCutoffDate.RightToLeft = System.Windows.Forms.RightToLeft.No
        CType(Me.ManufacturingDemandCutoffDate.Properties, DevExpress.XtraEditors.Repository.RepositoryItem).Appearance.Options.UseTextOptions = True
        CType(Me.ManufacturingDemandCutoffDate.Properties, DevExpress.XtraEditors.Repository.RepositoryItem).Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        CType(Me.ManufacturingDemandCutoffDate.Properties, DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit).Buttons.Clear()
        CType(Me.ManufacturingDemandCutoffDate.Properties, DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit).Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        CType(Me.ManufacturingDemandCutoffDate.Properties.CalendarTimeProperties, DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit).Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.ManufacturingDemandCutoffDate.Properties.DisplayFormat.FormatString = "yyyy-MM-dd"
        Me.ManufacturingDemandCutoffDate.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.ManufacturingDemandCutoffDate.Properties.EditFormat.FormatString = "yyyy-MM-dd"
        Me.ManufacturingDemandCutoffDate.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        CType(Me.ManufacturingDemandCutoffDate.Properties, DevExpress.XtraEditors.Repository.RepositoryItemTextEdit).Mask.EditMask = "yyyy-MM-dd"
        '
        'ManufacturingDemandMode
        '
        Me.ManufacturingDemandMode.Name = "ManufacturingDemandMode"
        Me.ManufacturingDemandMode.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ManufacturingDemandMode.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.ManufacturingDemandMode.TabIndex = 7
        CType(Me.ManufacturingDemandMode.Properties, DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit).Buttons.Clear()
        CType(Me.ManufacturingDemandMode.Properties, DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit).Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ManufacturingDemandMode.Properties.Items.AddRange(New Object() {"صافي المبيعات المحددة", "تغطية العجز المخزني"})
        CType(Me.ManufacturingDemandMode.Properties, DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit).TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        '
        'ManufacturingDemandAllocationMode
        '
        Me.ManufacturingDemandAllocationMode.Name = "ManufacturingDemandAllocationMode"
        Me.ManufacturingDemandAllocationMode.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ManufacturingDemandAllocationMode.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.ManufacturingDemandAllocationMode.TabIndex = 9
        CType(Me.ManufacturingDemandAllocationMode.Properties, DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit).Buttons.Clear()
        CType(Me.ManufacturingDemandAllocationMode.Properties, DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit).Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ManufacturingDemandAllocationMode.Properties.Items.AddRange(New Object() {"حسب التكلفة المباشرة", "حسب الكمية الأساسية", "حسب نسب المنتجات"})
        CType(Me.ManufacturingDemandAllocationMode.Properties, DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit).TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        '
        'ManufacturingDemandTabs
        '
        Me.ManufacturingDemandTabs.Name = "ManufacturingDemandTabs"
        Me.ManufacturingDemandTabs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ManufacturingDemandTabs.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ManufacturingDemandTabs.SelectedTabPage = Me.ManufacturingDemandProductsPage
        Me.ManufacturingDemandTabs.TabIndex = 12
        Me.ManufacturingDemandTabs.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.ManufacturingDemandProductsPage, Me.ManufacturingDemandReturnsPage})
        '
        'ManufacturingDemandProductsPage
        '
        Me.ManufacturingDemandProductsPage.Name = "ManufacturingDemandProductsPage"
        Me.ManufacturingDemandProductsPage.ImageOptions.SvgImage = CType(resources.GetObject("ManufacturingDemandProductsPage.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.ManufacturingDemandProductsPage.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.ManufacturingDemandProductsPage.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ManufacturingDemandProductsPage.Text = "المنتجات المقترحة"
        Me.ManufacturingDemandProductsPage.Controls.Add(Me.ManufacturingDemandProductsGrid)
        '
        'ManufacturingDemandReturnsPage
        '
        Me.ManufacturingDemandReturnsPage.Name = "ManufacturingDemandReturnsPage"
        Me.ManufacturingDemandReturnsPage.ImageOptions.SvgImage = CType(resources.GetObject("ManufacturingDemandReturnsPage.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.ManufacturingDemandReturnsPage.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.ManufacturingDemandReturnsPage.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ManufacturingDemandReturnsPage.Text = "تسوية المردودات"
        Me.ManufacturingDemandReturnsPage.Controls.Add(Me.ManufacturingDemandReturnsGrid)
        '
        'ManufacturingDemandProductsGrid
        '
        Me.ManufacturingDemandProductsGrid.Name = "ManufacturingDemandProductsGrid"
        Me.ManufacturingDemandProductsGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ManufacturingDemandProductsGrid.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ManufacturingDemandProductsGrid.MainView = Me.ManufacturingDemandProductsView
        CType(Me.ManufacturingDemandProductsGrid.LevelTree, DevExpress.XtraGrid.GridLevelNode).Nodes.AddRange(New DevExpress.XtraGrid.GridLevelNode() {Me.ManufacturingDemandSourcesLevel})
        CType(Me.ManufacturingDemandProductsGrid, DevExpress.XtraEditors.Container.EditorContainer).RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.ManufacturingDemandStoreEditor, Me.ManufacturingDemandUnitEditor, Me.ManufacturingDemandProductsMemo})
        Me.ManufacturingDemandProductsGrid.TabIndex = 0
        Me.ManufacturingDemandProductsGrid.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.ManufacturingDemandProductsView, Me.ManufacturingDemandSourcesView})
        '
        'ManufacturingDemandSourcesView
        '
        Me.ManufacturingDemandSourcesView.ViewCaption = "فواتير المصدر"
        '
        'ManufacturingDemandSourcesLevel
        '
        Me.ManufacturingDemandSourcesLevel.LevelTemplate = Me.ManufacturingDemandSourcesView
        Me.ManufacturingDemandSourcesLevel.RelationName = "Sources"
        '
        'ManufacturingDemandStoreEditor
        '
        CType(Me.ManufacturingDemandStoreEditor, DevExpress.XtraEditors.Repository.RepositoryItem).AutoHeight = False
        Me.ManufacturingDemandStoreEditor.Columns.AddRange(New DevExpress.XtraEditors.Controls.LookUpColumnInfo() {New DevExpress.XtraEditors.Controls.LookUpColumnInfo("StoreName")})
        Me.ManufacturingDemandStoreEditor.DisplayMember = "StoreName"
        CType(Me.ManufacturingDemandStoreEditor, DevExpress.XtraEditors.Repository.RepositoryItem).Name = "ManufacturingDemandStoreEditor"
        CType(Me.ManufacturingDemandStoreEditor, DevExpress.XtraEditors.Repository.RepositoryItem).NullText = ""
        CType(Me.ManufacturingDemandStoreEditor, DevExpress.XtraEditors.Repository.RepositoryItemLookUpEditBase).ShowFooter = False
        Me.ManufacturingDemandStoreEditor.ShowHeader = False
        Me.ManufacturingDemandStoreEditor.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        CType(Me.ManufacturingDemandStoreEditor, DevExpress.XtraEditors.Repository.RepositoryItemLookUpEditBase).ValueMember = "StoreID"
        '
        'ManufacturingDemandUnitEditor
        '
        CType(Me.ManufacturingDemandUnitEditor, DevExpress.XtraEditors.Repository.RepositoryItem).AutoHeight = False
        Me.ManufacturingDemandUnitEditor.Columns.AddRange(New DevExpress.XtraEditors.Controls.LookUpColumnInfo() {New DevExpress.XtraEditors.Controls.LookUpColumnInfo("UnitName")})
        Me.ManufacturingDemandUnitEditor.DisplayMember = "UnitName"
        CType(Me.ManufacturingDemandUnitEditor, DevExpress.XtraEditors.Repository.RepositoryItem).Name = "ManufacturingDemandUnitEditor"
        CType(Me.ManufacturingDemandUnitEditor, DevExpress.XtraEditors.Repository.RepositoryItem).NullText = ""
        CType(Me.ManufacturingDemandUnitEditor, DevExpress.XtraEditors.Repository.RepositoryItemLookUpEditBase).ShowFooter = False
        Me.ManufacturingDemandUnitEditor.ShowHeader = False
        Me.ManufacturingDemandUnitEditor.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        CType(Me.ManufacturingDemandUnitEditor, DevExpress.XtraEditors.Repository.RepositoryItemLookUpEditBase).ValueMember = "UnitID"
        '
        'ManufacturingDemandProductsMemo
        '
        CType(Me.ManufacturingDemandProductsMemo, DevExpress.XtraEditors.Repository.RepositoryItem).Name = "ManufacturingDemandProductsMemo"
        Me.ManufacturingDemandProductsMemo.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.ManufacturingDemandProductsMemo.WordWrap = True
        '
        'ManufacturingDemandReturnsMemo
        '
        CType(Me.ManufacturingDemandReturnsMemo, DevExpress.XtraEditors.Repository.RepositoryItem).Name = "ManufacturingDemandReturnsMemo"
        Me.ManufacturingDemandReturnsMemo.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.ManufacturingDemandReturnsMemo.WordWrap = True
        '
        'ManufacturingDemandProductsView
        '
        Me.ManufacturingDemandProductsView.Name = "ManufacturingDemandProductsView"
        Me.ManufacturingDemandProductsView.GridControl = Me.ManufacturingDemandProductsGrid
        Me.ManufacturingDemandProductsView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colDemandInclude, Me.colDemandItemName, Me.colDemandSourceStore, Me.colDemandGross, Me.colDemandReturn, Me.colDemandCovered, Me.colDemandReserved, Me.colDemandAvailable, Me.colDemandUnit, Me.colDemandQuantity, Me.colDemandOutputStore, Me.colDemandOverhead, Me.colDemandStatus})
        Me.ManufacturingDemandProductsView.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.ManufacturingDemandProductsView.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ManufacturingDemandProductsView.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ManufacturingDemandProductsView.Appearance.HeaderPanel.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.ManufacturingDemandProductsView.ColumnPanelRowHeight = 40
        Me.ManufacturingDemandProductsView.OptionsBehavior.AllowAddRows = DevExpress.Utils.DefaultBoolean.False
        Me.ManufacturingDemandProductsView.OptionsBehavior.AllowDeleteRows = DevExpress.Utils.DefaultBoolean.False
        Me.ManufacturingDemandProductsView.OptionsCustomization.AllowGroup = False
        Me.ManufacturingDemandProductsView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.ManufacturingDemandProductsView.OptionsView.ColumnAutoWidth = True
        Me.ManufacturingDemandProductsView.OptionsView.RowAutoHeight = True
        Me.ManufacturingDemandProductsView.OptionsView.ShowFooter = True
        Me.ManufacturingDemandProductsView.OptionsView.ShowGroupPanel = False
        '
        'ManufacturingDemandReturnsView
        '
        Me.ManufacturingDemandReturnsView.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.ManufacturingDemandReturnsView.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ManufacturingDemandReturnsView.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ManufacturingDemandReturnsView.Appearance.HeaderPanel.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.ManufacturingDemandReturnsView.ColumnPanelRowHeight = 40
        Me.ManufacturingDemandReturnsView.OptionsBehavior.AllowAddRows = DevExpress.Utils.DefaultBoolean.False
        Me.ManufacturingDemandReturnsView.OptionsBehavior.AllowDeleteRows = DevExpress.Utils.DefaultBoolean.False
        Me.ManufacturingDemandReturnsView.OptionsCustomization.AllowGroup = False
        Me.ManufacturingDemandReturnsView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.ManufacturingDemandReturnsView.OptionsView.ColumnAutoWidth = True
        Me.ManufacturingDemandReturnsView.OptionsView.RowAutoHeight = True
        Me.ManufacturingDemandReturnsView.OptionsView.ShowFooter = True
        Me.ManufacturingDemandReturnsView.OptionsView.ShowGroupPanel = False
        Me.ManufacturingDemandProductsView.OptionsDetail.AllowExpandEmptyDetails = False
        Me.ManufacturingDemandProductsView.OptionsDetail.EnableMasterViewMode = True
        Me.ManufacturingDemandProductsView.OptionsDetail.ShowDetailTabs = True
        Me.ManufacturingDemandProductsView.OptionsDetail.SmartDetailHeight = True
        '
        'ManufacturingDemandSourcesView
        '
        Me.ManufacturingDemandSourcesView.Name = "ManufacturingDemandSourcesView"
        Me.ManufacturingDemandSourcesView.GridControl = Me.ManufacturingDemandProductsGrid
        Me.ManufacturingDemandSourcesView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colSourceSheet, Me.colSourceInvoice, Me.colSourceDate, Me.colSourceItem, Me.colSourceStore, Me.colSourceUnit, Me.colSourceSold, Me.colSourceReturned, Me.colSourceCovered, Me.colSourceReserved, Me.colSourceAvailable})
        Me.ManufacturingDemandSourcesView.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.ManufacturingDemandSourcesView.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ManufacturingDemandSourcesView.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ManufacturingDemandSourcesView.Appearance.HeaderPanel.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.ManufacturingDemandSourcesView.ColumnPanelRowHeight = 34
        Me.ManufacturingDemandSourcesView.OptionsBehavior.AllowAddRows = DevExpress.Utils.DefaultBoolean.False
        Me.ManufacturingDemandSourcesView.OptionsBehavior.AllowDeleteRows = DevExpress.Utils.DefaultBoolean.False
        Me.ManufacturingDemandSourcesView.OptionsBehavior.Editable = False
        Me.ManufacturingDemandSourcesView.OptionsCustomization.AllowGroup = False
        Me.ManufacturingDemandSourcesView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.ManufacturingDemandSourcesView.OptionsView.ColumnAutoWidth = True
        Me.ManufacturingDemandSourcesView.OptionsView.ShowGroupPanel = False
        Me.ManufacturingDemandSourcesView.OptionsView.ShowIndicator = False
        Me.ManufacturingDemandSourcesView.RowHeight = 24
        '
        'ManufacturingDemandReturnsGrid
        '
        Me.ManufacturingDemandReturnsGrid.Name = "ManufacturingDemandReturnsGrid"
        Me.ManufacturingDemandReturnsGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ManufacturingDemandReturnsGrid.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ManufacturingDemandReturnsGrid.MainView = Me.ManufacturingDemandReturnsView
        CType(Me.ManufacturingDemandReturnsGrid, DevExpress.XtraEditors.Container.EditorContainer).RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.ManufacturingDemandReturnsMemo})
        Me.ManufacturingDemandReturnsGrid.TabIndex = 0
        Me.ManufacturingDemandReturnsGrid.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.ManufacturingDemandReturnsView})
        '
        'ManufacturingDemandReturnsView
        '
        Me.ManufacturingDemandReturnsView.Name = "ManufacturingDemandReturnsView"
        Me.ManufacturingDemandReturnsView.GridControl = Me.ManufacturingDemandReturnsGrid
        Me.ManufacturingDemandReturnsView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colReturnDescription, Me.colReturnQuantity, Me.colReturnSource, Me.colReturnSourceQuantity, Me.colReturnAllocated, Me.colReturnStatus})
        '
        'colDemandInclude
        '
        Me.colDemandInclude.AppearanceCell.Options.UseTextOptions = True
        Me.colDemandInclude.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDemandInclude.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDemandInclude.AppearanceHeader.Options.UseTextOptions = True
        Me.colDemandInclude.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDemandInclude.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDemandInclude.AppearanceHeader.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.colDemandInclude.Caption = "إنتاج"
        Me.colDemandInclude.FieldName = "Include"
        Me.colDemandInclude.MinWidth = 52
        Me.colDemandInclude.Name = "colDemandInclude"
        Me.colDemandInclude.OptionsColumn.AllowEdit = True
        Me.colDemandInclude.OptionsColumn.ReadOnly = False
        Me.colDemandInclude.Visible = True
        Me.colDemandInclude.VisibleIndex = 0
        Me.colDemandInclude.Width = 52
        '
        'colDemandItemName
        '
        Me.colDemandItemName.AppearanceCell.Options.UseTextOptions = True
        Me.colDemandItemName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDemandItemName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDemandItemName.AppearanceHeader.Options.UseTextOptions = True
        Me.colDemandItemName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDemandItemName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDemandItemName.AppearanceHeader.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.colDemandItemName.Caption = "المنتج"
        Me.colDemandItemName.ColumnEdit = Me.ManufacturingDemandProductsMemo
        Me.colDemandItemName.FieldName = "ItemName"
        Me.colDemandItemName.MinWidth = 120
        Me.colDemandItemName.Name = "colDemandItemName"
        Me.colDemandItemName.OptionsColumn.AllowEdit = False
        Me.colDemandItemName.OptionsColumn.ReadOnly = True
        Me.colDemandItemName.Visible = True
        Me.colDemandItemName.VisibleIndex = 1
        Me.colDemandItemName.Width = 245
        '
        'colDemandSourceStore
        '
        Me.colDemandSourceStore.AppearanceCell.Options.UseTextOptions = True
        Me.colDemandSourceStore.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDemandSourceStore.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDemandSourceStore.AppearanceHeader.Options.UseTextOptions = True
        Me.colDemandSourceStore.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDemandSourceStore.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDemandSourceStore.AppearanceHeader.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.colDemandSourceStore.Caption = "مخزن المصدر"
        Me.colDemandSourceStore.FieldName = "SourceStoreName"
        Me.colDemandSourceStore.MinWidth = 80
        Me.colDemandSourceStore.Name = "colDemandSourceStore"
        Me.colDemandSourceStore.OptionsColumn.AllowEdit = False
        Me.colDemandSourceStore.OptionsColumn.ReadOnly = True
        Me.colDemandSourceStore.Visible = True
        Me.colDemandSourceStore.VisibleIndex = 2
        Me.colDemandSourceStore.Width = 130
        '
        'colDemandGross
        '
        Me.colDemandGross.AppearanceCell.Options.UseTextOptions = True
        Me.colDemandGross.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDemandGross.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDemandGross.AppearanceHeader.Options.UseTextOptions = True
        Me.colDemandGross.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDemandGross.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDemandGross.AppearanceHeader.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.colDemandGross.Caption = "المبيع / العجز الأساسي"
        Me.colDemandGross.DisplayFormat.FormatString = "n3"
        Me.colDemandGross.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colDemandGross.FieldName = "GrossQuantity"
        Me.colDemandGross.MinWidth = 80
        Me.colDemandGross.Name = "colDemandGross"
        Me.colDemandGross.OptionsColumn.AllowEdit = False
        Me.colDemandGross.OptionsColumn.ReadOnly = True
        Me.colDemandGross.Visible = True
        Me.colDemandGross.VisibleIndex = 3
        Me.colDemandGross.Width = 110
        '
        'colDemandReturn
        '
        Me.colDemandReturn.AppearanceCell.Options.UseTextOptions = True
        Me.colDemandReturn.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDemandReturn.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDemandReturn.AppearanceHeader.Options.UseTextOptions = True
        Me.colDemandReturn.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDemandReturn.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDemandReturn.AppearanceHeader.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.colDemandReturn.Caption = "المردود"
        Me.colDemandReturn.DisplayFormat.FormatString = "n3"
        Me.colDemandReturn.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colDemandReturn.FieldName = "ReturnQuantity"
        Me.colDemandReturn.MinWidth = 70
        Me.colDemandReturn.Name = "colDemandReturn"
        Me.colDemandReturn.OptionsColumn.AllowEdit = False
        Me.colDemandReturn.OptionsColumn.ReadOnly = True
        Me.colDemandReturn.Visible = True
        Me.colDemandReturn.VisibleIndex = 4
        Me.colDemandReturn.Width = 80
        '
        'colDemandCovered
        '
        Me.colDemandCovered.AppearanceCell.Options.UseTextOptions = True
        Me.colDemandCovered.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDemandCovered.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDemandCovered.AppearanceHeader.Options.UseTextOptions = True
        Me.colDemandCovered.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDemandCovered.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDemandCovered.AppearanceHeader.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.colDemandCovered.Caption = "المنتج سابقاً"
        Me.colDemandCovered.DisplayFormat.FormatString = "n3"
        Me.colDemandCovered.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colDemandCovered.FieldName = "CoveredQuantity"
        Me.colDemandCovered.MinWidth = 80
        Me.colDemandCovered.Name = "colDemandCovered"
        Me.colDemandCovered.OptionsColumn.AllowEdit = False
        Me.colDemandCovered.OptionsColumn.ReadOnly = True
        Me.colDemandCovered.Visible = True
        Me.colDemandCovered.VisibleIndex = 5
        Me.colDemandCovered.Width = 90
        '
        'colDemandReserved
        '
        Me.colDemandReserved.AppearanceCell.Options.UseTextOptions = True
        Me.colDemandReserved.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDemandReserved.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDemandReserved.AppearanceHeader.Options.UseTextOptions = True
        Me.colDemandReserved.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDemandReserved.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDemandReserved.AppearanceHeader.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.colDemandReserved.Caption = "المحجوز بالمسودات"
        Me.colDemandReserved.DisplayFormat.FormatString = "n3"
        Me.colDemandReserved.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colDemandReserved.FieldName = "ReservedQuantity"
        Me.colDemandReserved.MinWidth = 80
        Me.colDemandReserved.Name = "colDemandReserved"
        Me.colDemandReserved.OptionsColumn.AllowEdit = False
        Me.colDemandReserved.OptionsColumn.ReadOnly = True
        Me.colDemandReserved.Visible = True
        Me.colDemandReserved.VisibleIndex = 6
        Me.colDemandReserved.Width = 115
        '
        'colDemandAvailable
        '
        Me.colDemandAvailable.AppearanceCell.Options.UseTextOptions = True
        Me.colDemandAvailable.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDemandAvailable.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDemandAvailable.AppearanceHeader.Options.UseTextOptions = True
        Me.colDemandAvailable.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDemandAvailable.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDemandAvailable.AppearanceHeader.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.colDemandAvailable.Caption = "المتاح الأساسي"
        Me.colDemandAvailable.DisplayFormat.FormatString = "n3"
        Me.colDemandAvailable.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colDemandAvailable.FieldName = "AvailableBaseQuantity"
        Me.colDemandAvailable.MinWidth = 80
        Me.colDemandAvailable.Name = "colDemandAvailable"
        Me.colDemandAvailable.OptionsColumn.AllowEdit = False
        Me.colDemandAvailable.OptionsColumn.ReadOnly = True
        Me.colDemandAvailable.Visible = True
        Me.colDemandAvailable.VisibleIndex = 7
        Me.colDemandAvailable.Width = 100
        '
        'colDemandUnit
        '
        Me.colDemandUnit.AppearanceCell.Options.UseTextOptions = True
        Me.colDemandUnit.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDemandUnit.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDemandUnit.AppearanceHeader.Options.UseTextOptions = True
        Me.colDemandUnit.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDemandUnit.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDemandUnit.AppearanceHeader.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.colDemandUnit.Caption = "وحدة الإنتاج"
        Me.colDemandUnit.ColumnEdit = Me.ManufacturingDemandUnitEditor
        Me.colDemandUnit.FieldName = "UnitID"
        Me.colDemandUnit.MinWidth = 80
        Me.colDemandUnit.Name = "colDemandUnit"
        Me.colDemandUnit.OptionsColumn.AllowEdit = True
        Me.colDemandUnit.OptionsColumn.ReadOnly = False
        Me.colDemandUnit.Visible = True
        Me.colDemandUnit.VisibleIndex = 8
        Me.colDemandUnit.Width = 105
        '
        'colDemandQuantity
        '
        Me.colDemandQuantity.AppearanceCell.Options.UseTextOptions = True
        Me.colDemandQuantity.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDemandQuantity.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDemandQuantity.AppearanceHeader.Options.UseTextOptions = True
        Me.colDemandQuantity.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDemandQuantity.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDemandQuantity.AppearanceHeader.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.colDemandQuantity.Caption = "كمية الإنتاج"
        Me.colDemandQuantity.DisplayFormat.FormatString = "n3"
        Me.colDemandQuantity.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colDemandQuantity.FieldName = "Quantity"
        Me.colDemandQuantity.MinWidth = 80
        Me.colDemandQuantity.Name = "colDemandQuantity"
        Me.colDemandQuantity.OptionsColumn.AllowEdit = True
        Me.colDemandQuantity.OptionsColumn.ReadOnly = False
        Me.colDemandQuantity.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "Quantity", "{0:n3}")})
        Me.colDemandQuantity.Visible = True
        Me.colDemandQuantity.VisibleIndex = 9
        Me.colDemandQuantity.Width = 95
        '
        'colDemandOutputStore
        '
        Me.colDemandOutputStore.AppearanceCell.Options.UseTextOptions = True
        Me.colDemandOutputStore.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDemandOutputStore.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDemandOutputStore.AppearanceHeader.Options.UseTextOptions = True
        Me.colDemandOutputStore.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDemandOutputStore.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDemandOutputStore.AppearanceHeader.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.colDemandOutputStore.Caption = "مخزن الناتج"
        Me.colDemandOutputStore.ColumnEdit = Me.ManufacturingDemandStoreEditor
        Me.colDemandOutputStore.FieldName = "StoreID"
        Me.colDemandOutputStore.MinWidth = 80
        Me.colDemandOutputStore.Name = "colDemandOutputStore"
        Me.colDemandOutputStore.OptionsColumn.AllowEdit = True
        Me.colDemandOutputStore.OptionsColumn.ReadOnly = False
        Me.colDemandOutputStore.Visible = True
        Me.colDemandOutputStore.VisibleIndex = 10
        Me.colDemandOutputStore.Width = 130
        '
        'colDemandOverhead
        '
        Me.colDemandOverhead.AppearanceCell.Options.UseTextOptions = True
        Me.colDemandOverhead.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDemandOverhead.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDemandOverhead.AppearanceHeader.Options.UseTextOptions = True
        Me.colDemandOverhead.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDemandOverhead.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDemandOverhead.AppearanceHeader.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.colDemandOverhead.Caption = "نسبة المشترك %"
        Me.colDemandOverhead.DisplayFormat.FormatString = "n6"
        Me.colDemandOverhead.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colDemandOverhead.FieldName = "OverheadPercent"
        Me.colDemandOverhead.MinWidth = 80
        Me.colDemandOverhead.Name = "colDemandOverhead"
        Me.colDemandOverhead.OptionsColumn.AllowEdit = True
        Me.colDemandOverhead.OptionsColumn.ReadOnly = False
        Me.colDemandOverhead.Visible = True
        Me.colDemandOverhead.VisibleIndex = 11
        Me.colDemandOverhead.Width = 95
        '
        'colDemandStatus
        '
        Me.colDemandStatus.AppearanceCell.Options.UseTextOptions = True
        Me.colDemandStatus.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDemandStatus.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDemandStatus.AppearanceHeader.Options.UseTextOptions = True
        Me.colDemandStatus.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDemandStatus.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDemandStatus.AppearanceHeader.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.colDemandStatus.Caption = "القالب / الحالة"
        Me.colDemandStatus.ColumnEdit = Me.ManufacturingDemandProductsMemo
        Me.colDemandStatus.FieldName = "Status"
        Me.colDemandStatus.MinWidth = 120
        Me.colDemandStatus.Name = "colDemandStatus"
        Me.colDemandStatus.OptionsColumn.AllowEdit = False
        Me.colDemandStatus.OptionsColumn.ReadOnly = True
        Me.colDemandStatus.Visible = True
        Me.colDemandStatus.VisibleIndex = 12
        Me.colDemandStatus.Width = 210
        '
        'colSourceSheet
        '
        Me.colSourceSheet.AppearanceCell.Options.UseTextOptions = True
        Me.colSourceSheet.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSourceSheet.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSourceSheet.AppearanceHeader.Options.UseTextOptions = True
        Me.colSourceSheet.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSourceSheet.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSourceSheet.AppearanceHeader.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.colSourceSheet.Caption = "الدفتر"
        Me.colSourceSheet.FieldName = "SheetName"
        Me.colSourceSheet.MinWidth = 80
        Me.colSourceSheet.Name = "colSourceSheet"
        Me.colSourceSheet.OptionsColumn.AllowEdit = False
        Me.colSourceSheet.OptionsColumn.ReadOnly = True
        Me.colSourceSheet.Visible = True
        Me.colSourceSheet.VisibleIndex = 0
        Me.colSourceSheet.Width = 120
        '
        'colSourceInvoice
        '
        Me.colSourceInvoice.AppearanceCell.Options.UseTextOptions = True
        Me.colSourceInvoice.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSourceInvoice.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSourceInvoice.AppearanceHeader.Options.UseTextOptions = True
        Me.colSourceInvoice.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSourceInvoice.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSourceInvoice.AppearanceHeader.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.colSourceInvoice.Caption = "رقم الفاتورة"
        Me.colSourceInvoice.FieldName = "FatoraID"
        Me.colSourceInvoice.MinWidth = 70
        Me.colSourceInvoice.Name = "colSourceInvoice"
        Me.colSourceInvoice.OptionsColumn.AllowEdit = False
        Me.colSourceInvoice.OptionsColumn.ReadOnly = True
        Me.colSourceInvoice.Visible = True
        Me.colSourceInvoice.VisibleIndex = 1
        Me.colSourceInvoice.Width = 85
        '
        'colSourceDate
        '
        Me.colSourceDate.AppearanceCell.Options.UseTextOptions = True
        Me.colSourceDate.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSourceDate.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSourceDate.AppearanceHeader.Options.UseTextOptions = True
        Me.colSourceDate.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSourceDate.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSourceDate.AppearanceHeader.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.colSourceDate.Caption = "التاريخ"
        Me.colSourceDate.DisplayFormat.FormatString = "yyyy-MM-dd"
        Me.colSourceDate.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.colSourceDate.FieldName = "DocumentDate"
        Me.colSourceDate.MinWidth = 85
        Me.colSourceDate.Name = "colSourceDate"
        Me.colSourceDate.OptionsColumn.AllowEdit = False
        Me.colSourceDate.OptionsColumn.ReadOnly = True
        Me.colSourceDate.Visible = True
        Me.colSourceDate.VisibleIndex = 2
        Me.colSourceDate.Width = 95
        '
        'colSourceItem
        '
        Me.colSourceItem.AppearanceCell.Options.UseTextOptions = True
        Me.colSourceItem.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSourceItem.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSourceItem.AppearanceHeader.Options.UseTextOptions = True
        Me.colSourceItem.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSourceItem.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSourceItem.AppearanceHeader.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.colSourceItem.Caption = "الصنف"
        Me.colSourceItem.FieldName = "ItemName"
        Me.colSourceItem.MinWidth = 110
        Me.colSourceItem.Name = "colSourceItem"
        Me.colSourceItem.OptionsColumn.AllowEdit = False
        Me.colSourceItem.OptionsColumn.ReadOnly = True
        Me.colSourceItem.Visible = True
        Me.colSourceItem.VisibleIndex = 3
        Me.colSourceItem.Width = 200
        '
        'colSourceStore
        '
        Me.colSourceStore.AppearanceCell.Options.UseTextOptions = True
        Me.colSourceStore.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSourceStore.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSourceStore.AppearanceHeader.Options.UseTextOptions = True
        Me.colSourceStore.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSourceStore.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSourceStore.AppearanceHeader.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.colSourceStore.Caption = "المخزن"
        Me.colSourceStore.FieldName = "StoreName"
        Me.colSourceStore.MinWidth = 80
        Me.colSourceStore.Name = "colSourceStore"
        Me.colSourceStore.OptionsColumn.AllowEdit = False
        Me.colSourceStore.OptionsColumn.ReadOnly = True
        Me.colSourceStore.Visible = True
        Me.colSourceStore.VisibleIndex = 4
        Me.colSourceStore.Width = 115
        '
        'colSourceUnit
        '
        Me.colSourceUnit.AppearanceCell.Options.UseTextOptions = True
        Me.colSourceUnit.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSourceUnit.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSourceUnit.AppearanceHeader.Options.UseTextOptions = True
        Me.colSourceUnit.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSourceUnit.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSourceUnit.AppearanceHeader.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.colSourceUnit.Caption = "الوحدة"
        Me.colSourceUnit.FieldName = "UnitName"
        Me.colSourceUnit.MinWidth = 60
        Me.colSourceUnit.Name = "colSourceUnit"
        Me.colSourceUnit.OptionsColumn.AllowEdit = False
        Me.colSourceUnit.OptionsColumn.ReadOnly = True
        Me.colSourceUnit.Visible = True
        Me.colSourceUnit.VisibleIndex = 5
        Me.colSourceUnit.Width = 75
        '
        'colSourceSold
        '
        Me.colSourceSold.AppearanceCell.Options.UseTextOptions = True
        Me.colSourceSold.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSourceSold.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSourceSold.AppearanceHeader.Options.UseTextOptions = True
        Me.colSourceSold.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSourceSold.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSourceSold.AppearanceHeader.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.colSourceSold.Caption = "الكمية المباعة"
        Me.colSourceSold.DisplayFormat.FormatString = "n3"
        Me.colSourceSold.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colSourceSold.FieldName = "BaseQuantity"
        Me.colSourceSold.MinWidth = 80
        Me.colSourceSold.Name = "colSourceSold"
        Me.colSourceSold.OptionsColumn.AllowEdit = False
        Me.colSourceSold.OptionsColumn.ReadOnly = True
        Me.colSourceSold.Visible = True
        Me.colSourceSold.VisibleIndex = 6
        Me.colSourceSold.Width = 100
        '
        'colSourceReturned
        '
        Me.colSourceReturned.AppearanceCell.Options.UseTextOptions = True
        Me.colSourceReturned.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSourceReturned.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSourceReturned.AppearanceHeader.Options.UseTextOptions = True
        Me.colSourceReturned.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSourceReturned.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSourceReturned.AppearanceHeader.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.colSourceReturned.Caption = "المردود"
        Me.colSourceReturned.DisplayFormat.FormatString = "n3"
        Me.colSourceReturned.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colSourceReturned.FieldName = "ReturnQuantity"
        Me.colSourceReturned.MinWidth = 70
        Me.colSourceReturned.Name = "colSourceReturned"
        Me.colSourceReturned.OptionsColumn.AllowEdit = False
        Me.colSourceReturned.OptionsColumn.ReadOnly = True
        Me.colSourceReturned.Visible = True
        Me.colSourceReturned.VisibleIndex = 7
        Me.colSourceReturned.Width = 85
        '
        'colSourceCovered
        '
        Me.colSourceCovered.AppearanceCell.Options.UseTextOptions = True
        Me.colSourceCovered.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSourceCovered.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSourceCovered.AppearanceHeader.Options.UseTextOptions = True
        Me.colSourceCovered.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSourceCovered.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSourceCovered.AppearanceHeader.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.colSourceCovered.Caption = "المصنّع سابقًا"
        Me.colSourceCovered.DisplayFormat.FormatString = "n3"
        Me.colSourceCovered.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colSourceCovered.FieldName = "CoveredQuantity"
        Me.colSourceCovered.MinWidth = 80
        Me.colSourceCovered.Name = "colSourceCovered"
        Me.colSourceCovered.OptionsColumn.AllowEdit = False
        Me.colSourceCovered.OptionsColumn.ReadOnly = True
        Me.colSourceCovered.Visible = True
        Me.colSourceCovered.VisibleIndex = 8
        Me.colSourceCovered.Width = 100
        '
        'colSourceReserved
        '
        Me.colSourceReserved.AppearanceCell.Options.UseTextOptions = True
        Me.colSourceReserved.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSourceReserved.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSourceReserved.AppearanceHeader.Options.UseTextOptions = True
        Me.colSourceReserved.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSourceReserved.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSourceReserved.AppearanceHeader.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.colSourceReserved.Caption = "المحجوز بمسودات"
        Me.colSourceReserved.DisplayFormat.FormatString = "n3"
        Me.colSourceReserved.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colSourceReserved.FieldName = "ReservedQuantity"
        Me.colSourceReserved.MinWidth = 80
        Me.colSourceReserved.Name = "colSourceReserved"
        Me.colSourceReserved.OptionsColumn.AllowEdit = False
        Me.colSourceReserved.OptionsColumn.ReadOnly = True
        Me.colSourceReserved.Visible = True
        Me.colSourceReserved.VisibleIndex = 9
        Me.colSourceReserved.Width = 110
        '
        'colSourceAvailable
        '
        Me.colSourceAvailable.AppearanceCell.Options.UseTextOptions = True
        Me.colSourceAvailable.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSourceAvailable.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSourceAvailable.AppearanceHeader.Options.UseTextOptions = True
        Me.colSourceAvailable.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSourceAvailable.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSourceAvailable.AppearanceHeader.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.colSourceAvailable.Caption = "المتاح للتصنيع"
        Me.colSourceAvailable.DisplayFormat.FormatString = "n3"
        Me.colSourceAvailable.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colSourceAvailable.FieldName = "Available"
        Me.colSourceAvailable.MinWidth = 80
        Me.colSourceAvailable.Name = "colSourceAvailable"
        Me.colSourceAvailable.OptionsColumn.AllowEdit = False
        Me.colSourceAvailable.OptionsColumn.ReadOnly = True
        Me.colSourceAvailable.Visible = True
        Me.colSourceAvailable.VisibleIndex = 10
        Me.colSourceAvailable.Width = 105
        '
        'colReturnDescription
        '
        Me.colReturnDescription.AppearanceCell.Options.UseTextOptions = True
        Me.colReturnDescription.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colReturnDescription.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colReturnDescription.AppearanceHeader.Options.UseTextOptions = True
        Me.colReturnDescription.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colReturnDescription.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colReturnDescription.AppearanceHeader.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.colReturnDescription.Caption = "المردود"
        Me.colReturnDescription.ColumnEdit = Me.ManufacturingDemandReturnsMemo
        Me.colReturnDescription.FieldName = "ReturnDescription"
        Me.colReturnDescription.MinWidth = 150
        Me.colReturnDescription.Name = "colReturnDescription"
        Me.colReturnDescription.OptionsColumn.AllowEdit = False
        Me.colReturnDescription.OptionsColumn.ReadOnly = True
        Me.colReturnDescription.Visible = True
        Me.colReturnDescription.VisibleIndex = 0
        Me.colReturnDescription.Width = 250
        '
        'colReturnQuantity
        '
        Me.colReturnQuantity.AppearanceCell.Options.UseTextOptions = True
        Me.colReturnQuantity.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colReturnQuantity.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colReturnQuantity.AppearanceHeader.Options.UseTextOptions = True
        Me.colReturnQuantity.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colReturnQuantity.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colReturnQuantity.AppearanceHeader.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.colReturnQuantity.Caption = "كمية المردود الأساسية"
        Me.colReturnQuantity.DisplayFormat.FormatString = "n3"
        Me.colReturnQuantity.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colReturnQuantity.FieldName = "ReturnQuantity"
        Me.colReturnQuantity.MinWidth = 90
        Me.colReturnQuantity.Name = "colReturnQuantity"
        Me.colReturnQuantity.OptionsColumn.AllowEdit = False
        Me.colReturnQuantity.OptionsColumn.ReadOnly = True
        Me.colReturnQuantity.Visible = True
        Me.colReturnQuantity.VisibleIndex = 1
        Me.colReturnQuantity.Width = 120
        '
        'colReturnSource
        '
        Me.colReturnSource.AppearanceCell.Options.UseTextOptions = True
        Me.colReturnSource.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colReturnSource.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colReturnSource.AppearanceHeader.Options.UseTextOptions = True
        Me.colReturnSource.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colReturnSource.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colReturnSource.AppearanceHeader.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.colReturnSource.Caption = "سطر البيع الأصلي المرشح"
        Me.colReturnSource.ColumnEdit = Me.ManufacturingDemandReturnsMemo
        Me.colReturnSource.FieldName = "SourceDescription"
        Me.colReturnSource.MinWidth = 180
        Me.colReturnSource.Name = "colReturnSource"
        Me.colReturnSource.OptionsColumn.AllowEdit = False
        Me.colReturnSource.OptionsColumn.ReadOnly = True
        Me.colReturnSource.Visible = True
        Me.colReturnSource.VisibleIndex = 2
        Me.colReturnSource.Width = 350
        '
        'colReturnSourceQuantity
        '
        Me.colReturnSourceQuantity.AppearanceCell.Options.UseTextOptions = True
        Me.colReturnSourceQuantity.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colReturnSourceQuantity.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colReturnSourceQuantity.AppearanceHeader.Options.UseTextOptions = True
        Me.colReturnSourceQuantity.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colReturnSourceQuantity.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colReturnSourceQuantity.AppearanceHeader.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.colReturnSourceQuantity.Caption = "كمية البيع الأساسية"
        Me.colReturnSourceQuantity.DisplayFormat.FormatString = "n3"
        Me.colReturnSourceQuantity.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colReturnSourceQuantity.FieldName = "SourceQuantity"
        Me.colReturnSourceQuantity.MinWidth = 90
        Me.colReturnSourceQuantity.Name = "colReturnSourceQuantity"
        Me.colReturnSourceQuantity.OptionsColumn.AllowEdit = False
        Me.colReturnSourceQuantity.OptionsColumn.ReadOnly = True
        Me.colReturnSourceQuantity.Visible = True
        Me.colReturnSourceQuantity.VisibleIndex = 3
        Me.colReturnSourceQuantity.Width = 115
        '
        'colReturnAllocated
        '
        Me.colReturnAllocated.AppearanceCell.Options.UseTextOptions = True
        Me.colReturnAllocated.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colReturnAllocated.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colReturnAllocated.AppearanceHeader.Options.UseTextOptions = True
        Me.colReturnAllocated.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colReturnAllocated.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colReturnAllocated.AppearanceHeader.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.colReturnAllocated.Caption = "كمية المردود المخصصة"
        Me.colReturnAllocated.DisplayFormat.FormatString = "n3"
        Me.colReturnAllocated.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colReturnAllocated.FieldName = "Quantity"
        Me.colReturnAllocated.MinWidth = 100
        Me.colReturnAllocated.Name = "colReturnAllocated"
        Me.colReturnAllocated.OptionsColumn.AllowEdit = True
        Me.colReturnAllocated.OptionsColumn.ReadOnly = False
        Me.colReturnAllocated.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "Quantity", "{0:n3}")})
        Me.colReturnAllocated.Visible = True
        Me.colReturnAllocated.VisibleIndex = 4
        Me.colReturnAllocated.Width = 130
        '
        'colReturnStatus
        '
        Me.colReturnStatus.AppearanceCell.Options.UseTextOptions = True
        Me.colReturnStatus.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colReturnStatus.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colReturnStatus.AppearanceHeader.Options.UseTextOptions = True
        Me.colReturnStatus.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colReturnStatus.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colReturnStatus.AppearanceHeader.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.colReturnStatus.Caption = "الحالة"
        Me.colReturnStatus.ColumnEdit = Me.ManufacturingDemandReturnsMemo
        Me.colReturnStatus.FieldName = "Status"
        Me.colReturnStatus.MinWidth = 120
        Me.colReturnStatus.Name = "colReturnStatus"
        Me.colReturnStatus.OptionsColumn.AllowEdit = False
        Me.colReturnStatus.OptionsColumn.ReadOnly = True
        Me.colReturnStatus.Visible = True
        Me.colReturnStatus.VisibleIndex = 5
        Me.colReturnStatus.Width = 190
        '
        'ManufacturingDemandSkipNote
        '
        Me.ManufacturingDemandSkipNote.Name = "ManufacturingDemandSkipNote"
        Me.ManufacturingDemandSkipNote.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ManufacturingDemandSkipNote.Height = 26
        Me.ManufacturingDemandSkipNote.Padding = New System.Windows.Forms.Padding(10, 2, 10, 2)
        Me.ManufacturingDemandSkipNote.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.ManufacturingDemandSkipNote.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ManufacturingDemandSkipNote.Appearance.Options.UseTextOptions = True
        Me.ManufacturingDemandSkipNote.Visible = False
        '
        'ManufacturingDemandStatus
        '
        Me.ManufacturingDemandStatus.Name = "ManufacturingDemandStatus"
        Me.ManufacturingDemandStatus.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ManufacturingDemandStatus.Height = 52
        Me.ManufacturingDemandStatus.Padding = New System.Windows.Forms.Padding(10, 3, 10, 3)
        Me.ManufacturingDemandStatus.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.ManufacturingDemandStatus.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ManufacturingDemandStatus.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.ManufacturingDemandStatus.Appearance.Options.UseTextOptions = True
        '
        'ManufacturingDemandCommands
        '
        Me.ManufacturingDemandCommands.Name = "ManufacturingDemandCommands"
        Me.ManufacturingDemandCommands.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ManufacturingDemandCommands.Height = 49
        Me.ManufacturingDemandCommands.Padding = New System.Windows.Forms.Padding(4)
        Me.ManufacturingDemandCommands.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.ManufacturingDemandCommands.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ManufacturingDemandCommands.WrapContents = False
        Me.ManufacturingDemandCommands.Controls.AddRange(New System.Windows.Forms.Control() {Me.ManufacturingDemandCreateDraft, Me.ManufacturingDemandRefresh, Me.ManufacturingDemandApplyReturnMap, Me.ManufacturingDemandAddReturnSource, Me.ManufacturingDemandCancel})
        '
        'ManufacturingDemandCreateDraft
        '
        Me.ManufacturingDemandCreateDraft.Name = "ManufacturingDemandCreateDraft"
        Me.ManufacturingDemandCreateDraft.AccessibleName = "إنشاء مسودة التصنيع"
        Me.ManufacturingDemandCreateDraft.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.ManufacturingDemandCreateDraft.Appearance.Options.UseFont = True
        Me.ManufacturingDemandCreateDraft.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.ManufacturingDemandCreateDraft.ImageOptions.SvgImage = CType(resources.GetObject("ManufacturingDemandCreateDraft.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.ManufacturingDemandCreateDraft.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.ManufacturingDemandCreateDraft.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.ManufacturingDemandCreateDraft.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.ManufacturingDemandCreateDraft.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ManufacturingDemandCreateDraft.Size = New System.Drawing.Size(150, 41)
        Me.ManufacturingDemandCreateDraft.TabIndex = 13
        Me.ManufacturingDemandCreateDraft.Text = "إنشاء مسودة التصنيع"
        Me.ManufacturingDemandCreateDraft.ToolTip = "إنشاء مسودة مذكرة التصنيع من المنتجات المختارة"
        '
        'ManufacturingDemandRefresh
        '
        Me.ManufacturingDemandRefresh.Name = "ManufacturingDemandRefresh"
        Me.ManufacturingDemandRefresh.AccessibleName = "تحديث المعاينة"
        Me.ManufacturingDemandRefresh.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.ManufacturingDemandRefresh.Appearance.Options.UseFont = True
        Me.ManufacturingDemandRefresh.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.ManufacturingDemandRefresh.ImageOptions.SvgImage = CType(resources.GetObject("ManufacturingDemandRefresh.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.ManufacturingDemandRefresh.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.ManufacturingDemandRefresh.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.ManufacturingDemandRefresh.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.ManufacturingDemandRefresh.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ManufacturingDemandRefresh.Size = New System.Drawing.Size(150, 41)
        Me.ManufacturingDemandRefresh.TabIndex = 14
        Me.ManufacturingDemandRefresh.Text = "تحديث المعاينة"
        Me.ManufacturingDemandRefresh.ToolTip = "إعادة قراءة المبيعات والمردودات وإعادة اقتراح الكميات"
        '
        'ManufacturingDemandApplyReturnMap
        '
        Me.ManufacturingDemandApplyReturnMap.Name = "ManufacturingDemandApplyReturnMap"
        Me.ManufacturingDemandApplyReturnMap.AccessibleName = "تطبيق التسوية"
        Me.ManufacturingDemandApplyReturnMap.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.ManufacturingDemandApplyReturnMap.Appearance.Options.UseFont = True
        Me.ManufacturingDemandApplyReturnMap.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.ManufacturingDemandApplyReturnMap.ImageOptions.SvgImage = CType(resources.GetObject("ManufacturingDemandApplyReturnMap.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.ManufacturingDemandApplyReturnMap.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.ManufacturingDemandApplyReturnMap.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.ManufacturingDemandApplyReturnMap.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.ManufacturingDemandApplyReturnMap.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ManufacturingDemandApplyReturnMap.Size = New System.Drawing.Size(150, 41)
        Me.ManufacturingDemandApplyReturnMap.TabIndex = 15
        Me.ManufacturingDemandApplyReturnMap.Text = "تطبيق التسوية"
        Me.ManufacturingDemandApplyReturnMap.ToolTip = "تطبيق تسوية المردودات على سطور البيع الأصلية والتحقق من الكميات"
        '
        'ManufacturingDemandAddReturnSource
        '
        Me.ManufacturingDemandAddReturnSource.Name = "ManufacturingDemandAddReturnSource"
        Me.ManufacturingDemandAddReturnSource.AccessibleName = "إضافة فاتورة مصدر"
        Me.ManufacturingDemandAddReturnSource.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.ManufacturingDemandAddReturnSource.Appearance.Options.UseFont = True
        Me.ManufacturingDemandAddReturnSource.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.ManufacturingDemandAddReturnSource.ImageOptions.SvgImage = CType(resources.GetObject("ManufacturingDemandAddReturnSource.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.ManufacturingDemandAddReturnSource.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.ManufacturingDemandAddReturnSource.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.ManufacturingDemandAddReturnSource.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.ManufacturingDemandAddReturnSource.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ManufacturingDemandAddReturnSource.Size = New System.Drawing.Size(150, 41)
        Me.ManufacturingDemandAddReturnSource.TabIndex = 16
        Me.ManufacturingDemandAddReturnSource.Text = "إضافة فاتورة مصدر"
        Me.ManufacturingDemandAddReturnSource.ToolTip = "إضافة فاتورة بيع أصلية للمردود بكتابة رقم الدفتر والفاتورة"
        '
        'ManufacturingDemandCancel
        '
        Me.ManufacturingDemandCancel.Name = "ManufacturingDemandCancel"
        Me.ManufacturingDemandCancel.AccessibleName = "إلغاء"
        Me.ManufacturingDemandCancel.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.ManufacturingDemandCancel.Appearance.Options.UseFont = True
        Me.ManufacturingDemandCancel.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.ManufacturingDemandCancel.ImageOptions.SvgImage = CType(resources.GetObject("ManufacturingDemandCancel.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.ManufacturingDemandCancel.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.ManufacturingDemandCancel.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.ManufacturingDemandCancel.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.ManufacturingDemandCancel.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ManufacturingDemandCancel.Size = New System.Drawing.Size(150, 41)
        Me.ManufacturingDemandCancel.TabIndex = 17
        Me.ManufacturingDemandCancel.Text = "إلغاء"
        Me.ManufacturingDemandCancel.ToolTip = "إغلاق النافذة دون إنشاء مسودة"
        Me.ManufacturingDemandCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        '
        'FrmManufacturingDemandPreview
        '
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.ManufacturingDemandCancel
        Me.ClientSize = New System.Drawing.Size(1104, 681)
        Me.Controls.Add(Me.ManufacturingDemandTabs)
        Me.Controls.Add(Me.ManufacturingDemandSkipNote)
        Me.Controls.Add(Me.ManufacturingDemandStatus)
        Me.Controls.Add(Me.ManufacturingDemandCommands)
        Me.Controls.Add(Me.ManufacturingDemandEditorsGroup)
        Me.Controls.Add(Me.ManufacturingDemandModeHint)
        Me.Controls.Add(Me.HeaderLabel)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(840, 560)
        Me.Name = "FrmManufacturingDemandPreview"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "التصنيع | إنشاء مذكرة تصنيع مجمعة"
        CType(Me.ManufacturingDemandBook.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ManufacturingDemandProductionDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ManufacturingDemandCutoffDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ManufacturingDemandMode.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ManufacturingDemandAllocationMode.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ManufacturingDemandRawStore.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ManufacturingDemandCutoffDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ManufacturingDemandProductionDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ManufacturingDemandEditorsTable.ResumeLayout(False)
        CType(Me.ManufacturingDemandEditorsGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ManufacturingDemandEditorsGroup.ResumeLayout(False)
        CType(Me.ManufacturingDemandProductsGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ManufacturingDemandProductsView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ManufacturingDemandSourcesView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ManufacturingDemandStoreEditor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ManufacturingDemandUnitEditor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ManufacturingDemandProductsMemo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ManufacturingDemandReturnsGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ManufacturingDemandReturnsView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ManufacturingDemandReturnsMemo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ManufacturingDemandProductsPage.ResumeLayout(False)
        Me.ManufacturingDemandReturnsPage.ResumeLayout(False)
        CType(Me.ManufacturingDemandTabs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ManufacturingDemandTabs.ResumeLayout(False)
        Me.ManufacturingDemandCommands.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
