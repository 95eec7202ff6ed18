Partial Class UcSilaWorkspaceHome
    Inherits DevExpress.XtraEditors.XtraUserControl

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UcSilaWorkspaceHome))
        Me.components = New System.ComponentModel.Container()
        Me.svgLauncherIcons = New DevExpress.Utils.SvgImageCollection(Me.components)
        Me.utilityToolTips = New DevExpress.Utils.ToolTipController(Me.components)
        Me.appearanceManager = New DevExpress.XtraBars.BarManager(Me.components)
        Me.appearanceMenu = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.appearanceSkin = New DevExpress.XtraBars.SkinDropDownButtonItem()
        Me.appearancePalette = New DevExpress.XtraBars.SkinPaletteDropDownButtonItem()
        Me.lblQuickCommands = New DevExpress.XtraEditors.LabelControl()
        Me.pnlHomeHeader = New DevExpress.XtraEditors.PanelControl()
        Me.pnlHeaderText = New DevExpress.XtraEditors.PanelControl()
        Me.lblSubtitle = New DevExpress.XtraEditors.LabelControl()
        Me.lblTitle = New DevExpress.XtraEditors.LabelControl()
        Me.pnlUtilities = New DevExpress.XtraEditors.PanelControl()
        Me.tblUtilities = New System.Windows.Forms.TableLayoutPanel()
        Me.searchApps = New DevExpress.XtraEditors.SearchControl()
        Me.btnAssistant = New DevExpress.XtraEditors.SimpleButton()
        Me.btnNotifications = New DevExpress.XtraEditors.SimpleButton()
        Me.btnWarnings = New DevExpress.XtraEditors.SimpleButton()
        Me.separatorHeader = New DevExpress.XtraEditors.SeparatorControl()
        Me.pnlAppsViewport = New DevExpress.XtraEditors.PanelControl()
        Me.pnlAppsAndFooter = New DevExpress.XtraEditors.PanelControl()
        Me.scrollApps = New DevExpress.XtraEditors.XtraScrollableControl()
        Me.tblAppsCenter = New System.Windows.Forms.TableLayoutPanel()
        Me.pnlAppsSurface = New DevExpress.XtraEditors.PanelControl()
        Me.tblHomeSections = New System.Windows.Forms.TableLayoutPanel()
        Me.lblApplicationsSection = New DevExpress.XtraEditors.LabelControl()
        Me.gridApps = New DevExpress.XtraGrid.GridControl()
        Me.tileViewApps = New DevExpress.XtraGrid.Views.Tile.TileView()
        Me.colKey = New DevExpress.XtraGrid.Columns.TileViewColumn()
        Me.colCaption = New DevExpress.XtraGrid.Columns.TileViewColumn()
        Me.colDescription = New DevExpress.XtraGrid.Columns.TileViewColumn()
        Me.colTileImage = New DevExpress.XtraGrid.Columns.TileViewColumn()
        Me.separatorSections = New DevExpress.XtraEditors.SeparatorControl()
        Me.lblShortcutsSection = New DevExpress.XtraEditors.LabelControl()
        Me.pnlShortcutsHost = New DevExpress.XtraEditors.PanelControl()
        Me.shortcutRibbonSurface = New TelvaBex.UcSilaWorkspaceShortcutRibbonSurface()
        Me.groupShortcutSurface = New TelvaBex.UcSilaWorkspaceShortcutRibbonSurface()
        Me.lblGroupShortcuts = New DevExpress.XtraEditors.LabelControl()
        Me.separatorAdministration = New DevExpress.XtraEditors.SeparatorControl()
        Me.gridAdministration = New DevExpress.XtraGrid.GridControl()
        Me.tileViewAdministration = New DevExpress.XtraGrid.Views.Tile.TileView()
        Me.colAdministrationKey = New DevExpress.XtraGrid.Columns.TileViewColumn()
        Me.colAdministrationCaption = New DevExpress.XtraGrid.Columns.TileViewColumn()
        Me.colAdministrationDescription = New DevExpress.XtraGrid.Columns.TileViewColumn()
        Me.colAdministrationTileImage = New DevExpress.XtraGrid.Columns.TileViewColumn()
        Me.colUtilityCaptionLine1 = New DevExpress.XtraGrid.Columns.TileViewColumn()
        Me.colUtilityCaptionLine2 = New DevExpress.XtraGrid.Columns.TileViewColumn()
        Me.pnlReligiousWorkspaceFooterHost = New DevExpress.XtraEditors.PanelControl()
        Me.religiousPanelWorkspaceHorizontal = New TelvaBex.UcSilaReligiousPanelHorizontal()
        Me.picWorkspaceLogo = New DevExpress.XtraEditors.PictureEdit()
        Me.pnlMyDay = New DevExpress.XtraEditors.PanelControl()
        Me.pnlMyDayHeader = New DevExpress.XtraEditors.PanelControl()
        Me.lblMyDayTitle = New DevExpress.XtraEditors.LabelControl()
        Me.btnMyDayFold = New DevExpress.XtraEditors.SimpleButton()
        Me.lblMyDayEmpty = New DevExpress.XtraEditors.LabelControl()
        Me.pnlMyDayHandle = New DevExpress.XtraEditors.PanelControl()
        Me.btnMyDayHandle = New DevExpress.XtraEditors.SimpleButton()
        Me.gcMyDay = New DevExpress.XtraGrid.GridControl()
        Me.gvMyDay = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.myDayPictureEdit = New DevExpress.XtraEditors.Repository.RepositoryItemPictureEdit()
        Me.myDayCaptionEdit = New DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit()
        Me.colMyDayIcon = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colMyDayCaption = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colMyDayCount = New DevExpress.XtraGrid.Columns.GridColumn()
        CType(Me.svgLauncherIcons, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.appearanceManager, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.appearanceMenu, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pnlHomeHeader, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlHomeHeader.SuspendLayout()
        CType(Me.pnlHeaderText, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlHeaderText.SuspendLayout()
        CType(Me.pnlUtilities, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlUtilities.SuspendLayout()
        Me.tblUtilities.SuspendLayout()
        CType(Me.searchApps.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.separatorHeader, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pnlAppsViewport, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlAppsViewport.SuspendLayout()
        CType(Me.pnlAppsAndFooter, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlAppsAndFooter.SuspendLayout()
        Me.scrollApps.SuspendLayout()
        Me.tblAppsCenter.SuspendLayout()
        CType(Me.pnlAppsSurface, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlAppsSurface.SuspendLayout()
        Me.tblHomeSections.SuspendLayout()
        CType(Me.gridApps, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tileViewApps, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.separatorSections, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pnlShortcutsHost, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlShortcutsHost.SuspendLayout()
        CType(Me.separatorAdministration, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridAdministration, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tileViewAdministration, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pnlReligiousWorkspaceFooterHost, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlReligiousWorkspaceFooterHost.SuspendLayout()
        CType(Me.picWorkspaceLogo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pnlMyDay, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlMyDay.SuspendLayout()
        CType(Me.pnlMyDayHeader, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlMyDayHeader.SuspendLayout()
        CType(Me.pnlMyDayHandle, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlMyDayHandle.SuspendLayout()
        CType(Me.gcMyDay, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gvMyDay, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.myDayPictureEdit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.myDayCaptionEdit, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'svgLauncherIcons
        '
        Me.svgLauncherIcons.ImageSize = New System.Drawing.Size(48, 48)
        Me.svgLauncherIcons.Add(ModuleSales, CType(resources.GetObject("SalesSvg"), DevExpress.Utils.Svg.SvgImage))
        Me.svgLauncherIcons.Add(ModulePurchases, CType(resources.GetObject("PurchasesSvg"), DevExpress.Utils.Svg.SvgImage))
        Me.svgLauncherIcons.Add(ModuleStockDocuments, CType(resources.GetObject("StockDocumentsSvg"), DevExpress.Utils.Svg.SvgImage))
        Me.svgLauncherIcons.Add(ModuleInventory, CType(resources.GetObject("InventorySvg"), DevExpress.Utils.Svg.SvgImage))
        Me.svgLauncherIcons.Add("Collections", CType(resources.GetObject("CollectionsSvg"), DevExpress.Utils.Svg.SvgImage))
        Me.svgLauncherIcons.Add(ModulePayments, CType(resources.GetObject("PaymentsSvg"), DevExpress.Utils.Svg.SvgImage))
        Me.svgLauncherIcons.Add(ModuleSettlements, CType(resources.GetObject("SettlementsSvg"), DevExpress.Utils.Svg.SvgImage))
        Me.svgLauncherIcons.Add(ModuleForeignCurrency, CType(resources.GetObject("ForeignCurrencySvg"), DevExpress.Utils.Svg.SvgImage))
        Me.svgLauncherIcons.Add(ModuleAccountCards, CType(resources.GetObject("AccountCardsSvg"), DevExpress.Utils.Svg.SvgImage))
        Me.svgLauncherIcons.Add(ModuleAccounting, CType(resources.GetObject("AccountingSvg"), DevExpress.Utils.Svg.SvgImage))
        Me.svgLauncherIcons.Add(ModuleManufacturing, CType(resources.GetObject("ManufacturingSvg"), DevExpress.Utils.Svg.SvgImage))
        Me.svgLauncherIcons.Add(ModuleRooms, CType(resources.GetObject("RoomsSvg"), DevExpress.Utils.Svg.SvgImage))
        Me.svgLauncherIcons.Add("HospitalManagement", CType(resources.GetObject("HospitalManagementSvg"), DevExpress.Utils.Svg.SvgImage))
        Me.svgLauncherIcons.Add(ModuleHospitalMovement, CType(resources.GetObject("HospitalMovementSvg"), DevExpress.Utils.Svg.SvgImage))
        Me.svgLauncherIcons.Add(ModuleFixedAssets, CType(resources.GetObject("FixedAssetsSvg"), DevExpress.Utils.Svg.SvgImage))
        Me.svgLauncherIcons.Add("RibbonPageCRM", CType(resources.GetObject("RibbonPageCRMSvg"), DevExpress.Utils.Svg.SvgImage))
        Me.svgLauncherIcons.Add("RibbonPageArchive", CType(resources.GetObject("RibbonPageArchiveSvg"), DevExpress.Utils.Svg.SvgImage))
        Me.svgLauncherIcons.Add(ModuleSettings, CType(resources.GetObject("SettingsSvg"), DevExpress.Utils.Svg.SvgImage))
        Me.svgLauncherIcons.Add(ModulePayroll, CType(resources.GetObject("PayrollSvg"), DevExpress.Utils.Svg.SvgImage))
        Me.svgLauncherIcons.Add("Logout", CType(resources.GetObject("LogoutSvg"), DevExpress.Utils.Svg.SvgImage))
        Me.svgLauncherIcons.Add("Appearance", DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(CType(resources.GetObject("AppearanceSvg"), String)))))
        Me.svgLauncherIcons.Add("UtilitySettings", CType(resources.GetObject("UtilitySettingsSvg"), DevExpress.Utils.Svg.SvgImage))
        Me.svgLauncherIcons.Add("UtilitySettingsLocked", CType(resources.GetObject("UtilitySettingsLockedSvg"), DevExpress.Utils.Svg.SvgImage))
        Me.svgLauncherIcons.Add("Help", CType(resources.GetObject("HelpSvg"), DevExpress.Utils.Svg.SvgImage))
        Me.svgLauncherIcons.Add("License", CType(resources.GetObject("LicenseSvg"), DevExpress.Utils.Svg.SvgImage))
        Me.svgLauncherIcons.Add("LicenseLocked", CType(resources.GetObject("LicenseLockedSvg"), DevExpress.Utils.Svg.SvgImage))
        Me.svgLauncherIcons.Add("Backup", CType(resources.GetObject("BackupSvg"), DevExpress.Utils.Svg.SvgImage))
        Me.svgLauncherIcons.Add("BackupLocked", CType(resources.GetObject("BackupLockedSvg"), DevExpress.Utils.Svg.SvgImage))
        Me.svgLauncherIcons.Add("WhatsApp", CType(resources.GetObject("WhatsAppSvg"), DevExpress.Utils.Svg.SvgImage))
        Me.svgLauncherIcons.Add("WhatsAppLocked", CType(resources.GetObject("WhatsAppLockedSvg"), DevExpress.Utils.Svg.SvgImage))
        Me.svgLauncherIcons.Add("Updates", CType(resources.GetObject("UpdatesSvg"), DevExpress.Utils.Svg.SvgImage))
        Me.svgLauncherIcons.Add("UpdatesLocked", CType(resources.GetObject("UpdatesLockedSvg"), DevExpress.Utils.Svg.SvgImage))
        '
        'appearanceManager
        '
        Me.appearanceManager.Form = Me
        Me.appearanceManager.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.appearanceSkin, Me.appearancePalette})
        '
        'appearanceSkin
        '
        Me.appearanceSkin.Caption = "المظهر"
        Me.appearanceSkin.Name = "appearanceSkin"
        Me.appearanceSkin.Id = 0
        Me.appearanceSkin.ImageOptions.SvgImage = Me.svgLauncherIcons("Appearance")
        '
        'appearancePalette
        '
        Me.appearancePalette.Caption = "الألوان"
        Me.appearancePalette.Name = "appearancePalette"
        Me.appearancePalette.Id = 1
        Me.appearancePalette.ImageOptions.SvgImage = Me.svgLauncherIcons("Appearance")
        '
        'appearanceMenu
        '
        Me.appearanceMenu.Manager = Me.appearanceManager
        Me.appearanceMenu.Name = "appearanceMenu"
        Me.appearanceMenu.AddItem(Me.appearanceSkin)
        Me.appearanceMenu.AddItem(Me.appearancePalette)
        '
        'lblQuickCommands
        '
        Me.lblQuickCommands.Name = "lblQuickCommands"
        Me.lblQuickCommands.Text = "أوامر سريعة"
        Me.lblQuickCommands.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblQuickCommands.ImageAlignToText = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.lblQuickCommands.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(CType(resources.GetObject("SectionExpandedSvg"), String))))
        Me.lblQuickCommands.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.lblQuickCommands.ToolTip = "انقر لطي القسم أو إظهاره"
        Me.lblQuickCommands.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblQuickCommands.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblQuickCommands.Appearance.Font = New System.Drawing.Font("Segoe UI", 13.0!, System.Drawing.FontStyle.Bold)
        Me.lblQuickCommands.Appearance.Options.UseFont = True
        Me.lblQuickCommands.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        '
        'gridAdministration
        '
        Me.gridAdministration.ToolTipController = Me.utilityToolTips
        '
        'pnlHomeHeader
        '
        Me.pnlHomeHeader.Appearance.BackColor = System.Drawing.Color.White
        Me.pnlHomeHeader.Appearance.Options.UseBackColor = True
        Me.pnlHomeHeader.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlHomeHeader.Controls.Add(Me.pnlUtilities)
        Me.pnlHomeHeader.Controls.Add(Me.pnlHeaderText)
        Me.pnlHomeHeader.Controls.Add(Me.separatorHeader)
        Me.pnlHomeHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlHomeHeader.Location = New System.Drawing.Point(0, 0)
        Me.pnlHomeHeader.Name = "pnlHomeHeader"
        Me.pnlHomeHeader.Padding = New System.Windows.Forms.Padding(24, 6, 24, 0)
        Me.pnlHomeHeader.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.pnlHomeHeader.Size = New System.Drawing.Size(1280, 58)
        Me.pnlHomeHeader.TabIndex = 0
        '
        'pnlHeaderText
        '
        Me.pnlHeaderText.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlHeaderText.Controls.Add(Me.lblSubtitle)
        Me.pnlHeaderText.Controls.Add(Me.lblTitle)
        Me.pnlHeaderText.Dock = System.Windows.Forms.DockStyle.Left
        Me.pnlHeaderText.Location = New System.Drawing.Point(508, 8)
        Me.pnlHeaderText.Name = "pnlHeaderText"
        Me.pnlHeaderText.Padding = New System.Windows.Forms.Padding(8, 4, 8, 4)
        Me.pnlHeaderText.Size = New System.Drawing.Size(260, 49)
        Me.pnlHeaderText.TabIndex = 0
        Me.pnlHeaderText.Visible = True
        '
        'lblSubtitle
        '
        Me.lblSubtitle.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.lblSubtitle.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(100, Byte), Integer), CType(CType(110, Byte), Integer), CType(CType(124, Byte), Integer))
        Me.lblSubtitle.Appearance.Options.UseFont = True
        Me.lblSubtitle.Appearance.Options.UseForeColor = True
        Me.lblSubtitle.Appearance.Options.UseTextOptions = True
        Me.lblSubtitle.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.lblSubtitle.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Top
        Me.lblSubtitle.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblSubtitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblSubtitle.Location = New System.Drawing.Point(8, 39)
        Me.lblSubtitle.Name = "lblSubtitle"
        Me.lblSubtitle.Size = New System.Drawing.Size(728, 26)
        Me.lblSubtitle.TabIndex = 1
        Me.lblSubtitle.Text = "اختر مساحة العمل للبدء"
        '
        'lblTitle
        '
        Me.lblTitle.Appearance.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Bold)
        Me.lblTitle.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(30, Byte), Integer), CType(CType(41, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.lblTitle.Appearance.Options.UseFont = True
        Me.lblTitle.Appearance.Options.UseForeColor = True
        Me.lblTitle.Appearance.Options.UseTextOptions = True
        Me.lblTitle.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.lblTitle.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblTitle.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblTitle.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblTitle.Location = New System.Drawing.Point(8, 4)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(244, 24)
        Me.lblTitle.TabIndex = 0
        Me.lblTitle.Text = "سيلا"
        '
        'pnlUtilities
        '
        Me.pnlUtilities.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlUtilities.Controls.Add(Me.tblUtilities)
        Me.pnlUtilities.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlUtilities.Location = New System.Drawing.Point(24, 6)
        Me.pnlUtilities.Name = "pnlUtilities"
        Me.pnlUtilities.Size = New System.Drawing.Size(1232, 55)
        Me.pnlUtilities.TabIndex = 1
        '
        'tblUtilities
        '
        Me.tblUtilities.ColumnCount = 5
        Me.tblUtilities.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 368.0!))
        Me.tblUtilities.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 42.0!))
        Me.tblUtilities.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 74.0!))
        Me.tblUtilities.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 42.0!))
        Me.tblUtilities.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblUtilities.Controls.Add(Me.searchApps, 0, 0)
        Me.tblUtilities.Controls.Add(Me.btnAssistant, 1, 0)
        Me.tblUtilities.Controls.Add(Me.btnNotifications, 2, 0)
        Me.tblUtilities.Controls.Add(Me.btnWarnings, 3, 0)
        Me.tblUtilities.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblUtilities.Location = New System.Drawing.Point(0, 0)
        Me.tblUtilities.Name = "tblUtilities"
        Me.tblUtilities.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.tblUtilities.RowCount = 1
        Me.tblUtilities.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblUtilities.Size = New System.Drawing.Size(1232, 55)
        Me.tblUtilities.TabIndex = 0
        '
        'searchApps
        '
        Me.searchApps.Dock = System.Windows.Forms.DockStyle.Fill
        Me.searchApps.Location = New System.Drawing.Point(868, 10)
        Me.searchApps.Margin = New System.Windows.Forms.Padding(4, 10, 4, 10)
        Me.searchApps.Name = "searchApps"
        Me.searchApps.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.searchApps.Properties.Appearance.Options.UseFont = True
        Me.searchApps.Properties.AutoHeight = False
        Me.searchApps.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple
        Me.searchApps.Properties.NullValuePrompt = "ابحث عن تطبيق أو شاشة..."
        Me.searchApps.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.searchApps.Size = New System.Drawing.Size(360, 35)
        Me.searchApps.TabIndex = 0
        '
        'btnAssistant
        '
        Me.btnAssistant.AllowFocus = False
        Me.btnAssistant.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnAssistant.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.btnAssistant.ImageOptions.SvgImageSize = New System.Drawing.Size(22, 22)
        Me.btnAssistant.Location = New System.Drawing.Point(844, 8)
        Me.btnAssistant.Margin = New System.Windows.Forms.Padding(2, 8, 2, 8)
        Me.btnAssistant.Name = "btnAssistant"
        Me.btnAssistant.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btnAssistant.Size = New System.Drawing.Size(38, 39)
        Me.btnAssistant.TabIndex = 1
        Me.btnAssistant.ToolTip = "مساعد سيلا"
        '
        'btnNotifications
        '
        Me.btnNotifications.AllowFocus = False
        Me.btnNotifications.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnNotifications.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.btnNotifications.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.btnNotifications.ImageOptions.SvgImageSize = New System.Drawing.Size(22, 22)
        Me.btnNotifications.Location = New System.Drawing.Point(802, 8)
        Me.btnNotifications.Margin = New System.Windows.Forms.Padding(2, 8, 2, 8)
        Me.btnNotifications.Name = "btnNotifications"
        Me.btnNotifications.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btnNotifications.Size = New System.Drawing.Size(70, 39)
        Me.btnNotifications.TabIndex = 2
        Me.btnNotifications.ToolTip = "الإشعارات"
        '
        'btnWarnings
        '
        Me.btnWarnings.AllowFocus = False
        Me.btnWarnings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnWarnings.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.btnWarnings.ImageOptions.SvgImageSize = New System.Drawing.Size(22, 22)
        Me.btnWarnings.Location = New System.Drawing.Point(760, 8)
        Me.btnWarnings.Margin = New System.Windows.Forms.Padding(2, 8, 2, 8)
        Me.btnWarnings.Name = "btnWarnings"
        Me.btnWarnings.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btnWarnings.Size = New System.Drawing.Size(38, 39)
        Me.btnWarnings.TabIndex = 3
        Me.btnWarnings.ToolTip = "تنبيهات النظام"
        '
        'separatorHeader
        '
        Me.separatorHeader.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.separatorHeader.LineColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(234, Byte), Integer))
        Me.separatorHeader.Location = New System.Drawing.Point(24, 61)
        Me.separatorHeader.Name = "separatorHeader"
        Me.separatorHeader.Padding = New System.Windows.Forms.Padding(0)
        Me.separatorHeader.Size = New System.Drawing.Size(1232, 3)
        Me.separatorHeader.TabIndex = 2
        '
        'pnlAppsViewport
        '
        Me.pnlAppsViewport.Appearance.BackColor = System.Drawing.Color.White
        Me.pnlAppsViewport.Appearance.Options.UseBackColor = True
        Me.pnlAppsViewport.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlAppsViewport.Controls.Add(Me.pnlAppsAndFooter)
        Me.pnlAppsViewport.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlAppsViewport.Location = New System.Drawing.Point(0, 58)
        Me.pnlAppsViewport.Name = "pnlAppsViewport"
        Me.pnlAppsViewport.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.pnlAppsViewport.Size = New System.Drawing.Size(1280, 742)
        Me.pnlAppsViewport.TabIndex = 1
        '
        'pnlAppsAndFooter
        '
        Me.pnlAppsAndFooter.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlAppsAndFooter.Controls.Add(Me.pnlMyDay)
        Me.pnlAppsAndFooter.Controls.Add(Me.pnlMyDayHandle)
        Me.pnlAppsAndFooter.Controls.Add(Me.picWorkspaceLogo)
        Me.pnlAppsAndFooter.Controls.Add(Me.pnlReligiousWorkspaceFooterHost)
        Me.pnlAppsAndFooter.Controls.Add(Me.scrollApps)
        Me.pnlAppsAndFooter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlAppsAndFooter.Location = New System.Drawing.Point(0, 0)
        Me.pnlAppsAndFooter.Name = "pnlAppsAndFooter"
        Me.pnlAppsAndFooter.Size = New System.Drawing.Size(1280, 742)
        Me.pnlAppsAndFooter.TabIndex = 0
        '
        'scrollApps
        '
        Me.scrollApps.Appearance.BackColor = System.Drawing.Color.White
        Me.scrollApps.Appearance.Options.UseBackColor = True
        Me.scrollApps.Controls.Add(Me.tblAppsCenter)
        Me.scrollApps.Dock = System.Windows.Forms.DockStyle.Fill
        Me.scrollApps.FireScrollEventOnMouseWheel = True
        Me.scrollApps.Location = New System.Drawing.Point(0, 0)
        Me.scrollApps.Name = "scrollApps"
        Me.scrollApps.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.scrollApps.Size = New System.Drawing.Size(1280, 742)
        Me.scrollApps.TabIndex = 0
        '
        'tblAppsCenter
        '
        Me.tblAppsCenter.ColumnCount = 3
        Me.tblAppsCenter.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tblAppsCenter.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tblAppsCenter.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tblAppsCenter.Controls.Add(Me.pnlAppsSurface, 1, 0)
        Me.tblAppsCenter.Dock = System.Windows.Forms.DockStyle.Top
        Me.tblAppsCenter.Location = New System.Drawing.Point(0, 0)
        Me.tblAppsCenter.Name = "tblAppsCenter"
        Me.tblAppsCenter.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.tblAppsCenter.RowCount = 1
        Me.tblAppsCenter.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblAppsCenter.Size = New System.Drawing.Size(1280, 894)
        Me.tblAppsCenter.TabIndex = 0
        '
        'pnlAppsSurface
        '
        Me.pnlAppsSurface.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.pnlAppsSurface.Appearance.BackColor = System.Drawing.Color.White
        Me.pnlAppsSurface.Appearance.Options.UseBackColor = True
        Me.pnlAppsSurface.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlAppsSurface.Controls.Add(Me.tblHomeSections)
        Me.pnlAppsSurface.Location = New System.Drawing.Point(0, 0)
        Me.pnlAppsSurface.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlAppsSurface.Name = "pnlAppsSurface"
        Me.pnlAppsSurface.Padding = New System.Windows.Forms.Padding(0, MyDayCardInset, 0, 8)
        Me.pnlAppsSurface.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.pnlAppsSurface.Size = New System.Drawing.Size(1040, 894)
        Me.pnlAppsSurface.TabIndex = 0
        '
        'tblHomeSections
        '
        Me.tblHomeSections.BackColor = System.Drawing.Color.White
        Me.tblHomeSections.ColumnCount = 1
        Me.tblHomeSections.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblHomeSections.Controls.Add(Me.lblGroupShortcuts, 0, 0)
        Me.tblHomeSections.Controls.Add(Me.groupShortcutSurface, 0, 1)
        Me.tblHomeSections.Controls.Add(Me.separatorSections, 0, 2)
        Me.tblHomeSections.Controls.Add(Me.lblShortcutsSection, 0, 3)
        Me.tblHomeSections.Controls.Add(Me.pnlShortcutsHost, 0, 4)
        Me.tblHomeSections.Controls.Add(Me.separatorAdministration, 0, 5)
        Me.tblHomeSections.Controls.Add(Me.lblApplicationsSection, 0, 6)
        Me.tblHomeSections.Controls.Add(Me.gridApps, 0, 7)
        Me.tblHomeSections.Controls.Add(Me.lblQuickCommands, 0, 8)
        Me.tblHomeSections.Controls.Add(Me.gridAdministration, 0, 9)
        '
        'lblGroupShortcuts
        '
        Me.lblGroupShortcuts.Name = "lblGroupShortcuts"
        Me.lblGroupShortcuts.Text = "اختصارات المجموعة"
        Me.lblGroupShortcuts.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblGroupShortcuts.ImageAlignToText = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.lblGroupShortcuts.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(CType(resources.GetObject("SectionExpandedSvg"), String))))
        Me.lblGroupShortcuts.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.lblGroupShortcuts.ToolTip = "انقر لطي القسم أو إظهاره"
        Me.lblGroupShortcuts.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblGroupShortcuts.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblGroupShortcuts.Appearance.Font = New System.Drawing.Font("Segoe UI", 13.0!, System.Drawing.FontStyle.Bold)
        Me.lblGroupShortcuts.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblGroupShortcuts.Visible = False
        '
        'groupShortcutSurface
        '
        Me.groupShortcutSurface.Name = "groupShortcutSurface"
        Me.groupShortcutSurface.Dock = System.Windows.Forms.DockStyle.Fill
        Me.groupShortcutSurface.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.groupShortcutSurface.Visible = False
        '
        'tblHomeSections
        '
        Me.tblHomeSections.Dock = System.Windows.Forms.DockStyle.Top
        Me.tblHomeSections.Location = New System.Drawing.Point(0, MyDayCardInset)
        Me.tblHomeSections.Margin = New System.Windows.Forms.Padding(0)
        Me.tblHomeSections.Name = "tblHomeSections"
        Me.tblHomeSections.RowCount = 10
        Me.tblHomeSections.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 38.0!))
        Me.tblHomeSections.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 0.0!))
        Me.tblHomeSections.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 14.0!))
        Me.tblHomeSections.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 38.0!))
        Me.tblHomeSections.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 158.0!))
        Me.tblHomeSections.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 18.0!))
        Me.tblHomeSections.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 38.0!))
        Me.tblHomeSections.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 424.0!))
        Me.tblHomeSections.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 38.0!))
        Me.tblHomeSections.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 166.0!))
        Me.tblHomeSections.Size = New System.Drawing.Size(1040, 874)
        Me.tblHomeSections.TabIndex = 0
        '
        'lblApplicationsSection
        '
        Me.lblApplicationsSection.Appearance.Font = New System.Drawing.Font("Segoe UI", 13.0!, System.Drawing.FontStyle.Bold)
        Me.lblApplicationsSection.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(33, Byte), Integer), CType(CType(45, Byte), Integer), CType(CType(61, Byte), Integer))
        Me.lblApplicationsSection.Appearance.Options.UseFont = True
        Me.lblApplicationsSection.Appearance.Options.UseForeColor = True
        Me.lblApplicationsSection.Appearance.Options.UseTextOptions = True
        Me.lblApplicationsSection.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblApplicationsSection.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblApplicationsSection.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblApplicationsSection.Location = New System.Drawing.Point(MyDayCardInset, 0)
        Me.lblApplicationsSection.Margin = New System.Windows.Forms.Padding(MyDayCardInset, 0, MyDayCardInset, 0)
        Me.lblApplicationsSection.Name = "lblApplicationsSection"
        Me.lblApplicationsSection.Size = New System.Drawing.Size(1016, 34)
        Me.lblApplicationsSection.TabIndex = 0
        Me.lblApplicationsSection.Text = "تطبيقات العمل"
        Me.lblApplicationsSection.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblApplicationsSection.ImageAlignToText = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.lblApplicationsSection.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(CType(resources.GetObject("SectionExpandedSvg"), String))))
        Me.lblApplicationsSection.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.lblApplicationsSection.ToolTip = "انقر لطي القسم أو إظهاره"
        '
        'gridApps
        '
        Me.gridApps.BackColor = System.Drawing.Color.White
        Me.gridApps.Cursor = System.Windows.Forms.Cursors.Hand
        Me.gridApps.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridApps.Location = New System.Drawing.Point(0, 34)
        Me.gridApps.Margin = New System.Windows.Forms.Padding(0)
        Me.gridApps.MainView = Me.tileViewApps
        Me.gridApps.Name = "gridApps"
        Me.gridApps.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.gridApps.Size = New System.Drawing.Size(1040, 424)
        Me.gridApps.TabIndex = 1
        Me.gridApps.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.tileViewApps})
        '
        'tileViewApps
        '
        Me.tileViewApps.AnimateArrival = False
        Me.tileViewApps.Appearance.EmptySpace.BackColor = System.Drawing.Color.White
        Me.tileViewApps.Appearance.EmptySpace.Options.UseBackColor = True
        Me.tileViewApps.Appearance.ItemFocused.BackColor = System.Drawing.Color.Transparent
        Me.tileViewApps.Appearance.ItemFocused.Options.UseBackColor = True
        Me.tileViewApps.Appearance.ItemHovered.BackColor = System.Drawing.Color.FromArgb(CType(CType(236, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(243, Byte), Integer))
        Me.tileViewApps.Appearance.ItemHovered.Options.UseBackColor = True
        Me.tileViewApps.Appearance.ItemNormal.BackColor = System.Drawing.Color.Transparent
        Me.tileViewApps.Appearance.ItemNormal.Options.UseBackColor = True
        Me.tileViewApps.Appearance.ItemPressed.BackColor = System.Drawing.Color.FromArgb(CType(CType(226, Byte), Integer), CType(CType(233, Byte), Integer), CType(CType(237, Byte), Integer))
        Me.tileViewApps.Appearance.ItemPressed.Options.UseBackColor = True
        Me.tileViewApps.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.tileViewApps.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colKey, Me.colCaption, Me.colDescription, Me.colTileImage})
        Me.tileViewApps.GridControl = Me.gridApps
        Me.tileViewApps.Name = "tileViewApps"
        Me.tileViewApps.OptionsBehavior.Editable = False
        Me.tileViewApps.OptionsHtmlTemplate.ItemAutoHeight = False
        Me.tileViewApps.OptionsSelection.MultiSelect = False
        Me.tileViewApps.OptionsTiles.AllowItemHover = True
        Me.tileViewApps.OptionsTiles.AllowPressAnimation = False
        Me.tileViewApps.OptionsTiles.ColumnCount = 8
        Me.tileViewApps.OptionsTiles.HorizontalContentAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.tileViewApps.OptionsTiles.HighlightFocusedTileStyle = DevExpress.XtraGrid.Views.Tile.HighlightFocusedTileStyle.BorderAndContent
        Me.tileViewApps.OptionsTiles.IndentBetweenItems = 8
        Me.tileViewApps.OptionsTiles.ItemBorderVisibility = DevExpress.XtraEditors.TileItemBorderVisibility.Never
        Me.tileViewApps.OptionsTiles.ItemPadding = New System.Windows.Forms.Padding(0)
        Me.tileViewApps.OptionsTiles.ItemSize = New System.Drawing.Size(100, 112)
        Me.tileViewApps.OptionsTiles.LayoutMode = DevExpress.XtraGrid.Views.Tile.TileViewLayoutMode.Default
        Me.tileViewApps.OptionsTiles.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.tileViewApps.OptionsTiles.Padding = New System.Windows.Forms.Padding(20, 8, 20, 16)
        Me.tileViewApps.OptionsTiles.ScrollMode = DevExpress.XtraEditors.TileControlScrollMode.TouchScrollBar
        Me.tileViewApps.OptionsTiles.StretchItems = False
        Me.tileViewApps.OptionsTiles.VerticalContentAlignment = DevExpress.Utils.VertAlignment.Top
        Me.tileViewApps.OptionsView.ShowViewCaption = False
        Me.tileViewApps.TileHtmlTemplate.Name = "SilaWorkspaceApplicationTemplate"
        Me.tileViewApps.TileHtmlTemplate.Template = "<div class='app-tile' title='${Caption}'><div class='icon-shell'><img class='app-i" &
    "con' src='${LauncherImage}'/></div><div class='app-caption'>${Caption}</div></div>"
        Me.tileViewApps.TileHtmlTemplate.Styles = ".app-tile { width: 100%; height: 100%; display: flex; flex-direction: column; align-items: c" &
    "enter; justify-content: flex-start; padding-top: 4px; } .icon-shell { width: 56px" &
    "; height: 56px; display: flex; align-items: center; justify-content: center; back" &
    "ground-color: #ffffff; border: 1px solid #d8e0e8; border-radius: 8px; } .icon-sh" &
    "ell:hover { background-color: #e8eef7; border: 1px solid #e8eef7; } .icon-shell:a" &
    "ctive { background-color: #d6e2f2; border: 1px solid #d6e2f2; } .app-icon { width" &
    ": 40px; height: 40px; object-fit: contain; } .app-caption { width: 100%; height:" &
    " 36px; margin-top: 4px; color: #172033; font-family: 'Segoe UI'; font-size: 13px" &
    "; line-height: 18px; text-align: center; white-space: normal; overflow: hidden; }"
        '
        'separatorSections
        '
        Me.separatorSections.Dock = System.Windows.Forms.DockStyle.Fill
        Me.separatorSections.LineColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(234, Byte), Integer))
        Me.separatorSections.Location = New System.Drawing.Point(18, 464)
        Me.separatorSections.Margin = New System.Windows.Forms.Padding(18, 6, 18, 6)
        Me.separatorSections.Name = "separatorSections"
        Me.separatorSections.Padding = New System.Windows.Forms.Padding(0)
        Me.separatorSections.Size = New System.Drawing.Size(1004, 2)
        Me.separatorSections.TabIndex = 2
        '
        'lblShortcutsSection
        '
        Me.lblShortcutsSection.Appearance.Font = New System.Drawing.Font("Segoe UI", 13.0!, System.Drawing.FontStyle.Bold)
        Me.lblShortcutsSection.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(65, Byte), Integer), CType(CType(76, Byte), Integer), CType(CType(91, Byte), Integer))
        Me.lblShortcutsSection.Appearance.Options.UseFont = True
        Me.lblShortcutsSection.Appearance.Options.UseForeColor = True
        Me.lblShortcutsSection.Appearance.Options.UseTextOptions = True
        Me.lblShortcutsSection.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblShortcutsSection.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblShortcutsSection.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblShortcutsSection.Location = New System.Drawing.Point(MyDayCardInset, 472)
        Me.lblShortcutsSection.Margin = New System.Windows.Forms.Padding(MyDayCardInset, 0, MyDayCardInset, 0)
        Me.lblShortcutsSection.Name = "lblShortcutsSection"
        Me.lblShortcutsSection.Size = New System.Drawing.Size(1016, 34)
        Me.lblShortcutsSection.TabIndex = 3
        Me.lblShortcutsSection.Text = "اختصاراتي"
        Me.lblShortcutsSection.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblShortcutsSection.ImageAlignToText = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.lblShortcutsSection.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(CType(resources.GetObject("SectionExpandedSvg"), String))))
        Me.lblShortcutsSection.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.lblShortcutsSection.ToolTip = "انقر لطي القسم أو إظهاره"
        '
        'pnlShortcutsHost
        '
        Me.pnlShortcutsHost.Appearance.BackColor = System.Drawing.Color.White
        Me.pnlShortcutsHost.Appearance.Options.UseBackColor = True
        Me.pnlShortcutsHost.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlShortcutsHost.Controls.Add(Me.shortcutRibbonSurface)
        Me.pnlShortcutsHost.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlShortcutsHost.Location = New System.Drawing.Point(0, 506)
        Me.pnlShortcutsHost.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlShortcutsHost.Name = "pnlShortcutsHost"
        Me.pnlShortcutsHost.Size = New System.Drawing.Size(1040, 158)
        Me.pnlShortcutsHost.TabIndex = 4
        '
        'shortcutRibbonSurface
        '
        Me.shortcutRibbonSurface.Dock = System.Windows.Forms.DockStyle.Fill
        Me.shortcutRibbonSurface.Location = New System.Drawing.Point(0, 0)
        Me.shortcutRibbonSurface.MinimumSize = New System.Drawing.Size(0, 128)
        Me.shortcutRibbonSurface.Name = "shortcutRibbonSurface"
        Me.shortcutRibbonSurface.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.shortcutRibbonSurface.Size = New System.Drawing.Size(1040, 158)
        Me.shortcutRibbonSurface.TabIndex = 4
        Me.shortcutRibbonSurface.Visible = False
        '
        'separatorAdministration
        '
        Me.separatorAdministration.LineColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(234, Byte), Integer))
        Me.separatorAdministration.Dock = System.Windows.Forms.DockStyle.Fill
        Me.separatorAdministration.Location = New System.Drawing.Point(18, 690)
        Me.separatorAdministration.Margin = New System.Windows.Forms.Padding(18, 6, 18, 6)
        Me.separatorAdministration.Name = "separatorAdministration"
        Me.separatorAdministration.Padding = New System.Windows.Forms.Padding(0)
        Me.separatorAdministration.Size = New System.Drawing.Size(1004, 1)
        Me.separatorAdministration.TabIndex = 6
        '
        'gridAdministration
        '
        Me.gridAdministration.BackColor = System.Drawing.Color.White
        Me.gridAdministration.Cursor = System.Windows.Forms.Cursors.Hand
        Me.gridAdministration.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridAdministration.Location = New System.Drawing.Point(0, 732)
        Me.gridAdministration.Margin = New System.Windows.Forms.Padding(0)
        Me.gridAdministration.MainView = Me.tileViewAdministration
        Me.gridAdministration.Name = "gridAdministration"
        Me.gridAdministration.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.gridAdministration.Size = New System.Drawing.Size(1040, 142)
        Me.gridAdministration.TabIndex = 8
        Me.gridAdministration.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.tileViewAdministration})
        '
        'tileViewAdministration
        '
        Me.tileViewAdministration.AnimateArrival = False
        Me.tileViewAdministration.Appearance.EmptySpace.BackColor = System.Drawing.Color.White
        Me.tileViewAdministration.Appearance.EmptySpace.Options.UseBackColor = True
        Me.tileViewAdministration.Appearance.ItemFocused.BackColor = System.Drawing.Color.Transparent
        Me.tileViewAdministration.Appearance.ItemFocused.Options.UseBackColor = True
        Me.tileViewAdministration.Appearance.ItemHovered.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(242, Byte), Integer), CType(CType(245, Byte), Integer))
        Me.tileViewAdministration.Appearance.ItemHovered.Options.UseBackColor = True
        Me.tileViewAdministration.Appearance.ItemNormal.BackColor = System.Drawing.Color.Transparent
        Me.tileViewAdministration.Appearance.ItemNormal.Options.UseBackColor = True
        Me.tileViewAdministration.Appearance.ItemPressed.BackColor = System.Drawing.Color.FromArgb(CType(CType(226, Byte), Integer), CType(CType(233, Byte), Integer), CType(CType(237, Byte), Integer))
        Me.tileViewAdministration.Appearance.ItemPressed.Options.UseBackColor = True
        Me.tileViewAdministration.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.tileViewAdministration.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colAdministrationKey, Me.colAdministrationCaption, Me.colAdministrationDescription, Me.colAdministrationTileImage, Me.colUtilityCaptionLine1, Me.colUtilityCaptionLine2})
        Me.tileViewAdministration.GridControl = Me.gridAdministration
        Me.tileViewAdministration.Name = "tileViewAdministration"
        Me.tileViewAdministration.OptionsBehavior.Editable = False
        Me.tileViewAdministration.OptionsHtmlTemplate.ItemAutoHeight = False
        Me.tileViewAdministration.OptionsSelection.MultiSelect = False
        Me.tileViewAdministration.OptionsTiles.AllowItemHover = True
        Me.tileViewAdministration.OptionsTiles.AllowPressAnimation = False
        Me.tileViewAdministration.OptionsTiles.ColumnCount = 8
        Me.tileViewAdministration.OptionsTiles.HorizontalContentAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.tileViewAdministration.OptionsTiles.HighlightFocusedTileStyle = DevExpress.XtraGrid.Views.Tile.HighlightFocusedTileStyle.BorderAndContent
        Me.tileViewAdministration.OptionsTiles.IndentBetweenItems = 8
        Me.tileViewAdministration.OptionsTiles.ItemBorderVisibility = DevExpress.XtraEditors.TileItemBorderVisibility.Never
        Me.tileViewAdministration.OptionsTiles.ItemPadding = New System.Windows.Forms.Padding(0)
        Me.tileViewAdministration.OptionsTiles.ItemSize = New System.Drawing.Size(100, 112)
        Me.tileViewAdministration.OptionsTiles.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.tileViewAdministration.OptionsTiles.Padding = New System.Windows.Forms.Padding(20, 8, 20, MyDayCardInset)
        Me.tileViewAdministration.OptionsTiles.ScrollMode = DevExpress.XtraEditors.TileControlScrollMode.TouchScrollBar
        Me.tileViewAdministration.OptionsTiles.StretchItems = False
        Me.tileViewAdministration.OptionsTiles.VerticalContentAlignment = DevExpress.Utils.VertAlignment.Top
        Me.tileViewAdministration.OptionsView.ShowViewCaption = False
        Me.tileViewAdministration.TileHtmlTemplate.Name = "SilaWorkspaceUtilityTemplate"
        Me.tileViewAdministration.TileHtmlTemplate.Template = "<div class='utility-tile' title='${ToolTip}'><div class='utility-icon-shell'><img " &
    "class='utility-icon' src='${UtilityImage}'/></div><div class='utility-caption'>${" &
    "Caption}</div><div class='utility-status'>${Description}</div></div>"
        Me.tileViewAdministration.TileHtmlTemplate.Styles = ".utility-tile { width: 100%; height: 100%; display: flex; flex-direction: column; ali" &
    "gn-items: center; justify-content: flex-start; padding-top: 4px; } .utility-icon-" &
    "shell { width: 48px; height: 48px; display: flex; align-items: center; justify-co" &
    "ntent: center; background-color: #ffffff; border: 1px solid #d8e0e8; border-radiu" &
    "s: 8px; } .utility-icon-shell:hover { background-color: #e8eef7; border: 1px soli" &
    "d #e8eef7; } .utility-icon-shell:active { background-color: #d6e2f2; border: 1px " &
    "solid #d6e2f2; } .utility-icon { width: 38px; height: 38px; object-fit: contain; " &
    "} .utility-caption { width: 100%; height: 36px; margin-top: 4px; color: #263244;" &
    " font-family: 'Segoe UI'; font-size: 13px; line-height: 18px; text-align: center;" &
    " white-space: normal; overflow: hidden; } .utility-status { width: 100%; height: " &
    "14px; color: #657184; font-family: 'Segoe UI'; font-size: 10px; line-height: 14px" &
    "; text-align: center; }"
        '
        'pnlReligiousWorkspaceFooterHost
        '
        Me.pnlReligiousWorkspaceFooterHost.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlReligiousWorkspaceFooterHost.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlReligiousWorkspaceFooterHost.Controls.Add(Me.religiousPanelWorkspaceHorizontal)
        Me.pnlReligiousWorkspaceFooterHost.Location = New System.Drawing.Point(862, 582)
        Me.pnlReligiousWorkspaceFooterHost.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlReligiousWorkspaceFooterHost.Name = "pnlReligiousWorkspaceFooterHost"
        Me.pnlReligiousWorkspaceFooterHost.Size = New System.Drawing.Size(410, 152)
        Me.pnlReligiousWorkspaceFooterHost.TabIndex = 2
        Me.pnlReligiousWorkspaceFooterHost.Visible = False
        '
        'religiousPanelWorkspaceHorizontal
        '
        Me.religiousPanelWorkspaceHorizontal.CanManageCompanySettings = False
        Me.religiousPanelWorkspaceHorizontal.Dock = System.Windows.Forms.DockStyle.Fill
        Me.religiousPanelWorkspaceHorizontal.Location = New System.Drawing.Point(0, 0)
        Me.religiousPanelWorkspaceHorizontal.MinimumSize = New System.Drawing.Size(370, 104)
        Me.religiousPanelWorkspaceHorizontal.Name = "religiousPanelWorkspaceHorizontal"
        Me.religiousPanelWorkspaceHorizontal.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.religiousPanelWorkspaceHorizontal.Size = New System.Drawing.Size(410, 152)
        Me.religiousPanelWorkspaceHorizontal.TabIndex = 0
        '
        'picWorkspaceLogo
        '
        Me.picWorkspaceLogo.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.workspaceLogoLight = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(CType(resources.GetObject("WorkspaceBrandViewport"), String))))
        Me.workspaceLogoDark = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(CType(resources.GetObject("WorkspaceBrandDarkViewport"), String))))
        Me.picWorkspaceLogo.SvgImage = Me.workspaceLogoLight
        Me.picWorkspaceLogo.Location = New System.Drawing.Point(8, 620)
        Me.picWorkspaceLogo.Margin = New System.Windows.Forms.Padding(0)
        Me.picWorkspaceLogo.Name = "picWorkspaceLogo"
        Me.picWorkspaceLogo.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.picWorkspaceLogo.Properties.Appearance.Options.UseBackColor = True
        Me.picWorkspaceLogo.Properties.AllowFocused = False
        Me.picWorkspaceLogo.Properties.AllowScrollOnMouseWheel = DevExpress.Utils.DefaultBoolean.[False]
        Me.picWorkspaceLogo.Properties.AllowZoom = DevExpress.Utils.DefaultBoolean.[False]
        Me.picWorkspaceLogo.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.picWorkspaceLogo.Properties.ShowEditMenuItem = DevExpress.Utils.DefaultBoolean.[False]
        Me.picWorkspaceLogo.Properties.ShowMenu = False
        Me.picWorkspaceLogo.Properties.ShowZoomSubMenu = DevExpress.Utils.DefaultBoolean.[False]
        Me.picWorkspaceLogo.Properties.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Squeeze
        Me.picWorkspaceLogo.Size = New System.Drawing.Size(340, 76)
        Me.picWorkspaceLogo.TabIndex = 1
        '
        'pnlMyDay
        '
        Me.pnlMyDay.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.pnlMyDay.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple
        Me.pnlMyDay.Controls.Add(Me.gcMyDay)
        Me.pnlMyDay.Controls.Add(Me.lblMyDayEmpty)
        Me.pnlMyDay.Controls.Add(Me.pnlMyDayHeader)
        Me.pnlMyDay.Location = New System.Drawing.Point(MyDayCardInset, MyDayCardInset)
        Me.pnlMyDay.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlMyDay.Name = "pnlMyDay"
        Me.pnlMyDay.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.pnlMyDay.Size = New System.Drawing.Size(240, 120)
        Me.pnlMyDay.TabIndex = 3
        Me.pnlMyDay.Visible = False
        '
        'pnlMyDayHeader
        '
        Me.pnlMyDayHeader.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlMyDayHeader.Controls.Add(Me.lblMyDayTitle)
        Me.pnlMyDayHeader.Controls.Add(Me.btnMyDayFold)
        Me.pnlMyDayHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlMyDayHeader.Location = New System.Drawing.Point(1, 1)
        Me.pnlMyDayHeader.Name = "pnlMyDayHeader"
        Me.pnlMyDayHeader.Padding = New System.Windows.Forms.Padding(6, 5, 10, 5)
        Me.pnlMyDayHeader.Size = New System.Drawing.Size(238, 38)
        Me.pnlMyDayHeader.TabIndex = 0
        '
        'lblMyDayTitle
        '
        Me.lblMyDayTitle.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.lblMyDayTitle.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(33, Byte), Integer), CType(CType(45, Byte), Integer), CType(CType(61, Byte), Integer))
        Me.lblMyDayTitle.Appearance.Options.UseFont = True
        Me.lblMyDayTitle.Appearance.Options.UseForeColor = True
        Me.lblMyDayTitle.Appearance.Options.UseTextOptions = True
        Me.lblMyDayTitle.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.lblMyDayTitle.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblMyDayTitle.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblMyDayTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblMyDayTitle.Location = New System.Drawing.Point(34, 5)
        Me.lblMyDayTitle.Name = "lblMyDayTitle"
        Me.lblMyDayTitle.Size = New System.Drawing.Size(194, 28)
        Me.lblMyDayTitle.TabIndex = 0
        Me.lblMyDayTitle.Text = "عملي اليوم"
        '
        'btnMyDayFold
        '
        Me.btnMyDayFold.AllowFocus = False
        Me.btnMyDayFold.Dock = System.Windows.Forms.DockStyle.Left
        Me.btnMyDayFold.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.btnMyDayFold.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(CType(resources.GetObject("MyDayFoldSvg"), String))))
        Me.btnMyDayFold.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.btnMyDayFold.Location = New System.Drawing.Point(6, 5)
        Me.btnMyDayFold.Name = "btnMyDayFold"
        Me.btnMyDayFold.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btnMyDayFold.Size = New System.Drawing.Size(28, 28)
        Me.btnMyDayFold.TabIndex = 1
        Me.btnMyDayFold.ToolTip = "طيّ"
        '
        'lblMyDayEmpty
        '
        Me.lblMyDayEmpty.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.lblMyDayEmpty.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(100, Byte), Integer), CType(CType(110, Byte), Integer), CType(CType(124, Byte), Integer))
        Me.lblMyDayEmpty.Appearance.Options.UseFont = True
        Me.lblMyDayEmpty.Appearance.Options.UseForeColor = True
        Me.lblMyDayEmpty.Appearance.Options.UseTextOptions = True
        Me.lblMyDayEmpty.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblMyDayEmpty.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblMyDayEmpty.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblMyDayEmpty.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblMyDayEmpty.Location = New System.Drawing.Point(1, 39)
        Me.lblMyDayEmpty.Name = "lblMyDayEmpty"
        Me.lblMyDayEmpty.Padding = New System.Windows.Forms.Padding(10, 0, 10, 0)
        Me.lblMyDayEmpty.Size = New System.Drawing.Size(238, 34)
        Me.lblMyDayEmpty.TabIndex = 1
        Me.lblMyDayEmpty.Text = "لا شيء بانتظارك الآن"
        Me.lblMyDayEmpty.Visible = False
        '
        'pnlMyDayHandle
        '
        Me.pnlMyDayHandle.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.pnlMyDayHandle.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple
        Me.pnlMyDayHandle.Controls.Add(Me.btnMyDayHandle)
        Me.pnlMyDayHandle.Location = New System.Drawing.Point(MyDayCardInset, MyDayCardInset)
        Me.pnlMyDayHandle.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlMyDayHandle.Name = "pnlMyDayHandle"
        Me.pnlMyDayHandle.Size = New System.Drawing.Size(40, 40)
        Me.pnlMyDayHandle.TabIndex = 4
        Me.pnlMyDayHandle.Visible = False
        '
        'btnMyDayHandle
        '
        Me.btnMyDayHandle.AllowFocus = False
        Me.btnMyDayHandle.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.btnMyDayHandle.Appearance.Options.UseFont = True
        Me.btnMyDayHandle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnMyDayHandle.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.btnMyDayHandle.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.btnMyDayHandle.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(CType(resources.GetObject("MyDayHandleSvg"), String))))
        Me.btnMyDayHandle.ImageOptions.SvgImageSize = New System.Drawing.Size(22, 22)
        Me.btnMyDayHandle.Location = New System.Drawing.Point(1, 1)
        Me.btnMyDayHandle.Name = "btnMyDayHandle"
        Me.btnMyDayHandle.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btnMyDayHandle.Size = New System.Drawing.Size(38, 38)
        Me.btnMyDayHandle.TabIndex = 0
        Me.btnMyDayHandle.ToolTip = "عملي اليوم"
        '
        'gcMyDay
        '
        Me.gcMyDay.Cursor = System.Windows.Forms.Cursors.Hand
        Me.gcMyDay.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gcMyDay.Location = New System.Drawing.Point(1, 73)
        Me.gcMyDay.MainView = Me.gvMyDay
        Me.gcMyDay.Name = "gcMyDay"
        Me.gcMyDay.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.myDayPictureEdit, Me.myDayCaptionEdit})
        Me.gcMyDay.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.gcMyDay.Size = New System.Drawing.Size(238, 40)
        Me.gcMyDay.TabIndex = 3
        Me.gcMyDay.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.gvMyDay})
        '
        'gvMyDay
        '
        Me.gvMyDay.Appearance.Row.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.gvMyDay.Appearance.Row.Options.UseFont = True
        Me.gvMyDay.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.gvMyDay.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colMyDayIcon, Me.colMyDayCaption, Me.colMyDayCount})
        Me.gvMyDay.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.None
        Me.gvMyDay.GridControl = Me.gcMyDay
        Me.gvMyDay.Name = "gvMyDay"
        Me.gvMyDay.OptionsBehavior.AutoPopulateColumns = False
        Me.gvMyDay.OptionsBehavior.Editable = False
        Me.gvMyDay.OptionsBehavior.ReadOnly = True
        Me.gvMyDay.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.gvMyDay.OptionsSelection.EnableAppearanceFocusedRow = False
        Me.gvMyDay.OptionsSelection.EnableAppearanceHideSelection = False
        Me.gvMyDay.OptionsSelection.EnableAppearanceHotTrackedRow = DevExpress.Utils.DefaultBoolean.[True]
        Me.gvMyDay.OptionsCustomization.AllowColumnMoving = False
        Me.gvMyDay.OptionsCustomization.AllowColumnResizing = False
        Me.gvMyDay.OptionsView.ColumnAutoWidth = True
        Me.gvMyDay.OptionsView.RowAutoHeight = True
        Me.gvMyDay.OptionsView.ShowColumnHeaders = False
        Me.gvMyDay.OptionsView.ShowGroupPanel = False
        Me.gvMyDay.OptionsView.ShowHorizontalLines = DevExpress.Utils.DefaultBoolean.[True]
        Me.gvMyDay.OptionsView.ShowIndicator = False
        Me.gvMyDay.OptionsView.ShowVerticalLines = DevExpress.Utils.DefaultBoolean.[False]
        Me.gvMyDay.RowHeight = 34
        '
        'myDayPictureEdit
        '
        Me.myDayPictureEdit.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.myDayPictureEdit.Name = "myDayPictureEdit"
        Me.myDayPictureEdit.NullText = " "
        Me.myDayPictureEdit.ShowMenu = False
        Me.myDayPictureEdit.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Squeeze
        '
        'myDayCaptionEdit
        '
        Me.myDayCaptionEdit.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.myDayCaptionEdit.Name = "myDayCaptionEdit"
        Me.myDayCaptionEdit.ReadOnly = True
        Me.myDayCaptionEdit.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.myDayCaptionEdit.WordWrap = True
        '
        'colMyDayIcon
        '
        Me.colMyDayIcon.AppearanceCell.Options.UseTextOptions = True
        Me.colMyDayIcon.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colMyDayIcon.AppearanceHeader.Options.UseTextOptions = True
        Me.colMyDayIcon.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colMyDayIcon.ColumnEdit = Me.myDayPictureEdit
        Me.colMyDayIcon.FieldName = "IconImage"
        Me.colMyDayIcon.MaxWidth = 30
        Me.colMyDayIcon.MinWidth = 30
        Me.colMyDayIcon.Name = "colMyDayIcon"
        Me.colMyDayIcon.OptionsColumn.FixedWidth = True
        Me.colMyDayIcon.Visible = True
        Me.colMyDayIcon.VisibleIndex = 0
        Me.colMyDayIcon.Width = 30
        '
        'colMyDayCaption
        '
        Me.colMyDayCaption.AppearanceCell.Options.UseTextOptions = True
        Me.colMyDayCaption.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.colMyDayCaption.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colMyDayCaption.AppearanceCell.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.colMyDayCaption.AppearanceHeader.Options.UseTextOptions = True
        Me.colMyDayCaption.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colMyDayCaption.ColumnEdit = Me.myDayCaptionEdit
        Me.colMyDayCaption.FieldName = "Caption"
        Me.colMyDayCaption.Name = "colMyDayCaption"
        Me.colMyDayCaption.Visible = True
        Me.colMyDayCaption.VisibleIndex = 1
        Me.colMyDayCaption.Width = 168
        '
        'colMyDayCount
        '
        Me.colMyDayCount.AppearanceCell.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.colMyDayCount.AppearanceCell.Options.UseFont = True
        Me.colMyDayCount.AppearanceCell.Options.UseTextOptions = True
        Me.colMyDayCount.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colMyDayCount.AppearanceHeader.Options.UseTextOptions = True
        Me.colMyDayCount.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colMyDayCount.FieldName = "CountText"
        Me.colMyDayCount.MaxWidth = 38
        Me.colMyDayCount.MinWidth = 38
        Me.colMyDayCount.Name = "colMyDayCount"
        Me.colMyDayCount.OptionsColumn.FixedWidth = True
        Me.colMyDayCount.Visible = True
        Me.colMyDayCount.VisibleIndex = 2
        Me.colMyDayCount.Width = 38
        '
        'colKey
        '
        Me.colKey.FieldName = "Key"
        Me.colKey.Name = "colKey"
        '
        'colCaption
        '
        Me.colCaption.FieldName = "Caption"
        Me.colCaption.Name = "colCaption"
        '
        'colDescription
        '
        Me.colDescription.FieldName = "Description"
        Me.colDescription.Name = "colDescription"
        '
        'colTileImage
        '
        Me.colTileImage.FieldName = "LauncherImage"
        Me.colTileImage.Name = "colTileImage"
        Me.colTileImage.UnboundDataType = GetType(System.Drawing.Image)
        '
        'colAdministrationKey
        '
        Me.colAdministrationKey.FieldName = "Key"
        Me.colAdministrationKey.Name = "colAdministrationKey"
        '
        'colAdministrationCaption
        '
        Me.colAdministrationCaption.FieldName = "Caption"
        Me.colAdministrationCaption.Name = "colAdministrationCaption"
        '
        'colAdministrationDescription
        '
        Me.colAdministrationDescription.FieldName = "Description"
        Me.colAdministrationDescription.Name = "colAdministrationDescription"
        '
        'colAdministrationTileImage
        '
        Me.colAdministrationTileImage.FieldName = "UtilityImage"
        Me.colAdministrationTileImage.Name = "colAdministrationTileImage"
        Me.colAdministrationTileImage.UnboundDataType = GetType(System.Drawing.Image)
        '
        'colUtilityCaptionLine1
        '
        Me.colUtilityCaptionLine1.FieldName = "CaptionLine1"
        Me.colUtilityCaptionLine1.Name = "colUtilityCaptionLine1"
        '
        'colUtilityCaptionLine2
        '
        Me.colUtilityCaptionLine2.FieldName = "CaptionLine2"
        Me.colUtilityCaptionLine2.Name = "colUtilityCaptionLine2"
        '
        'UcSilaWorkspaceHome
        '
        Me.Appearance.BackColor = System.Drawing.Color.White
        Me.Appearance.Options.UseBackColor = True
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.pnlAppsViewport)
        Me.Controls.Add(Me.pnlHomeHeader)
        Me.Name = "UcSilaWorkspaceHome"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.Size = New System.Drawing.Size(1280, 800)
        CType(Me.svgLauncherIcons, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.appearanceManager, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.appearanceMenu, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pnlHomeHeader, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlHomeHeader.ResumeLayout(False)
        CType(Me.pnlHeaderText, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlHeaderText.ResumeLayout(False)
        CType(Me.pnlUtilities, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlUtilities.ResumeLayout(False)
        Me.tblUtilities.ResumeLayout(False)
        CType(Me.searchApps.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.separatorHeader, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pnlAppsViewport, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlAppsViewport.ResumeLayout(False)
        CType(Me.pnlAppsAndFooter, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlAppsAndFooter.ResumeLayout(False)
        Me.scrollApps.ResumeLayout(False)
        Me.scrollApps.PerformLayout()
        Me.tblAppsCenter.ResumeLayout(False)
        CType(Me.pnlAppsSurface, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlAppsSurface.ResumeLayout(False)
        Me.tblHomeSections.ResumeLayout(False)
        CType(Me.gridApps, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tileViewApps, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.separatorSections, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pnlShortcutsHost, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlShortcutsHost.ResumeLayout(False)
        CType(Me.separatorAdministration, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridAdministration, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tileViewAdministration, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pnlReligiousWorkspaceFooterHost, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlReligiousWorkspaceFooterHost.ResumeLayout(False)
        CType(Me.picWorkspaceLogo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pnlMyDay, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlMyDay.ResumeLayout(False)
        CType(Me.pnlMyDayHeader, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlMyDayHeader.ResumeLayout(False)
        CType(Me.pnlMyDayHandle, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlMyDayHandle.ResumeLayout(False)
        CType(Me.gcMyDay, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gvMyDay, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.myDayPictureEdit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.myDayCaptionEdit, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
