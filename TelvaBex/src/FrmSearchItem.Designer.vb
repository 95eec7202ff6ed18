Partial Class FrmSearchItem
    Inherits DevExpress.XtraEditors.XtraForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(TelvaBex.FrmSearchItem))
        Me.BtnImageEdit = New DevExpress.XtraEditors.Repository.RepositoryItemImageEdit()
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        Me.GroupControl2 = New DevExpress.XtraEditors.GroupControl()
        Me.SearchHeaderLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.SearchActionsLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.SearchStoreLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.ChSelectAllItem = New DevExpress.XtraEditors.CheckEdit()
        Me.BtnLanguage = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnEnter = New DevExpress.XtraEditors.SimpleButton()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.BtnAddItem = New DevExpress.XtraEditors.SimpleButton()
        Me.StoreID = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl14 = New DevExpress.XtraEditors.LabelControl()
        Me.StoreName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ItemName = New DevExpress.XtraEditors.TextEdit()
        Me.ItemCategory = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ItemFilterGroup = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ItemFilterClassification = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colItemID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemCode = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemCategory = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemCategoryID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemGroupID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemClassificationID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDefultItemBarcode = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemGroup = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemAltasnef = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemType = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemAlwasf = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colIStoreMelsavel = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemCost = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemSar = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemSarJ = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemSarJJ = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemLastSarShra = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemAlraqmAltejary = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemCarName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemCarModel = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemGlassType = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemGlassColor = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemAlmaqas = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemStoreName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemImage = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCarIDNo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCarColor = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCarCountry = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCarMeter = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCarYearMade = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCarMoreInfo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCarStoreInfo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCarHajezInfo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCarSaleInfo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCarEngine = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCarStore = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCarHajez = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCarSale = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemPartNumber = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemModel = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemSecondName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemMadeYear = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemNote = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemTreeName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemKham1 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemKham2 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemKham3 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemKham1Wazn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemKham2Wazn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemKham3Wazn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemTadlee = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemSenf = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemAltol = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemAlard = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemAlertefa = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemSharehaAltol = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemSharehaAlard = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemMasaha = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemForma = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemAdadInForma = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemClolorCount = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemKlasheh = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colMontajColor1 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colMontajColor2 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colMontajColor3 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colMontajColor4 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colMontajColor5 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemTaglef = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemTransfer = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colMontajNote = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemCurrName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.BtnImageEditItemSearch = New DevExpress.XtraEditors.Repository.RepositoryItemImageEdit()
        Me.SidePanel1 = New DevExpress.XtraEditors.SidePanel()
        Me.GridControl2 = New DevExpress.XtraGrid.GridControl()
        Me.GridView2 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colItemGroup2 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridControl3 = New DevExpress.XtraGrid.GridControl()
        Me.GridView3 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colItemAltasnef2 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.PopupMenu1 = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.BarItemHaraka = New DevExpress.XtraBars.BarButtonItem()
        Me.BarMakhzonHaraka = New DevExpress.XtraBars.BarButtonItem()
        Me.BarShowMelsavel = New DevExpress.XtraBars.BarButtonItem()
        Me.BarShowItemPrice = New DevExpress.XtraBars.BarButtonItem()
        Me.BarShowItemUnity = New DevExpress.XtraBars.BarButtonItem()
        Me.BarItem = New DevExpress.XtraBars.BarButtonItem()
        Me.BarBarcodeCreator = New DevExpress.XtraBars.BarButtonItem()
        Me.BarShowItemFolder = New DevExpress.XtraBars.BarButtonItem()
        Me.BarShowItemArsheef = New DevExpress.XtraBars.BarButtonItem()
        Me.BarAddToFatoraTempShra = New DevExpress.XtraBars.BarButtonItem()
        Me.BarManager1 = New DevExpress.XtraBars.BarManager(Me.components)
        Me.barDockControlTop = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlBottom = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlLeft = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlRight = New DevExpress.XtraBars.BarDockControl()
        CType(Me.BtnImageEdit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl2.SuspendLayout()
        CType(Me.ChSelectAllItem.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StoreID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StoreName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemCategory.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemFilterGroup.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemFilterClassification.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BtnImageEditItemSearch, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SidePanel1.SuspendLayout()
        CType(Me.GridControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridControl3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PopupMenu1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BarManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'BtnImageEdit
        '
        Me.BtnImageEdit.AutoHeight = False
        Me.BtnImageEdit.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.BtnImageEdit.Name = "BtnImageEdit"
        '
        'GroupControl1
        '
        Me.GroupControl1.Controls.Add(Me.GroupControl2)
        Me.GroupControl1.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupControl1.Location = New System.Drawing.Point(0, 0)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Size = New System.Drawing.Size(983, 106)
        Me.GroupControl1.TabIndex = 0
        Me.GroupControl1.Text = "بيانات الـصنف"
        '
        'GroupControl2
        '
        Me.GroupControl2.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.GroupControl2.Controls.Add(Me.StoreID)
        Me.GroupControl2.Controls.Add(Me.SearchHeaderLayout)
        Me.GroupControl2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupControl2.Location = New System.Drawing.Point(0, 22)
        Me.GroupControl2.Name = "GroupControl2"
        Me.GroupControl2.ShowCaption = False
        Me.GroupControl2.Size = New System.Drawing.Size(981, 82)
        Me.GroupControl2.TabIndex = 156
        '
        'ChSelectAllItem
        '
        Me.ChSelectAllItem.EnterMoveNextControl = True
        Me.ChSelectAllItem.Location = New System.Drawing.Point(760, 8)
        Me.ChSelectAllItem.Name = "ChSelectAllItem"
        Me.ChSelectAllItem.Properties.AutoWidth = True
        Me.ChSelectAllItem.Properties.Caption = ""
        Me.ChSelectAllItem.Size = New System.Drawing.Size(20, 20)
        Me.ChSelectAllItem.TabIndex = 175
        Me.ChSelectAllItem.ToolTip = "عرض كل الأصناف"
        '
        'BtnLanguage
        '
        Me.BtnLanguage.Appearance.BorderColor = System.Drawing.Color.Black
        Me.BtnLanguage.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnLanguage.Appearance.Options.UseBorderColor = True
        Me.BtnLanguage.Appearance.Options.UseFont = True
        Me.BtnLanguage.Appearance.Options.UseTextOptions = True
        Me.BtnLanguage.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.BtnLanguage.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.BtnLanguage.Location = New System.Drawing.Point(784, 7)
        Me.BtnLanguage.Name = "BtnLanguage"
        Me.BtnLanguage.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnLanguage.Size = New System.Drawing.Size(26, 22)
        Me.BtnLanguage.TabIndex = 155
        Me.BtnLanguage.TabStop = False
        Me.BtnLanguage.Text = "Ar"
        Me.BtnLanguage.ToolTip = "تغيير اللغـــة"
        '
        'BtnEnter
        '
        Me.BtnEnter.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnEnter.Appearance.Options.UseFont = True
        Me.BtnEnter.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.BtnEnter.ImageOptions.Image = CType(resources.GetObject("BtnEnter.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnEnter.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnEnter.Location = New System.Drawing.Point(331, 9)
        Me.BtnEnter.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.BtnEnter.Name = "BtnEnter"
        Me.BtnEnter.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[True]
        Me.BtnEnter.Size = New System.Drawing.Size(18, 18)
        Me.BtnEnter.TabIndex = 153
        Me.BtnEnter.TabStop = False
        Me.BtnEnter.ToolTip = "(Enter)"
        '
        'LabelControl2
        '
        Me.LabelControl2.Location = New System.Drawing.Point(812, 12)
        Me.LabelControl2.Margin = New System.Windows.Forms.Padding(4)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(134, 13)
        Me.LabelControl2.TabIndex = 5
        Me.LabelControl2.Text = "اسم الـصنـف أو رقم الباركود :"
        '
        'BtnAddItem
        '
        Me.BtnAddItem.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnAddItem.Appearance.Options.UseFont = True
        Me.BtnAddItem.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnAddItem.ImageOptions.SvgImage = CType(resources.GetObject("BtnAddItem.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnAddItem.ImageOptions.SvgImageSize = New System.Drawing.Size(22, 22)
        Me.BtnAddItem.Location = New System.Drawing.Point(298, 6)
        Me.BtnAddItem.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.BtnAddItem.Name = "BtnAddItem"
        Me.BtnAddItem.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnAddItem.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[True]
        Me.BtnAddItem.Size = New System.Drawing.Size(24, 24)
        Me.BtnAddItem.TabIndex = 152
        Me.BtnAddItem.TabStop = False
        Me.BtnAddItem.ToolTip = "بطـاقة الصـنـف (F2)"
        '
        'StoreID
        '
        Me.StoreID.Location = New System.Drawing.Point(236, 7)
        Me.StoreID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.StoreID.Name = "StoreID"
        Me.StoreID.Properties.ReadOnly = True
        Me.StoreID.Size = New System.Drawing.Size(12, 22)
        Me.StoreID.TabIndex = 151
        Me.StoreID.TabStop = False
        Me.StoreID.Tag = "CLEAR"
        Me.StoreID.Visible = False
        '
        'LabelControl14
        '
        Me.LabelControl14.Location = New System.Drawing.Point(254, 12)
        Me.LabelControl14.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl14.Name = "LabelControl14"
        Me.LabelControl14.Size = New System.Drawing.Size(37, 13)
        Me.LabelControl14.TabIndex = 150
        Me.LabelControl14.Text = "مخزن عرض الرصيد :"
        '
        'StoreName
        '
        Me.StoreName.Location = New System.Drawing.Point(10, 7)
        Me.StoreName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.StoreName.Name = "StoreName"
        Me.StoreName.Properties.Appearance.Options.UseTextOptions = True
        Me.StoreName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.StoreName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StoreName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear)})
        Me.StoreName.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.StoreName.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.StoreName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.StoreName.Size = New System.Drawing.Size(238, 22)
        Me.StoreName.TabIndex = 149
        Me.StoreName.TabStop = False
        Me.StoreName.Tag = "CLEAR"
        '
        'ItemName
        '
        Me.ItemName.Location = New System.Drawing.Point(329, 7)
        Me.ItemName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ItemName.Name = "ItemName"
        Me.ItemName.Properties.Appearance.Options.UseTextOptions = True
        Me.ItemName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ItemName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ItemName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ItemName.Size = New System.Drawing.Size(427, 22)
        Me.ItemName.TabIndex = 4
        Me.ItemName.Tag = "*"
        '
        'ItemCategory
        '
        Me.ItemCategory.Location = New System.Drawing.Point(627, 62)
        Me.ItemCategory.Name = "ItemCategory"
        Me.ItemCategory.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.ItemCategory.Properties.Appearance.Options.UseFont = True
        Me.ItemCategory.Properties.Appearance.Options.UseTextOptions = True
        Me.ItemCategory.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ItemCategory.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear)})
        Me.ItemCategory.Properties.NullValuePrompt = "الفئة"
        Me.ItemCategory.ToolTip = "فلترة حسب الفئة"
        Me.ItemCategory.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.ItemCategory.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ItemCategory.Size = New System.Drawing.Size(145, 22)
        Me.ItemCategory.TabIndex = 5
        '
        'ItemFilterGroup
        '
        Me.ItemFilterGroup.Location = New System.Drawing.Point(478, 62)
        Me.ItemFilterGroup.Name = "ItemFilterGroup"
        Me.ItemFilterGroup.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.ItemFilterGroup.Properties.Appearance.Options.UseFont = True
        Me.ItemFilterGroup.Properties.Appearance.Options.UseTextOptions = True
        Me.ItemFilterGroup.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ItemFilterGroup.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear)})
        Me.ItemFilterGroup.Properties.NullValuePrompt = "المجموعة"
        Me.ItemFilterGroup.ToolTip = "فلترة حسب المجموعة"
        Me.ItemFilterGroup.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.ItemFilterGroup.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ItemFilterGroup.Size = New System.Drawing.Size(145, 22)
        Me.ItemFilterGroup.TabIndex = 6
        '
        'ItemFilterClassification
        '
        Me.ItemFilterClassification.Location = New System.Drawing.Point(329, 62)
        Me.ItemFilterClassification.Name = "ItemFilterClassification"
        Me.ItemFilterClassification.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.ItemFilterClassification.Properties.Appearance.Options.UseFont = True
        Me.ItemFilterClassification.Properties.Appearance.Options.UseTextOptions = True
        Me.ItemFilterClassification.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ItemFilterClassification.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear)})
        Me.ItemFilterClassification.Properties.NullValuePrompt = "التصنيف"
        Me.ItemFilterClassification.ToolTip = "فلترة حسب التصنيف"
        Me.ItemFilterClassification.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.ItemFilterClassification.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ItemFilterClassification.Size = New System.Drawing.Size(145, 22)
        Me.ItemFilterClassification.TabIndex = 7
        '
        'GridControl1
        '
        Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl1.Location = New System.Drawing.Point(0, 136)
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.Name = "GridControl1"
        Me.GridControl1.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.BtnImageEditItemSearch})
        Me.GridControl1.Size = New System.Drawing.Size(783, 507)
        Me.GridControl1.TabIndex = 3
        Me.GridControl1.TabStop = False
        Me.GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        '
        'GridView1
        '
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colItemID, Me.colItemCode, Me.colItemCategory, Me.colItemGroup, Me.colItemAltasnef, Me.colItemCategoryID, Me.colItemGroupID, Me.colItemClassificationID, Me.colDefultItemBarcode, Me.colItemName, Me.colItemType, Me.colItemAlwasf, Me.colIStoreMelsavel, Me.colItemCost, Me.colItemSar, Me.colItemSarJ, Me.colItemSarJJ, Me.colItemLastSarShra, Me.colItemAlraqmAltejary, Me.colItemCarName, Me.colItemCarModel, Me.colItemGlassType, Me.colItemGlassColor, Me.colItemAlmaqas, Me.colItemStoreName, Me.colItemImage, Me.colCarIDNo, Me.colCarColor, Me.colCarCountry, Me.colCarMeter, Me.colCarYearMade, Me.colCarMoreInfo, Me.colCarStoreInfo, Me.colCarHajezInfo, Me.colCarSaleInfo, Me.colCarEngine, Me.colCarStore, Me.colCarHajez, Me.colCarSale, Me.colItemPartNumber, Me.colItemModel, Me.colItemSecondName, Me.colItemMadeYear, Me.colItemNote, Me.colItemTreeName, Me.colItemKham1, Me.colItemKham2, Me.colItemKham3, Me.colItemKham1Wazn, Me.colItemKham2Wazn, Me.colItemKham3Wazn, Me.colItemTadlee, Me.colItemSenf, Me.colItemAltol, Me.colItemAlard, Me.colItemAlertefa, Me.colItemSharehaAltol, Me.colItemSharehaAlard, Me.colItemMasaha, Me.colItemForma, Me.colItemAdadInForma, Me.colItemClolorCount, Me.colItemKlasheh, Me.colMontajColor1, Me.colMontajColor2, Me.colMontajColor3, Me.colMontajColor4, Me.colMontajColor5, Me.colItemTaglef, Me.colItemTransfer, Me.colMontajNote, Me.colItemCurrName})
        Me.GridView1.CustomizationFormBounds = New System.Drawing.Rectangle(67, 239, 264, 334)
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsPrint.PrintDetails = True
        Me.GridView1.OptionsPrint.PrintFilterInfo = True
        Me.GridView1.OptionsPrint.PrintPreview = True
        Me.GridView1.OptionsView.ShowAutoFilterRow = True
        Me.GridView1.OptionsView.ShowGroupPanel = False
        '
        'colItemID
        '
        Me.colItemID.AppearanceCell.Options.UseTextOptions = True
        Me.colItemID.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemID.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemID.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemID.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemID.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemID.Caption = "رقم الصنف"
        Me.colItemID.FieldName = "ItemID"
        Me.colItemID.MinWidth = 90
        Me.colItemID.Name = "colItemID"
        Me.colItemID.OptionsColumn.AllowFocus = False
        Me.colItemID.Visible = True
        Me.colItemID.VisibleIndex = 0
        Me.colItemID.Width = 72
        '
        'colItemCode
        '
        Me.colItemCode.AppearanceCell.Options.UseTextOptions = True
        Me.colItemCode.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemCode.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemCode.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemCode.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemCode.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemCode.Caption = "كود الصنف"
        Me.colItemCode.FieldName = "ItemCode"
        Me.colItemCode.MinWidth = 90
        Me.colItemCode.Name = "colItemCode"
        Me.colItemCode.OptionsColumn.AllowFocus = False
        Me.colItemCode.OptionsColumn.ReadOnly = True
        Me.colItemCode.Visible = True
        Me.colItemCode.VisibleIndex = 1
        Me.colItemCode.Width = 100
        '
        'colItemCategory
        '
        Me.colItemCategory.AppearanceCell.Options.UseTextOptions = True
        Me.colItemCategory.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemCategory.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemCategory.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemCategory.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemCategory.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemCategory.Caption = "الفئة"
        Me.colItemCategory.FieldName = "ItemCategory"
        Me.colItemCategory.MinWidth = 90
        Me.colItemCategory.Name = "colItemCategory"
        Me.colItemCategory.OptionsColumn.AllowFocus = False
        Me.colItemCategory.OptionsColumn.ReadOnly = True
        Me.colItemCategory.Visible = True
        Me.colItemCategory.VisibleIndex = 3
        Me.colItemCategory.Width = 110
        '
        'colItemCategoryID
        '
        Me.colItemCategoryID.FieldName = "ItemCategoryID"
        Me.colItemCategoryID.MinWidth = 90
        Me.colItemCategoryID.Name = "colItemCategoryID"
        Me.colItemCategoryID.OptionsColumn.AllowFocus = False
        Me.colItemCategoryID.OptionsColumn.AllowShowHide = False
        Me.colItemCategoryID.OptionsColumn.ReadOnly = True
        Me.colItemCategoryID.OptionsColumn.ShowInCustomizationForm = False
        '
        'colItemGroupID
        '
        Me.colItemGroupID.FieldName = "ItemFilterGroupID"
        Me.colItemGroupID.MinWidth = 90
        Me.colItemGroupID.Name = "colItemGroupID"
        Me.colItemGroupID.OptionsColumn.AllowFocus = False
        Me.colItemGroupID.OptionsColumn.AllowShowHide = False
        Me.colItemGroupID.OptionsColumn.ReadOnly = True
        Me.colItemGroupID.OptionsColumn.ShowInCustomizationForm = False
        '
        'colItemClassificationID
        '
        Me.colItemClassificationID.FieldName = "ItemFilterClassificationID"
        Me.colItemClassificationID.MinWidth = 90
        Me.colItemClassificationID.Name = "colItemClassificationID"
        Me.colItemClassificationID.OptionsColumn.AllowFocus = False
        Me.colItemClassificationID.OptionsColumn.AllowShowHide = False
        Me.colItemClassificationID.OptionsColumn.ReadOnly = True
        Me.colItemClassificationID.OptionsColumn.ShowInCustomizationForm = False
        '
        'colDefultItemBarcode
        '
        Me.colDefultItemBarcode.AppearanceCell.Options.UseTextOptions = True
        Me.colDefultItemBarcode.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDefultItemBarcode.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDefultItemBarcode.AppearanceHeader.Options.UseTextOptions = True
        Me.colDefultItemBarcode.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDefultItemBarcode.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDefultItemBarcode.Caption = "الباركود"
        Me.colDefultItemBarcode.FieldName = "DefultItemBarcode"
        Me.colDefultItemBarcode.MinWidth = 90
        Me.colDefultItemBarcode.Name = "colDefultItemBarcode"
        Me.colDefultItemBarcode.OptionsColumn.AllowFocus = False
        Me.colDefultItemBarcode.OptionsColumn.ReadOnly = True
        '
        'colItemName
        '
        Me.colItemName.AppearanceCell.Options.UseTextOptions = True
        Me.colItemName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemName.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemName.Caption = "اسم الصنف"
        Me.colItemName.FieldName = "ItemName"
        Me.colItemName.MinWidth = 180
        Me.colItemName.Name = "colItemName"
        Me.colItemName.OptionsColumn.AllowFocus = False
        Me.colItemName.OptionsColumn.ReadOnly = True
        Me.colItemName.Visible = True
        Me.colItemName.VisibleIndex = 2
        Me.colItemName.Width = 318
        '
        'colItemGroup
        '
        Me.colItemGroup.AppearanceCell.Options.UseTextOptions = True
        Me.colItemGroup.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemGroup.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemGroup.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemGroup.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemGroup.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemGroup.Caption = "المجموعة"
        Me.colItemGroup.FieldName = "ItemFilterGroup"
        Me.colItemGroup.Name = "colItemGroup"
        Me.colItemGroup.OptionsColumn.AllowFocus = False
        Me.colItemGroup.OptionsColumn.ReadOnly = True
        Me.colItemGroup.MinWidth = 90
        Me.colItemGroup.Visible = True
        Me.colItemGroup.VisibleIndex = 4
        Me.colItemGroup.Width = 110
        '
        'colItemAltasnef
        '
        Me.colItemAltasnef.AppearanceCell.Options.UseTextOptions = True
        Me.colItemAltasnef.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemAltasnef.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemAltasnef.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemAltasnef.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemAltasnef.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemAltasnef.Caption = "التصنيف"
        Me.colItemAltasnef.FieldName = "ItemFilterClassification"
        Me.colItemAltasnef.Name = "colItemAltasnef"
        Me.colItemAltasnef.OptionsColumn.AllowFocus = False
        Me.colItemAltasnef.OptionsColumn.ReadOnly = True
        Me.colItemAltasnef.MinWidth = 90
        Me.colItemAltasnef.Visible = True
        Me.colItemAltasnef.VisibleIndex = 5
        Me.colItemAltasnef.Width = 110
        '
        'colItemType
        '
        Me.colItemType.AppearanceCell.Options.UseTextOptions = True
        Me.colItemType.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemType.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemType.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemType.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemType.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemType.Caption = "نوع الصنف"
        Me.colItemType.FieldName = "ItemType"
        Me.colItemType.MinWidth = 90
        Me.colItemType.Name = "colItemType"
        Me.colItemType.OptionsColumn.AllowFocus = False
        Me.colItemType.Width = 66
        '
        'colItemAlwasf
        '
        Me.colItemAlwasf.AppearanceCell.Options.UseTextOptions = True
        Me.colItemAlwasf.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemAlwasf.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemAlwasf.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemAlwasf.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemAlwasf.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemAlwasf.Caption = "الوصف"
        Me.colItemAlwasf.FieldName = "ItemAlwasf"
        Me.colItemAlwasf.MinWidth = 90
        Me.colItemAlwasf.Name = "colItemAlwasf"
        Me.colItemAlwasf.OptionsColumn.AllowFocus = False
        Me.colItemAlwasf.Visible = True
        Me.colItemAlwasf.VisibleIndex = 8
        Me.colItemAlwasf.Width = 220
        '
        'colIStoreMelsavel
        '
        Me.colIStoreMelsavel.AppearanceCell.Options.UseTextOptions = True
        Me.colIStoreMelsavel.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colIStoreMelsavel.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colIStoreMelsavel.AppearanceHeader.Options.UseTextOptions = True
        Me.colIStoreMelsavel.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colIStoreMelsavel.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colIStoreMelsavel.Caption = "الرصيد"
        Me.colIStoreMelsavel.FieldName = "StoreMelsavel"
        Me.colIStoreMelsavel.MinWidth = 90
        Me.colIStoreMelsavel.Name = "colIStoreMelsavel"
        Me.colIStoreMelsavel.OptionsColumn.AllowFocus = False
        Me.colIStoreMelsavel.Visible = True
        Me.colIStoreMelsavel.VisibleIndex = 6
        Me.colIStoreMelsavel.Width = 70
        '
        'colItemCost
        '
        Me.colItemCost.AppearanceCell.Options.UseTextOptions = True
        Me.colItemCost.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemCost.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemCost.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemCost.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemCost.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemCost.Caption = "سعر التكلفة"
        Me.colItemCost.FieldName = "ItemCost"
        Me.colItemCost.MinWidth = 90
        Me.colItemCost.Name = "colItemCost"
        Me.colItemCost.OptionsColumn.AllowFocus = False
        Me.colItemCost.Width = 69
        '
        'colItemSar
        '
        Me.colItemSar.AppearanceCell.Options.UseTextOptions = True
        Me.colItemSar.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemSar.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemSar.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemSar.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemSar.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemSar.Caption = "السعر الأول"
        Me.colItemSar.FieldName = "ItemSar"
        Me.colItemSar.MinWidth = 90
        Me.colItemSar.Name = "colItemSar"
        Me.colItemSar.OptionsColumn.AllowFocus = False
        Me.colItemSar.Visible = True
        Me.colItemSar.VisibleIndex = 7
        '
        'colItemSarJ
        '
        Me.colItemSarJ.AppearanceCell.Options.UseTextOptions = True
        Me.colItemSarJ.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemSarJ.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemSarJ.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemSarJ.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemSarJ.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemSarJ.Caption = "السعر الثاني"
        Me.colItemSarJ.FieldName = "ItemSarJ"
        Me.colItemSarJ.MinWidth = 90
        Me.colItemSarJ.Name = "colItemSarJ"
        Me.colItemSarJ.OptionsColumn.AllowFocus = False
        Me.colItemSarJ.Width = 82
        '
        'colItemSarJJ
        '
        Me.colItemSarJJ.AppearanceCell.Options.UseTextOptions = True
        Me.colItemSarJJ.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemSarJJ.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemSarJJ.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemSarJJ.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemSarJJ.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemSarJJ.Caption = "السعر الثالث"
        Me.colItemSarJJ.FieldName = "ItemSarJJ"
        Me.colItemSarJJ.MinWidth = 90
        Me.colItemSarJJ.Name = "colItemSarJJ"
        Me.colItemSarJJ.OptionsColumn.AllowFocus = False
        '
        'colItemLastSarShra
        '
        Me.colItemLastSarShra.AppearanceCell.Options.UseTextOptions = True
        Me.colItemLastSarShra.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemLastSarShra.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemLastSarShra.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemLastSarShra.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemLastSarShra.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemLastSarShra.Caption = "أخر سعر شراء"
        Me.colItemLastSarShra.FieldName = "ItemLastSarShra"
        Me.colItemLastSarShra.MinWidth = 90
        Me.colItemLastSarShra.Name = "colItemLastSarShra"
        Me.colItemLastSarShra.OptionsColumn.AllowFocus = False
        '
        'colItemAlraqmAltejary
        '
        Me.colItemAlraqmAltejary.AppearanceCell.Options.UseTextOptions = True
        Me.colItemAlraqmAltejary.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemAlraqmAltejary.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemAlraqmAltejary.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemAlraqmAltejary.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemAlraqmAltejary.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemAlraqmAltejary.Caption = "الرقم التجاري"
        Me.colItemAlraqmAltejary.FieldName = "ItemAlraqmAltejary"
        Me.colItemAlraqmAltejary.MinWidth = 90
        Me.colItemAlraqmAltejary.Name = "colItemAlraqmAltejary"
        Me.colItemAlraqmAltejary.OptionsColumn.AllowFocus = False
        Me.colItemAlraqmAltejary.OptionsColumn.AllowShowHide = False
        Me.colItemAlraqmAltejary.OptionsColumn.ReadOnly = True
        '
        'colItemCarName
        '
        Me.colItemCarName.AppearanceCell.Options.UseTextOptions = True
        Me.colItemCarName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemCarName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemCarName.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemCarName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemCarName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemCarName.Caption = "اسم السيارة"
        Me.colItemCarName.FieldName = "ItemCarName"
        Me.colItemCarName.MinWidth = 90
        Me.colItemCarName.Name = "colItemCarName"
        Me.colItemCarName.OptionsColumn.AllowFocus = False
        Me.colItemCarName.OptionsColumn.AllowShowHide = False
        Me.colItemCarName.OptionsColumn.ReadOnly = True
        '
        'colItemCarModel
        '
        Me.colItemCarModel.AppearanceCell.Options.UseTextOptions = True
        Me.colItemCarModel.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemCarModel.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemCarModel.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemCarModel.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemCarModel.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemCarModel.Caption = "موديل السيارة"
        Me.colItemCarModel.FieldName = "ItemCarModel"
        Me.colItemCarModel.MinWidth = 90
        Me.colItemCarModel.Name = "colItemCarModel"
        Me.colItemCarModel.OptionsColumn.AllowFocus = False
        Me.colItemCarModel.OptionsColumn.AllowShowHide = False
        Me.colItemCarModel.OptionsColumn.ReadOnly = True
        '
        'colItemGlassType
        '
        Me.colItemGlassType.AppearanceCell.Options.UseTextOptions = True
        Me.colItemGlassType.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemGlassType.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemGlassType.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemGlassType.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemGlassType.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemGlassType.Caption = "نوع الزجاج"
        Me.colItemGlassType.FieldName = "ItemGlassType"
        Me.colItemGlassType.MinWidth = 90
        Me.colItemGlassType.Name = "colItemGlassType"
        Me.colItemGlassType.OptionsColumn.AllowFocus = False
        Me.colItemGlassType.OptionsColumn.AllowShowHide = False
        Me.colItemGlassType.OptionsColumn.ReadOnly = True
        '
        'colItemGlassColor
        '
        Me.colItemGlassColor.AppearanceCell.Options.UseTextOptions = True
        Me.colItemGlassColor.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemGlassColor.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemGlassColor.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemGlassColor.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemGlassColor.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemGlassColor.Caption = "لون الزجاج"
        Me.colItemGlassColor.FieldName = "ItemGlassColor"
        Me.colItemGlassColor.MinWidth = 90
        Me.colItemGlassColor.Name = "colItemGlassColor"
        Me.colItemGlassColor.OptionsColumn.AllowFocus = False
        Me.colItemGlassColor.OptionsColumn.AllowShowHide = False
        Me.colItemGlassColor.OptionsColumn.ReadOnly = True
        '
        'colItemAlmaqas
        '
        Me.colItemAlmaqas.AppearanceCell.Options.UseTextOptions = True
        Me.colItemAlmaqas.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemAlmaqas.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemAlmaqas.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemAlmaqas.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemAlmaqas.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemAlmaqas.Caption = "المقاس"
        Me.colItemAlmaqas.FieldName = "ItemAlmaqas"
        Me.colItemAlmaqas.MinWidth = 90
        Me.colItemAlmaqas.Name = "colItemAlmaqas"
        Me.colItemAlmaqas.OptionsColumn.AllowFocus = False
        Me.colItemAlmaqas.OptionsColumn.AllowShowHide = False
        Me.colItemAlmaqas.OptionsColumn.ReadOnly = True
        '
        'colItemStoreName
        '
        Me.colItemStoreName.AppearanceCell.Options.UseTextOptions = True
        Me.colItemStoreName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemStoreName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemStoreName.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemStoreName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemStoreName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemStoreName.Caption = "مكان التخزين"
        Me.colItemStoreName.FieldName = "ItemStoreName"
        Me.colItemStoreName.MinWidth = 90
        Me.colItemStoreName.Name = "colItemStoreName"
        Me.colItemStoreName.OptionsColumn.AllowFocus = False
        Me.colItemStoreName.OptionsColumn.ReadOnly = True
        '
        'colItemImage
        '
        Me.colItemImage.AppearanceCell.Options.UseTextOptions = True
        Me.colItemImage.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemImage.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemImage.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemImage.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemImage.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemImage.Caption = "صورة الصنف"
        Me.colItemImage.FieldName = "ItemImage"
        Me.colItemImage.MinWidth = 90
        Me.colItemImage.Name = "colItemImage"
        Me.colItemImage.OptionsColumn.AllowFocus = False
        '
        'colCarIDNo
        '
        Me.colCarIDNo.AppearanceCell.Options.UseTextOptions = True
        Me.colCarIDNo.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCarIDNo.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCarIDNo.AppearanceHeader.Options.UseTextOptions = True
        Me.colCarIDNo.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCarIDNo.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCarIDNo.Caption = "رقم الهيكل"
        Me.colCarIDNo.FieldName = "CarIDNo"
        Me.colCarIDNo.MinWidth = 90
        Me.colCarIDNo.Name = "colCarIDNo"
        Me.colCarIDNo.OptionsColumn.AllowFocus = False
        Me.colCarIDNo.OptionsColumn.AllowShowHide = False
        Me.colCarIDNo.OptionsColumn.ReadOnly = True
        '
        'colCarColor
        '
        Me.colCarColor.AppearanceCell.Options.UseTextOptions = True
        Me.colCarColor.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCarColor.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCarColor.AppearanceHeader.Options.UseTextOptions = True
        Me.colCarColor.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCarColor.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCarColor.Caption = "لون السيارة"
        Me.colCarColor.FieldName = "CarColor"
        Me.colCarColor.MinWidth = 90
        Me.colCarColor.Name = "colCarColor"
        Me.colCarColor.OptionsColumn.AllowFocus = False
        Me.colCarColor.OptionsColumn.AllowShowHide = False
        Me.colCarColor.OptionsColumn.ReadOnly = True
        '
        'colCarCountry
        '
        Me.colCarCountry.AppearanceCell.Options.UseTextOptions = True
        Me.colCarCountry.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCarCountry.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCarCountry.AppearanceHeader.Options.UseTextOptions = True
        Me.colCarCountry.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCarCountry.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCarCountry.Caption = "بلد الصنع"
        Me.colCarCountry.FieldName = "CarCountry"
        Me.colCarCountry.MinWidth = 90
        Me.colCarCountry.Name = "colCarCountry"
        Me.colCarCountry.OptionsColumn.AllowFocus = False
        Me.colCarCountry.OptionsColumn.AllowShowHide = False
        Me.colCarCountry.OptionsColumn.ReadOnly = True
        '
        'colCarMeter
        '
        Me.colCarMeter.AppearanceCell.Options.UseTextOptions = True
        Me.colCarMeter.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCarMeter.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCarMeter.AppearanceHeader.Options.UseTextOptions = True
        Me.colCarMeter.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCarMeter.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCarMeter.Caption = "قراءة العداد"
        Me.colCarMeter.FieldName = "CarMeter"
        Me.colCarMeter.MinWidth = 90
        Me.colCarMeter.Name = "colCarMeter"
        Me.colCarMeter.OptionsColumn.AllowFocus = False
        Me.colCarMeter.OptionsColumn.AllowShowHide = False
        Me.colCarMeter.OptionsColumn.ReadOnly = True
        '
        'colCarYearMade
        '
        Me.colCarYearMade.AppearanceCell.Options.UseTextOptions = True
        Me.colCarYearMade.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCarYearMade.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCarYearMade.AppearanceHeader.Options.UseTextOptions = True
        Me.colCarYearMade.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCarYearMade.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCarYearMade.Caption = "سنة الصنع"
        Me.colCarYearMade.FieldName = "CarYearMade"
        Me.colCarYearMade.MinWidth = 90
        Me.colCarYearMade.Name = "colCarYearMade"
        Me.colCarYearMade.OptionsColumn.AllowFocus = False
        Me.colCarYearMade.OptionsColumn.AllowShowHide = False
        Me.colCarYearMade.OptionsColumn.ReadOnly = True
        '
        'colCarMoreInfo
        '
        Me.colCarMoreInfo.AppearanceCell.Options.UseTextOptions = True
        Me.colCarMoreInfo.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCarMoreInfo.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCarMoreInfo.AppearanceHeader.Options.UseTextOptions = True
        Me.colCarMoreInfo.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCarMoreInfo.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCarMoreInfo.Caption = "بيانات إضافية"
        Me.colCarMoreInfo.FieldName = "CarMoreInfo"
        Me.colCarMoreInfo.MinWidth = 90
        Me.colCarMoreInfo.Name = "colCarMoreInfo"
        Me.colCarMoreInfo.OptionsColumn.AllowFocus = False
        Me.colCarMoreInfo.OptionsColumn.AllowShowHide = False
        Me.colCarMoreInfo.OptionsColumn.ReadOnly = True
        '
        'colCarStoreInfo
        '
        Me.colCarStoreInfo.AppearanceCell.Options.UseTextOptions = True
        Me.colCarStoreInfo.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCarStoreInfo.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCarStoreInfo.AppearanceHeader.Options.UseTextOptions = True
        Me.colCarStoreInfo.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCarStoreInfo.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCarStoreInfo.Caption = "بيانات عرض السيارة"
        Me.colCarStoreInfo.FieldName = "CarStoreInfo"
        Me.colCarStoreInfo.MinWidth = 90
        Me.colCarStoreInfo.Name = "colCarStoreInfo"
        Me.colCarStoreInfo.OptionsColumn.AllowFocus = False
        Me.colCarStoreInfo.OptionsColumn.AllowShowHide = False
        Me.colCarStoreInfo.OptionsColumn.ReadOnly = True
        '
        'colCarHajezInfo
        '
        Me.colCarHajezInfo.AppearanceCell.Options.UseTextOptions = True
        Me.colCarHajezInfo.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCarHajezInfo.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCarHajezInfo.AppearanceHeader.Options.UseTextOptions = True
        Me.colCarHajezInfo.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCarHajezInfo.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCarHajezInfo.Caption = "بيانات حجز السيارة"
        Me.colCarHajezInfo.FieldName = "CarHajezInfo"
        Me.colCarHajezInfo.MinWidth = 90
        Me.colCarHajezInfo.Name = "colCarHajezInfo"
        Me.colCarHajezInfo.OptionsColumn.AllowFocus = False
        Me.colCarHajezInfo.OptionsColumn.AllowShowHide = False
        Me.colCarHajezInfo.OptionsColumn.ReadOnly = True
        '
        'colCarSaleInfo
        '
        Me.colCarSaleInfo.AppearanceCell.Options.UseTextOptions = True
        Me.colCarSaleInfo.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCarSaleInfo.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCarSaleInfo.AppearanceHeader.Options.UseTextOptions = True
        Me.colCarSaleInfo.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCarSaleInfo.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCarSaleInfo.Caption = "بيانات بيع السيارة"
        Me.colCarSaleInfo.FieldName = "CarSaleInfo"
        Me.colCarSaleInfo.MinWidth = 90
        Me.colCarSaleInfo.Name = "colCarSaleInfo"
        Me.colCarSaleInfo.OptionsColumn.AllowFocus = False
        Me.colCarSaleInfo.OptionsColumn.AllowShowHide = False
        Me.colCarSaleInfo.OptionsColumn.ReadOnly = True
        '
        'colCarEngine
        '
        Me.colCarEngine.AppearanceCell.Options.UseTextOptions = True
        Me.colCarEngine.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCarEngine.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCarEngine.AppearanceHeader.Options.UseTextOptions = True
        Me.colCarEngine.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCarEngine.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCarEngine.Caption = "بيانات المحرك"
        Me.colCarEngine.FieldName = "CarEngine"
        Me.colCarEngine.MinWidth = 90
        Me.colCarEngine.Name = "colCarEngine"
        Me.colCarEngine.OptionsColumn.AllowFocus = False
        Me.colCarEngine.OptionsColumn.AllowShowHide = False
        Me.colCarEngine.OptionsColumn.ReadOnly = True
        '
        'colCarStore
        '
        Me.colCarStore.Caption = "colCarStore"
        Me.colCarStore.FieldName = "CarStore"
        Me.colCarStore.MinWidth = 90
        Me.colCarStore.Name = "colCarStore"
        Me.colCarStore.OptionsColumn.AllowFocus = False
        Me.colCarStore.OptionsColumn.AllowShowHide = False
        '
        'colCarHajez
        '
        Me.colCarHajez.Caption = "colCarHajez"
        Me.colCarHajez.FieldName = "CarHajez"
        Me.colCarHajez.MinWidth = 90
        Me.colCarHajez.Name = "colCarHajez"
        Me.colCarHajez.OptionsColumn.AllowFocus = False
        Me.colCarHajez.OptionsColumn.AllowShowHide = False
        '
        'colCarSale
        '
        Me.colCarSale.Caption = "colCarSale"
        Me.colCarSale.FieldName = "CarSale"
        Me.colCarSale.MinWidth = 90
        Me.colCarSale.Name = "colCarSale"
        Me.colCarSale.OptionsColumn.AllowFocus = False
        Me.colCarSale.OptionsColumn.AllowShowHide = False
        '
        'colItemPartNumber
        '
        Me.colItemPartNumber.AppearanceCell.Options.UseTextOptions = True
        Me.colItemPartNumber.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemPartNumber.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemPartNumber.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemPartNumber.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemPartNumber.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemPartNumber.Caption = "رقم القطعة"
        Me.colItemPartNumber.FieldName = "ItemPartNumber"
        Me.colItemPartNumber.MinWidth = 90
        Me.colItemPartNumber.Name = "colItemPartNumber"
        Me.colItemPartNumber.OptionsColumn.AllowFocus = False
        Me.colItemPartNumber.OptionsColumn.ReadOnly = True
        '
        'colItemModel
        '
        Me.colItemModel.AppearanceCell.Options.UseTextOptions = True
        Me.colItemModel.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemModel.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemModel.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemModel.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemModel.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemModel.Caption = "الموديل"
        Me.colItemModel.FieldName = "ItemModel"
        Me.colItemModel.MinWidth = 90
        Me.colItemModel.Name = "colItemModel"
        Me.colItemModel.OptionsColumn.AllowFocus = False
        Me.colItemModel.OptionsColumn.ReadOnly = True
        '
        'colItemSecondName
        '
        Me.colItemSecondName.AppearanceCell.Options.UseTextOptions = True
        Me.colItemSecondName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemSecondName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemSecondName.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemSecondName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemSecondName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemSecondName.Caption = "الاسم التجاري"
        Me.colItemSecondName.FieldName = "ItemSecondName"
        Me.colItemSecondName.MinWidth = 90
        Me.colItemSecondName.Name = "colItemSecondName"
        Me.colItemSecondName.OptionsColumn.AllowFocus = False
        Me.colItemSecondName.OptionsColumn.ReadOnly = True
        '
        'colItemMadeYear
        '
        Me.colItemMadeYear.AppearanceCell.Options.UseTextOptions = True
        Me.colItemMadeYear.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemMadeYear.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemMadeYear.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemMadeYear.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemMadeYear.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemMadeYear.Caption = "سنة الصنع"
        Me.colItemMadeYear.FieldName = "ItemMadeYear"
        Me.colItemMadeYear.MinWidth = 90
        Me.colItemMadeYear.Name = "colItemMadeYear"
        Me.colItemMadeYear.OptionsColumn.AllowFocus = False
        Me.colItemMadeYear.OptionsColumn.ReadOnly = True
        '
        'colItemNote
        '
        Me.colItemNote.AppearanceCell.Options.UseTextOptions = True
        Me.colItemNote.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemNote.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemNote.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemNote.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemNote.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemNote.Caption = "بيانات إضافية"
        Me.colItemNote.FieldName = "ItemNote"
        Me.colItemNote.MinWidth = 90
        Me.colItemNote.Name = "colItemNote"
        Me.colItemNote.OptionsColumn.AllowFocus = False
        Me.colItemNote.OptionsColumn.ReadOnly = True
        '
        'colItemTreeName
        '
        Me.colItemTreeName.AppearanceCell.Options.UseTextOptions = True
        Me.colItemTreeName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemTreeName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemTreeName.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemTreeName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemTreeName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemTreeName.Caption = "اسم الحساب"
        Me.colItemTreeName.FieldName = "ItemTreeName"
        Me.colItemTreeName.MinWidth = 90
        Me.colItemTreeName.Name = "colItemTreeName"
        Me.colItemTreeName.OptionsColumn.AllowFocus = False
        Me.colItemTreeName.OptionsColumn.AllowShowHide = False
        Me.colItemTreeName.OptionsColumn.ReadOnly = True
        '
        'colItemKham1
        '
        Me.colItemKham1.AppearanceCell.Options.UseTextOptions = True
        Me.colItemKham1.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemKham1.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemKham1.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemKham1.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemKham1.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemKham1.Caption = "خام الطبقة الخارجية"
        Me.colItemKham1.FieldName = "ItemKham1"
        Me.colItemKham1.MinWidth = 90
        Me.colItemKham1.Name = "colItemKham1"
        Me.colItemKham1.OptionsColumn.AllowFocus = False
        Me.colItemKham1.OptionsColumn.AllowShowHide = False
        Me.colItemKham1.OptionsColumn.ReadOnly = True
        '
        'colItemKham2
        '
        Me.colItemKham2.AppearanceCell.Options.UseTextOptions = True
        Me.colItemKham2.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemKham2.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemKham2.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemKham2.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemKham2.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemKham2.Caption = "خام الطبقة الداخلية"
        Me.colItemKham2.FieldName = "ItemKham2"
        Me.colItemKham2.MinWidth = 90
        Me.colItemKham2.Name = "colItemKham2"
        Me.colItemKham2.OptionsColumn.AllowFocus = False
        Me.colItemKham2.OptionsColumn.AllowShowHide = False
        Me.colItemKham2.OptionsColumn.ReadOnly = True
        '
        'colItemKham3
        '
        Me.colItemKham3.AppearanceCell.Options.UseTextOptions = True
        Me.colItemKham3.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemKham3.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemKham3.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemKham3.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemKham3.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemKham3.Caption = "خام الزقزاق"
        Me.colItemKham3.FieldName = "ItemKham3"
        Me.colItemKham3.MinWidth = 90
        Me.colItemKham3.Name = "colItemKham3"
        Me.colItemKham3.OptionsColumn.AllowFocus = False
        Me.colItemKham3.OptionsColumn.AllowShowHide = False
        Me.colItemKham3.OptionsColumn.ReadOnly = True
        '
        'colItemKham1Wazn
        '
        Me.colItemKham1Wazn.AppearanceCell.Options.UseTextOptions = True
        Me.colItemKham1Wazn.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemKham1Wazn.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemKham1Wazn.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemKham1Wazn.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemKham1Wazn.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemKham1Wazn.Caption = "وزن خام الطبقة الخارجية"
        Me.colItemKham1Wazn.FieldName = "ItemKham1Wazn"
        Me.colItemKham1Wazn.MinWidth = 90
        Me.colItemKham1Wazn.Name = "colItemKham1Wazn"
        Me.colItemKham1Wazn.OptionsColumn.AllowFocus = False
        Me.colItemKham1Wazn.OptionsColumn.AllowShowHide = False
        Me.colItemKham1Wazn.OptionsColumn.ReadOnly = True
        '
        'colItemKham2Wazn
        '
        Me.colItemKham2Wazn.AppearanceCell.Options.UseTextOptions = True
        Me.colItemKham2Wazn.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemKham2Wazn.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemKham2Wazn.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemKham2Wazn.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemKham2Wazn.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemKham2Wazn.Caption = "وزن خام الطبقة الداخلية"
        Me.colItemKham2Wazn.FieldName = "ItemKham2Wazn"
        Me.colItemKham2Wazn.MinWidth = 90
        Me.colItemKham2Wazn.Name = "colItemKham2Wazn"
        Me.colItemKham2Wazn.OptionsColumn.AllowFocus = False
        Me.colItemKham2Wazn.OptionsColumn.AllowShowHide = False
        Me.colItemKham2Wazn.OptionsColumn.ReadOnly = True
        '
        'colItemKham3Wazn
        '
        Me.colItemKham3Wazn.AppearanceCell.Options.UseTextOptions = True
        Me.colItemKham3Wazn.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemKham3Wazn.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemKham3Wazn.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemKham3Wazn.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemKham3Wazn.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemKham3Wazn.Caption = "وزن خام الزقزاق"
        Me.colItemKham3Wazn.FieldName = "ItemKham3Wazn"
        Me.colItemKham3Wazn.MinWidth = 90
        Me.colItemKham3Wazn.Name = "colItemKham3Wazn"
        Me.colItemKham3Wazn.OptionsColumn.AllowFocus = False
        Me.colItemKham3Wazn.OptionsColumn.AllowShowHide = False
        Me.colItemKham3Wazn.OptionsColumn.ReadOnly = True
        '
        'colItemTadlee
        '
        Me.colItemTadlee.AppearanceCell.Options.UseTextOptions = True
        Me.colItemTadlee.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemTadlee.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemTadlee.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemTadlee.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemTadlee.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemTadlee.Caption = "التظليع"
        Me.colItemTadlee.FieldName = "ItemTadlee"
        Me.colItemTadlee.MinWidth = 90
        Me.colItemTadlee.Name = "colItemTadlee"
        Me.colItemTadlee.OptionsColumn.AllowFocus = False
        Me.colItemTadlee.OptionsColumn.AllowShowHide = False
        Me.colItemTadlee.OptionsColumn.ReadOnly = True
        '
        'colItemSenf
        '
        Me.colItemSenf.AppearanceCell.Options.UseTextOptions = True
        Me.colItemSenf.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemSenf.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemSenf.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemSenf.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemSenf.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemSenf.Caption = "صنف المنتج"
        Me.colItemSenf.FieldName = "ItemSenf"
        Me.colItemSenf.MinWidth = 90
        Me.colItemSenf.Name = "colItemSenf"
        Me.colItemSenf.OptionsColumn.AllowFocus = False
        Me.colItemSenf.OptionsColumn.AllowShowHide = False
        Me.colItemSenf.OptionsColumn.ReadOnly = True
        '
        'colItemAltol
        '
        Me.colItemAltol.AppearanceCell.Options.UseTextOptions = True
        Me.colItemAltol.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemAltol.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemAltol.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemAltol.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemAltol.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemAltol.Caption = "الطول"
        Me.colItemAltol.FieldName = "ItemAltol"
        Me.colItemAltol.MinWidth = 90
        Me.colItemAltol.Name = "colItemAltol"
        Me.colItemAltol.OptionsColumn.AllowFocus = False
        Me.colItemAltol.OptionsColumn.AllowShowHide = False
        Me.colItemAltol.OptionsColumn.ReadOnly = True
        '
        'colItemAlard
        '
        Me.colItemAlard.AppearanceCell.Options.UseTextOptions = True
        Me.colItemAlard.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemAlard.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemAlard.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemAlard.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemAlard.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemAlard.Caption = "العرض"
        Me.colItemAlard.FieldName = "ItemAlard"
        Me.colItemAlard.MinWidth = 90
        Me.colItemAlard.Name = "colItemAlard"
        Me.colItemAlard.OptionsColumn.AllowFocus = False
        Me.colItemAlard.OptionsColumn.AllowShowHide = False
        Me.colItemAlard.OptionsColumn.ReadOnly = True
        '
        'colItemAlertefa
        '
        Me.colItemAlertefa.AppearanceCell.Options.UseTextOptions = True
        Me.colItemAlertefa.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemAlertefa.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemAlertefa.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemAlertefa.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemAlertefa.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemAlertefa.Caption = "الإرتفاع"
        Me.colItemAlertefa.FieldName = "ItemAlertefa"
        Me.colItemAlertefa.MinWidth = 90
        Me.colItemAlertefa.Name = "colItemAlertefa"
        Me.colItemAlertefa.OptionsColumn.AllowFocus = False
        Me.colItemAlertefa.OptionsColumn.AllowShowHide = False
        Me.colItemAlertefa.OptionsColumn.ReadOnly = True
        '
        'colItemSharehaAltol
        '
        Me.colItemSharehaAltol.AppearanceCell.Options.UseTextOptions = True
        Me.colItemSharehaAltol.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemSharehaAltol.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemSharehaAltol.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemSharehaAltol.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemSharehaAltol.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemSharehaAltol.Caption = "طول الشريحة"
        Me.colItemSharehaAltol.FieldName = "ItemSharehaAltol"
        Me.colItemSharehaAltol.MinWidth = 90
        Me.colItemSharehaAltol.Name = "colItemSharehaAltol"
        Me.colItemSharehaAltol.OptionsColumn.AllowFocus = False
        Me.colItemSharehaAltol.OptionsColumn.AllowShowHide = False
        Me.colItemSharehaAltol.OptionsColumn.ReadOnly = True
        '
        'colItemSharehaAlard
        '
        Me.colItemSharehaAlard.AppearanceCell.Options.UseTextOptions = True
        Me.colItemSharehaAlard.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemSharehaAlard.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemSharehaAlard.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemSharehaAlard.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemSharehaAlard.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemSharehaAlard.Caption = "عرض الشريحة"
        Me.colItemSharehaAlard.FieldName = "ItemSharehaAlard"
        Me.colItemSharehaAlard.MinWidth = 90
        Me.colItemSharehaAlard.Name = "colItemSharehaAlard"
        Me.colItemSharehaAlard.OptionsColumn.AllowFocus = False
        Me.colItemSharehaAlard.OptionsColumn.AllowShowHide = False
        Me.colItemSharehaAlard.OptionsColumn.ReadOnly = True
        '
        'colItemMasaha
        '
        Me.colItemMasaha.AppearanceCell.Options.UseTextOptions = True
        Me.colItemMasaha.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemMasaha.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemMasaha.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemMasaha.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemMasaha.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemMasaha.Caption = "المساحة"
        Me.colItemMasaha.FieldName = "ItemMasaha"
        Me.colItemMasaha.MinWidth = 90
        Me.colItemMasaha.Name = "colItemMasaha"
        Me.colItemMasaha.OptionsColumn.AllowFocus = False
        Me.colItemMasaha.OptionsColumn.AllowShowHide = False
        Me.colItemMasaha.OptionsColumn.ReadOnly = True
        '
        'colItemForma
        '
        Me.colItemForma.AppearanceCell.Options.UseTextOptions = True
        Me.colItemForma.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemForma.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemForma.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemForma.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemForma.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemForma.Caption = "الفورمة"
        Me.colItemForma.FieldName = "ItemForma"
        Me.colItemForma.MinWidth = 90
        Me.colItemForma.Name = "colItemForma"
        Me.colItemForma.OptionsColumn.AllowFocus = False
        Me.colItemForma.OptionsColumn.AllowShowHide = False
        Me.colItemForma.OptionsColumn.ReadOnly = True
        '
        'colItemAdadInForma
        '
        Me.colItemAdadInForma.AppearanceCell.Options.UseTextOptions = True
        Me.colItemAdadInForma.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemAdadInForma.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemAdadInForma.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemAdadInForma.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemAdadInForma.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemAdadInForma.Caption = "العدد في الفورمة"
        Me.colItemAdadInForma.FieldName = "ItemAdadInForma"
        Me.colItemAdadInForma.MinWidth = 90
        Me.colItemAdadInForma.Name = "colItemAdadInForma"
        Me.colItemAdadInForma.OptionsColumn.AllowFocus = False
        Me.colItemAdadInForma.OptionsColumn.AllowShowHide = False
        Me.colItemAdadInForma.OptionsColumn.ReadOnly = True
        '
        'colItemClolorCount
        '
        Me.colItemClolorCount.AppearanceCell.Options.UseTextOptions = True
        Me.colItemClolorCount.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemClolorCount.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemClolorCount.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemClolorCount.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemClolorCount.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemClolorCount.Caption = "عدد ألوان الطباعة"
        Me.colItemClolorCount.FieldName = "ItemClolorCount"
        Me.colItemClolorCount.MinWidth = 90
        Me.colItemClolorCount.Name = "colItemClolorCount"
        Me.colItemClolorCount.OptionsColumn.AllowFocus = False
        Me.colItemClolorCount.OptionsColumn.AllowShowHide = False
        Me.colItemClolorCount.OptionsColumn.ReadOnly = True
        '
        'colItemKlasheh
        '
        Me.colItemKlasheh.AppearanceCell.Options.UseTextOptions = True
        Me.colItemKlasheh.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemKlasheh.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemKlasheh.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemKlasheh.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemKlasheh.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemKlasheh.Caption = "الكلاشية"
        Me.colItemKlasheh.FieldName = "ItemKlasheh"
        Me.colItemKlasheh.MinWidth = 90
        Me.colItemKlasheh.Name = "colItemKlasheh"
        Me.colItemKlasheh.OptionsColumn.AllowFocus = False
        Me.colItemKlasheh.OptionsColumn.AllowShowHide = False
        Me.colItemKlasheh.OptionsColumn.ReadOnly = True
        '
        'colMontajColor1
        '
        Me.colMontajColor1.AppearanceCell.Options.UseTextOptions = True
        Me.colMontajColor1.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colMontajColor1.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colMontajColor1.AppearanceHeader.Options.UseTextOptions = True
        Me.colMontajColor1.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colMontajColor1.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colMontajColor1.Caption = "اللون-1"
        Me.colMontajColor1.FieldName = "MontajColor1"
        Me.colMontajColor1.MinWidth = 90
        Me.colMontajColor1.Name = "colMontajColor1"
        Me.colMontajColor1.OptionsColumn.AllowFocus = False
        Me.colMontajColor1.OptionsColumn.AllowShowHide = False
        Me.colMontajColor1.OptionsColumn.ReadOnly = True
        '
        'colMontajColor2
        '
        Me.colMontajColor2.AppearanceCell.Options.UseTextOptions = True
        Me.colMontajColor2.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colMontajColor2.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colMontajColor2.AppearanceHeader.Options.UseTextOptions = True
        Me.colMontajColor2.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colMontajColor2.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colMontajColor2.Caption = "اللون-2"
        Me.colMontajColor2.FieldName = "MontajColor2"
        Me.colMontajColor2.MinWidth = 90
        Me.colMontajColor2.Name = "colMontajColor2"
        Me.colMontajColor2.OptionsColumn.AllowFocus = False
        Me.colMontajColor2.OptionsColumn.AllowShowHide = False
        Me.colMontajColor2.OptionsColumn.ReadOnly = True
        '
        'colMontajColor3
        '
        Me.colMontajColor3.AppearanceCell.Options.UseTextOptions = True
        Me.colMontajColor3.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colMontajColor3.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colMontajColor3.AppearanceHeader.Options.UseTextOptions = True
        Me.colMontajColor3.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colMontajColor3.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colMontajColor3.Caption = "اللون-3"
        Me.colMontajColor3.FieldName = "MontajColor3"
        Me.colMontajColor3.MinWidth = 90
        Me.colMontajColor3.Name = "colMontajColor3"
        Me.colMontajColor3.OptionsColumn.AllowFocus = False
        Me.colMontajColor3.OptionsColumn.AllowShowHide = False
        Me.colMontajColor3.OptionsColumn.ReadOnly = True
        '
        'colMontajColor4
        '
        Me.colMontajColor4.AppearanceCell.Options.UseTextOptions = True
        Me.colMontajColor4.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colMontajColor4.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colMontajColor4.AppearanceHeader.Options.UseTextOptions = True
        Me.colMontajColor4.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colMontajColor4.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colMontajColor4.Caption = "اللون-4"
        Me.colMontajColor4.FieldName = "MontajColor4"
        Me.colMontajColor4.MinWidth = 90
        Me.colMontajColor4.Name = "colMontajColor4"
        Me.colMontajColor4.OptionsColumn.AllowFocus = False
        Me.colMontajColor4.OptionsColumn.AllowShowHide = False
        Me.colMontajColor4.OptionsColumn.ReadOnly = True
        '
        'colMontajColor5
        '
        Me.colMontajColor5.AppearanceCell.Options.UseTextOptions = True
        Me.colMontajColor5.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colMontajColor5.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colMontajColor5.AppearanceHeader.Options.UseTextOptions = True
        Me.colMontajColor5.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colMontajColor5.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colMontajColor5.Caption = "اللون-5"
        Me.colMontajColor5.FieldName = "MontajColor5"
        Me.colMontajColor5.MinWidth = 90
        Me.colMontajColor5.Name = "colMontajColor5"
        Me.colMontajColor5.OptionsColumn.AllowFocus = False
        Me.colMontajColor5.OptionsColumn.AllowShowHide = False
        Me.colMontajColor5.OptionsColumn.ReadOnly = True
        '
        'colItemTaglef
        '
        Me.colItemTaglef.AppearanceCell.Options.UseTextOptions = True
        Me.colItemTaglef.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemTaglef.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemTaglef.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemTaglef.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemTaglef.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemTaglef.Caption = "بيانات التغليف"
        Me.colItemTaglef.FieldName = "ItemTaglef"
        Me.colItemTaglef.MinWidth = 90
        Me.colItemTaglef.Name = "colItemTaglef"
        Me.colItemTaglef.OptionsColumn.AllowFocus = False
        Me.colItemTaglef.OptionsColumn.AllowShowHide = False
        Me.colItemTaglef.OptionsColumn.ReadOnly = True
        '
        'colItemTransfer
        '
        Me.colItemTransfer.AppearanceCell.Options.UseTextOptions = True
        Me.colItemTransfer.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemTransfer.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemTransfer.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemTransfer.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemTransfer.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemTransfer.Caption = "بيانات النقل"
        Me.colItemTransfer.FieldName = "ItemTransfer"
        Me.colItemTransfer.MinWidth = 90
        Me.colItemTransfer.Name = "colItemTransfer"
        Me.colItemTransfer.OptionsColumn.AllowFocus = False
        Me.colItemTransfer.OptionsColumn.AllowShowHide = False
        Me.colItemTransfer.OptionsColumn.ReadOnly = True
        '
        'colMontajNote
        '
        Me.colMontajNote.AppearanceCell.Options.UseTextOptions = True
        Me.colMontajNote.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colMontajNote.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colMontajNote.AppearanceHeader.Options.UseTextOptions = True
        Me.colMontajNote.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colMontajNote.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colMontajNote.Caption = "ملاحظات"
        Me.colMontajNote.FieldName = "MontajNote"
        Me.colMontajNote.MinWidth = 90
        Me.colMontajNote.Name = "colMontajNote"
        Me.colMontajNote.OptionsColumn.AllowFocus = False
        Me.colMontajNote.OptionsColumn.AllowShowHide = False
        Me.colMontajNote.OptionsColumn.ReadOnly = True
        '
        'colItemCurrName
        '
        Me.colItemCurrName.AppearanceCell.Options.UseTextOptions = True
        Me.colItemCurrName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemCurrName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemCurrName.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemCurrName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemCurrName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemCurrName.Caption = "عملة البيع"
        Me.colItemCurrName.FieldName = "ItemCurrName"
        Me.colItemCurrName.MinWidth = 90
        Me.colItemCurrName.Name = "colItemCurrName"
        Me.colItemCurrName.OptionsColumn.AllowFocus = False
        Me.colItemCurrName.OptionsColumn.ReadOnly = True
        '
        'BtnImageEditItemSearch
        '
        Me.BtnImageEditItemSearch.AutoHeight = False
        Me.BtnImageEditItemSearch.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.BtnImageEditItemSearch.ContextImageOptions.Image = CType(resources.GetObject("BtnImageEditItemSearch.ContextImageOptions.Image"), System.Drawing.Image)
        Me.BtnImageEditItemSearch.Name = "BtnImageEditItemSearch"
        '
        'SidePanel1
        '
        Me.SidePanel1.BorderThickness = 0
        Me.SidePanel1.Controls.Add(Me.GridControl2)
        Me.SidePanel1.Controls.Add(Me.GridControl3)
        Me.SidePanel1.Dock = System.Windows.Forms.DockStyle.Right
        Me.SidePanel1.Location = New System.Drawing.Point(783, 78)
        Me.SidePanel1.Name = "SidePanel1"
        Me.SidePanel1.Size = New System.Drawing.Size(LargeSearchGridRowAutoHeightLimit, 565)
        Me.SidePanel1.TabIndex = 6
        Me.SidePanel1.TabStop = False
        Me.SidePanel1.Text = "SidePanelRight"
        '
        'GridControl2
        '
        Me.GridControl2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl2.Location = New System.Drawing.Point(0, 0)
        Me.GridControl2.MainView = Me.GridView2
        Me.GridControl2.Name = "GridControl2"
        Me.GridControl2.Size = New System.Drawing.Size(LargeSearchGridRowAutoHeightLimit, 299)
        Me.GridControl2.TabIndex = 5
        Me.GridControl2.TabStop = False
        Me.GridControl2.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView2})
        '
        'GridView2
        '
        Me.GridView2.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colItemGroup2})
        Me.GridView2.CustomizationFormBounds = New System.Drawing.Rectangle(67, 239, 264, 334)
        Me.GridView2.GridControl = Me.GridControl2
        Me.GridView2.Name = "GridView2"
        Me.GridView2.OptionsPrint.PrintDetails = True
        Me.GridView2.OptionsPrint.PrintFilterInfo = True
        Me.GridView2.OptionsPrint.PrintPreview = True
        Me.GridView2.OptionsView.ShowAutoFilterRow = True
        Me.GridView2.OptionsView.ShowGroupPanel = False
        '
        'colItemGroup2
        '
        Me.colItemGroup2.AppearanceCell.Options.UseTextOptions = True
        Me.colItemGroup2.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemGroup2.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemGroup2.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemGroup2.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemGroup2.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemGroup2.Caption = "المجموعة"
        Me.colItemGroup2.FieldName = "ItemGroup"
        Me.colItemGroup2.MinWidth = 90
        Me.colItemGroup2.Name = "colItemGroup2"
        Me.colItemGroup2.OptionsColumn.AllowFocus = False
        Me.colItemGroup2.Visible = True
        Me.colItemGroup2.VisibleIndex = 0
        Me.colItemGroup2.Width = 56
        '
        'GridControl3
        '
        Me.GridControl3.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GridControl3.Location = New System.Drawing.Point(0, 299)
        Me.GridControl3.MainView = Me.GridView3
        Me.GridControl3.Name = "GridControl3"
        Me.GridControl3.Size = New System.Drawing.Size(LargeSearchGridRowAutoHeightLimit, 266)
        Me.GridControl3.TabIndex = 6
        Me.GridControl3.TabStop = False
        Me.GridControl3.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView3})
        '
        'GridView3
        '
        Me.GridView3.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colItemAltasnef2})
        Me.GridView3.CustomizationFormBounds = New System.Drawing.Rectangle(67, 239, 264, 334)
        Me.GridView3.GridControl = Me.GridControl3
        Me.GridView3.Name = "GridView3"
        Me.GridView3.OptionsPrint.PrintDetails = True
        Me.GridView3.OptionsPrint.PrintFilterInfo = True
        Me.GridView3.OptionsPrint.PrintPreview = True
        Me.GridView3.OptionsView.ShowAutoFilterRow = True
        Me.GridView3.OptionsView.ShowGroupPanel = False
        '
        'colItemAltasnef2
        '
        Me.colItemAltasnef2.AppearanceCell.Options.UseTextOptions = True
        Me.colItemAltasnef2.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemAltasnef2.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemAltasnef2.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemAltasnef2.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemAltasnef2.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemAltasnef2.Caption = "التـصـنـيـف"
        Me.colItemAltasnef2.FieldName = "ItemAltasnef"
        Me.colItemAltasnef2.MinWidth = 90
        Me.colItemAltasnef2.Name = "colItemAltasnef2"
        Me.colItemAltasnef2.OptionsColumn.AllowFocus = False
        Me.colItemAltasnef2.Visible = True
        Me.colItemAltasnef2.VisibleIndex = 0
        Me.colItemAltasnef2.Width = 56
        '
        'PopupMenu1
        '
        Me.PopupMenu1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.BarItemHaraka), New DevExpress.XtraBars.LinkPersistInfo(Me.BarMakhzonHaraka), New DevExpress.XtraBars.LinkPersistInfo(Me.BarShowMelsavel), New DevExpress.XtraBars.LinkPersistInfo(Me.BarShowItemPrice), New DevExpress.XtraBars.LinkPersistInfo(Me.BarShowItemUnity), New DevExpress.XtraBars.LinkPersistInfo(Me.BarItem, True), New DevExpress.XtraBars.LinkPersistInfo(Me.BarBarcodeCreator), New DevExpress.XtraBars.LinkPersistInfo(Me.BarShowItemFolder), New DevExpress.XtraBars.LinkPersistInfo(Me.BarShowItemArsheef), New DevExpress.XtraBars.LinkPersistInfo(Me.BarAddToFatoraTempShra)})
        Me.PopupMenu1.Manager = Me.BarManager1
        Me.PopupMenu1.Name = "PopupMenu1"
        '
        'BarItemHaraka
        '
        Me.BarItemHaraka.Caption = "حـركـة صـنـف"
        Me.BarItemHaraka.Id = 1
        Me.BarItemHaraka.ImageOptions.SvgImage = CType(resources.GetObject("BarItemHaraka.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BarItemHaraka.Name = "BarItemHaraka"
        '
        'BarMakhzonHaraka
        '
        Me.BarMakhzonHaraka.Caption = "حـركـة الـمـخـزون"
        Me.BarMakhzonHaraka.Id = 0
        Me.BarMakhzonHaraka.ImageOptions.SvgImage = CType(resources.GetObject("BarMakhzonHaraka.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BarMakhzonHaraka.Name = "BarMakhzonHaraka"
        '
        'BarShowMelsavel
        '
        Me.BarShowMelsavel.Caption = "عرض رصيد الصف"
        Me.BarShowMelsavel.Id = 11
        Me.BarShowMelsavel.ImageOptions.SvgImage = CType(resources.GetObject("BarShowMelsavel.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BarShowMelsavel.Name = "BarShowMelsavel"
        '
        'BarShowItemPrice
        '
        Me.BarShowItemPrice.Caption = "عرض أسعار الصنف"
        Me.BarShowItemPrice.Id = 9
        Me.BarShowItemPrice.ImageOptions.SvgImage = CType(resources.GetObject("BarShowItemPrice.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BarShowItemPrice.Name = "BarShowItemPrice"
        '
        'BarShowItemUnity
        '
        Me.BarShowItemUnity.Caption = "عرض وحدات الصنف"
        Me.BarShowItemUnity.Id = 10
        Me.BarShowItemUnity.ImageOptions.SvgImage = CType(resources.GetObject("BarShowItemUnity.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BarShowItemUnity.Name = "BarShowItemUnity"
        '
        'BarItem
        '
        Me.BarItem.Caption = "بطاقة الصنف"
        Me.BarItem.Id = 6
        Me.BarItem.ImageOptions.SvgImage = CType(resources.GetObject("BarItem.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BarItem.Name = "BarItem"
        '
        'BarBarcodeCreator
        '
        Me.BarBarcodeCreator.Caption = "صانع الأكواد"
        Me.BarBarcodeCreator.Id = 13
        Me.BarBarcodeCreator.ImageOptions.SvgImage = CType(resources.GetObject("BarBarcodeCreator.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BarBarcodeCreator.Name = "BarBarcodeCreator"
        '
        'BarShowItemFolder
        '
        Me.BarShowItemFolder.Caption = "عرض مجلد الصنف"
        Me.BarShowItemFolder.Id = 8
        Me.BarShowItemFolder.ImageOptions.SvgImage = CType(resources.GetObject("BarShowItemFolder.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BarShowItemFolder.Name = "BarShowItemFolder"
        '
        'BarShowItemArsheef
        '
        Me.BarShowItemArsheef.Caption = "عرض أرشيف الصنف"
        Me.BarShowItemArsheef.Id = 12
        Me.BarShowItemArsheef.ImageOptions.SvgImage = CType(resources.GetObject("BarShowItemArsheef.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BarShowItemArsheef.Name = "BarShowItemArsheef"
        '
        'BarAddToFatoraTempShra
        '
        Me.BarAddToFatoraTempShra.Caption = "إضافة إلى طلبية الشراء"
        Me.BarAddToFatoraTempShra.Id = 7
        Me.BarAddToFatoraTempShra.ImageOptions.SvgImage = CType(resources.GetObject("BarAddToFatoraTempShra.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BarAddToFatoraTempShra.Name = "BarAddToFatoraTempShra"
        '
        'BarManager1
        '
        Me.BarManager1.DockControls.Add(Me.barDockControlTop)
        Me.BarManager1.DockControls.Add(Me.barDockControlBottom)
        Me.BarManager1.DockControls.Add(Me.barDockControlLeft)
        Me.BarManager1.DockControls.Add(Me.barDockControlRight)
        Me.BarManager1.Form = Me
        Me.BarManager1.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.BarMakhzonHaraka, Me.BarItemHaraka, Me.BarItem, Me.BarAddToFatoraTempShra, Me.BarShowItemFolder, Me.BarShowItemPrice, Me.BarShowItemUnity, Me.BarShowMelsavel, Me.BarShowItemArsheef, Me.BarBarcodeCreator})
        Me.BarManager1.MaxItemId = 14
        '
        'barDockControlTop
        '
        Me.barDockControlTop.CausesValidation = False
        Me.barDockControlTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.barDockControlTop.Location = New System.Drawing.Point(0, 0)
        Me.barDockControlTop.Manager = Me.BarManager1
        Me.barDockControlTop.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.barDockControlTop.Size = New System.Drawing.Size(983, 0)
        '
        'barDockControlBottom
        '
        Me.barDockControlBottom.CausesValidation = False
        Me.barDockControlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.barDockControlBottom.Location = New System.Drawing.Point(0, 643)
        Me.barDockControlBottom.Manager = Me.BarManager1
        Me.barDockControlBottom.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.barDockControlBottom.Size = New System.Drawing.Size(983, 0)
        '
        'barDockControlLeft
        '
        Me.barDockControlLeft.CausesValidation = False
        Me.barDockControlLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.barDockControlLeft.Location = New System.Drawing.Point(0, 0)
        Me.barDockControlLeft.Manager = Me.BarManager1
        Me.barDockControlLeft.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.barDockControlLeft.Size = New System.Drawing.Size(0, 643)
        '
        'barDockControlRight
        '
        Me.barDockControlRight.CausesValidation = False
        Me.barDockControlRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.barDockControlRight.Location = New System.Drawing.Point(983, 0)
        Me.barDockControlRight.Manager = Me.BarManager1
        Me.barDockControlRight.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.barDockControlRight.Size = New System.Drawing.Size(0, 643)
        '
        'FrmSearchItem
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(983, 643)
        Me.SearchHeaderLayout.ColumnCount = 3
        Me.SearchHeaderLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 154.0!))
        Me.SearchHeaderLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.SearchHeaderLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        Me.SearchHeaderLayout.RowCount = 2
        Me.SearchHeaderLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.SearchHeaderLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.SearchHeaderLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SearchHeaderLayout.Padding = New System.Windows.Forms.Padding(8, 4, 8, 6)
        Me.SearchHeaderLayout.Name = "SearchHeaderLayout"
        Me.SearchHeaderLayout.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.SearchHeaderLayout.Controls.Add(Me.LabelControl2, 0, 0)
        Me.SearchHeaderLayout.Controls.Add(Me.ItemName, 1, 0)
        Me.SearchHeaderLayout.Controls.Add(Me.LabelControl14, 0, 1)
        Me.SearchHeaderLayout.Controls.Add(Me.SearchStoreLayout, 1, 1)
        Me.SearchHeaderLayout.Controls.Add(Me.SearchActionsLayout, 2, 0)
        Me.SearchHeaderLayout.SetRowSpan(Me.SearchActionsLayout, 2)
        '
        'SearchActionsLayout
        '
        Me.SearchActionsLayout.ColumnCount = 2
        Me.SearchActionsLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.SearchActionsLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.SearchActionsLayout.RowCount = 2
        Me.SearchActionsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.SearchActionsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.SearchActionsLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SearchActionsLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.SearchActionsLayout.Name = "SearchActionsLayout"
        Me.SearchActionsLayout.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.SearchActionsLayout.Controls.Add(Me.BtnEnter, 0, 0)
        Me.SearchActionsLayout.Controls.Add(Me.BtnAddItem, 1, 0)
        Me.SearchActionsLayout.Controls.Add(Me.BtnLanguage, 0, 1)
        Me.SearchActionsLayout.Controls.Add(Me.ChSelectAllItem, 1, 1)
        '
        'SearchStoreLayout
        '
        Me.SearchStoreLayout.ColumnCount = 4
        Me.SearchStoreLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.SearchStoreLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.SearchStoreLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.SearchStoreLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.SearchStoreLayout.RowCount = 1
        Me.SearchStoreLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.SearchStoreLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SearchStoreLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.SearchStoreLayout.Name = "SearchStoreLayout"
        Me.SearchStoreLayout.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.SearchStoreLayout.Controls.Add(Me.StoreName, 0, 0)
        Me.SearchStoreLayout.Controls.Add(Me.ItemCategory, 1, 0)
        Me.SearchStoreLayout.Controls.Add(Me.ItemFilterGroup, 2, 0)
        Me.SearchStoreLayout.Controls.Add(Me.ItemFilterClassification, 3, 0)
        '
        'LabelControl2
        '
        Me.LabelControl2.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LabelControl14.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LabelControl2.Size = New System.Drawing.Size(146, 22)
        Me.LabelControl14.Size = New System.Drawing.Size(146, 22)
        Me.LabelControl2.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LabelControl14.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LabelControl2.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LabelControl14.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LabelControl2.Appearance.Options.UseTextOptions = True
        Me.LabelControl14.Appearance.Options.UseTextOptions = True
        Me.LabelControl2.Margin = New System.Windows.Forms.Padding(4)
        Me.LabelControl14.Margin = New System.Windows.Forms.Padding(4)
        Me.LabelControl2.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelControl14.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnLanguage.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.ChSelectAllItem.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.BtnEnter.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.BtnAddItem.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.ItemName.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.StoreName.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemCategory.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemFilterGroup.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemFilterClassification.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemName.Margin = New System.Windows.Forms.Padding(3)
        Me.StoreName.Margin = New System.Windows.Forms.Padding(3)
        Me.ItemCategory.Margin = New System.Windows.Forms.Padding(3)
        Me.ItemFilterGroup.Margin = New System.Windows.Forms.Padding(3)
        Me.ItemFilterClassification.Margin = New System.Windows.Forms.Padding(3)
        Me.BtnLanguage.AccessibleName = "تغيير لغة الكتابة"
        Me.ChSelectAllItem.AccessibleName = "عرض كل الأصناف"
        Me.SearchHeaderLayout.TabIndex = 0
        Me.SearchHeaderLayout.TabStop = False
        Me.ItemName.TabIndex = 0
        Me.SearchStoreLayout.TabIndex = 1
        Me.SearchStoreLayout.TabStop = False
        Me.StoreName.TabIndex = 0
        Me.ItemCategory.TabIndex = 1
        Me.ItemFilterGroup.TabIndex = 2
        Me.ItemFilterClassification.TabIndex = 3
        Me.SearchActionsLayout.TabIndex = 2
        Me.SearchActionsLayout.TabStop = False
        Me.BtnEnter.TabIndex = 0
        Me.BtnAddItem.TabIndex = 1
        Me.BtnLanguage.TabIndex = 2
        Me.ChSelectAllItem.TabIndex = 3
        Me.ChSelectAllItem.Visible = False
        Me.StoreName.TabStop = True
        Me.BtnLanguage.TabStop = True
        Me.BtnEnter.TabStop = True
        Me.BtnAddItem.TabStop = True
        Me.LabelControl2.TabStop = False
        Me.LabelControl14.TabStop = False
        Me.Controls.Add(Me.GridControl1)
        Me.Controls.Add(Me.SidePanel1)
        Me.Controls.Add(Me.GroupControl1)
        Me.Controls.Add(Me.barDockControlLeft)
        Me.Controls.Add(Me.barDockControlRight)
        Me.Controls.Add(Me.barDockControlBottom)
        Me.Controls.Add(Me.barDockControlTop)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.KeyPreview = True
        Me.Name = "FrmSearchItem"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "البحث عـن صـنف"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        CType(Me.BtnImageEdit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl2.ResumeLayout(False)
        Me.GroupControl2.PerformLayout()
        CType(Me.ChSelectAllItem.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StoreID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StoreName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemCategory.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemFilterGroup.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemFilterClassification.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BtnImageEditItemSearch, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SidePanel1.ResumeLayout(False)
        CType(Me.GridControl2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridControl3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PopupMenu1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BarManager1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
