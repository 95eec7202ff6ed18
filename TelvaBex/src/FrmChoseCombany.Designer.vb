Partial Class FrmChoseCombany
    Inherits DevExpress.XtraEditors.XtraForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmChoseCombany))
        Me.BtnDeleteDB = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnEditDB = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSQL = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnNewDB = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnHelp = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnUpdate = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnRefreshCompanies = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnActivation = New DevExpress.XtraEditors.SimpleButton()
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colCOMPANY = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.coldatabasename = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.lbllogo = New System.Windows.Forms.Label()
        Me.SidePanelLeft = New DevExpress.XtraEditors.SidePanel()
        Me.SidebarContent = New System.Windows.Forms.Panel()
        Me.SidebarTools = New System.Windows.Forms.Panel()
        Me.SidebarScroll = New DevExpress.XtraEditors.XtraScrollableControl()
        Me.SidebarCommands = New System.Windows.Forms.TableLayoutPanel()
        Me.BtnCloudClients = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnResidentDefault = New DevExpress.XtraEditors.SimpleButton()
        Me.SidebarFooter = New System.Windows.Forms.TableLayoutPanel()
        Me.BtnReturnLogo = New DevExpress.XtraEditors.SimpleButton()
        Me.PictureEditLogo = New DevExpress.XtraEditors.PictureEdit()
        Me.SidePanel1 = New DevExpress.XtraEditors.SidePanel()
        Me.ReleaseInformation = New DevExpress.XtraEditors.LabelControl()
        Me.CompanySearchPanel = New System.Windows.Forms.Panel()
        Me.CompanySearch = New DevExpress.XtraEditors.SearchControl()
        Me.SelectorHint = New DevExpress.XtraEditors.LabelControl()
        Me.SelectorHeading = New DevExpress.XtraEditors.LabelControl()
        Me.LogginTimer = New System.Windows.Forms.Timer(Me.components)
        Me.ResidentFooter = New DevExpress.XtraEditors.PanelControl()
        Me.ResidentStartupStatus = New DevExpress.XtraEditors.LabelControl()
        Me.SelectionSummary = New DevExpress.XtraEditors.LabelControl()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SidePanelLeft.SuspendLayout()
        Me.SidebarContent.SuspendLayout()
        Me.SidebarTools.SuspendLayout()
        Me.SidebarScroll.SuspendLayout()
        Me.SidebarCommands.SuspendLayout()
        Me.SidebarFooter.SuspendLayout()
        CType(Me.PictureEditLogo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SidePanel1.SuspendLayout()
        Me.CompanySearchPanel.SuspendLayout()
        CType(Me.CompanySearch.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ResidentFooter, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ResidentFooter.SuspendLayout()
        Me.SuspendLayout()
        '
        'BtnDeleteDB
        '
        Me.BtnDeleteDB.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.BtnDeleteDB.Appearance.Options.UseFont = True
        Me.BtnDeleteDB.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BtnDeleteDB.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnDeleteDB.ImageOptions.SvgImage = CType(resources.GetObject("BtnDeleteDB.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnDeleteDB.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnDeleteDB.Location = New System.Drawing.Point(2, 95)
        Me.BtnDeleteDB.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.BtnDeleteDB.Name = "BtnDeleteDB"
        Me.BtnDeleteDB.Size = New System.Drawing.Size(172, 40)
        Me.BtnDeleteDB.TabIndex = 1046
        Me.BtnDeleteDB.Text = "حذف النشاط"
        '
        'BtnEditDB
        '
        Me.BtnEditDB.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.BtnEditDB.Appearance.Options.UseFont = True
        Me.BtnEditDB.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BtnEditDB.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnEditDB.ImageOptions.SvgImage = CType(resources.GetObject("BtnEditDB.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnEditDB.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnEditDB.Location = New System.Drawing.Point(2, 49)
        Me.BtnEditDB.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.BtnEditDB.Name = "BtnEditDB"
        Me.BtnEditDB.Size = New System.Drawing.Size(172, 40)
        Me.BtnEditDB.TabIndex = 1045
        Me.BtnEditDB.Text = "تعديل النشاط"
        '
        'BtnSQL
        '
        Me.BtnSQL.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.BtnSQL.Appearance.Options.UseFont = True
        Me.BtnSQL.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BtnSQL.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnSQL.ImageOptions.SvgImage = CType(resources.GetObject("BtnSQL.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnSQL.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnSQL.Location = New System.Drawing.Point(2, 141)
        Me.BtnSQL.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.BtnSQL.Name = "BtnSQL"
        Me.BtnSQL.Size = New System.Drawing.Size(172, 40)
        Me.BtnSQL.TabIndex = 1043
        Me.BtnSQL.Text = "إعدادات الاتصال"
        '
        'BtnNewDB
        '
        Me.BtnNewDB.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.BtnNewDB.Appearance.Options.UseFont = True
        Me.BtnNewDB.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BtnNewDB.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnNewDB.ImageOptions.SvgImage = CType(resources.GetObject("BtnNewDB.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnNewDB.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnNewDB.Location = New System.Drawing.Point(2, 3)
        Me.BtnNewDB.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.BtnNewDB.Name = "BtnNewDB"
        Me.BtnNewDB.Size = New System.Drawing.Size(172, 40)
        Me.BtnNewDB.TabIndex = 1042
        Me.BtnNewDB.Text = "إضافة نشاط جديد"
        '
        'BtnHelp
        '
        Me.BtnHelp.Appearance.Font = New System.Drawing.Font("Segoe UI Semibold", 9.0!, System.Drawing.FontStyle.Bold)
        Me.BtnHelp.Appearance.Options.UseFont = True
        Me.BtnHelp.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnHelp.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.BtnHelp.ImageOptions.ImageToTextIndent = 6
        Me.BtnHelp.ImageOptions.SvgImage = CType(resources.GetObject("BtnHelp.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnHelp.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnHelp.Location = New System.Drawing.Point(688, 2)
        Me.BtnHelp.Margin = New System.Windows.Forms.Padding(0)
        Me.BtnHelp.Name = "BtnHelp"
        Me.BtnHelp.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnHelp.Size = New System.Drawing.Size(130, 28)
        Me.BtnHelp.TabIndex = 1051
        Me.BtnHelp.TabStop = False
        Me.BtnHelp.Tag = ""
        Me.BtnHelp.Text = "الدعم الفني"
        Me.BtnHelp.ToolTip = "فتح طلب دعم فني"
        Me.BtnHelp.Visible = False
        '
        'BtnRefreshCompanies
        '
        Me.BtnRefreshCompanies.Name = "BtnRefreshCompanies"
        Me.BtnRefreshCompanies.AccessibleName = "تحديث الشركات"
        Me.BtnRefreshCompanies.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BtnRefreshCompanies.Margin = New System.Windows.Forms.Padding(2)
        Me.BtnRefreshCompanies.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnRefreshCompanies.ImageOptions.SvgImage = CType(resources.GetObject("BtnRefreshCompanies.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnRefreshCompanies.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnRefreshCompanies.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        Me.BtnRefreshCompanies.ToolTip = "تحديث الشركات وإعادة الاتصال"
        Me.BtnRefreshCompanies.TabStop = False
        '
        'BtnUpdate
        '
        Me.BtnUpdate.AccessibleName = "البحث عن تحديثات"
        Me.BtnUpdate.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.BtnUpdate.Appearance.Options.UseFont = True
        Me.BtnUpdate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BtnUpdate.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        Me.BtnUpdate.ImageOptions.SvgImage = CType(resources.GetObject("BtnUpdate.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnUpdate.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnUpdate.Location = New System.Drawing.Point(90, 2)
        Me.BtnUpdate.Margin = New System.Windows.Forms.Padding(2)
        Me.BtnUpdate.Name = "BtnUpdate"
        Me.BtnUpdate.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnUpdate.Size = New System.Drawing.Size(84, 40)
        Me.BtnUpdate.TabIndex = 1050
        Me.BtnUpdate.TabStop = False
        Me.BtnUpdate.Tag = ""
        Me.BtnUpdate.ToolTip = "البحث عن تحديثات"
        '
        'BtnActivation
        '
        Me.BtnActivation.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BtnActivation.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        Me.BtnActivation.ImageOptions.SvgImage = CType(resources.GetObject("BtnActivation.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnActivation.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnActivation.Location = New System.Drawing.Point(2, 2)
        Me.BtnActivation.Margin = New System.Windows.Forms.Padding(2)
        Me.BtnActivation.Name = "BtnActivation"
        Me.BtnActivation.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnActivation.Size = New System.Drawing.Size(84, 40)
        Me.BtnActivation.TabIndex = 1048
        Me.BtnActivation.TabStop = False
        Me.BtnActivation.ToolTip = "شاشة الـتفـعيـل"
        '
        'GridControl1
        '
        Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl1.Location = New System.Drawing.Point(0, 128)
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.Name = "GridControl1"
        Me.GridControl1.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.GridControl1.Size = New System.Drawing.Size(608, 208)
        Me.GridControl1.TabIndex = 1053
        Me.GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        '
        'GridView1
        '
        Me.GridView1.Appearance.FocusedRow.BackColor = System.Drawing.Color.FromArgb(CType(CType(218, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.GridView1.Appearance.FocusedRow.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(89, Byte), Integer), CType(CType(48, Byte), Integer))
        Me.GridView1.Appearance.FocusedRow.Options.UseBackColor = True
        Me.GridView1.Appearance.FocusedRow.Options.UseForeColor = True
        Me.GridView1.Appearance.HeaderPanel.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.GridView1.Appearance.HeaderPanel.Options.UseFont = True
        Me.GridView1.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.GridView1.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.HideSelectionRow.BackColor = System.Drawing.Color.FromArgb(CType(CType(218, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.GridView1.Appearance.HideSelectionRow.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(89, Byte), Integer), CType(CType(48, Byte), Integer))
        Me.GridView1.Appearance.HideSelectionRow.Options.UseBackColor = True
        Me.GridView1.Appearance.HideSelectionRow.Options.UseForeColor = True
        Me.GridView1.Appearance.Row.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.GridView1.Appearance.Row.Options.UseFont = True
        Me.GridView1.Appearance.Row.Options.UseTextOptions = True
        Me.GridView1.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.SelectedRow.BackColor = System.Drawing.Color.FromArgb(CType(CType(218, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.GridView1.Appearance.SelectedRow.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(89, Byte), Integer), CType(CType(48, Byte), Integer))
        Me.GridView1.Appearance.SelectedRow.Options.UseBackColor = True
        Me.GridView1.Appearance.SelectedRow.Options.UseForeColor = True
        Me.GridView1.ColumnPanelRowHeight = 32
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colCOMPANY, Me.coldatabasename})
        Me.GridView1.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.RowFocus
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsBehavior.AllowDeleteRows = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridView1.OptionsBehavior.Editable = False
        Me.GridView1.OptionsFind.AllowFindPanel = False
        Me.GridView1.OptionsFind.FindNullPrompt = "ابحث عن الشركة أو النشاط…"
        Me.GridView1.OptionsFind.ShowFindButton = False
        Me.GridView1.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.GridView1.OptionsSelection.EnableAppearanceFocusedRow = False
        Me.GridView1.OptionsSelection.EnableAppearanceHideSelection = False
        Me.GridView1.OptionsView.ShowGroupPanel = False
        Me.GridView1.IndicatorWidth = 30
        Me.GridView1.OptionsView.ShowIndicator = True
        Me.GridView1.OptionsView.ShowVerticalLines = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridView1.RowHeight = 40
        '
        'colCOMPANY
        '
        Me.colCOMPANY.AppearanceCell.Options.UseTextOptions = True
        Me.colCOMPANY.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCOMPANY.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCOMPANY.AppearanceHeader.Options.UseTextOptions = True
        Me.colCOMPANY.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCOMPANY.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCOMPANY.Caption = "الشركة أو النشاط"
        Me.colCOMPANY.FieldName = "COMPANY"
        Me.colCOMPANY.Name = "colCOMPANY"
        Me.colCOMPANY.OptionsColumn.AllowEdit = False
        Me.colCOMPANY.OptionsColumn.AllowFocus = False
        Me.colCOMPANY.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colCOMPANY.OptionsColumn.AllowIncrementalSearch = False
        Me.colCOMPANY.OptionsColumn.AllowMerge = DevExpress.Utils.DefaultBoolean.[False]
        Me.colCOMPANY.OptionsColumn.AllowMove = False
        Me.colCOMPANY.OptionsColumn.AllowShowHide = False
        Me.colCOMPANY.OptionsColumn.AllowSize = False
        Me.colCOMPANY.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colCOMPANY.OptionsColumn.ReadOnly = True
        Me.colCOMPANY.Visible = True
        Me.colCOMPANY.VisibleIndex = 0
        Me.colCOMPANY.Width = 278
        '
        'coldatabasename
        '
        Me.coldatabasename.AppearanceCell.Options.UseTextOptions = True
        Me.coldatabasename.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.coldatabasename.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.coldatabasename.AppearanceHeader.Options.UseTextOptions = True
        Me.coldatabasename.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.coldatabasename.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.coldatabasename.Caption = "قاعدة البيانات"
        Me.coldatabasename.FieldName = "databasename"
        Me.coldatabasename.MaxWidth = 150
        Me.coldatabasename.MinWidth = 10
        Me.coldatabasename.Name = "coldatabasename"
        Me.coldatabasename.OptionsColumn.AllowEdit = False
        Me.coldatabasename.OptionsColumn.AllowFocus = False
        Me.coldatabasename.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.coldatabasename.OptionsColumn.AllowIncrementalSearch = False
        Me.coldatabasename.OptionsColumn.AllowMerge = DevExpress.Utils.DefaultBoolean.[False]
        Me.coldatabasename.OptionsColumn.AllowMove = False
        Me.coldatabasename.OptionsColumn.AllowShowHide = False
        Me.coldatabasename.OptionsColumn.AllowSize = False
        Me.coldatabasename.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.coldatabasename.OptionsColumn.ReadOnly = True
        Me.coldatabasename.Visible = True
        Me.coldatabasename.VisibleIndex = 1
        Me.coldatabasename.Width = 150
        '
        'lbllogo
        '
        Me.lbllogo.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.lbllogo.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbllogo.Location = New System.Drawing.Point(0, 360)
        Me.lbllogo.Name = "lbllogo"
        Me.lbllogo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lbllogo.Size = New System.Drawing.Size(608, 24)
        Me.lbllogo.TabIndex = 1055
        Me.lbllogo.Text = "© 2026 VELRATO Technology. All Rights Reserved"
        Me.lbllogo.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'SidePanelLeft
        '
        Me.SidePanelLeft.AllowDrop = True
        Me.SidePanelLeft.AllowResize = False
        Me.SidePanelLeft.AllowSnap = False
        Me.SidePanelLeft.BorderThickness = 0
        Me.SidePanelLeft.Controls.Add(Me.SidebarContent)
        Me.SidePanelLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.SidePanelLeft.Location = New System.Drawing.Point(0, 0)
        Me.SidePanelLeft.Name = "SidePanelLeft"
        Me.SidePanelLeft.Size = New System.Drawing.Size(200, 388)
        Me.SidePanelLeft.TabIndex = 1057
        Me.SidePanelLeft.TabStop = False
        '
        'SidebarContent
        '
        Me.SidebarContent.Controls.Add(Me.SidebarTools)
        Me.SidebarContent.Controls.Add(Me.PictureEditLogo)
        Me.SidebarContent.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SidebarContent.Location = New System.Drawing.Point(0, 0)
        Me.SidebarContent.Name = "SidebarContent"
        Me.SidebarContent.Padding = New System.Windows.Forms.Padding(12)
        Me.SidebarContent.Size = New System.Drawing.Size(200, 388)
        Me.SidebarContent.TabIndex = 0
        '
        'SidebarTools
        '
        Me.SidebarTools.Controls.Add(Me.SidebarScroll)
        Me.SidebarTools.Controls.Add(Me.SidebarFooter)
        Me.SidebarTools.Controls.Add(Me.BtnReturnLogo)
        Me.SidebarTools.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SidebarTools.Location = New System.Drawing.Point(12, 12)
        Me.SidebarTools.Name = "SidebarTools"
        Me.SidebarTools.Size = New System.Drawing.Size(176, 364)
        Me.SidebarTools.TabIndex = 0
        Me.SidebarTools.Visible = False
        '
        'SidebarScroll
        '
        Me.SidebarScroll.Controls.Add(Me.SidebarCommands)
        Me.SidebarScroll.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SidebarScroll.Location = New System.Drawing.Point(0, 0)
        Me.SidebarScroll.Name = "SidebarScroll"
        Me.SidebarScroll.Size = New System.Drawing.Size(176, 288)
        Me.SidebarScroll.TabIndex = 0
        '
        'SidebarCommands
        '
        Me.SidebarCommands.AutoSize = True
        Me.SidebarCommands.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.SidebarCommands.ColumnCount = 1
        Me.SidebarCommands.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.SidebarCommands.Controls.Add(Me.BtnNewDB, 0, 0)
        Me.SidebarCommands.Controls.Add(Me.BtnEditDB, 0, 1)
        Me.SidebarCommands.Controls.Add(Me.BtnDeleteDB, 0, 2)
        Me.SidebarCommands.Controls.Add(Me.BtnSQL, 0, 3)
        Me.SidebarCommands.Controls.Add(Me.BtnCloudClients, 0, 4)
        Me.SidebarCommands.Controls.Add(Me.BtnResidentDefault, 0, 5)
        Me.SidebarCommands.Dock = System.Windows.Forms.DockStyle.Top
        Me.SidebarCommands.Location = New System.Drawing.Point(0, 0)
        Me.SidebarCommands.Name = "SidebarCommands"
        Me.SidebarCommands.RowCount = 6
        Me.SidebarCommands.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 46.0!))
        Me.SidebarCommands.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 46.0!))
        Me.SidebarCommands.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 46.0!))
        Me.SidebarCommands.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 46.0!))
        Me.SidebarCommands.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 46.0!))
        Me.SidebarCommands.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 46.0!))
        Me.SidebarCommands.Size = New System.Drawing.Size(176, 276)
        Me.SidebarCommands.TabIndex = 0
        '
        'BtnCloudClients
        '
        Me.BtnCloudClients.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.BtnCloudClients.Appearance.Options.UseFont = True
        Me.BtnCloudClients.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BtnCloudClients.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnCloudClients.ImageOptions.SvgImage = CType(resources.GetObject("BtnCloudClients.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnCloudClients.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnCloudClients.Location = New System.Drawing.Point(2, 187)
        Me.BtnCloudClients.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.BtnCloudClients.Name = "BtnCloudClients"
        Me.BtnCloudClients.Size = New System.Drawing.Size(172, 40)
        Me.BtnCloudClients.TabIndex = 1
        Me.BtnCloudClients.Text = "عملائي"
        Me.BtnCloudClients.Visible = False
        '
        'BtnResidentDefault
        '
        Me.BtnResidentDefault.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.BtnResidentDefault.Appearance.Options.UseFont = True
        Me.BtnResidentDefault.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BtnResidentDefault.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnResidentDefault.ImageOptions.SvgImage = CType(resources.GetObject("BtnResidentDefault.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnResidentDefault.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnResidentDefault.Location = New System.Drawing.Point(2, 233)
        Me.BtnResidentDefault.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.BtnResidentDefault.Name = "BtnResidentDefault"
        Me.BtnResidentDefault.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.BtnResidentDefault.Size = New System.Drawing.Size(172, 40)
        Me.BtnResidentDefault.TabIndex = 1
        Me.BtnResidentDefault.Text = "الشركة الافتراضية"
        Me.BtnResidentDefault.ToolTip = "حفظ الشركة المحددة للتشغيل التلقائي على هذا الجهاز فقط بعد تسجيل الدخول إلى ويند" &
    "وز"
        '
        'SidebarFooter
        '
        Me.SidebarFooter.ColumnCount = 3
        Me.SidebarFooter.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.SidebarFooter.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.SidebarFooter.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.SidebarFooter.Controls.Add(Me.BtnUpdate, 0, 0)
        Me.SidebarFooter.Controls.Add(Me.BtnRefreshCompanies, 1, 0)
        Me.SidebarFooter.Controls.Add(Me.BtnActivation, 2, 0)
        Me.SidebarFooter.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SidebarFooter.Location = New System.Drawing.Point(0, 288)
        Me.SidebarFooter.Name = "SidebarFooter"
        Me.SidebarFooter.RowCount = 1
        Me.SidebarFooter.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 44.0!))
        Me.SidebarFooter.Size = New System.Drawing.Size(176, 44)
        Me.SidebarFooter.TabIndex = 1
        '
        'BtnReturnLogo
        '
        Me.BtnReturnLogo.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.BtnReturnLogo.Appearance.Options.UseFont = True
        Me.BtnReturnLogo.Appearance.Options.UseTextOptions = True
        Me.BtnReturnLogo.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.BtnReturnLogo.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.BtnReturnLogo.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BtnReturnLogo.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.BtnReturnLogo.ImageOptions.SvgImage = CType(resources.GetObject("BtnReturnLogo.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnReturnLogo.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.BtnReturnLogo.Location = New System.Drawing.Point(0, 332)
        Me.BtnReturnLogo.Margin = New System.Windows.Forms.Padding(0)
        Me.BtnReturnLogo.Name = "BtnReturnLogo"
        Me.BtnReturnLogo.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnReturnLogo.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.BtnReturnLogo.Size = New System.Drawing.Size(176, 32)
        Me.BtnReturnLogo.TabIndex = 1052
        Me.BtnReturnLogo.Text = "إظهار الشعار"
        Me.BtnReturnLogo.ToolTip = "العودة إلى شعار الشركة"
        '
        'PictureEditLogo
        '
        Me.PictureEditLogo.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PictureEditLogo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PictureEditLogo.EditValue = Global.TelvaBex.My.Resources.Resources.VelratoSideLogo
        Me.PictureEditLogo.Location = New System.Drawing.Point(12, 12)
        Me.PictureEditLogo.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.PictureEditLogo.Name = "PictureEditLogo"
        Me.PictureEditLogo.Properties.AccessibleName = "عرض أدوات الشركات"
        Me.PictureEditLogo.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.PictureEditLogo.Properties.Appearance.Options.UseBackColor = True
        Me.PictureEditLogo.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.PictureEditLogo.Properties.InitialImageOptions.Image = CType(resources.GetObject("PictureEditLogo.Properties.InitialImageOptions.Image"), System.Drawing.Image)
        Me.PictureEditLogo.Properties.ShowEditMenuItem = DevExpress.Utils.DefaultBoolean.[False]
        Me.PictureEditLogo.Properties.ShowMenu = False
        Me.PictureEditLogo.Properties.ShowZoomSubMenu = DevExpress.Utils.DefaultBoolean.[False]
        Me.PictureEditLogo.Properties.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Zoom
        Me.PictureEditLogo.Size = New System.Drawing.Size(176, 364)
        Me.PictureEditLogo.TabIndex = 1058
        Me.PictureEditLogo.TabStop = True
        Me.PictureEditLogo.Tag = "CLEAR"
        Me.PictureEditLogo.ToolTip = "انقر لعرض أدوات الشركات"
        '
        'SidePanel1
        '
        Me.SidePanel1.AllowDrop = True
        Me.SidePanel1.AllowResize = False
        Me.SidePanel1.AllowSnap = False
        Me.SidePanel1.BorderThickness = 0
        Me.SidePanel1.Controls.Add(Me.GridControl1)
        Me.SidePanel1.Controls.Add(Me.ReleaseInformation)
        Me.SidePanel1.Controls.Add(Me.lbllogo)
        Me.SidePanel1.Controls.Add(Me.CompanySearchPanel)
        Me.SidePanel1.Controls.Add(Me.SelectorHint)
        Me.SidePanel1.Controls.Add(Me.SelectorHeading)
        Me.SidePanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SidePanel1.Location = New System.Drawing.Point(200, 0)
        Me.SidePanel1.Name = "SidePanel1"
        Me.SidePanel1.Padding = New System.Windows.Forms.Padding(0, 12, 12, 4)
        Me.SidePanel1.Size = New System.Drawing.Size(620, 388)
        Me.SidePanel1.TabIndex = 1058
        Me.SidePanel1.TabStop = False
        '
        'ReleaseInformation
        '
        Me.ReleaseInformation.Appearance.Options.UseTextOptions = True
        Me.ReleaseInformation.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ReleaseInformation.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReleaseInformation.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.ReleaseInformation.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ReleaseInformation.Location = New System.Drawing.Point(0, 336)
        Me.ReleaseInformation.Name = "ReleaseInformation"
        Me.ReleaseInformation.Size = New System.Drawing.Size(608, 24)
        Me.ReleaseInformation.TabIndex = 1054
        Me.ReleaseInformation.Text = "الإصدار: 24.2.7.845    |    تاريخ الإصدار: 2026/10/15"
        '
        'CompanySearchPanel
        '
        Me.CompanySearchPanel.Controls.Add(Me.CompanySearch)
        Me.CompanySearchPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.CompanySearchPanel.Location = New System.Drawing.Point(0, 78)
        Me.CompanySearchPanel.Name = "CompanySearchPanel"
        Me.CompanySearchPanel.Padding = New System.Windows.Forms.Padding(0, 4, 0, 12)
        Me.CompanySearchPanel.Size = New System.Drawing.Size(608, 50)
        Me.CompanySearchPanel.TabIndex = 0
        '
        'CompanySearch
        '
        Me.CompanySearch.Client = Me.GridControl1
        Me.CompanySearch.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CompanySearch.Location = New System.Drawing.Point(0, 4)
        Me.CompanySearch.Name = "CompanySearch"
        Me.CompanySearch.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.CompanySearch.Properties.Appearance.Options.UseFont = True
        Me.CompanySearch.Properties.AutoHeight = False
        Me.CompanySearch.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Repository.ClearButton(), New DevExpress.XtraEditors.Repository.SearchButton()})
        Me.CompanySearch.Properties.Client = Me.GridControl1
        Me.CompanySearch.Properties.NullValuePrompt = "ابحث عن الشركة أو النشاط…"
        Me.CompanySearch.Size = New System.Drawing.Size(608, 34)
        Me.CompanySearch.TabIndex = 0
        Me.CompanySearch.ToolTip = "البحث في الشركات — Ctrl+F"
        '
        'SelectorHint
        '
        Me.SelectorHint.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.SelectorHint.Appearance.Options.UseFont = True
        Me.SelectorHint.Appearance.Options.UseTextOptions = True
        Me.SelectorHint.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.SelectorHint.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.SelectorHint.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.SelectorHint.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.SelectorHint.Dock = System.Windows.Forms.DockStyle.Top
        Me.SelectorHint.Location = New System.Drawing.Point(0, 52)
        Me.SelectorHint.Name = "SelectorHint"
        Me.SelectorHint.Size = New System.Drawing.Size(608, 26)
        Me.SelectorHint.TabIndex = 1057
        Me.SelectorHint.Text = "انقر مرتين على الشركة لفتحها، أو حددها واضغط Enter"
        '
        'SelectorHeading
        '
        Me.SelectorHeading.Appearance.Font = New System.Drawing.Font("Segoe UI", 16.0!, System.Drawing.FontStyle.Bold)
        Me.SelectorHeading.Appearance.Options.UseFont = True
        Me.SelectorHeading.Appearance.Options.UseTextOptions = True
        Me.SelectorHeading.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.SelectorHeading.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        Me.SelectorHeading.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.SelectorHeading.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.SelectorHeading.Dock = System.Windows.Forms.DockStyle.Top
        Me.SelectorHeading.Location = New System.Drawing.Point(0, 12)
        Me.SelectorHeading.Name = "SelectorHeading"
        Me.SelectorHeading.Size = New System.Drawing.Size(608, 40)
        Me.SelectorHeading.TabIndex = 1058
        Me.SelectorHeading.Text = "الشركات"
        '
        'LogginTimer
        '
        Me.LogginTimer.Interval = 1000
        '
        'ResidentFooter
        '
        Me.ResidentFooter.Controls.Add(Me.ResidentStartupStatus)
        Me.ResidentFooter.Controls.Add(Me.BtnHelp)
        Me.ResidentFooter.Controls.Add(Me.SelectionSummary)
        Me.ResidentFooter.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ResidentFooter.Location = New System.Drawing.Point(0, 388)
        Me.ResidentFooter.Name = "ResidentFooter"
        Me.ResidentFooter.Size = New System.Drawing.Size(820, 32)
        Me.ResidentFooter.TabIndex = 1059
        '
        'ResidentStartupStatus
        '
        Me.ResidentStartupStatus.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.ResidentStartupStatus.Appearance.Options.UseFont = True
        Me.ResidentStartupStatus.Appearance.Options.UseTextOptions = True
        Me.ResidentStartupStatus.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ResidentStartupStatus.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        Me.ResidentStartupStatus.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ResidentStartupStatus.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.ResidentStartupStatus.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.ResidentStartupStatus.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ResidentStartupStatus.Location = New System.Drawing.Point(202, 2)
        Me.ResidentStartupStatus.Name = "ResidentStartupStatus"
        Me.ResidentStartupStatus.Padding = New System.Windows.Forms.Padding(8, 2, 8, 2)
        Me.ResidentStartupStatus.Size = New System.Drawing.Size(616, 28)
        Me.ResidentStartupStatus.TabIndex = 0
        '
        'SelectionSummary
        '
        Me.SelectionSummary.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.SelectionSummary.Appearance.Options.UseFont = True
        Me.SelectionSummary.Appearance.Options.UseTextOptions = True
        Me.SelectionSummary.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.SelectionSummary.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.SelectionSummary.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.SelectionSummary.Dock = System.Windows.Forms.DockStyle.Left
        Me.SelectionSummary.Location = New System.Drawing.Point(2, 2)
        Me.SelectionSummary.Name = "SelectionSummary"
        Me.SelectionSummary.Padding = New System.Windows.Forms.Padding(8, 0, 8, 0)
        Me.SelectionSummary.Size = New System.Drawing.Size(200, 28)
        Me.SelectionSummary.TabIndex = 1
        Me.SelectionSummary.Text = "اختر شركة من القائمة"
        '
        'FrmChoseCombany
        '
        Me.Appearance.Options.UseFont = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(820, 420)
        Me.Controls.Add(Me.SidePanel1)
        Me.Controls.Add(Me.SidePanelLeft)
        Me.Controls.Add(Me.ResidentFooter)
        Me.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.IconOptions.Image = Global.TelvaBex.My.Resources.Resources.OS_png
        Me.MinimumSize = New System.Drawing.Size(822, 450)
        Me.Name = "FrmChoseCombany"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "سيلا ERP — الشركات"
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SidePanelLeft.ResumeLayout(False)
        Me.SidebarContent.ResumeLayout(False)
        Me.SidebarTools.ResumeLayout(False)
        Me.SidebarScroll.ResumeLayout(False)
        Me.SidebarScroll.PerformLayout()
        Me.SidebarCommands.ResumeLayout(False)
        Me.SidebarFooter.ResumeLayout(False)
        CType(Me.PictureEditLogo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SidePanel1.ResumeLayout(False)
        Me.CompanySearchPanel.ResumeLayout(False)
        CType(Me.CompanySearch.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ResidentFooter, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResidentFooter.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
