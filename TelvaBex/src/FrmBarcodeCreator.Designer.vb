Partial Class FrmBarcodeCreator
    Inherits DevExpress.XtraEditors.XtraForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmBarcodeCreator))
        Me.SidePanel1 = New DevExpress.XtraEditors.SidePanel()
        Me.PanelControl1 = New DevExpress.XtraEditors.PanelControl()
        Me.HozmaActionPanel = New DevExpress.XtraEditors.PanelControl()
        Me.BtnPrintHozmaSlabs = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnPrintHozmaDetails = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnPrintHozmaSummary = New DevExpress.XtraEditors.SimpleButton()
        Me.HozmaSummaryPanel = New DevExpress.XtraEditors.PanelControl()
        Me.LblHozmaSummary = New DevExpress.XtraEditors.LabelControl()
        Me.LblHozmaItemName = New DevExpress.XtraEditors.LabelControl()
        Me.ChHideSar = New DevExpress.XtraEditors.CheckEdit()
        Me.LabelControl6 = New DevExpress.XtraEditors.LabelControl()
        Me.CodePrinter = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl5 = New DevExpress.XtraEditors.LabelControl()
        Me.CodeLabelSize = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.GroupInVisibleField = New DevExpress.XtraEditors.GroupControl()
        Me.IDNumber = New DevExpress.XtraEditors.LabelControl()
        Me.BtnNew = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnPrint = New DevExpress.XtraEditors.SimpleButton()
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.GridIDNumber = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridBarcode = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridTitel = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridText1 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridText2 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        Me.Text2 = New DevExpress.XtraEditors.MemoEdit()
        Me.Text1 = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.Titel = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl4 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl()
        Me.Barcode = New DevExpress.XtraEditors.TextEdit()
        Me.GridControl2 = New DevExpress.XtraGrid.GridControl()
        Me.GridView2 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colGridIndex = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colIDNumber = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDefultItemBarcode = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSlahiaDate = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colUnitID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colUnitName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colUnitKmia = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colAltol = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colAlard = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colHozmaArea = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colAlertefa = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colAladad = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colFatoraKmia = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colMaxUnitKmia = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colKmia = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCurrSar = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridItemAlKhasm = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemCost = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSum = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colStoreID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemGroup = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemAltasnef = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemAlwasf = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemSar = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemAledafat = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colStoreName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCarIDNo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemHasSerialNumber = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemSarPay = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemSarPayJ = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colKmiaNisba = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemKmiaNisba = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemPartNumber = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemModel = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemSecondName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemMadeYear = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemStoreName2 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemAlraqmAltejary = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemCarName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemCarModel = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemGlassType = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemGlassColor = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemAlmaqas = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colMontajItemNisba = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemBayan = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemOnPay = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSmartDeviceID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colAlhozma = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCysarexBarcodeID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCysarexBarcode = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.SidePanel1.SuspendLayout()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        CType(Me.HozmaActionPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.HozmaActionPanel.SuspendLayout()
        CType(Me.HozmaSummaryPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.HozmaSummaryPanel.SuspendLayout()
        CType(Me.ChHideSar.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CodePrinter.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CodeLabelSize.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupInVisibleField, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupInVisibleField.SuspendLayout()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        CType(Me.Text2.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Text1.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Titel.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Barcode.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'SidePanel1
        '
        Me.SidePanel1.Controls.Add(Me.GridControl1)
        Me.SidePanel1.Controls.Add(Me.GridControl2)
        Me.SidePanel1.Controls.Add(Me.GroupControl1)
        Me.SidePanel1.Controls.Add(Me.HozmaSummaryPanel)
        Me.SidePanel1.Controls.Add(Me.HozmaActionPanel)
        Me.SidePanel1.Controls.Add(Me.PanelControl1)
        Me.SidePanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SidePanel1.Location = New System.Drawing.Point(0, 0)
        Me.SidePanel1.Name = "SidePanel1"
        Me.SidePanel1.Size = New System.Drawing.Size(749, 545)
        Me.SidePanel1.TabIndex = 0
        Me.SidePanel1.Text = "SidePanel1"
        '
        'PanelControl1
        '
        Me.PanelControl1.Controls.Add(Me.ChHideSar)
        Me.PanelControl1.Controls.Add(Me.LabelControl6)
        Me.PanelControl1.Controls.Add(Me.CodePrinter)
        Me.PanelControl1.Controls.Add(Me.LabelControl5)
        Me.PanelControl1.Controls.Add(Me.CodeLabelSize)
        Me.PanelControl1.Controls.Add(Me.GroupInVisibleField)
        Me.PanelControl1.Controls.Add(Me.BtnNew)
        Me.PanelControl1.Controls.Add(Me.BtnPrint)
        Me.PanelControl1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelControl1.Location = New System.Drawing.Point(0, 500)
        Me.PanelControl1.MaximumSize = New System.Drawing.Size(0, 45)
        Me.PanelControl1.MinimumSize = New System.Drawing.Size(0, 45)
        Me.PanelControl1.Name = "PanelControl1"
        Me.PanelControl1.Size = New System.Drawing.Size(749, 45)
        Me.PanelControl1.TabIndex = 15
        '
        'HozmaActionPanel
        '
        Me.HozmaActionPanel.Controls.Add(Me.BtnPrintHozmaSlabs)
        Me.HozmaActionPanel.Controls.Add(Me.BtnPrintHozmaDetails)
        Me.HozmaActionPanel.Controls.Add(Me.BtnPrintHozmaSummary)
        Me.HozmaActionPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.HozmaActionPanel.Location = New System.Drawing.Point(0, 452)
        Me.HozmaActionPanel.MaximumSize = New System.Drawing.Size(0, 48)
        Me.HozmaActionPanel.MinimumSize = New System.Drawing.Size(0, 48)
        Me.HozmaActionPanel.Name = "HozmaActionPanel"
        Me.HozmaActionPanel.Size = New System.Drawing.Size(749, 48)
        Me.HozmaActionPanel.TabIndex = 185
        Me.HozmaActionPanel.Visible = False
        '
        'BtnPrintHozmaSlabs
        '
        Me.BtnPrintHozmaSlabs.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.BtnPrintHozmaSlabs.Appearance.Options.UseFont = True
        Me.BtnPrintHozmaSlabs.Location = New System.Drawing.Point(501, 4)
        Me.BtnPrintHozmaSlabs.Name = "BtnPrintHozmaSlabs"
        Me.BtnPrintHozmaSlabs.Size = New System.Drawing.Size(237, 40)
        Me.BtnPrintHozmaSlabs.TabIndex = 2
        Me.BtnPrintHozmaSlabs.Text = "طباعة ملصقات الألواح"
        Me.BtnPrintHozmaSlabs.ToolTip = "يسار: طباعة مباشرة، يمين: معاينة"
        '
        'BtnPrintHozmaDetails
        '
        Me.BtnPrintHozmaDetails.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.BtnPrintHozmaDetails.Appearance.Options.UseFont = True
        Me.BtnPrintHozmaDetails.Location = New System.Drawing.Point(256, 4)
        Me.BtnPrintHozmaDetails.Name = "BtnPrintHozmaDetails"
        Me.BtnPrintHozmaDetails.Size = New System.Drawing.Size(237, 40)
        Me.BtnPrintHozmaDetails.TabIndex = 1
        Me.BtnPrintHozmaDetails.Text = "طباعة قائمة الألواح"
        Me.BtnPrintHozmaDetails.ToolTip = "يسار: طباعة مباشرة، يمين: معاينة"
        '
        'BtnPrintHozmaSummary
        '
        Me.BtnPrintHozmaSummary.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.BtnPrintHozmaSummary.Appearance.Options.UseFont = True
        Me.BtnPrintHozmaSummary.Location = New System.Drawing.Point(11, 4)
        Me.BtnPrintHozmaSummary.Name = "BtnPrintHozmaSummary"
        Me.BtnPrintHozmaSummary.Size = New System.Drawing.Size(237, 40)
        Me.BtnPrintHozmaSummary.TabIndex = 0
        Me.BtnPrintHozmaSummary.Text = "طباعة بطاقة الحزمة"
        Me.BtnPrintHozmaSummary.ToolTip = "يسار: طباعة مباشرة، يمين: معاينة"
        '
        'HozmaSummaryPanel
        '
        Me.HozmaSummaryPanel.Controls.Add(Me.LblHozmaSummary)
        Me.HozmaSummaryPanel.Controls.Add(Me.LblHozmaItemName)
        Me.HozmaSummaryPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.HozmaSummaryPanel.Location = New System.Drawing.Point(0, 0)
        Me.HozmaSummaryPanel.MaximumSize = New System.Drawing.Size(0, 78)
        Me.HozmaSummaryPanel.MinimumSize = New System.Drawing.Size(0, 78)
        Me.HozmaSummaryPanel.Name = "HozmaSummaryPanel"
        Me.HozmaSummaryPanel.Size = New System.Drawing.Size(749, 78)
        Me.HozmaSummaryPanel.TabIndex = 186
        Me.HozmaSummaryPanel.Visible = False
        '
        'LblHozmaSummary
        '
        Me.LblHozmaSummary.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.LblHozmaSummary.Appearance.Options.UseFont = True
        Me.LblHozmaSummary.Appearance.Options.UseTextOptions = True
        Me.LblHozmaSummary.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblHozmaSummary.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.LblHozmaSummary.Location = New System.Drawing.Point(11, 43)
        Me.LblHozmaSummary.Name = "LblHozmaSummary"
        Me.LblHozmaSummary.Size = New System.Drawing.Size(727, 27)
        Me.LblHozmaSummary.TabIndex = 1
        Me.LblHozmaSummary.Text = "الحزمة: - | عدد الألواح: 0 | الإجمالي: 0.000 م²"
        '
        'LblHozmaItemName
        '
        Me.LblHozmaItemName.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.LblHozmaItemName.Appearance.Options.UseFont = True
        Me.LblHozmaItemName.Appearance.Options.UseTextOptions = True
        Me.LblHozmaItemName.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblHozmaItemName.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.LblHozmaItemName.Location = New System.Drawing.Point(11, 8)
        Me.LblHozmaItemName.Name = "LblHozmaItemName"
        Me.LblHozmaItemName.Size = New System.Drawing.Size(727, 29)
        Me.LblHozmaItemName.TabIndex = 0
        Me.LblHozmaItemName.Text = "اسم الصنف"
        '
        'ChHideSar
        '
        Me.ChHideSar.EditValue = True
        Me.ChHideSar.EnterMoveNextControl = True
        Me.ChHideSar.Location = New System.Drawing.Point(30, 12)
        Me.ChHideSar.Name = "ChHideSar"
        Me.ChHideSar.Properties.AutoWidth = True
        Me.ChHideSar.Properties.Caption = "إخفاء سعر البيع"
        Me.ChHideSar.Size = New System.Drawing.Size(94, 20)
        Me.ChHideSar.TabIndex = 184
        Me.ChHideSar.ToolTip = "إخفاء سعر البيع"
        '
        'LabelControl6
        '
        Me.LabelControl6.Appearance.Options.UseFont = True
        Me.LabelControl6.Location = New System.Drawing.Point(357, 16)
        Me.LabelControl6.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl6.Name = "LabelControl6"
        Me.LabelControl6.Size = New System.Drawing.Size(75, 13)
        Me.LabelControl6.TabIndex = 182
        Me.LabelControl6.Text = "طابعة البـاركود :"
        '
        'CodePrinter
        '
        Me.CodePrinter.Location = New System.Drawing.Point(133, 11)
        Me.CodePrinter.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.CodePrinter.Name = "CodePrinter"
        Me.CodePrinter.Properties.Appearance.Options.UseFont = True
        Me.CodePrinter.Properties.Appearance.Options.UseTextOptions = True
        Me.CodePrinter.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.CodePrinter.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CodePrinter.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.CodePrinter.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.CodePrinter.Size = New System.Drawing.Size(220, 22)
        Me.CodePrinter.TabIndex = 183
        Me.CodePrinter.TabStop = False
        '
        'LabelControl5
        '
        Me.LabelControl5.Appearance.Options.UseFont = True
        Me.LabelControl5.Location = New System.Drawing.Point(554, 16)
        Me.LabelControl5.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl5.Name = "LabelControl5"
        Me.LabelControl5.Size = New System.Drawing.Size(73, 13)
        Me.LabelControl5.TabIndex = 180
        Me.LabelControl5.Text = "مقاس الباركود :"
        '
        'CodeLabelSize
        '
        Me.CodeLabelSize.EditValue = "الإفتراضي"
        Me.CodeLabelSize.Location = New System.Drawing.Point(447, 11)
        Me.CodeLabelSize.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.CodeLabelSize.Name = "CodeLabelSize"
        Me.CodeLabelSize.Properties.Appearance.Options.UseFont = True
        Me.CodeLabelSize.Properties.Appearance.Options.UseTextOptions = True
        Me.CodeLabelSize.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.CodeLabelSize.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CodeLabelSize.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.CodeLabelSize.Properties.Items.AddRange(New Object() {"الإفتراضي", "الـميــــــزان"})
        Me.CodeLabelSize.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.CodeLabelSize.Size = New System.Drawing.Size(100, 22)
        Me.CodeLabelSize.TabIndex = 181
        Me.CodeLabelSize.TabStop = False
        Me.CodeLabelSize.Tag = "index"
        '
        'GroupInVisibleField
        '
        Me.GroupInVisibleField.Controls.Add(Me.IDNumber)
        Me.GroupInVisibleField.Dock = System.Windows.Forms.DockStyle.Left
        Me.GroupInVisibleField.Location = New System.Drawing.Point(2, 2)
        Me.GroupInVisibleField.Name = "GroupInVisibleField"
        Me.GroupInVisibleField.ShowCaption = False
        Me.GroupInVisibleField.Size = New System.Drawing.Size(10, 41)
        Me.GroupInVisibleField.TabIndex = 5
        Me.GroupInVisibleField.Visible = False
        '
        'IDNumber
        '
        Me.IDNumber.Location = New System.Drawing.Point(10, 14)
        Me.IDNumber.Name = "IDNumber"
        Me.IDNumber.Size = New System.Drawing.Size(52, 13)
        Me.IDNumber.TabIndex = 11
        Me.IDNumber.Text = "IDNumber"
        Me.IDNumber.Visible = False
        '
        'BtnNew
        '
        Me.BtnNew.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnNew.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnNew.ImageOptions.SvgImage = CType(resources.GetObject("BtnNew.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnNew.Location = New System.Drawing.Point(635, 2)
        Me.BtnNew.Name = "BtnNew"
        Me.BtnNew.Size = New System.Drawing.Size(56, 41)
        Me.BtnNew.TabIndex = 9
        Me.BtnNew.ToolTip = "جديد"
        '
        'BtnPrint
        '
        Me.BtnPrint.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnPrint.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnPrint.ImageOptions.SvgImage = CType(resources.GetObject("BtnPrint.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnPrint.Location = New System.Drawing.Point(691, 2)
        Me.BtnPrint.Name = "BtnPrint"
        Me.BtnPrint.Size = New System.Drawing.Size(56, 41)
        Me.BtnPrint.TabIndex = 8
        Me.BtnPrint.ToolTip = "طباعـة الباركود"
        '
        'GridControl1
        '
        Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl1.Location = New System.Drawing.Point(0, 214)
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.Name = "GridControl1"
        Me.GridControl1.Size = New System.Drawing.Size(749, 331)
        Me.GridControl1.TabIndex = 16
        Me.GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        '
        'GridView1
        '
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.GridIDNumber, Me.GridBarcode, Me.GridTitel, Me.GridText1, Me.GridText2})
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsFind.AlwaysVisible = True
        Me.GridView1.OptionsView.ShowAutoFilterRow = True
        Me.GridView1.OptionsView.ShowGroupPanel = False
        '
        'GridIDNumber
        '
        Me.GridIDNumber.Caption = "GridIDNumber"
        Me.GridIDNumber.FieldName = "IDNumber"
        Me.GridIDNumber.Name = "GridIDNumber"
        Me.GridIDNumber.OptionsColumn.AllowFocus = False
        Me.GridIDNumber.OptionsColumn.AllowShowHide = False
        Me.GridIDNumber.OptionsColumn.ReadOnly = True
        '
        'GridBarcode
        '
        Me.GridBarcode.Caption = "رقم الباركود"
        Me.GridBarcode.AppearanceCell.Options.UseTextOptions = True
        Me.GridBarcode.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridBarcode.AppearanceHeader.Options.UseTextOptions = True
        Me.GridBarcode.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridBarcode.FieldName = "Barcode"
        Me.GridBarcode.Name = "GridBarcode"
        Me.GridBarcode.OptionsColumn.AllowFocus = False
        Me.GridBarcode.OptionsColumn.ReadOnly = True
        Me.GridBarcode.Visible = True
        Me.GridBarcode.VisibleIndex = 0
        '
        'GridTitel
        '
        Me.GridTitel.Caption = "العنوان"
        Me.GridTitel.AppearanceCell.Options.UseTextOptions = True
        Me.GridTitel.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridTitel.AppearanceHeader.Options.UseTextOptions = True
        Me.GridTitel.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridTitel.FieldName = "Titel"
        Me.GridTitel.Name = "GridTitel"
        Me.GridTitel.OptionsColumn.AllowFocus = False
        Me.GridTitel.OptionsColumn.ReadOnly = True
        Me.GridTitel.Visible = True
        Me.GridTitel.VisibleIndex = 1
        '
        'GridText1
        '
        Me.GridText1.Caption = "النص 1"
        Me.GridText1.AppearanceCell.Options.UseTextOptions = True
        Me.GridText1.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridText1.AppearanceHeader.Options.UseTextOptions = True
        Me.GridText1.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridText1.FieldName = "Text1"
        Me.GridText1.Name = "GridText1"
        Me.GridText1.OptionsColumn.AllowFocus = False
        Me.GridText1.OptionsColumn.ReadOnly = True
        Me.GridText1.Visible = True
        Me.GridText1.VisibleIndex = 2
        '
        'GridText2
        '
        Me.GridText2.Caption = "النص 2"
        Me.GridText2.AppearanceCell.Options.UseTextOptions = True
        Me.GridText2.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridText2.AppearanceHeader.Options.UseTextOptions = True
        Me.GridText2.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridText2.FieldName = "Text2"
        Me.GridText2.Name = "GridText2"
        Me.GridText2.OptionsColumn.AllowFocus = False
        Me.GridText2.OptionsColumn.ReadOnly = True
        Me.GridText2.Visible = True
        Me.GridText2.VisibleIndex = 3
        '
        'GroupControl1
        '
        Me.GroupControl1.Controls.Add(Me.Text2)
        Me.GroupControl1.Controls.Add(Me.Text1)
        Me.GroupControl1.Controls.Add(Me.LabelControl1)
        Me.GroupControl1.Controls.Add(Me.Titel)
        Me.GroupControl1.Controls.Add(Me.LabelControl2)
        Me.GroupControl1.Controls.Add(Me.LabelControl4)
        Me.GroupControl1.Controls.Add(Me.LabelControl3)
        Me.GroupControl1.Controls.Add(Me.Barcode)
        Me.GroupControl1.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupControl1.Location = New System.Drawing.Point(0, 0)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Size = New System.Drawing.Size(749, 214)
        Me.GroupControl1.TabIndex = 13
        Me.GroupControl1.Text = "بيانات الباركود"
        '
        'Text2
        '
        Me.Text2.Location = New System.Drawing.Point(12, 155)
        Me.Text2.Name = "Text2"
        Me.Text2.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Text2.Properties.Appearance.Options.UseFont = True
        Me.Text2.Properties.Appearance.Options.UseTextOptions = True
        Me.Text2.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.Text2.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.Text2.Size = New System.Drawing.Size(658, 48)
        Me.Text2.TabIndex = 7
        '
        'Text1
        '
        Me.Text1.Location = New System.Drawing.Point(12, 101)
        Me.Text1.Name = "Text1"
        Me.Text1.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Text1.Properties.Appearance.Options.UseFont = True
        Me.Text1.Properties.Appearance.Options.UseTextOptions = True
        Me.Text1.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.Text1.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.Text1.Size = New System.Drawing.Size(658, 48)
        Me.Text1.TabIndex = 5
        '
        'LabelControl1
        '
        Me.LabelControl1.Location = New System.Drawing.Point(676, 40)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(39, 13)
        Me.LabelControl1.TabIndex = 2
        Me.LabelControl1.Text = "العنوان :"
        '
        'Titel
        '
        Me.Titel.Location = New System.Drawing.Point(12, 31)
        Me.Titel.Name = "Titel"
        Me.Titel.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Titel.Properties.Appearance.Options.UseFont = True
        Me.Titel.Properties.Appearance.Options.UseTextOptions = True
        Me.Titel.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.Titel.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.Titel.Size = New System.Drawing.Size(658, 30)
        Me.Titel.TabIndex = 3
        '
        'LabelControl2
        '
        Me.LabelControl2.Location = New System.Drawing.Point(676, 104)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(43, 13)
        Me.LabelControl2.TabIndex = 4
        Me.LabelControl2.Text = "النـص 1 :"
        '
        'LabelControl4
        '
        Me.LabelControl4.Location = New System.Drawing.Point(676, 158)
        Me.LabelControl4.Name = "LabelControl4"
        Me.LabelControl4.Size = New System.Drawing.Size(43, 13)
        Me.LabelControl4.TabIndex = 6
        Me.LabelControl4.Text = "النـص 2 :"
        '
        'LabelControl3
        '
        Me.LabelControl3.Location = New System.Drawing.Point(676, 75)
        Me.LabelControl3.Name = "LabelControl3"
        Me.LabelControl3.Size = New System.Drawing.Size(61, 13)
        Me.LabelControl3.TabIndex = 0
        Me.LabelControl3.Text = "رقم الباركود :"
        '
        'Barcode
        '
        Me.Barcode.Location = New System.Drawing.Point(12, 68)
        Me.Barcode.Name = "Barcode"
        Me.Barcode.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Barcode.Properties.Appearance.Options.UseFont = True
        Me.Barcode.Properties.Appearance.Options.UseTextOptions = True
        Me.Barcode.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.Barcode.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.Barcode.Size = New System.Drawing.Size(658, 26)
        Me.Barcode.TabIndex = 1
        '
        'GridControl2
        '
        Me.GridControl2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl2.Location = New System.Drawing.Point(0, 0)
        Me.GridControl2.MainView = Me.GridView2
        Me.GridControl2.Name = "GridControl2"
        Me.GridControl2.Size = New System.Drawing.Size(749, 545)
        Me.GridControl2.TabIndex = 17
        Me.GridControl2.TabStop = False
        Me.GridControl2.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView2})
        '
        'GridView2
        '
        Me.GridView2.Appearance.ColumnFilterButton.Options.UseTextOptions = True
        Me.GridView2.Appearance.ColumnFilterButton.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView2.Appearance.ColumnFilterButton.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView2.Appearance.ColumnFilterButtonActive.Options.UseTextOptions = True
        Me.GridView2.Appearance.ColumnFilterButtonActive.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView2.Appearance.ColumnFilterButtonActive.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView2.Appearance.CustomizationFormHint.Options.UseTextOptions = True
        Me.GridView2.Appearance.CustomizationFormHint.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView2.Appearance.CustomizationFormHint.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView2.Appearance.DetailTip.Options.UseTextOptions = True
        Me.GridView2.Appearance.DetailTip.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView2.Appearance.DetailTip.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView2.Appearance.Empty.Options.UseTextOptions = True
        Me.GridView2.Appearance.Empty.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView2.Appearance.Empty.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView2.Appearance.EvenRow.Options.UseTextOptions = True
        Me.GridView2.Appearance.EvenRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView2.Appearance.EvenRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView2.Appearance.FilterCloseButton.Options.UseTextOptions = True
        Me.GridView2.Appearance.FilterCloseButton.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView2.Appearance.FilterCloseButton.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView2.Appearance.FilterPanel.Options.UseTextOptions = True
        Me.GridView2.Appearance.FilterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView2.Appearance.FilterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView2.Appearance.FixedLine.Options.UseTextOptions = True
        Me.GridView2.Appearance.FixedLine.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView2.Appearance.FixedLine.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView2.Appearance.FocusedCell.Options.UseTextOptions = True
        Me.GridView2.Appearance.FocusedCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView2.Appearance.FocusedCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView2.Appearance.FocusedRow.Options.UseTextOptions = True
        Me.GridView2.Appearance.FocusedRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView2.Appearance.FocusedRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView2.Appearance.FooterPanel.Options.UseTextOptions = True
        Me.GridView2.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView2.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView2.Appearance.GroupButton.Options.UseTextOptions = True
        Me.GridView2.Appearance.GroupButton.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView2.Appearance.GroupButton.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView2.Appearance.GroupFooter.Options.UseTextOptions = True
        Me.GridView2.Appearance.GroupFooter.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView2.Appearance.GroupFooter.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView2.Appearance.GroupPanel.Options.UseTextOptions = True
        Me.GridView2.Appearance.GroupPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView2.Appearance.GroupPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView2.Appearance.GroupRow.Options.UseTextOptions = True
        Me.GridView2.Appearance.GroupRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView2.Appearance.GroupRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView2.Appearance.HeaderPanel.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.GridView2.Appearance.HeaderPanel.Options.UseFont = True
        Me.GridView2.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.GridView2.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView2.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView2.Appearance.HideSelectionRow.Options.UseTextOptions = True
        Me.GridView2.Appearance.HideSelectionRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView2.Appearance.HideSelectionRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView2.Appearance.HorzLine.Options.UseTextOptions = True
        Me.GridView2.Appearance.HorzLine.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView2.Appearance.HorzLine.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView2.Appearance.HotTrackedRow.Options.UseTextOptions = True
        Me.GridView2.Appearance.HotTrackedRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView2.Appearance.HotTrackedRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView2.Appearance.NoSearchResults.Options.UseTextOptions = True
        Me.GridView2.Appearance.NoSearchResults.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView2.Appearance.NoSearchResults.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView2.Appearance.OddRow.Options.UseTextOptions = True
        Me.GridView2.Appearance.OddRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView2.Appearance.OddRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView2.Appearance.Preview.Options.UseTextOptions = True
        Me.GridView2.Appearance.Preview.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView2.Appearance.Preview.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView2.Appearance.Row.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.GridView2.Appearance.Row.Options.UseFont = True
        Me.GridView2.Appearance.Row.Options.UseTextOptions = True
        Me.GridView2.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView2.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView2.Appearance.RowSeparator.Options.UseTextOptions = True
        Me.GridView2.Appearance.RowSeparator.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView2.Appearance.RowSeparator.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView2.Appearance.SelectedRow.Options.UseTextOptions = True
        Me.GridView2.Appearance.SelectedRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView2.Appearance.SelectedRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView2.Appearance.TopNewRow.Options.UseTextOptions = True
        Me.GridView2.Appearance.TopNewRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView2.Appearance.TopNewRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView2.Appearance.VertLine.Options.UseTextOptions = True
        Me.GridView2.Appearance.VertLine.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView2.Appearance.VertLine.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView2.Appearance.ViewCaption.Options.UseTextOptions = True
        Me.GridView2.Appearance.ViewCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView2.Appearance.ViewCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView2.AppearancePrint.EvenRow.Options.UseTextOptions = True
        Me.GridView2.AppearancePrint.EvenRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView2.AppearancePrint.EvenRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView2.AppearancePrint.FilterPanel.Options.UseTextOptions = True
        Me.GridView2.AppearancePrint.FilterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView2.AppearancePrint.FilterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView2.AppearancePrint.FooterPanel.Options.UseTextOptions = True
        Me.GridView2.AppearancePrint.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView2.AppearancePrint.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView2.AppearancePrint.GroupFooter.Options.UseTextOptions = True
        Me.GridView2.AppearancePrint.GroupFooter.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView2.AppearancePrint.GroupFooter.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView2.AppearancePrint.GroupRow.Options.UseTextOptions = True
        Me.GridView2.AppearancePrint.GroupRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView2.AppearancePrint.GroupRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView2.AppearancePrint.HeaderPanel.Options.UseTextOptions = True
        Me.GridView2.AppearancePrint.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView2.AppearancePrint.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView2.AppearancePrint.Lines.Options.UseTextOptions = True
        Me.GridView2.AppearancePrint.Lines.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView2.AppearancePrint.Lines.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView2.AppearancePrint.OddRow.Options.UseTextOptions = True
        Me.GridView2.AppearancePrint.OddRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView2.AppearancePrint.OddRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView2.AppearancePrint.Preview.Options.UseTextOptions = True
        Me.GridView2.AppearancePrint.Preview.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView2.AppearancePrint.Preview.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView2.AppearancePrint.Row.Options.UseTextOptions = True
        Me.GridView2.AppearancePrint.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView2.AppearancePrint.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView2.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colGridIndex, Me.colIDNumber, Me.colItemID, Me.colDefultItemBarcode, Me.colItemName, Me.colSlahiaDate, Me.colUnitID, Me.colUnitName, Me.colUnitKmia, Me.colAltol, Me.colAlard, Me.colHozmaArea, Me.colAlertefa, Me.colAladad, Me.colFatoraKmia, Me.colMaxUnitKmia, Me.colKmia, Me.colCurrSar, Me.GridItemAlKhasm, Me.colItemCost, Me.colSum, Me.colStoreID, Me.colItemGroup, Me.colItemAltasnef, Me.colItemAlwasf, Me.colItemSar, Me.colItemAledafat, Me.colStoreName, Me.colCarIDNo, Me.colItemHasSerialNumber, Me.colItemSarPay, Me.colItemSarPayJ, Me.colKmiaNisba, Me.colItemKmiaNisba, Me.colItemPartNumber, Me.colItemModel, Me.colItemSecondName, Me.colItemMadeYear, Me.colItemStoreName2, Me.colItemAlraqmAltejary, Me.colItemCarName, Me.colItemCarModel, Me.colItemGlassType, Me.colItemGlassColor, Me.colItemAlmaqas, Me.colMontajItemNisba, Me.colItemBayan, Me.colItemOnPay, Me.colSmartDeviceID, Me.colAlhozma, Me.colCysarexBarcodeID, Me.colCysarexBarcode})
        Me.GridView2.CustomizationFormBounds = New System.Drawing.Rectangle(990, 305, 264, 334)
        Me.GridView2.GridControl = Me.GridControl2
        Me.GridView2.Name = "GridView2"
        Me.GridView2.OptionsCustomization.AllowFilter = False
        Me.GridView2.OptionsCustomization.AllowGroup = False
        Me.GridView2.OptionsPrint.PrintDetails = True
        Me.GridView2.OptionsPrint.PrintFilterInfo = True
        Me.GridView2.OptionsPrint.PrintPreview = True
        Me.GridView2.OptionsScrollAnnotations.ShowSelectedRows = DevExpress.Utils.DefaultBoolean.[True]
        Me.GridView2.OptionsSelection.MultiSelect = True
        Me.GridView2.OptionsView.ShowAutoFilterRow = True
        Me.GridView2.OptionsView.ShowFooter = True
        Me.GridView2.OptionsView.ShowGroupPanel = False
        '
        'colGridIndex
        '
        Me.colGridIndex.AppearanceCell.Options.UseTextOptions = True
        Me.colGridIndex.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colGridIndex.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colGridIndex.AppearanceHeader.Options.UseTextOptions = True
        Me.colGridIndex.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colGridIndex.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colGridIndex.Caption = "ت.م"
        Me.colGridIndex.FieldName = "GridIndex"
        Me.colGridIndex.Name = "colGridIndex"
        Me.colGridIndex.OptionsColumn.AllowEdit = False
        Me.colGridIndex.OptionsColumn.AllowFocus = False
        Me.colGridIndex.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colGridIndex.OptionsColumn.AllowIncrementalSearch = False
        Me.colGridIndex.OptionsColumn.AllowMerge = DevExpress.Utils.DefaultBoolean.[False]
        Me.colGridIndex.OptionsColumn.AllowMove = False
        Me.colGridIndex.OptionsColumn.AllowShowHide = False
        Me.colGridIndex.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colGridIndex.OptionsColumn.ReadOnly = True
        Me.colGridIndex.OptionsFilter.AllowFilter = False
        Me.colGridIndex.Width = 33
        '
        'colIDNumber
        '
        Me.colIDNumber.Caption = "IDNumber"
        Me.colIDNumber.FieldName = "IDNumber"
        Me.colIDNumber.Name = "colIDNumber"
        Me.colIDNumber.OptionsColumn.AllowEdit = False
        Me.colIDNumber.OptionsColumn.AllowFocus = False
        Me.colIDNumber.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colIDNumber.OptionsColumn.AllowIncrementalSearch = False
        Me.colIDNumber.OptionsColumn.AllowMerge = DevExpress.Utils.DefaultBoolean.[False]
        Me.colIDNumber.OptionsColumn.AllowMove = False
        Me.colIDNumber.OptionsColumn.AllowShowHide = False
        Me.colIDNumber.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colIDNumber.OptionsColumn.ReadOnly = True
        Me.colIDNumber.OptionsFilter.AllowFilter = False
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
        Me.colItemID.MaxWidth = 75
        Me.colItemID.MinWidth = 75
        Me.colItemID.Name = "colItemID"
        Me.colItemID.OptionsColumn.AllowFocus = False
        Me.colItemID.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colItemID.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colItemID.OptionsColumn.ReadOnly = True
        Me.colItemID.OptionsFilter.AllowFilter = False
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
        Me.colDefultItemBarcode.MaxWidth = 100
        Me.colDefultItemBarcode.MinWidth = 130
        Me.colDefultItemBarcode.Name = "colDefultItemBarcode"
        Me.colDefultItemBarcode.OptionsColumn.AllowFocus = False
        Me.colDefultItemBarcode.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colDefultItemBarcode.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colDefultItemBarcode.OptionsColumn.ReadOnly = True
        Me.colDefultItemBarcode.OptionsFilter.AllowFilter = False
        Me.colDefultItemBarcode.Visible = True
        Me.colDefultItemBarcode.VisibleIndex = 0
        Me.colDefultItemBarcode.Width = 130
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
        Me.colItemName.MinWidth = 85
        Me.colItemName.Name = "colItemName"
        Me.colItemName.OptionsColumn.AllowFocus = False
        Me.colItemName.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colItemName.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colItemName.OptionsColumn.ReadOnly = True
        Me.colItemName.OptionsFilter.AllowFilter = False
        Me.colItemName.Visible = True
        Me.colItemName.VisibleIndex = 1
        Me.colItemName.Width = 195
        '
        'colSlahiaDate
        '
        Me.colSlahiaDate.AppearanceCell.Options.UseTextOptions = True
        Me.colSlahiaDate.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSlahiaDate.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSlahiaDate.AppearanceHeader.Options.UseTextOptions = True
        Me.colSlahiaDate.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSlahiaDate.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSlahiaDate.Caption = "الصلاحية"
        Me.colSlahiaDate.FieldName = "SlahiaDate"
        Me.colSlahiaDate.MaxWidth = 85
        Me.colSlahiaDate.MinWidth = 85
        Me.colSlahiaDate.Name = "colSlahiaDate"
        Me.colSlahiaDate.OptionsColumn.AllowFocus = False
        Me.colSlahiaDate.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colSlahiaDate.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colSlahiaDate.OptionsColumn.ReadOnly = True
        Me.colSlahiaDate.OptionsFilter.AllowFilter = False
        Me.colSlahiaDate.Visible = True
        Me.colSlahiaDate.VisibleIndex = 7
        Me.colSlahiaDate.Width = 85
        '
        'colUnitID
        '
        Me.colUnitID.Caption = "UnitID"
        Me.colUnitID.FieldName = "UnitID"
        Me.colUnitID.Name = "colUnitID"
        Me.colUnitID.OptionsColumn.AllowEdit = False
        Me.colUnitID.OptionsColumn.AllowFocus = False
        Me.colUnitID.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colUnitID.OptionsColumn.AllowIncrementalSearch = False
        Me.colUnitID.OptionsColumn.AllowMerge = DevExpress.Utils.DefaultBoolean.[False]
        Me.colUnitID.OptionsColumn.AllowMove = False
        Me.colUnitID.OptionsColumn.AllowShowHide = False
        Me.colUnitID.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colUnitID.OptionsColumn.ReadOnly = True
        Me.colUnitID.OptionsFilter.AllowFilter = False
        '
        'colUnitName
        '
        Me.colUnitName.AppearanceCell.Options.UseTextOptions = True
        Me.colUnitName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colUnitName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colUnitName.AppearanceHeader.Options.UseTextOptions = True
        Me.colUnitName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colUnitName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colUnitName.Caption = "الوحدة"
        Me.colUnitName.FieldName = "UnitName"
        Me.colUnitName.MaxWidth = 100
        Me.colUnitName.MinWidth = 85
        Me.colUnitName.Name = "colUnitName"
        Me.colUnitName.OptionsColumn.AllowFocus = False
        Me.colUnitName.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colUnitName.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colUnitName.OptionsColumn.ReadOnly = True
        Me.colUnitName.OptionsFilter.AllowFilter = False
        Me.colUnitName.Width = 97
        '
        'colUnitKmia
        '
        Me.colUnitKmia.Caption = "UnitKmia"
        Me.colUnitKmia.FieldName = "UnitKmia"
        Me.colUnitKmia.Name = "colUnitKmia"
        Me.colUnitKmia.OptionsColumn.AllowEdit = False
        Me.colUnitKmia.OptionsColumn.AllowFocus = False
        Me.colUnitKmia.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colUnitKmia.OptionsColumn.AllowIncrementalSearch = False
        Me.colUnitKmia.OptionsColumn.AllowMerge = DevExpress.Utils.DefaultBoolean.[False]
        Me.colUnitKmia.OptionsColumn.AllowMove = False
        Me.colUnitKmia.OptionsColumn.AllowShowHide = False
        Me.colUnitKmia.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colUnitKmia.OptionsColumn.ReadOnly = True
        Me.colUnitKmia.OptionsFilter.AllowFilter = False
        '
        'colAltol
        '
        Me.colAltol.AppearanceCell.Options.UseTextOptions = True
        Me.colAltol.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colAltol.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colAltol.AppearanceHeader.Options.UseTextOptions = True
        Me.colAltol.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colAltol.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colAltol.Caption = "الطول"
        Me.colAltol.FieldName = "Altol"
        Me.colAltol.MaxWidth = 85
        Me.colAltol.MinWidth = 85
        Me.colAltol.Name = "colAltol"
        Me.colAltol.OptionsColumn.AllowFocus = False
        Me.colAltol.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colAltol.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colAltol.OptionsColumn.ReadOnly = True
        Me.colAltol.Visible = True
        Me.colAltol.VisibleIndex = 2
        Me.colAltol.Width = 85
        '
        'colAlard
        '
        Me.colAlard.AppearanceCell.Options.UseTextOptions = True
        Me.colAlard.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colAlard.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colAlard.AppearanceHeader.Options.UseTextOptions = True
        Me.colAlard.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colAlard.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colAlard.Caption = "العرض"
        Me.colAlard.FieldName = "Alard"
        Me.colAlard.MaxWidth = 85
        Me.colAlard.MinWidth = 85
        Me.colAlard.Name = "colAlard"
        Me.colAlard.OptionsColumn.AllowFocus = False
        Me.colAlard.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colAlard.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colAlard.OptionsColumn.ReadOnly = True
        Me.colAlard.Visible = True
        Me.colAlard.VisibleIndex = 3
        Me.colAlard.Width = 85
        '
        'colHozmaArea
        '
        Me.colHozmaArea.AppearanceCell.Options.UseTextOptions = True
        Me.colHozmaArea.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colHozmaArea.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colHozmaArea.AppearanceHeader.Options.UseTextOptions = True
        Me.colHozmaArea.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colHozmaArea.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colHozmaArea.Caption = "المساحة"
        Me.colHozmaArea.FieldName = "AreaText"
        Me.colHozmaArea.Name = "colHozmaArea"
        Me.colHozmaArea.OptionsColumn.AllowEdit = False
        Me.colHozmaArea.OptionsColumn.AllowFocus = False
        Me.colHozmaArea.OptionsColumn.ReadOnly = True
        '
        'colAlertefa
        '
        Me.colAlertefa.AppearanceCell.Options.UseTextOptions = True
        Me.colAlertefa.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colAlertefa.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colAlertefa.AppearanceHeader.Options.UseTextOptions = True
        Me.colAlertefa.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colAlertefa.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colAlertefa.Caption = "الإرتفاع"
        Me.colAlertefa.FieldName = "Alertefa"
        Me.colAlertefa.MaxWidth = 85
        Me.colAlertefa.MinWidth = 85
        Me.colAlertefa.Name = "colAlertefa"
        Me.colAlertefa.OptionsColumn.AllowFocus = False
        Me.colAlertefa.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colAlertefa.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colAlertefa.OptionsColumn.ReadOnly = True
        Me.colAlertefa.Width = 85
        '
        'colAladad
        '
        Me.colAladad.AppearanceCell.Options.UseTextOptions = True
        Me.colAladad.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colAladad.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colAladad.AppearanceHeader.Options.UseTextOptions = True
        Me.colAladad.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colAladad.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colAladad.Caption = "العدد"
        Me.colAladad.FieldName = "Aladad"
        Me.colAladad.MaxWidth = 85
        Me.colAladad.MinWidth = 85
        Me.colAladad.Name = "colAladad"
        Me.colAladad.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colAladad.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colAladad.Visible = True
        Me.colAladad.VisibleIndex = 4
        Me.colAladad.Width = 85
        '
        'colFatoraKmia
        '
        Me.colFatoraKmia.AppearanceCell.Options.UseTextOptions = True
        Me.colFatoraKmia.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colFatoraKmia.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colFatoraKmia.AppearanceHeader.Options.UseTextOptions = True
        Me.colFatoraKmia.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colFatoraKmia.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colFatoraKmia.Caption = "الكمية"
        Me.colFatoraKmia.FieldName = "FatoraKmia"
        Me.colFatoraKmia.MaxWidth = 100
        Me.colFatoraKmia.MinWidth = 85
        Me.colFatoraKmia.Name = "colFatoraKmia"
        Me.colFatoraKmia.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colFatoraKmia.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colFatoraKmia.OptionsFilter.AllowFilter = False
        Me.colFatoraKmia.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "FatoraKmia", "{0:0.###}")})
        Me.colFatoraKmia.Visible = True
        Me.colFatoraKmia.VisibleIndex = 5
        Me.colFatoraKmia.Width = 97
        '
        'colMaxUnitKmia
        '
        Me.colMaxUnitKmia.AppearanceCell.Options.UseTextOptions = True
        Me.colMaxUnitKmia.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colMaxUnitKmia.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colMaxUnitKmia.AppearanceHeader.Options.UseTextOptions = True
        Me.colMaxUnitKmia.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colMaxUnitKmia.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colMaxUnitKmia.Caption = "الكمية بالوحدة"
        Me.colMaxUnitKmia.FieldName = "MaxUnitKmia"
        Me.colMaxUnitKmia.MaxWidth = 100
        Me.colMaxUnitKmia.MinWidth = 85
        Me.colMaxUnitKmia.Name = "colMaxUnitKmia"
        Me.colMaxUnitKmia.OptionsColumn.AllowFocus = False
        Me.colMaxUnitKmia.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colMaxUnitKmia.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colMaxUnitKmia.OptionsColumn.ReadOnly = True
        Me.colMaxUnitKmia.Width = 85
        '
        'colKmia
        '
        Me.colKmia.AppearanceCell.Options.UseTextOptions = True
        Me.colKmia.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colKmia.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colKmia.AppearanceHeader.Options.UseTextOptions = True
        Me.colKmia.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colKmia.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colKmia.Caption = "Kmia=FatoraKmia*UnitKmia"
        Me.colKmia.FieldName = "Kmia"
        Me.colKmia.Name = "colKmia"
        Me.colKmia.OptionsColumn.AllowEdit = False
        Me.colKmia.OptionsColumn.AllowFocus = False
        Me.colKmia.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colKmia.OptionsColumn.AllowIncrementalSearch = False
        Me.colKmia.OptionsColumn.AllowMerge = DevExpress.Utils.DefaultBoolean.[False]
        Me.colKmia.OptionsColumn.AllowMove = False
        Me.colKmia.OptionsColumn.AllowShowHide = False
        Me.colKmia.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colKmia.OptionsColumn.ReadOnly = True
        Me.colKmia.OptionsFilter.AllowFilter = False
        Me.colKmia.Width = 57
        '
        'colCurrSar
        '
        Me.colCurrSar.AppearanceCell.Options.UseTextOptions = True
        Me.colCurrSar.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCurrSar.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCurrSar.AppearanceHeader.Options.UseTextOptions = True
        Me.colCurrSar.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCurrSar.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCurrSar.Caption = "السعر"
        Me.colCurrSar.FieldName = "CurrSar"
        Me.colCurrSar.MaxWidth = 100
        Me.colCurrSar.MinWidth = 85
        Me.colCurrSar.Name = "colCurrSar"
        Me.colCurrSar.OptionsColumn.AllowFocus = False
        Me.colCurrSar.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colCurrSar.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colCurrSar.OptionsColumn.ReadOnly = True
        Me.colCurrSar.OptionsFilter.AllowFilter = False
        Me.colCurrSar.Visible = True
        Me.colCurrSar.VisibleIndex = 6
        Me.colCurrSar.Width = 98
        '
        'GridItemAlKhasm
        '
        Me.GridItemAlKhasm.AppearanceCell.Options.UseTextOptions = True
        Me.GridItemAlKhasm.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridItemAlKhasm.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridItemAlKhasm.AppearanceHeader.Options.UseTextOptions = True
        Me.GridItemAlKhasm.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridItemAlKhasm.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridItemAlKhasm.Caption = "الخصم"
        Me.GridItemAlKhasm.FieldName = "ItemAlKhasm"
        Me.GridItemAlKhasm.Name = "GridItemAlKhasm"
        Me.GridItemAlKhasm.OptionsColumn.AllowEdit = False
        Me.GridItemAlKhasm.OptionsColumn.AllowFocus = False
        Me.GridItemAlKhasm.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridItemAlKhasm.OptionsColumn.AllowIncrementalSearch = False
        Me.GridItemAlKhasm.OptionsColumn.AllowMerge = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridItemAlKhasm.OptionsColumn.AllowMove = False
        Me.GridItemAlKhasm.OptionsColumn.AllowShowHide = False
        Me.GridItemAlKhasm.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridItemAlKhasm.OptionsColumn.ReadOnly = True
        Me.GridItemAlKhasm.OptionsFilter.AllowFilter = False
        Me.GridItemAlKhasm.Width = 72
        '
        'colItemCost
        '
        Me.colItemCost.AppearanceCell.Options.UseTextOptions = True
        Me.colItemCost.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemCost.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemCost.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemCost.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemCost.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemCost.Caption = "سعر التكلفة - دينار"
        Me.colItemCost.FieldName = "ItemCost"
        Me.colItemCost.MaxWidth = 110
        Me.colItemCost.MinWidth = 105
        Me.colItemCost.Name = "colItemCost"
        Me.colItemCost.OptionsColumn.AllowFocus = False
        Me.colItemCost.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colItemCost.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colItemCost.OptionsColumn.ReadOnly = True
        Me.colItemCost.OptionsFilter.AllowFilter = False
        Me.colItemCost.Width = 110
        '
        'colSum
        '
        Me.colSum.AppearanceCell.Options.UseTextOptions = True
        Me.colSum.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSum.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSum.AppearanceHeader.Options.UseTextOptions = True
        Me.colSum.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSum.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSum.Caption = "المجموع"
        Me.colSum.FieldName = "Sum"
        Me.colSum.MaxWidth = 100
        Me.colSum.MinWidth = 85
        Me.colSum.Name = "colSum"
        Me.colSum.OptionsColumn.AllowFocus = False
        Me.colSum.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colSum.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colSum.OptionsColumn.ReadOnly = True
        Me.colSum.OptionsFilter.AllowFilter = False
        Me.colSum.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "Sum", "{0:n3}")})
        Me.colSum.Width = 100
        '
        'colStoreID
        '
        Me.colStoreID.AppearanceCell.Options.UseTextOptions = True
        Me.colStoreID.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colStoreID.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colStoreID.AppearanceHeader.Options.UseTextOptions = True
        Me.colStoreID.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colStoreID.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colStoreID.Caption = "StoreID"
        Me.colStoreID.FieldName = "StoreID"
        Me.colStoreID.Name = "colStoreID"
        Me.colStoreID.OptionsColumn.AllowEdit = False
        Me.colStoreID.OptionsColumn.AllowFocus = False
        Me.colStoreID.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colStoreID.OptionsColumn.AllowIncrementalSearch = False
        Me.colStoreID.OptionsColumn.AllowMerge = DevExpress.Utils.DefaultBoolean.[False]
        Me.colStoreID.OptionsColumn.AllowMove = False
        Me.colStoreID.OptionsColumn.AllowShowHide = False
        Me.colStoreID.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colStoreID.OptionsColumn.ReadOnly = True
        Me.colStoreID.OptionsFilter.AllowFilter = False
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
        Me.colItemGroup.FieldName = "ItemGroup"
        Me.colItemGroup.Name = "colItemGroup"
        Me.colItemGroup.OptionsColumn.AllowFocus = False
        Me.colItemGroup.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colItemGroup.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colItemGroup.OptionsColumn.ReadOnly = True
        Me.colItemGroup.OptionsFilter.AllowFilter = False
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
        Me.colItemAltasnef.FieldName = "ItemAltasnef"
        Me.colItemAltasnef.Name = "colItemAltasnef"
        Me.colItemAltasnef.OptionsColumn.AllowFocus = False
        Me.colItemAltasnef.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colItemAltasnef.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colItemAltasnef.OptionsColumn.ReadOnly = True
        Me.colItemAltasnef.OptionsFilter.AllowFilter = False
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
        Me.colItemAlwasf.Name = "colItemAlwasf"
        Me.colItemAlwasf.OptionsColumn.AllowFocus = False
        Me.colItemAlwasf.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colItemAlwasf.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colItemAlwasf.OptionsColumn.ReadOnly = True
        Me.colItemAlwasf.OptionsFilter.AllowFilter = False
        '
        'colItemSar
        '
        Me.colItemSar.Caption = "colItemSar"
        Me.colItemSar.FieldName = "ItemSar"
        Me.colItemSar.Name = "colItemSar"
        Me.colItemSar.OptionsColumn.AllowEdit = False
        Me.colItemSar.OptionsColumn.AllowFocus = False
        Me.colItemSar.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colItemSar.OptionsColumn.AllowIncrementalSearch = False
        Me.colItemSar.OptionsColumn.AllowMerge = DevExpress.Utils.DefaultBoolean.[False]
        Me.colItemSar.OptionsColumn.AllowMove = False
        Me.colItemSar.OptionsColumn.AllowShowHide = False
        Me.colItemSar.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colItemSar.OptionsColumn.ReadOnly = True
        '
        'colItemAledafat
        '
        Me.colItemAledafat.AppearanceCell.Options.UseTextOptions = True
        Me.colItemAledafat.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemAledafat.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemAledafat.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemAledafat.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemAledafat.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemAledafat.Caption = "ItemAledafat"
        Me.colItemAledafat.FieldName = "ItemAledafat"
        Me.colItemAledafat.Name = "colItemAledafat"
        Me.colItemAledafat.OptionsColumn.AllowEdit = False
        Me.colItemAledafat.OptionsColumn.AllowFocus = False
        Me.colItemAledafat.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colItemAledafat.OptionsColumn.AllowIncrementalSearch = False
        Me.colItemAledafat.OptionsColumn.AllowMerge = DevExpress.Utils.DefaultBoolean.[False]
        Me.colItemAledafat.OptionsColumn.AllowMove = False
        Me.colItemAledafat.OptionsColumn.AllowShowHide = False
        Me.colItemAledafat.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colItemAledafat.OptionsColumn.ReadOnly = True
        '
        'colStoreName
        '
        Me.colStoreName.AppearanceCell.Options.UseTextOptions = True
        Me.colStoreName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colStoreName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colStoreName.AppearanceHeader.Options.UseTextOptions = True
        Me.colStoreName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colStoreName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colStoreName.Caption = "اسم المخزن"
        Me.colStoreName.FieldName = "StoreName"
        Me.colStoreName.MinWidth = 85
        Me.colStoreName.Name = "colStoreName"
        Me.colStoreName.OptionsColumn.AllowFocus = False
        Me.colStoreName.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colStoreName.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colStoreName.OptionsColumn.ReadOnly = True
        Me.colStoreName.Width = 100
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
        Me.colCarIDNo.Name = "colCarIDNo"
        Me.colCarIDNo.OptionsColumn.AllowFocus = False
        Me.colCarIDNo.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colCarIDNo.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colCarIDNo.OptionsColumn.ReadOnly = True
        '
        'colItemHasSerialNumber
        '
        Me.colItemHasSerialNumber.Caption = "ItemHasSerialNumber"
        Me.colItemHasSerialNumber.FieldName = "ItemHasSerialNumber"
        Me.colItemHasSerialNumber.Name = "colItemHasSerialNumber"
        Me.colItemHasSerialNumber.OptionsColumn.AllowEdit = False
        Me.colItemHasSerialNumber.OptionsColumn.AllowFocus = False
        Me.colItemHasSerialNumber.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colItemHasSerialNumber.OptionsColumn.AllowIncrementalSearch = False
        Me.colItemHasSerialNumber.OptionsColumn.AllowMerge = DevExpress.Utils.DefaultBoolean.[False]
        Me.colItemHasSerialNumber.OptionsColumn.AllowMove = False
        Me.colItemHasSerialNumber.OptionsColumn.AllowShowHide = False
        Me.colItemHasSerialNumber.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colItemHasSerialNumber.OptionsColumn.ReadOnly = True
        '
        'colItemSarPay
        '
        Me.colItemSarPay.AppearanceCell.Options.UseTextOptions = True
        Me.colItemSarPay.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemSarPay.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemSarPay.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemSarPay.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemSarPay.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemSarPay.Caption = "السعر الأول"
        Me.colItemSarPay.FieldName = "ItemSarPay"
        Me.colItemSarPay.MaxWidth = 100
        Me.colItemSarPay.MinWidth = 85
        Me.colItemSarPay.Name = "colItemSarPay"
        Me.colItemSarPay.OptionsColumn.AllowFocus = False
        Me.colItemSarPay.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colItemSarPay.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colItemSarPay.OptionsColumn.ReadOnly = True
        '
        'colItemSarPayJ
        '
        Me.colItemSarPayJ.AppearanceCell.Options.UseTextOptions = True
        Me.colItemSarPayJ.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemSarPayJ.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemSarPayJ.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemSarPayJ.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemSarPayJ.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemSarPayJ.Caption = "السعر الثاني"
        Me.colItemSarPayJ.FieldName = "ItemSarPayJ"
        Me.colItemSarPayJ.MaxWidth = 100
        Me.colItemSarPayJ.MinWidth = 85
        Me.colItemSarPayJ.Name = "colItemSarPayJ"
        Me.colItemSarPayJ.OptionsColumn.AllowFocus = False
        Me.colItemSarPayJ.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colItemSarPayJ.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colItemSarPayJ.OptionsColumn.ReadOnly = True
        '
        'colKmiaNisba
        '
        Me.colKmiaNisba.Caption = "KmiaNisba"
        Me.colKmiaNisba.FieldName = "KmiaNisba"
        Me.colKmiaNisba.Name = "colKmiaNisba"
        Me.colKmiaNisba.OptionsColumn.AllowShowHide = False
        '
        'colItemKmiaNisba
        '
        Me.colItemKmiaNisba.Caption = "ItemKmiaNisba"
        Me.colItemKmiaNisba.FieldName = "ItemKmiaNisba"
        Me.colItemKmiaNisba.Name = "colItemKmiaNisba"
        Me.colItemKmiaNisba.OptionsColumn.AllowShowHide = False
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
        Me.colItemPartNumber.Name = "colItemPartNumber"
        Me.colItemPartNumber.OptionsColumn.AllowFocus = False
        Me.colItemPartNumber.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colItemPartNumber.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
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
        Me.colItemModel.Name = "colItemModel"
        Me.colItemModel.OptionsColumn.AllowFocus = False
        Me.colItemModel.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colItemModel.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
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
        Me.colItemSecondName.Name = "colItemSecondName"
        Me.colItemSecondName.OptionsColumn.AllowFocus = False
        Me.colItemSecondName.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colItemSecondName.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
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
        Me.colItemMadeYear.Name = "colItemMadeYear"
        Me.colItemMadeYear.OptionsColumn.AllowFocus = False
        Me.colItemMadeYear.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colItemMadeYear.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colItemMadeYear.OptionsColumn.ReadOnly = True
        '
        'colItemStoreName2
        '
        Me.colItemStoreName2.AppearanceCell.Options.UseTextOptions = True
        Me.colItemStoreName2.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemStoreName2.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemStoreName2.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemStoreName2.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemStoreName2.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemStoreName2.Caption = "مكان التخزين"
        Me.colItemStoreName2.FieldName = "ItemStoreName"
        Me.colItemStoreName2.Name = "colItemStoreName2"
        Me.colItemStoreName2.OptionsColumn.AllowFocus = False
        Me.colItemStoreName2.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colItemStoreName2.OptionsColumn.ReadOnly = True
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
        Me.colItemAlraqmAltejary.Name = "colItemAlraqmAltejary"
        Me.colItemAlraqmAltejary.OptionsColumn.AllowFocus = False
        Me.colItemAlraqmAltejary.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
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
        Me.colItemCarName.Name = "colItemCarName"
        Me.colItemCarName.OptionsColumn.AllowFocus = False
        Me.colItemCarName.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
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
        Me.colItemCarModel.Caption = "الموديل"
        Me.colItemCarModel.FieldName = "ItemCarModel"
        Me.colItemCarModel.Name = "colItemCarModel"
        Me.colItemCarModel.OptionsColumn.AllowFocus = False
        Me.colItemCarModel.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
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
        Me.colItemGlassType.Name = "colItemGlassType"
        Me.colItemGlassType.OptionsColumn.AllowFocus = False
        Me.colItemGlassType.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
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
        Me.colItemGlassColor.Name = "colItemGlassColor"
        Me.colItemGlassColor.OptionsColumn.AllowFocus = False
        Me.colItemGlassColor.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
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
        Me.colItemAlmaqas.Name = "colItemAlmaqas"
        Me.colItemAlmaqas.OptionsColumn.AllowFocus = False
        Me.colItemAlmaqas.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colItemAlmaqas.OptionsColumn.ReadOnly = True
        '
        'colMontajItemNisba
        '
        Me.colMontajItemNisba.AppearanceCell.Options.UseTextOptions = True
        Me.colMontajItemNisba.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colMontajItemNisba.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colMontajItemNisba.AppearanceHeader.Options.UseTextOptions = True
        Me.colMontajItemNisba.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colMontajItemNisba.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colMontajItemNisba.Caption = "نسبة المنتج"
        Me.colMontajItemNisba.FieldName = "MontajItemNisba"
        Me.colMontajItemNisba.MaxWidth = 100
        Me.colMontajItemNisba.MinWidth = 85
        Me.colMontajItemNisba.Name = "colMontajItemNisba"
        Me.colMontajItemNisba.OptionsColumn.AllowFocus = False
        Me.colMontajItemNisba.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colMontajItemNisba.OptionsColumn.ReadOnly = True
        '
        'colItemBayan
        '
        Me.colItemBayan.AppearanceCell.Options.UseTextOptions = True
        Me.colItemBayan.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemBayan.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemBayan.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemBayan.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemBayan.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemBayan.Caption = "بيان المنتج"
        Me.colItemBayan.FieldName = "ItemBayan"
        Me.colItemBayan.Name = "colItemBayan"
        Me.colItemBayan.OptionsColumn.AllowFocus = False
        Me.colItemBayan.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colItemBayan.OptionsColumn.ReadOnly = True
        '
        'colItemOnPay
        '
        Me.colItemOnPay.Caption = "ItemOnPay"
        Me.colItemOnPay.FieldName = "ItemOnPay"
        Me.colItemOnPay.Name = "colItemOnPay"
        Me.colItemOnPay.OptionsColumn.AllowFocus = False
        Me.colItemOnPay.OptionsColumn.AllowShowHide = False
        Me.colItemOnPay.OptionsColumn.ShowInCustomizationForm = False
        '
        'colSmartDeviceID
        '
        Me.colSmartDeviceID.Caption = "SmartDeviceID"
        Me.colSmartDeviceID.FieldName = "SmartDeviceID"
        Me.colSmartDeviceID.Name = "colSmartDeviceID"
        Me.colSmartDeviceID.OptionsColumn.AllowFocus = False
        Me.colSmartDeviceID.OptionsColumn.AllowShowHide = False
        Me.colSmartDeviceID.OptionsColumn.ShowInCustomizationForm = False
        '
        'colAlhozma
        '
        Me.colAlhozma.Caption = "Alhozma"
        Me.colAlhozma.FieldName = "Alhozma"
        Me.colAlhozma.Name = "colAlhozma"
        Me.colAlhozma.OptionsColumn.AllowFocus = False
        Me.colAlhozma.OptionsColumn.AllowShowHide = False
        Me.colAlhozma.OptionsColumn.ShowInCustomizationForm = False
        '
        'colCysarexBarcodeID
        '
        Me.colCysarexBarcodeID.Caption = "CysarexBarcodeID"
        Me.colCysarexBarcodeID.FieldName = "CysarexBarcodeID"
        Me.colCysarexBarcodeID.Name = "colCysarexBarcodeID"
        Me.colCysarexBarcodeID.OptionsColumn.AllowFocus = False
        Me.colCysarexBarcodeID.OptionsColumn.AllowShowHide = False
        Me.colCysarexBarcodeID.OptionsColumn.ShowInCustomizationForm = False
        '
        'colCysarexBarcode
        '
        Me.colCysarexBarcode.Caption = "CysarexBarcode"
        Me.colCysarexBarcode.FieldName = "CysarexBarcode"
        Me.colCysarexBarcode.Name = "colCysarexBarcode"
        Me.colCysarexBarcode.OptionsColumn.AllowFocus = False
        Me.colCysarexBarcode.OptionsColumn.AllowShowHide = False
        Me.colCysarexBarcode.OptionsColumn.ShowInCustomizationForm = False
        '
        'FrmBarcodeCreator
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(749, 545)
        Me.Controls.Add(Me.SidePanel1)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.Name = "FrmBarcodeCreator"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "صانع ملصقات الباركود"
        Me.SidePanel1.ResumeLayout(False)
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        Me.PanelControl1.PerformLayout()
        CType(Me.HozmaActionPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.HozmaActionPanel.ResumeLayout(False)
        CType(Me.HozmaSummaryPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.HozmaSummaryPanel.ResumeLayout(False)
        CType(Me.ChHideSar.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CodePrinter.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CodeLabelSize.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupInVisibleField, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupInVisibleField.ResumeLayout(False)
        Me.GroupInVisibleField.PerformLayout()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        Me.GroupControl1.PerformLayout()
        CType(Me.Text2.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Text1.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Titel.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Barcode.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridControl2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
