Partial Class FrmTarkeba
    Inherits DevExpress.XtraEditors.XtraForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmTarkeba))
        Me.G_TxtEdit = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        Me.SideFill = New DevExpress.XtraEditors.SidePanel()
        Me.GridControl2 = New DevExpress.XtraGrid.GridControl()
        Me.SaveStatus = New SilaSaveStatusBar()
        Me.GridView2 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colItemID_2 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn2 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemGroup = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemAltasnef = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn3 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemAlwasf = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDefultUnitName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemMelsavel = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemCost = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemSar = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemSarJ = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemImage = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemAlraqmAltejary = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemCarName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemCarModel = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemGlassType = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemGlassColor = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemAlmaqas = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemStoreName = New DevExpress.XtraGrid.Columns.GridColumn()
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
        Me.colItemPartNumber = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemModel = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemSecondName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemMadeYear = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemNote = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemMelsavelLow = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCarStore = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCarHajez = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCarSale = New DevExpress.XtraGrid.Columns.GridColumn()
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
        Me.SideRight = New DevExpress.XtraEditors.SidePanel()
        Me.add_item_1 = New DevExpress.XtraEditors.SimpleButton()
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colMontajID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colMontajKmia = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colMontajUnitID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colIndex = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colUnitID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colUnitName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTarkebaItemCost = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colEnterKmia = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemKmia = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colKmia = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemType = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.RepositoryItemTextEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        Me.GroupControl2 = New DevExpress.XtraEditors.GroupControl()
        Me.TarkebaPieceCost = New DevExpress.XtraEditors.TextEdit()
        Me.lblTarkebaPieceCost = New DevExpress.XtraEditors.LabelControl()
        Me.TarkebaTotalCost = New DevExpress.XtraEditors.TextEdit()
        Me.lblTarkebaTotalCost = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl()
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        Me.MontajUnitKmia = New DevExpress.XtraEditors.TextEdit()
        Me.MontajUnitID = New DevExpress.XtraEditors.TextEdit()
        Me.MontajKmia = New DevExpress.XtraEditors.TextEdit()
        Me.lbl_kmia = New DevExpress.XtraEditors.LabelControl()
        Me.BtnSearch = New DevExpress.XtraEditors.SimpleButton()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.MontajID = New DevExpress.XtraEditors.TextEdit()
        Me.MontajItemKmia = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl5 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.MontajName = New DevExpress.XtraEditors.ButtonEdit()
        Me.LabelControl36 = New DevExpress.XtraEditors.LabelControl()
        Me.MontajUnitName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.SideLeft_2 = New DevExpress.XtraEditors.SidePanel()
        Me.PopupMenu1 = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.Bar_item_delete_1 = New DevExpress.XtraBars.BarButtonItem()
        Me.BarManager1 = New DevExpress.XtraBars.BarManager(Me.components)
        Me.barDockControlTop = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlBottom = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlLeft = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlRight = New DevExpress.XtraBars.BarDockControl()
        Me.PopupMenu2 = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.BarManager2 = New DevExpress.XtraBars.BarManager(Me.components)
        Me.BarDockControl1 = New DevExpress.XtraBars.BarDockControl()
        Me.BarDockControl2 = New DevExpress.XtraBars.BarDockControl()
        Me.BarDockControl3 = New DevExpress.XtraBars.BarDockControl()
        Me.BarDockControl4 = New DevExpress.XtraBars.BarDockControl()
        Me.PanelControl1 = New DevExpress.XtraEditors.PanelControl()
        Me.GroupInVisibleField = New DevExpress.XtraEditors.GroupControl()
        Me.Del = New DevExpress.XtraEditors.LabelControl()
        Me.SaveUser = New DevExpress.XtraEditors.LabelControl()
        Me.SaveDate = New DevExpress.XtraEditors.LabelControl()
        Me.BtnArsheef = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnTemplateExpenseLines = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnCopyTemplate = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnPrintTemplate = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnPrint = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnNew = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnDelete = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSave = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.G_TxtEdit, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SideFill.SuspendLayout()
        CType(Me.GridControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SideRight.SuspendLayout()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemTextEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl2.SuspendLayout()
        CType(Me.TarkebaPieceCost.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TarkebaTotalCost.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        CType(Me.MontajUnitKmia.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MontajUnitID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MontajKmia.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MontajID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MontajItemKmia.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MontajName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MontajUnitName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PopupMenu1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BarManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PopupMenu2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BarManager2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        CType(Me.GroupInVisibleField, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupInVisibleField.SuspendLayout()
        Me.SuspendLayout()
        '
        'G_TxtEdit
        '
        Me.G_TxtEdit.AutoHeight = False
        Me.G_TxtEdit.Name = "G_TxtEdit"
        '
        'SideFill
        '
        Me.SideFill.BorderThickness = 0
        Me.SideFill.Controls.Add(Me.GridControl2)
        Me.SideFill.Controls.Add(Me.SideRight)
        Me.SideFill.Controls.Add(Me.SideLeft_2)
        Me.SideFill.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SideFill.Location = New System.Drawing.Point(0, 0)
        Me.SideFill.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SideFill.Name = "SideFill"
        Me.SideFill.Size = New System.Drawing.Size(1007, 521)
        Me.SideFill.TabIndex = 14
        Me.SideFill.TabStop = False
        '
        'GridControl2
        '
        Me.GridControl2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl2.Location = New System.Drawing.Point(3, 0)
        Me.GridControl2.MainView = Me.GridView2
        Me.GridControl2.Name = "GridControl2"
        Me.GridControl2.Size = New System.Drawing.Size(417, 521)
        Me.GridControl2.TabIndex = 12
        Me.GridControl2.TabStop = False
        Me.GridControl2.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView2})
        '
        'GridView2
        '
        Me.GridView2.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colItemID_2, Me.GridColumn2, Me.colItemGroup, Me.colItemAltasnef, Me.GridColumn3, Me.colItemAlwasf, Me.colDefultUnitName, Me.colItemMelsavel, Me.colItemCost, Me.colItemSar, Me.colItemSarJ, Me.colItemImage, Me.colItemAlraqmAltejary, Me.colItemCarName, Me.colItemCarModel, Me.colItemGlassType, Me.colItemGlassColor, Me.colItemAlmaqas, Me.colItemStoreName, Me.colCarIDNo, Me.colCarColor, Me.colCarCountry, Me.colCarMeter, Me.colCarYearMade, Me.colCarMoreInfo, Me.colCarStoreInfo, Me.colCarHajezInfo, Me.colCarSaleInfo, Me.colCarEngine, Me.colItemPartNumber, Me.colItemModel, Me.colItemSecondName, Me.colItemMadeYear, Me.colItemNote, Me.colItemMelsavelLow, Me.colCarStore, Me.colCarHajez, Me.colCarSale, Me.colItemTreeName, Me.colItemKham1, Me.colItemKham2, Me.colItemKham3, Me.colItemKham1Wazn, Me.colItemKham2Wazn, Me.colItemKham3Wazn, Me.colItemTadlee, Me.colItemSenf, Me.colItemAltol, Me.colItemAlard, Me.colItemAlertefa, Me.colItemSharehaAltol, Me.colItemSharehaAlard, Me.colItemMasaha, Me.colItemForma, Me.colItemAdadInForma, Me.colItemClolorCount, Me.colItemKlasheh, Me.colMontajColor1, Me.colMontajColor2, Me.colMontajColor3, Me.colMontajColor4, Me.colMontajColor5, Me.colItemTaglef, Me.colItemTransfer, Me.colMontajNote})
        Me.GridView2.CustomizationFormBounds = New System.Drawing.Rectangle(67, 239, 264, 334)
        Me.GridView2.GridControl = Me.GridControl2
        Me.GridView2.Name = "GridView2"
        Me.GridView2.OptionsPrint.PrintDetails = True
        Me.GridView2.OptionsPrint.PrintFilterInfo = True
        Me.GridView2.OptionsPrint.PrintPreview = True
        Me.GridView2.OptionsView.ShowAutoFilterRow = True
        Me.GridView2.OptionsView.ShowGroupPanel = False
        '
        'colItemID_2
        '
        Me.colItemID_2.AppearanceCell.Options.UseTextOptions = True
        Me.colItemID_2.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemID_2.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemID_2.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemID_2.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemID_2.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemID_2.Caption = "رقم الصنف"
        Me.colItemID_2.FieldName = "ItemID"
        Me.colItemID_2.Name = "colItemID_2"
        Me.colItemID_2.OptionsColumn.AllowFocus = False
        Me.colItemID_2.OptionsColumn.ReadOnly = True
        Me.colItemID_2.Visible = True
        Me.colItemID_2.VisibleIndex = 0
        Me.colItemID_2.Width = 68
        '
        'GridColumn2
        '
        Me.GridColumn2.AppearanceCell.Options.UseTextOptions = True
        Me.GridColumn2.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridColumn2.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridColumn2.AppearanceHeader.Options.UseTextOptions = True
        Me.GridColumn2.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridColumn2.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridColumn2.Caption = "اسم الصنف"
        Me.GridColumn2.FieldName = "ItemName"
        Me.GridColumn2.Name = "GridColumn2"
        Me.GridColumn2.OptionsColumn.AllowFocus = False
        Me.GridColumn2.OptionsColumn.ReadOnly = True
        Me.GridColumn2.Visible = True
        Me.GridColumn2.VisibleIndex = 1
        Me.GridColumn2.Width = 162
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
        Me.colItemGroup.OptionsColumn.ReadOnly = True
        Me.colItemGroup.Width = 56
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
        Me.colItemAltasnef.OptionsColumn.ReadOnly = True
        '
        'GridColumn3
        '
        Me.GridColumn3.AppearanceCell.Options.UseTextOptions = True
        Me.GridColumn3.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridColumn3.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridColumn3.AppearanceHeader.Options.UseTextOptions = True
        Me.GridColumn3.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridColumn3.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridColumn3.Caption = "نوع الصنف"
        Me.GridColumn3.FieldName = "ItemType"
        Me.GridColumn3.Name = "GridColumn3"
        Me.GridColumn3.OptionsColumn.AllowFocus = False
        Me.GridColumn3.OptionsColumn.ReadOnly = True
        Me.GridColumn3.Width = 66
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
        Me.colItemAlwasf.OptionsColumn.ReadOnly = True
        Me.colItemAlwasf.Width = 48
        '
        'colDefultUnitName
        '
        Me.colDefultUnitName.AppearanceCell.Options.UseTextOptions = True
        Me.colDefultUnitName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDefultUnitName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDefultUnitName.AppearanceHeader.Options.UseTextOptions = True
        Me.colDefultUnitName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDefultUnitName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDefultUnitName.Caption = "الوحدة"
        Me.colDefultUnitName.FieldName = "DefultUnitName"
        Me.colDefultUnitName.Name = "colDefultUnitName"
        Me.colDefultUnitName.OptionsColumn.AllowFocus = False
        Me.colDefultUnitName.OptionsColumn.ReadOnly = True
        Me.colDefultUnitName.Visible = True
        Me.colDefultUnitName.VisibleIndex = 2
        '
        'colItemMelsavel
        '
        Me.colItemMelsavel.AppearanceCell.Options.UseTextOptions = True
        Me.colItemMelsavel.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemMelsavel.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemMelsavel.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemMelsavel.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemMelsavel.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemMelsavel.Caption = "الرصيد"
        Me.colItemMelsavel.FieldName = "ItemMelsavel"
        Me.colItemMelsavel.Name = "colItemMelsavel"
        Me.colItemMelsavel.OptionsColumn.AllowFocus = False
        Me.colItemMelsavel.OptionsColumn.ReadOnly = True
        Me.colItemMelsavel.Visible = True
        Me.colItemMelsavel.VisibleIndex = 3
        Me.colItemMelsavel.Width = 52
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
        Me.colItemCost.Name = "colItemCost"
        Me.colItemCost.OptionsColumn.AllowFocus = False
        Me.colItemCost.OptionsColumn.ReadOnly = True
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
        Me.colItemSar.Name = "colItemSar"
        Me.colItemSar.OptionsColumn.AllowFocus = False
        Me.colItemSar.OptionsColumn.ReadOnly = True
        Me.colItemSar.Width = 80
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
        Me.colItemSarJ.Name = "colItemSarJ"
        Me.colItemSarJ.OptionsColumn.AllowFocus = False
        Me.colItemSarJ.OptionsColumn.ReadOnly = True
        Me.colItemSarJ.Width = 82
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
        Me.colItemImage.Name = "colItemImage"
        Me.colItemImage.OptionsColumn.AllowFocus = False
        Me.colItemImage.OptionsColumn.ReadOnly = True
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
        Me.colItemStoreName.Name = "colItemStoreName"
        Me.colItemStoreName.OptionsColumn.AllowFocus = False
        Me.colItemStoreName.OptionsColumn.AllowShowHide = False
        Me.colItemStoreName.OptionsColumn.ReadOnly = True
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
        Me.colCarEngine.Caption = "بيانات المحرك"
        Me.colCarEngine.FieldName = "CarEngine"
        Me.colCarEngine.Name = "colCarEngine"
        Me.colCarEngine.OptionsColumn.AllowFocus = False
        Me.colCarEngine.OptionsColumn.AllowShowHide = False
        Me.colCarEngine.OptionsColumn.ReadOnly = True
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
        Me.colItemNote.Name = "colItemNote"
        Me.colItemNote.OptionsColumn.AllowFocus = False
        Me.colItemNote.OptionsColumn.ReadOnly = True
        '
        'colItemMelsavelLow
        '
        Me.colItemMelsavelLow.AppearanceCell.Options.UseTextOptions = True
        Me.colItemMelsavelLow.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemMelsavelLow.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemMelsavelLow.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemMelsavelLow.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemMelsavelLow.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemMelsavelLow.Caption = "حد الطلب"
        Me.colItemMelsavelLow.FieldName = "ItemMelsavelLow"
        Me.colItemMelsavelLow.Name = "colItemMelsavelLow"
        Me.colItemMelsavelLow.OptionsColumn.AllowFocus = False
        Me.colItemMelsavelLow.OptionsColumn.ReadOnly = True
        '
        'colCarStore
        '
        Me.colCarStore.Caption = "CarStore"
        Me.colCarStore.FieldName = "CarStore"
        Me.colCarStore.Name = "colCarStore"
        Me.colCarStore.OptionsColumn.AllowFocus = False
        Me.colCarStore.OptionsColumn.AllowShowHide = False
        Me.colCarStore.OptionsColumn.ReadOnly = True
        '
        'colCarHajez
        '
        Me.colCarHajez.Caption = "CarHajez"
        Me.colCarHajez.FieldName = "CarHajez"
        Me.colCarHajez.Name = "colCarHajez"
        Me.colCarHajez.OptionsColumn.AllowFocus = False
        Me.colCarHajez.OptionsColumn.AllowShowHide = False
        Me.colCarHajez.OptionsColumn.ReadOnly = True
        '
        'colCarSale
        '
        Me.colCarSale.Caption = "CarSale"
        Me.colCarSale.FieldName = "CarSale"
        Me.colCarSale.Name = "colCarSale"
        Me.colCarSale.OptionsColumn.AllowFocus = False
        Me.colCarSale.OptionsColumn.AllowShowHide = False
        Me.colCarSale.OptionsColumn.ReadOnly = True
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
        Me.colMontajNote.Name = "colMontajNote"
        Me.colMontajNote.OptionsColumn.AllowFocus = False
        Me.colMontajNote.OptionsColumn.AllowShowHide = False
        Me.colMontajNote.OptionsColumn.ReadOnly = True
        '
        'SideRight
        '
        Me.SideRight.BorderThickness = 0
        Me.SideRight.Controls.Add(Me.add_item_1)
        Me.SideRight.Controls.Add(Me.GridControl1)
        Me.SideRight.Controls.Add(Me.GroupControl2)
        Me.SideRight.Controls.Add(Me.LabelControl3)
        Me.SideRight.Controls.Add(Me.GroupControl1)
        Me.SideRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.SideRight.Location = New System.Drawing.Point(420, 0)
        Me.SideRight.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SideRight.Name = "SideRight"
        Me.SideRight.Size = New System.Drawing.Size(587, 521)
        Me.SideRight.TabIndex = 11
        Me.SideRight.TabStop = False
        '
        'add_item_1
        '
        Me.add_item_1.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.[Default]
        Me.add_item_1.ImageOptions.Image = CType(resources.GetObject("add_item_1.ImageOptions.Image"), System.Drawing.Image)
        Me.add_item_1.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopLeft
        Me.add_item_1.Location = New System.Drawing.Point(3, 116)
        Me.add_item_1.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.add_item_1.MaximumSize = New System.Drawing.Size(27, 24)
        Me.add_item_1.MinimumSize = New System.Drawing.Size(27, 24)
        Me.add_item_1.Name = "add_item_1"
        Me.add_item_1.Size = New System.Drawing.Size(27, 24)
        Me.add_item_1.TabIndex = 97
        Me.add_item_1.TabStop = False
        Me.add_item_1.ToolTip = "إضـافـة صـنـف لـتـركيـبـة المنتج"
        '
        'GridControl1
        '
        Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl1.EmbeddedNavigator.Appearance.Options.UseTextOptions = True
        Me.GridControl1.EmbeddedNavigator.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridControl1.EmbeddedNavigator.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridControl1.EmbeddedNavigator.Margin = New System.Windows.Forms.Padding(9, 2, 9, 2)
        Me.GridControl1.Location = New System.Drawing.Point(0, 142)
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.GridControl1.Name = "GridControl1"
        Me.GridControl1.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.RepositoryItemTextEdit1})
        Me.GridControl1.Size = New System.Drawing.Size(587, 344)
        Me.GridControl1.TabIndex = 74
        Me.GridControl1.TabStop = False
        Me.GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        '
        'GridView1
        '
        Me.GridView1.Appearance.FooterPanel.Options.UseTextOptions = True
        Me.GridView1.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.Row.Options.UseFont = True
        Me.GridView1.Appearance.Row.Options.UseTextOptions = True
        Me.GridView1.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.AppearancePrint.Row.Options.UseTextOptions = True
        Me.GridView1.AppearancePrint.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.AppearancePrint.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colMontajID, Me.colMontajKmia, Me.colMontajUnitID, Me.colIndex, Me.colItemID, Me.colItemName, Me.colUnitID, Me.colUnitName, Me.colTarkebaItemCost, Me.colEnterKmia, Me.colItemKmia, Me.colKmia, Me.colItemType})
        Me.GridView1.CustomizationFormBounds = New System.Drawing.Rectangle(0, 418, 225, 245)
        Me.GridView1.DetailHeight = 50
        Me.GridView1.FixedLineWidth = 1
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.GroupPanelText = "اسحب العنصر الذي تريد تصفية البيانات من خلاله"
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsBehavior.AllowAddRows = DevExpress.Utils.DefaultBoolean.[True]
        Me.GridView1.OptionsBehavior.AllowDeleteRows = DevExpress.Utils.DefaultBoolean.[True]
        Me.GridView1.OptionsCustomization.AllowFilter = False
        Me.GridView1.OptionsCustomization.AllowGroup = False
        Me.GridView1.OptionsCustomization.AllowQuickHideColumns = False
        Me.GridView1.OptionsLayout.Columns.RemoveOldColumns = False
        Me.GridView1.OptionsNavigation.EnterMoveNextColumn = True
        Me.GridView1.OptionsView.ShowFooter = True
        Me.GridView1.OptionsView.ShowGroupPanel = False
        '
        'colMontajID
        '
        Me.colMontajID.AppearanceCell.Options.UseTextOptions = True
        Me.colMontajID.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colMontajID.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colMontajID.AppearanceHeader.Options.UseTextOptions = True
        Me.colMontajID.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colMontajID.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colMontajID.Caption = "MontajID"
        Me.colMontajID.FieldName = "MontajID"
        Me.colMontajID.MinWidth = 17
        Me.colMontajID.Name = "colMontajID"
        Me.colMontajID.OptionsColumn.AllowFocus = False
        Me.colMontajID.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colMontajID.OptionsColumn.AllowMove = False
        Me.colMontajID.OptionsColumn.AllowShowHide = False
        Me.colMontajID.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colMontajID.OptionsColumn.ReadOnly = True
        Me.colMontajID.Width = 64
        '
        'colMontajKmia
        '
        Me.colMontajKmia.AppearanceCell.Options.UseTextOptions = True
        Me.colMontajKmia.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colMontajKmia.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colMontajKmia.AppearanceHeader.Options.UseTextOptions = True
        Me.colMontajKmia.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colMontajKmia.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colMontajKmia.Caption = "MontajKmia"
        Me.colMontajKmia.FieldName = "MontajKmia"
        Me.colMontajKmia.MinWidth = 17
        Me.colMontajKmia.Name = "colMontajKmia"
        Me.colMontajKmia.OptionsColumn.AllowFocus = False
        Me.colMontajKmia.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colMontajKmia.OptionsColumn.AllowMove = False
        Me.colMontajKmia.OptionsColumn.AllowShowHide = False
        Me.colMontajKmia.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colMontajKmia.OptionsColumn.ReadOnly = True
        Me.colMontajKmia.Width = 64
        '
        'colMontajUnitID
        '
        Me.colMontajUnitID.Caption = "MontajUnitID"
        Me.colMontajUnitID.FieldName = "MontajUnitID"
        Me.colMontajUnitID.MinWidth = 17
        Me.colMontajUnitID.Name = "colMontajUnitID"
        Me.colMontajUnitID.OptionsColumn.AllowFocus = False
        Me.colMontajUnitID.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colMontajUnitID.OptionsColumn.AllowMove = False
        Me.colMontajUnitID.OptionsColumn.AllowShowHide = False
        Me.colMontajUnitID.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colMontajUnitID.OptionsColumn.ReadOnly = True
        Me.colMontajUnitID.Width = 64
        '
        'colIndex
        '
        Me.colIndex.AppearanceCell.Options.UseTextOptions = True
        Me.colIndex.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colIndex.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colIndex.AppearanceHeader.Options.UseTextOptions = True
        Me.colIndex.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colIndex.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colIndex.Caption = "ت . م"
        Me.colIndex.FieldName = "SequenceNumber"
        Me.colIndex.MaxWidth = 34
        Me.colIndex.MinWidth = 34
        Me.colIndex.Name = "colIndex"
        Me.colIndex.OptionsColumn.AllowFocus = False
        Me.colIndex.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colIndex.OptionsColumn.AllowMove = False
        Me.colIndex.OptionsColumn.AllowShowHide = False
        Me.colIndex.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colIndex.OptionsColumn.ReadOnly = True
        Me.colIndex.UnboundType = DevExpress.Data.UnboundColumnType.[Integer]
        Me.colIndex.Visible = True
        Me.colIndex.VisibleIndex = 0
        Me.colIndex.Width = 34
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
        Me.colItemID.MaxWidth = 129
        Me.colItemID.MinWidth = 60
        Me.colItemID.Name = "colItemID"
        Me.colItemID.OptionsColumn.AllowFocus = False
        Me.colItemID.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colItemID.OptionsColumn.AllowMove = False
        Me.colItemID.OptionsColumn.AllowShowHide = False
        Me.colItemID.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colItemID.OptionsColumn.ReadOnly = True
        Me.colItemID.OptionsFilter.AllowFilter = False
        Me.colItemID.Visible = True
        Me.colItemID.VisibleIndex = 1
        Me.colItemID.Width = 116
        '
        'colItemName
        '
        Me.colItemName.AppearanceCell.Options.UseTextOptions = True
        Me.colItemName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemName.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemName.Caption = "اسـم الـصـنـف"
        Me.colItemName.FieldName = "ItemName"
        Me.colItemName.MinWidth = 10
        Me.colItemName.Name = "colItemName"
        Me.colItemName.OptionsColumn.AllowFocus = False
        Me.colItemName.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colItemName.OptionsColumn.AllowMove = False
        Me.colItemName.OptionsColumn.AllowShowHide = False
        Me.colItemName.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colItemName.OptionsColumn.ReadOnly = True
        Me.colItemName.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Count, "ItemID", "إجمالي الأصناف: {0:n0}")})
        Me.colItemName.Visible = True
        Me.colItemName.VisibleIndex = 2
        Me.colItemName.Width = 208
        '
        'colUnitID
        '
        Me.colUnitID.Caption = "UnitID"
        Me.colUnitID.FieldName = "UnitID"
        Me.colUnitID.Name = "colUnitID"
        Me.colUnitID.OptionsColumn.AllowFocus = False
        Me.colUnitID.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colUnitID.OptionsColumn.AllowMove = False
        Me.colUnitID.OptionsColumn.AllowShowHide = False
        Me.colUnitID.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colUnitID.OptionsColumn.ReadOnly = True
        '
        'colUnitName
        '
        Me.colUnitName.AppearanceCell.Options.UseTextOptions = True
        Me.colUnitName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colUnitName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colUnitName.AppearanceHeader.Options.UseTextOptions = True
        Me.colUnitName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colUnitName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colUnitName.Caption = "الـوحـدة"
        Me.colUnitName.FieldName = "UnitName"
        Me.colUnitName.MinWidth = 94
        Me.colUnitName.Name = "colUnitName"
        Me.colUnitName.OptionsColumn.AllowFocus = False
        Me.colUnitName.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colUnitName.OptionsColumn.AllowMove = False
        Me.colUnitName.OptionsColumn.AllowShowHide = False
        Me.colUnitName.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colUnitName.OptionsColumn.ReadOnly = True
        Me.colUnitName.Visible = True
        Me.colUnitName.VisibleIndex = 3
        Me.colUnitName.Width = 106
        '
        'colTarkebaItemCost
        '
        Me.colTarkebaItemCost.AppearanceCell.Options.UseTextOptions = True
        Me.colTarkebaItemCost.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTarkebaItemCost.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTarkebaItemCost.AppearanceHeader.Options.UseTextOptions = True
        Me.colTarkebaItemCost.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTarkebaItemCost.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTarkebaItemCost.Caption = "تكلفة الصنف"
        Me.colTarkebaItemCost.DisplayFormat.FormatString = "n3"
        Me.colTarkebaItemCost.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colTarkebaItemCost.FieldName = "TarkebaItemCost"
        Me.colTarkebaItemCost.MinWidth = 90
        Me.colTarkebaItemCost.Name = "colTarkebaItemCost"
        Me.colTarkebaItemCost.OptionsColumn.AllowFocus = False
        Me.colTarkebaItemCost.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colTarkebaItemCost.OptionsColumn.AllowMove = False
        Me.colTarkebaItemCost.OptionsColumn.AllowShowHide = False
        Me.colTarkebaItemCost.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colTarkebaItemCost.OptionsColumn.ReadOnly = True
        Me.colTarkebaItemCost.Visible = True
        Me.colTarkebaItemCost.VisibleIndex = 4
        Me.colTarkebaItemCost.Width = 96
        '
        'colEnterKmia
        '
        Me.colEnterKmia.AppearanceCell.Options.UseTextOptions = True
        Me.colEnterKmia.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colEnterKmia.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colEnterKmia.AppearanceHeader.Options.UseTextOptions = True
        Me.colEnterKmia.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colEnterKmia.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colEnterKmia.Caption = "الكمية الكلية"
        Me.colEnterKmia.FieldName = "EnterKmia"
        Me.colEnterKmia.MinWidth = 17
        Me.colEnterKmia.Name = "colEnterKmia"
        Me.colEnterKmia.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colEnterKmia.OptionsColumn.AllowMove = False
        Me.colEnterKmia.OptionsColumn.AllowShowHide = False
        Me.colEnterKmia.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colEnterKmia.Visible = True
        Me.colEnterKmia.VisibleIndex = 5
        Me.colEnterKmia.Width = 99
        '
        'colItemKmia
        '
        Me.colItemKmia.AppearanceCell.Options.UseTextOptions = True
        Me.colItemKmia.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemKmia.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemKmia.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemKmia.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemKmia.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemKmia.Caption = "الكمية الأساسيةItemKmia"
        Me.colItemKmia.FieldName = "ItemKmia"
        Me.colItemKmia.MaxWidth = 103
        Me.colItemKmia.MinWidth = 69
        Me.colItemKmia.Name = "colItemKmia"
        Me.colItemKmia.OptionsColumn.AllowFocus = False
        Me.colItemKmia.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colItemKmia.OptionsColumn.AllowMove = False
        Me.colItemKmia.OptionsColumn.AllowShowHide = False
        Me.colItemKmia.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colItemKmia.OptionsColumn.ReadOnly = True
        Me.colItemKmia.Width = 69
        '
        'colKmia
        '
        Me.colKmia.AppearanceCell.Options.UseTextOptions = True
        Me.colKmia.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colKmia.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colKmia.AppearanceHeader.Options.UseTextOptions = True
        Me.colKmia.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colKmia.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colKmia.Caption = "colKmia"
        Me.colKmia.FieldName = "Kmia"
        Me.colKmia.MaxWidth = 103
        Me.colKmia.MinWidth = 69
        Me.colKmia.Name = "colKmia"
        Me.colKmia.OptionsColumn.AllowFocus = False
        Me.colKmia.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colKmia.OptionsColumn.AllowMove = False
        Me.colKmia.OptionsColumn.AllowShowHide = False
        Me.colKmia.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colKmia.OptionsColumn.ReadOnly = True
        Me.colKmia.Width = 69
        '
        'colItemType
        '
        Me.colItemType.AppearanceCell.Options.UseTextOptions = True
        Me.colItemType.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemType.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemType.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemType.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemType.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemType.Caption = "ItemType"
        Me.colItemType.FieldName = "ItemType"
        Me.colItemType.MinWidth = 17
        Me.colItemType.Name = "colItemType"
        Me.colItemType.OptionsColumn.AllowFocus = False
        Me.colItemType.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colItemType.OptionsColumn.AllowMove = False
        Me.colItemType.OptionsColumn.AllowShowHide = False
        Me.colItemType.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colItemType.OptionsColumn.ReadOnly = True
        Me.colItemType.Width = 64
        '
        'RepositoryItemTextEdit1
        '
        Me.RepositoryItemTextEdit1.AutoHeight = False
        Me.RepositoryItemTextEdit1.Name = "RepositoryItemTextEdit1"
        '
        'GroupControl2
        '
        Me.GroupControl2.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.[Default]
        Me.GroupControl2.Controls.Add(Me.TarkebaPieceCost)
        Me.GroupControl2.Controls.Add(Me.lblTarkebaPieceCost)
        Me.GroupControl2.Controls.Add(Me.TarkebaTotalCost)
        Me.GroupControl2.Controls.Add(Me.lblTarkebaTotalCost)
        Me.GroupControl2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GroupControl2.Location = New System.Drawing.Point(0, 486)
        Me.GroupControl2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GroupControl2.Name = "GroupControl2"
        Me.GroupControl2.ShowCaption = False
        Me.GroupControl2.Size = New System.Drawing.Size(587, 35)
        Me.GroupControl2.TabIndex = 78
        '
        'TarkebaPieceCost
        '
        Me.TarkebaPieceCost.Location = New System.Drawing.Point(7, 7)
        Me.TarkebaPieceCost.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TarkebaPieceCost.Name = "TarkebaPieceCost"
        Me.TarkebaPieceCost.Properties.Appearance.Options.UseTextOptions = True
        Me.TarkebaPieceCost.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TarkebaPieceCost.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TarkebaPieceCost.Properties.DisplayFormat.FormatString = "n3"
        Me.TarkebaPieceCost.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.TarkebaPieceCost.Properties.EditFormat.FormatString = "n3"
        Me.TarkebaPieceCost.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.TarkebaPieceCost.Properties.ReadOnly = True
        Me.TarkebaPieceCost.Size = New System.Drawing.Size(99, 22)
        Me.TarkebaPieceCost.TabIndex = 31
        Me.TarkebaPieceCost.TabStop = False
        '
        'lblTarkebaPieceCost
        '
        Me.lblTarkebaPieceCost.Location = New System.Drawing.Point(111, 11)
        Me.lblTarkebaPieceCost.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.lblTarkebaPieceCost.Name = "lblTarkebaPieceCost"
        Me.lblTarkebaPieceCost.Size = New System.Drawing.Size(140, 13)
        Me.lblTarkebaPieceCost.TabIndex = 30
        Me.lblTarkebaPieceCost.Text = "إجمالي تكلفة القطعة الواحدة :"
        '
        'TarkebaTotalCost
        '
        Me.TarkebaTotalCost.Location = New System.Drawing.Point(316, 7)
        Me.TarkebaTotalCost.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TarkebaTotalCost.Name = "TarkebaTotalCost"
        Me.TarkebaTotalCost.Properties.Appearance.Options.UseTextOptions = True
        Me.TarkebaTotalCost.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TarkebaTotalCost.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TarkebaTotalCost.Properties.DisplayFormat.FormatString = "n3"
        Me.TarkebaTotalCost.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.TarkebaTotalCost.Properties.EditFormat.FormatString = "n3"
        Me.TarkebaTotalCost.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.TarkebaTotalCost.Properties.ReadOnly = True
        Me.TarkebaTotalCost.Size = New System.Drawing.Size(99, 22)
        Me.TarkebaTotalCost.TabIndex = 29
        Me.TarkebaTotalCost.TabStop = False
        '
        'lblTarkebaTotalCost
        '
        Me.lblTarkebaTotalCost.Location = New System.Drawing.Point(420, 11)
        Me.lblTarkebaTotalCost.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.lblTarkebaTotalCost.Name = "lblTarkebaTotalCost"
        Me.lblTarkebaTotalCost.Size = New System.Drawing.Size(99, 13)
        Me.lblTarkebaTotalCost.TabIndex = 28
        Me.lblTarkebaTotalCost.Text = "إجمالي تكلفة القالب :"
        '
        'LabelControl3
        '
        Me.LabelControl3.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.LabelControl3.Appearance.Options.UseFont = True
        Me.LabelControl3.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LabelControl3.Dock = System.Windows.Forms.DockStyle.Top
        Me.LabelControl3.LineVisible = True
        Me.LabelControl3.Location = New System.Drawing.Point(0, 114)
        Me.LabelControl3.Name = "LabelControl3"
        Me.LabelControl3.Size = New System.Drawing.Size(587, 28)
        Me.LabelControl3.TabIndex = 77
        Me.LabelControl3.Text = "  تركيبة المنتج "
        '
        'GroupControl1
        '
        Me.GroupControl1.Controls.Add(Me.MontajUnitKmia)
        Me.GroupControl1.Controls.Add(Me.MontajUnitID)
        Me.GroupControl1.Controls.Add(Me.MontajKmia)
        Me.GroupControl1.Controls.Add(Me.lbl_kmia)
        Me.GroupControl1.Controls.Add(Me.BtnSearch)
        Me.GroupControl1.Controls.Add(Me.LabelControl1)
        Me.GroupControl1.Controls.Add(Me.MontajID)
        Me.GroupControl1.Controls.Add(Me.MontajItemKmia)
        Me.GroupControl1.Controls.Add(Me.LabelControl5)
        Me.GroupControl1.Controls.Add(Me.LabelControl2)
        Me.GroupControl1.Controls.Add(Me.MontajName)
        Me.GroupControl1.Controls.Add(Me.LabelControl36)
        Me.GroupControl1.Controls.Add(Me.MontajUnitName)
        Me.GroupControl1.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupControl1.Location = New System.Drawing.Point(0, 0)
        Me.GroupControl1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Size = New System.Drawing.Size(587, 114)
        Me.GroupControl1.TabIndex = 29
        Me.GroupControl1.Text = "بيانات المنتج"
        '
        'MontajUnitKmia
        '
        Me.MontajUnitKmia.Location = New System.Drawing.Point(186, 51)
        Me.MontajUnitKmia.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.MontajUnitKmia.Name = "MontajUnitKmia"
        Me.MontajUnitKmia.Properties.ReadOnly = True
        Me.MontajUnitKmia.Size = New System.Drawing.Size(12, 22)
        Me.MontajUnitKmia.TabIndex = 99
        Me.MontajUnitKmia.TabStop = False
        Me.MontajUnitKmia.Tag = "SkipDirtyEvent"
        Me.MontajUnitKmia.Visible = False
        '
        'MontajUnitID
        '
        Me.MontajUnitID.Location = New System.Drawing.Point(198, 51)
        Me.MontajUnitID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.MontajUnitID.Name = "MontajUnitID"
        Me.MontajUnitID.Properties.ReadOnly = True
        Me.MontajUnitID.Size = New System.Drawing.Size(12, 22)
        Me.MontajUnitID.TabIndex = 100
        Me.MontajUnitID.TabStop = False
        Me.MontajUnitID.Tag = "SkipDirtyEvent"
        Me.MontajUnitID.Visible = False
        '
        'MontajKmia
        '
        Me.MontajKmia.EditValue = ""
        Me.MontajKmia.EnterMoveNextControl = True
        Me.MontajKmia.Location = New System.Drawing.Point(7, 79)
        Me.MontajKmia.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.MontajKmia.Name = "MontajKmia"
        Me.MontajKmia.Properties.Appearance.Options.UseTextOptions = True
        Me.MontajKmia.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.MontajKmia.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.MontajKmia.Properties.ReadOnly = True
        Me.MontajKmia.Size = New System.Drawing.Size(99, 22)
        Me.MontajKmia.TabIndex = 98
        Me.MontajKmia.TabStop = False
        Me.MontajKmia.Tag = ""
        '
        'lbl_kmia
        '
        Me.lbl_kmia.Location = New System.Drawing.Point(111, 83)
        Me.lbl_kmia.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.lbl_kmia.Name = "lbl_kmia"
        Me.lbl_kmia.Size = New System.Drawing.Size(35, 13)
        Me.lbl_kmia.TabIndex = 97
        Me.lbl_kmia.Text = "الكمية :"
        '
        'BtnSearch
        '
        Me.BtnSearch.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.[Default]
        Me.BtnSearch.ImageOptions.Image = CType(resources.GetObject("BtnSearch.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnSearch.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopLeft
        Me.BtnSearch.Location = New System.Drawing.Point(453, 49)
        Me.BtnSearch.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.BtnSearch.Name = "BtnSearch"
        Me.BtnSearch.Visible = False
        Me.BtnSearch.TabStop = False
        Me.BtnSearch.Size = New System.Drawing.Size(26, 26)
        Me.BtnSearch.TabIndex = 96
        Me.BtnSearch.TabStop = False
        Me.BtnSearch.ToolTip = "البحث عن منتــج"
        '
        'LabelControl1
        '
        Me.LabelControl1.Location = New System.Drawing.Point(517, 31)
        Me.LabelControl1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(28, 13)
        Me.LabelControl1.TabIndex = 94
        Me.LabelControl1.Text = "الـرمــز"
        '
        'MontajID
        '
        Me.MontajID.EnterMoveNextControl = True
        Me.MontajID.Location = New System.Drawing.Point(482, 51)
        Me.MontajID.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.MontajID.Name = "MontajID"
        Me.MontajID.Properties.Appearance.Options.UseTextOptions = True
        Me.MontajID.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.MontajID.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.MontajID.Properties.ReadOnly = True
        Me.MontajID.Size = New System.Drawing.Size(98, 22)
        Me.MontajID.TabIndex = 95
        Me.MontajID.TabStop = False
        '
        'MontajItemKmia
        '
        Me.MontajItemKmia.EditValue = ""
        Me.MontajItemKmia.Location = New System.Drawing.Point(7, 51)
        Me.MontajItemKmia.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.MontajItemKmia.Name = "MontajItemKmia"
        Me.MontajItemKmia.Properties.Appearance.Options.UseTextOptions = True
        Me.MontajItemKmia.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.MontajItemKmia.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.MontajItemKmia.Size = New System.Drawing.Size(99, 22)
        Me.MontajItemKmia.TabIndex = 28
        Me.MontajItemKmia.TabStop = False
        Me.MontajItemKmia.Tag = ""
        '
        'LabelControl5
        '
        Me.LabelControl5.Location = New System.Drawing.Point(303, 31)
        Me.LabelControl5.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl5.Name = "LabelControl5"
        Me.LabelControl5.Size = New System.Drawing.Size(50, 13)
        Me.LabelControl5.TabIndex = 23
        Me.LabelControl5.Text = "اسم المنتـج"
        '
        'LabelControl2
        '
        Me.LabelControl2.Location = New System.Drawing.Point(22, 31)
        Me.LabelControl2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(59, 13)
        Me.LabelControl2.TabIndex = 27
        Me.LabelControl2.Text = "الكمية الكلية"
        '
        'MontajName
        '
        Me.MontajName.EnterMoveNextControl = True
        Me.MontajName.Location = New System.Drawing.Point(215, 51)
        Me.MontajName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.MontajName.Name = "MontajName"
        Me.MontajName.Properties.Appearance.Options.UseTextOptions = True
        Me.MontajName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.MontajName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.MontajName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.MontajName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.MontajName.Size = New System.Drawing.Size(264, 22)
        Me.MontajName.TabIndex = 24
        '
        'LabelControl36
        '
        Me.LabelControl36.Location = New System.Drawing.Point(142, 31)
        Me.LabelControl36.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl36.Name = "LabelControl36"
        Me.LabelControl36.Size = New System.Drawing.Size(31, 13)
        Me.LabelControl36.TabIndex = 25
        Me.LabelControl36.Text = "الوحدة"
        '
        'MontajUnitName
        '
        Me.MontajUnitName.EnterMoveNextControl = True
        Me.MontajUnitName.Location = New System.Drawing.Point(109, 51)
        Me.MontajUnitName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.MontajUnitName.Name = "MontajUnitName"
        Me.MontajUnitName.Properties.Appearance.Options.UseTextOptions = True
        Me.MontajUnitName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.MontajUnitName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.MontajUnitName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.DropDown), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Right)})
        Me.MontajUnitName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.MontajUnitName.Size = New System.Drawing.Size(103, 22)
        Me.MontajUnitName.TabIndex = 101
        Me.MontajUnitName.Tag = "SkipDirtyEvent"
        '
        'SideLeft_2
        '
        Me.SideLeft_2.BorderThickness = 0
        Me.SideLeft_2.Dock = System.Windows.Forms.DockStyle.Left
        Me.SideLeft_2.Location = New System.Drawing.Point(0, 0)
        Me.SideLeft_2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SideLeft_2.Name = "SideLeft_2"
        Me.SideLeft_2.Size = New System.Drawing.Size(3, 521)
        Me.SideLeft_2.TabIndex = 3
        Me.SideLeft_2.TabStop = False
        '
        'PopupMenu1
        '
        Me.PopupMenu1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.Bar_item_delete_1)})
        Me.PopupMenu1.Manager = Me.BarManager1
        Me.PopupMenu1.Name = "PopupMenu1"
        '
        'Bar_item_delete_1
        '
        Me.Bar_item_delete_1.Caption = "حذف الصنف"
        Me.Bar_item_delete_1.Id = 1
        Me.Bar_item_delete_1.ImageOptions.SvgImage = CType(resources.GetObject("Bar_item_delete_1.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.Bar_item_delete_1.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.Bar_item_delete_1.Name = "Bar_item_delete_1"
        '
        'BarManager1
        '
        Me.BarManager1.DockControls.Add(Me.barDockControlTop)
        Me.BarManager1.DockControls.Add(Me.barDockControlBottom)
        Me.BarManager1.DockControls.Add(Me.barDockControlLeft)
        Me.BarManager1.DockControls.Add(Me.barDockControlRight)
        Me.BarManager1.Form = Me
        Me.BarManager1.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.Bar_item_delete_1})
        Me.BarManager1.MaxItemId = 5
        '
        'barDockControlTop
        '
        Me.barDockControlTop.CausesValidation = False
        Me.barDockControlTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.barDockControlTop.Location = New System.Drawing.Point(0, 0)
        Me.barDockControlTop.Manager = Me.BarManager1
        Me.barDockControlTop.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.barDockControlTop.Size = New System.Drawing.Size(1007, 0)
        '
        'barDockControlBottom
        '
        Me.barDockControlBottom.CausesValidation = False
        Me.barDockControlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.barDockControlBottom.Location = New System.Drawing.Point(0, 566)
        Me.barDockControlBottom.Manager = Me.BarManager1
        Me.barDockControlBottom.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.barDockControlBottom.Size = New System.Drawing.Size(1007, 0)
        '
        'barDockControlLeft
        '
        Me.barDockControlLeft.CausesValidation = False
        Me.barDockControlLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.barDockControlLeft.Location = New System.Drawing.Point(0, 0)
        Me.barDockControlLeft.Manager = Me.BarManager1
        Me.barDockControlLeft.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.barDockControlLeft.Size = New System.Drawing.Size(0, 566)
        '
        'barDockControlRight
        '
        Me.barDockControlRight.CausesValidation = False
        Me.barDockControlRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.barDockControlRight.Location = New System.Drawing.Point(1007, 0)
        Me.barDockControlRight.Manager = Me.BarManager1
        Me.barDockControlRight.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.barDockControlRight.Size = New System.Drawing.Size(0, 566)
        '
        'PopupMenu2
        '
        Me.PopupMenu2.Manager = Me.BarManager2
        Me.PopupMenu2.Name = "PopupMenu2"
        '
        'BarManager2
        '
        Me.BarManager2.DockControls.Add(Me.BarDockControl1)
        Me.BarManager2.DockControls.Add(Me.BarDockControl2)
        Me.BarManager2.DockControls.Add(Me.BarDockControl3)
        Me.BarManager2.DockControls.Add(Me.BarDockControl4)
        Me.BarManager2.Form = Me
        Me.BarManager2.MaxItemId = 5
        '
        'BarDockControl1
        '
        Me.BarDockControl1.CausesValidation = False
        Me.BarDockControl1.Dock = System.Windows.Forms.DockStyle.Top
        Me.BarDockControl1.Location = New System.Drawing.Point(0, 0)
        Me.BarDockControl1.Manager = Me.BarManager2
        Me.BarDockControl1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.BarDockControl1.Size = New System.Drawing.Size(1007, 0)
        '
        'BarDockControl2
        '
        Me.BarDockControl2.CausesValidation = False
        Me.BarDockControl2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BarDockControl2.Location = New System.Drawing.Point(0, 566)
        Me.BarDockControl2.Manager = Me.BarManager2
        Me.BarDockControl2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.BarDockControl2.Size = New System.Drawing.Size(1007, 0)
        '
        'BarDockControl3
        '
        Me.BarDockControl3.CausesValidation = False
        Me.BarDockControl3.Dock = System.Windows.Forms.DockStyle.Left
        Me.BarDockControl3.Location = New System.Drawing.Point(0, 0)
        Me.BarDockControl3.Manager = Me.BarManager2
        Me.BarDockControl3.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.BarDockControl3.Size = New System.Drawing.Size(0, 566)
        '
        'BarDockControl4
        '
        Me.BarDockControl4.CausesValidation = False
        Me.BarDockControl4.Dock = System.Windows.Forms.DockStyle.Right
        Me.BarDockControl4.Location = New System.Drawing.Point(1007, 0)
        Me.BarDockControl4.Manager = Me.BarManager2
        Me.BarDockControl4.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.BarDockControl4.Size = New System.Drawing.Size(0, 566)
        '
        'PanelControl1
        '
        Me.PanelControl1.Controls.Add(Me.GroupInVisibleField)
        Me.PanelControl1.Controls.Add(Me.BtnTemplateExpenseLines)
        Me.PanelControl1.Controls.Add(Me.BtnArsheef)
        Me.PanelControl1.Controls.Add(Me.BtnCopyTemplate)
        Me.PanelControl1.Controls.Add(Me.BtnPrintTemplate)
        Me.PanelControl1.Controls.Add(Me.BtnPrint)
        Me.PanelControl1.Controls.Add(Me.BtnNew)
        Me.PanelControl1.Controls.Add(Me.BtnDelete)
        Me.PanelControl1.Controls.Add(Me.BtnSave)
        Me.PanelControl1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelControl1.Location = New System.Drawing.Point(0, 521)
        Me.PanelControl1.MaximumSize = New System.Drawing.Size(0, 45)
        Me.PanelControl1.MinimumSize = New System.Drawing.Size(0, 45)
        Me.PanelControl1.Name = "PanelControl1"
        Me.PanelControl1.Size = New System.Drawing.Size(1007, 45)
        Me.PanelControl1.TabIndex = 98
        '
        'GroupInVisibleField
        '
        Me.GroupInVisibleField.Controls.Add(Me.Del)
        Me.GroupInVisibleField.Controls.Add(Me.SaveUser)
        Me.GroupInVisibleField.Controls.Add(Me.SaveDate)
        Me.GroupInVisibleField.Dock = System.Windows.Forms.DockStyle.Left
        Me.GroupInVisibleField.Location = New System.Drawing.Point(2, 2)
        Me.GroupInVisibleField.Name = "GroupInVisibleField"
        Me.GroupInVisibleField.ShowCaption = False
        Me.GroupInVisibleField.Size = New System.Drawing.Size(374, 41)
        Me.GroupInVisibleField.TabIndex = 5
        Me.GroupInVisibleField.Visible = False
        '
        'Del
        '
        Me.Del.Location = New System.Drawing.Point(16, 6)
        Me.Del.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.Del.Name = "Del"
        Me.Del.Size = New System.Drawing.Size(17, 13)
        Me.Del.TabIndex = 4
        Me.Del.Text = "Del"
        '
        'SaveUser
        '
        Me.SaveUser.Location = New System.Drawing.Point(36, 6)
        Me.SaveUser.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.SaveUser.Name = "SaveUser"
        Me.SaveUser.Size = New System.Drawing.Size(46, 13)
        Me.SaveUser.TabIndex = 0
        Me.SaveUser.Text = "SaveUser"
        '
        'SaveDate
        '
        Me.SaveDate.Location = New System.Drawing.Point(87, 6)
        Me.SaveDate.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.SaveDate.Name = "SaveDate"
        Me.SaveDate.Size = New System.Drawing.Size(47, 13)
        Me.SaveDate.TabIndex = 1
        Me.SaveDate.Text = "SaveDate"
        '
        'BtnArsheef
        '
        Me.BtnArsheef.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnArsheef.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopLeft
        Me.BtnArsheef.ImageOptions.SvgImage = CType(resources.GetObject("BtnArsheef.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnArsheef.Location = New System.Drawing.Point(648, 2)
        Me.BtnArsheef.Name = "BtnArsheef"
        Me.BtnArsheef.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnArsheef.Size = New System.Drawing.Size(51, 41)
        Me.BtnArsheef.TabIndex = 38
        Me.BtnArsheef.TabStop = False
        Me.BtnArsheef.ToolTip = "الأرشيف الإلكتروني"
        '
        'BtnTemplateExpenseLines
        '
        Me.BtnTemplateExpenseLines.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnTemplateExpenseLines.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopLeft
        Me.BtnTemplateExpenseLines.ImageOptions.SvgImage = CType(resources.GetObject("BtnTemplateExpenseLines.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnTemplateExpenseLines.Location = New System.Drawing.Point(597, 2)
        Me.BtnTemplateExpenseLines.Name = "BtnTemplateExpenseLines"
        Me.BtnTemplateExpenseLines.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnTemplateExpenseLines.Size = New System.Drawing.Size(51, 41)
        Me.BtnTemplateExpenseLines.TabIndex = 39
        Me.BtnTemplateExpenseLines.TabStop = False
        Me.BtnTemplateExpenseLines.ToolTip = "بنود صرف القالب: حسابات تُدرج بقيمة صفر في مصاريف مذكرة التصنيع"
        Me.BtnTemplateExpenseLines.Visible = False
        '
        'BtnPrint
        '
        Me.BtnPrint.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnPrint.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopLeft
        Me.BtnPrint.ImageOptions.SvgImage = CType(resources.GetObject("BtnPrint.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnPrint.Location = New System.Drawing.Point(801, 2)
        Me.BtnPrint.Name = "BtnPrint"
        Me.BtnPrint.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnPrint.Size = New System.Drawing.Size(51, 41)
        Me.BtnPrint.TabIndex = 3
        Me.BtnPrint.TabStop = False
        Me.BtnPrint.ToolTip = "طباعة (F2)"
        '
        'BtnCopyTemplate
        '
        Me.BtnCopyTemplate.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnCopyTemplate.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopLeft
        Me.BtnCopyTemplate.ImageOptions.SvgImage = CType(resources.GetObject("BtnCopyTemplate.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnCopyTemplate.Location = New System.Drawing.Point(699, 2)
        Me.BtnCopyTemplate.Name = "BtnCopyTemplate"
        Me.BtnCopyTemplate.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnCopyTemplate.Size = New System.Drawing.Size(51, 41)
        Me.BtnCopyTemplate.TabIndex = 40
        Me.BtnCopyTemplate.TabStop = False
        Me.BtnCopyTemplate.ToolTip = "قالب مماثل"
        '
        'BtnPrintTemplate
        '
        Me.BtnPrintTemplate.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnPrintTemplate.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopLeft
        Me.BtnPrintTemplate.ImageOptions.SvgImage = CType(resources.GetObject("BtnPrintTemplate.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnPrintTemplate.Location = New System.Drawing.Point(750, 2)
        Me.BtnPrintTemplate.Name = "BtnPrintTemplate"
        Me.BtnPrintTemplate.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnPrintTemplate.Size = New System.Drawing.Size(51, 41)
        Me.BtnPrintTemplate.TabIndex = 41
        Me.BtnPrintTemplate.TabStop = False
        Me.BtnPrintTemplate.ToolTip = "طباعة القالب"
        '
        'BtnNew
        '
        Me.BtnNew.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnNew.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopLeft
        Me.BtnNew.ImageOptions.SvgImage = CType(resources.GetObject("BtnNew.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnNew.Location = New System.Drawing.Point(852, 2)
        Me.BtnNew.Name = "BtnNew"
        Me.BtnNew.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnNew.Size = New System.Drawing.Size(51, 41)
        Me.BtnNew.TabIndex = 2
        Me.BtnNew.TabStop = False
        Me.BtnNew.ToolTip = "جديد (F1)"
        '
        'BtnDelete
        '
        Me.BtnDelete.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnDelete.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopLeft
        Me.BtnDelete.ImageOptions.SvgImage = CType(resources.GetObject("BtnDelete.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnDelete.Location = New System.Drawing.Point(903, 2)
        Me.BtnDelete.Name = "BtnDelete"
        Me.BtnDelete.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnDelete.Size = New System.Drawing.Size(51, 41)
        Me.BtnDelete.TabIndex = 1
        Me.BtnDelete.TabStop = False
        Me.BtnDelete.ToolTip = "حذف (F12)"
        '
        'BtnSave
        '
        Me.BtnSave.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnSave.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopLeft
        Me.BtnSave.ImageOptions.SvgImage = CType(resources.GetObject("BtnSave.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnSave.Location = New System.Drawing.Point(954, 2)
        Me.BtnSave.Name = "BtnSave"
        Me.BtnSave.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSave.Size = New System.Drawing.Size(51, 41)
        Me.BtnSave.TabIndex = 0
        Me.BtnSave.ToolTip = "تخزين (F10)"
        '
        'FrmTarkeba
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1007, 566)
        '
        'SaveStatus
        '
        Me.SaveStatus.Name = "SaveStatus"
        Me.SaveStatus.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SaveStatus.Height = 28
        Me.SaveStatus.RecordIdControlName = "MontajID"
        Me.SaveStatus.RecordTitleControlName = "MontajName"
        Me.SaveStatus.TrackedInputControlNames = "MontajName;MontajUnitName;MontajKmia;MontajItemKmia;GridControl1"
        Me.Controls.Add(Me.SideFill)
        Me.Controls.Add(Me.SaveStatus)
        Me.Controls.Add(Me.PanelControl1)
        Me.Controls.Add(Me.barDockControlLeft)
        Me.Controls.Add(Me.barDockControlRight)
        Me.Controls.Add(Me.barDockControlBottom)
        Me.Controls.Add(Me.barDockControlTop)
        Me.Controls.Add(Me.BarDockControl3)
        Me.Controls.Add(Me.BarDockControl4)
        Me.Controls.Add(Me.BarDockControl2)
        Me.Controls.Add(Me.BarDockControl1)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.KeyPreview = True
        Me.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Name = "FrmTarkeba"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "قوالب التصنيع"
        CType(Me.G_TxtEdit, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SideFill.ResumeLayout(False)
        CType(Me.GridControl2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SideRight.ResumeLayout(False)
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemTextEdit1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl2.ResumeLayout(False)
        Me.GroupControl2.PerformLayout()
        CType(Me.TarkebaPieceCost.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TarkebaTotalCost.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        Me.GroupControl1.PerformLayout()
        CType(Me.MontajUnitKmia.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MontajUnitID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MontajKmia.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MontajID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MontajItemKmia.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MontajName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MontajUnitName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PopupMenu1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BarManager1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PopupMenu2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BarManager2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        CType(Me.GroupInVisibleField, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupInVisibleField.ResumeLayout(False)
        Me.GroupInVisibleField.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
