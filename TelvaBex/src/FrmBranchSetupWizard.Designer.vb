<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmBranchSetupWizard
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmBranchSetupWizard))
        Me.LblTitle = New DevExpress.XtraEditors.LabelControl()
        Me.LblDescription = New DevExpress.XtraEditors.LabelControl()
        Me.Steps = New DevExpress.XtraTab.XtraTabControl()
        Me.PageBasics = New DevExpress.XtraTab.XtraTabPage()
        Me.BasicsHost = New System.Windows.Forms.TableLayoutPanel()
        Me.BasicsGroup = New DevExpress.XtraEditors.GroupControl()
        Me.BasicsLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.IconBranch = New DevExpress.XtraEditors.LabelControl()
        Me.LabelBranch = New DevExpress.XtraEditors.LabelControl()
        Me.BranchValue = New DevExpress.XtraEditors.LabelControl()
        Me.BranchState = New DevExpress.XtraEditors.LabelControl()
        Me.IconCostCenter = New DevExpress.XtraEditors.LabelControl()
        Me.LabelCostCenter = New DevExpress.XtraEditors.LabelControl()
        Me.CostCenterName = New DevExpress.XtraEditors.TextEdit()
        Me.CostCenterState = New DevExpress.XtraEditors.LabelControl()
        Me.IconStore = New DevExpress.XtraEditors.LabelControl()
        Me.LabelStore = New DevExpress.XtraEditors.LabelControl()
        Me.StoreName = New DevExpress.XtraEditors.TextEdit()
        Me.StoreState = New DevExpress.XtraEditors.LabelControl()
        Me.IconCashbox = New DevExpress.XtraEditors.LabelControl()
        Me.LabelCashbox = New DevExpress.XtraEditors.LabelControl()
        Me.CashboxValue = New DevExpress.XtraEditors.LabelControl()
        Me.CashboxState = New DevExpress.XtraEditors.LabelControl()
        Me.BasicsNote = New DevExpress.XtraEditors.LabelControl()
        Me.PageBooks = New DevExpress.XtraTab.XtraTabPage()
        Me.GridBooks = New DevExpress.XtraGrid.GridControl()
        Me.ViewBooks = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colBookInclude = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colBookType = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colBookName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colBookPrefix = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colBookCategories = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.BookCategoriesEdit = New DevExpress.XtraEditors.Repository.RepositoryItemCheckedComboBoxEdit()
        Me.colBookSource = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colBookState = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.BooksBar = New System.Windows.Forms.TableLayoutPanel()
        Me.LabelBranchCategories = New DevExpress.XtraEditors.LabelControl()
        Me.BranchCategories = New DevExpress.XtraEditors.CheckedComboBoxEdit()
        Me.BranchCategoriesHint = New DevExpress.XtraEditors.LabelControl()
        Me.PageRoles = New DevExpress.XtraTab.XtraTabPage()
        Me.RolesLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.GroupRoles = New DevExpress.XtraEditors.GroupControl()
        Me.GridGroups = New DevExpress.XtraGrid.GridControl()
        Me.ViewGroups = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colGroupInclude = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colGroupSource = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colGroupNewName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GroupUsers = New DevExpress.XtraEditors.GroupControl()
        Me.GridUsers = New DevExpress.XtraGrid.GridControl()
        Me.ViewUsers = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colUserName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colUserPassword = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colUserRole = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colUserOutcome = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.RoleCombo = New DevExpress.XtraEditors.Repository.RepositoryItemComboBox()
        Me.PasswordEdit = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        Me.PageReview = New DevExpress.XtraTab.XtraTabPage()
        Me.SummaryMemo = New DevExpress.XtraEditors.MemoEdit()
        Me.Commands = New System.Windows.Forms.TableLayoutPanel()
        Me.BtnBack = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnNext = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnExecute = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnOpenBranch = New DevExpress.XtraEditors.SimpleButton()
        Me.StatusLine = New DevExpress.XtraEditors.LabelControl()
        CType(Me.Steps, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Steps.SuspendLayout()
        Me.PageBasics.SuspendLayout()
        Me.BasicsHost.SuspendLayout()
        CType(Me.BasicsGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.BasicsGroup.SuspendLayout()
        Me.BasicsLayout.SuspendLayout()
        CType(Me.CostCenterName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StoreName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PageBooks.SuspendLayout()
        CType(Me.GridBooks, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ViewBooks, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BookCategoriesEdit, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.BooksBar.SuspendLayout()
        CType(Me.BranchCategories.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PageRoles.SuspendLayout()
        Me.RolesLayout.SuspendLayout()
        CType(Me.GroupRoles, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupRoles.SuspendLayout()
        CType(Me.GridGroups, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ViewGroups, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupUsers, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupUsers.SuspendLayout()
        CType(Me.GridUsers, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ViewUsers, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RoleCombo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PasswordEdit, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PageReview.SuspendLayout()
        CType(Me.SummaryMemo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Commands.SuspendLayout()
        Me.SuspendLayout()
        '
        'LblTitle
        '
        Me.LblTitle.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.LblTitle.Appearance.Options.UseFont = True
        Me.LblTitle.Appearance.Options.UseTextOptions = True
        Me.LblTitle.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        Me.LblTitle.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblTitle.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LblTitle.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblTitle.Dock = System.Windows.Forms.DockStyle.Top
        Me.LblTitle.Location = New System.Drawing.Point(0, 0)
        Me.LblTitle.Name = "LblTitle"
        Me.LblTitle.Padding = New System.Windows.Forms.Padding(10, 0, 10, 0)
        Me.LblTitle.Size = New System.Drawing.Size(1060, 34)
        Me.LblTitle.TabIndex = 0
        Me.LblTitle.Text = "الفروع | تهيئة الفرع"
        '
        'LblDescription
        '
        Me.LblDescription.Appearance.Options.UseTextOptions = True
        Me.LblDescription.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        Me.LblDescription.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblDescription.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LblDescription.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblDescription.Dock = System.Windows.Forms.DockStyle.Top
        Me.LblDescription.Location = New System.Drawing.Point(0, 34)
        Me.LblDescription.Name = "LblDescription"
        Me.LblDescription.Padding = New System.Windows.Forms.Padding(10, 0, 10, 0)
        Me.LblDescription.Size = New System.Drawing.Size(1060, 26)
        Me.LblDescription.TabIndex = 1
        Me.LblDescription.Text = "ينشئ للفرع مركز تكلفته ومخزنه ودفتر كل مستند ببادئة الفرع وفئات أصنافه، وأدواره " &
    "ومستخدميه، ويربطها كلها بالفرع في خطوة واحدة."
        '
        'Steps
        '
        Me.Steps.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Steps.Location = New System.Drawing.Point(0, 60)
        Me.Steps.Name = "Steps"
        Me.Steps.SelectedTabPage = Me.PageBasics
        Me.Steps.Size = New System.Drawing.Size(1060, 539)
        Me.Steps.TabIndex = 2
        Me.Steps.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.PageBasics, Me.PageBooks, Me.PageRoles, Me.PageReview})
        '
        'PageBasics
        '
        Me.PageBasics.Controls.Add(Me.BasicsHost)
        Me.PageBasics.ImageOptions.SvgImage = CType(resources.GetObject("PageBasics.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.PageBasics.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.PageBasics.Name = "PageBasics"
        Me.PageBasics.Padding = New System.Windows.Forms.Padding(4)
        Me.PageBasics.Size = New System.Drawing.Size(1058, 506)
        Me.PageBasics.Text = "1. الأساسيات"
        '
        'BasicsHost
        '
        Me.BasicsHost.ColumnCount = 3
        Me.BasicsHost.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.BasicsHost.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 760.0!))
        Me.BasicsHost.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.BasicsHost.Controls.Add(Me.BasicsGroup, 1, 1)
        Me.BasicsHost.Controls.Add(Me.BasicsNote, 1, 2)
        Me.BasicsHost.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BasicsHost.Location = New System.Drawing.Point(4, 4)
        Me.BasicsHost.Margin = New System.Windows.Forms.Padding(0)
        Me.BasicsHost.Name = "BasicsHost"
        Me.BasicsHost.RowCount = 4
        Me.BasicsHost.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 16.0!))
        Me.BasicsHost.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 226.0!))
        Me.BasicsHost.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 64.0!))
        Me.BasicsHost.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.BasicsHost.Size = New System.Drawing.Size(1050, 498)
        Me.BasicsHost.TabIndex = 0
        '
        'BasicsGroup
        '
        Me.BasicsGroup.AppearanceCaption.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        Me.BasicsGroup.AppearanceCaption.Options.UseFont = True
        Me.BasicsGroup.Controls.Add(Me.BasicsLayout)
        Me.BasicsGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BasicsGroup.Margin = New System.Windows.Forms.Padding(0)
        Me.BasicsGroup.Name = "BasicsGroup"
        Me.BasicsGroup.Padding = New System.Windows.Forms.Padding(2)
        Me.BasicsGroup.TabIndex = 0
        Me.BasicsGroup.Text = "بيانات الفرع"
        '
        'BasicsLayout
        '
        Me.BasicsLayout.ColumnCount = 4
        Me.BasicsLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.BasicsLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 110.0!))
        Me.BasicsLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.BasicsLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 150.0!))
        Me.BasicsLayout.Controls.Add(Me.IconBranch, 0, 0)
        Me.BasicsLayout.Controls.Add(Me.LabelBranch, 1, 0)
        Me.BasicsLayout.Controls.Add(Me.BranchValue, 2, 0)
        Me.BasicsLayout.Controls.Add(Me.BranchState, 3, 0)
        Me.BasicsLayout.Controls.Add(Me.IconCostCenter, 0, 1)
        Me.BasicsLayout.Controls.Add(Me.LabelCostCenter, 1, 1)
        Me.BasicsLayout.Controls.Add(Me.CostCenterName, 2, 1)
        Me.BasicsLayout.Controls.Add(Me.CostCenterState, 3, 1)
        Me.BasicsLayout.Controls.Add(Me.IconStore, 0, 2)
        Me.BasicsLayout.Controls.Add(Me.LabelStore, 1, 2)
        Me.BasicsLayout.Controls.Add(Me.StoreName, 2, 2)
        Me.BasicsLayout.Controls.Add(Me.StoreState, 3, 2)
        Me.BasicsLayout.Controls.Add(Me.IconCashbox, 0, 3)
        Me.BasicsLayout.Controls.Add(Me.LabelCashbox, 1, 3)
        Me.BasicsLayout.Controls.Add(Me.CashboxValue, 2, 3)
        Me.BasicsLayout.Controls.Add(Me.CashboxState, 3, 3)
        Me.BasicsLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BasicsLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.BasicsLayout.Name = "BasicsLayout"
        Me.BasicsLayout.Padding = New System.Windows.Forms.Padding(8, 4, 8, 4)
        Me.BasicsLayout.RowCount = 5
        Me.BasicsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 44.0!))
        Me.BasicsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 44.0!))
        Me.BasicsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 44.0!))
        Me.BasicsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 44.0!))
        Me.BasicsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.BasicsLayout.TabIndex = 0
        '
        'IconBranch
        '
        Me.IconBranch.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.IconBranch.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.IconBranch.ImageAlignToText = DevExpress.XtraEditors.ImageAlignToText.None
        Me.IconBranch.ImageOptions.Alignment = System.Drawing.ContentAlignment.MiddleCenter
        Me.IconBranch.ImageOptions.SvgImage = CType(resources.GetObject("IconBranch.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.IconBranch.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.IconBranch.Name = "IconBranch"
        Me.IconBranch.Size = New System.Drawing.Size(30, 30)
        Me.IconBranch.TabIndex = 0
        '
        'LabelBranch
        '
        Me.LabelBranch.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.LabelBranch.Name = "LabelBranch"
        Me.LabelBranch.TabIndex = 1
        Me.LabelBranch.Text = "الفرع :"
        '
        'BranchValue
        '
        Me.BranchValue.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.BranchValue.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.BranchValue.Appearance.Options.UseFont = True
        Me.BranchValue.Name = "BranchValue"
        Me.BranchValue.TabIndex = 2
        '
        'BranchState
        '
        Me.BranchState.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.BranchState.Name = "BranchState"
        Me.BranchState.TabIndex = 3
        '
        'IconCostCenter
        '
        Me.IconCostCenter.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.IconCostCenter.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.IconCostCenter.ImageAlignToText = DevExpress.XtraEditors.ImageAlignToText.None
        Me.IconCostCenter.ImageOptions.Alignment = System.Drawing.ContentAlignment.MiddleCenter
        Me.IconCostCenter.ImageOptions.SvgImage = CType(resources.GetObject("IconCostCenter.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.IconCostCenter.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.IconCostCenter.Name = "IconCostCenter"
        Me.IconCostCenter.Size = New System.Drawing.Size(30, 30)
        Me.IconCostCenter.TabIndex = 4
        '
        'LabelCostCenter
        '
        Me.LabelCostCenter.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.LabelCostCenter.Name = "LabelCostCenter"
        Me.LabelCostCenter.TabIndex = 5
        Me.LabelCostCenter.Text = "مركز التكلفة :"
        '
        'CostCenterName
        '
        Me.CostCenterName.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CostCenterName.Name = "CostCenterName"
        Me.CostCenterName.Properties.MaxLength = 200
        Me.CostCenterName.TabIndex = 6
        Me.CostCenterName.ToolTip = "اسم مركز تكلفة الفرع؛ يتبعه مستخدمو الفرع ومستنداته"
        '
        'CostCenterState
        '
        Me.CostCenterState.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.CostCenterState.Name = "CostCenterState"
        Me.CostCenterState.TabIndex = 7
        '
        'IconStore
        '
        Me.IconStore.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.IconStore.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.IconStore.ImageAlignToText = DevExpress.XtraEditors.ImageAlignToText.None
        Me.IconStore.ImageOptions.Alignment = System.Drawing.ContentAlignment.MiddleCenter
        Me.IconStore.ImageOptions.SvgImage = CType(resources.GetObject("IconStore.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.IconStore.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.IconStore.Name = "IconStore"
        Me.IconStore.Size = New System.Drawing.Size(30, 30)
        Me.IconStore.TabIndex = 8
        '
        'LabelStore
        '
        Me.LabelStore.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.LabelStore.Name = "LabelStore"
        Me.LabelStore.TabIndex = 9
        Me.LabelStore.Text = "المخزن :"
        '
        'StoreName
        '
        Me.StoreName.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.StoreName.Name = "StoreName"
        Me.StoreName.Properties.MaxLength = 200
        Me.StoreName.TabIndex = 10
        Me.StoreName.ToolTip = "مخزن الفرع؛ تأخذه فواتير الفرع ومستنداته المخزنية"
        '
        'StoreState
        '
        Me.StoreState.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.StoreState.Name = "StoreState"
        Me.StoreState.TabIndex = 11
        '
        'IconCashbox
        '
        Me.IconCashbox.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.IconCashbox.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.IconCashbox.ImageAlignToText = DevExpress.XtraEditors.ImageAlignToText.None
        Me.IconCashbox.ImageOptions.Alignment = System.Drawing.ContentAlignment.MiddleCenter
        Me.IconCashbox.ImageOptions.SvgImage = CType(resources.GetObject("IconCashbox.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.IconCashbox.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.IconCashbox.Name = "IconCashbox"
        Me.IconCashbox.Size = New System.Drawing.Size(30, 30)
        Me.IconCashbox.TabIndex = 12
        '
        'LabelCashbox
        '
        Me.LabelCashbox.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.LabelCashbox.Name = "LabelCashbox"
        Me.LabelCashbox.TabIndex = 13
        Me.LabelCashbox.Text = "الخزينة :"
        '
        'CashboxValue
        '
        Me.CashboxValue.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.CashboxValue.Name = "CashboxValue"
        Me.CashboxValue.TabIndex = 14
        '
        'CashboxState
        '
        Me.CashboxState.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.CashboxState.Name = "CashboxState"
        Me.CashboxState.TabIndex = 15
        '
        'BasicsNote
        '
        Me.BasicsNote.Appearance.Options.UseTextOptions = True
        Me.BasicsNote.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Top
        Me.BasicsNote.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.BasicsNote.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.BasicsNote.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BasicsNote.Margin = New System.Windows.Forms.Padding(0)
        Me.BasicsNote.Name = "BasicsNote"
        Me.BasicsNote.Padding = New System.Windows.Forms.Padding(10, 10, 10, 0)
        Me.BasicsNote.TabIndex = 1
        Me.BasicsNote.Text = "دفاتر الفرع تأخذ مخزن الفرع ومركز تكلفته، فتقترحهما مستندات الفرع تلقائيًا. الخزي" &
    "نة تُختار من بطاقة الفرع، ويأخذها مستخدمو الفرع الجدد."
        '
        'PageBooks
        '
        Me.PageBooks.Controls.Add(Me.GridBooks)
        Me.PageBooks.Controls.Add(Me.BooksBar)
        Me.PageBooks.ImageOptions.SvgImage = CType(resources.GetObject("PageBooks.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.PageBooks.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.PageBooks.Name = "PageBooks"
        Me.PageBooks.Padding = New System.Windows.Forms.Padding(4)
        Me.PageBooks.Size = New System.Drawing.Size(1058, 506)
        Me.PageBooks.Text = "2. الدفاتر"
        '
        'GridBooks
        '
        Me.GridBooks.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridBooks.Location = New System.Drawing.Point(4, 48)
        Me.GridBooks.MainView = Me.ViewBooks
        Me.GridBooks.Name = "GridBooks"
        Me.GridBooks.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.BookCategoriesEdit})
        Me.GridBooks.Size = New System.Drawing.Size(1050, 454)
        Me.GridBooks.TabIndex = 1
        Me.GridBooks.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.ViewBooks})
        '
        'ViewBooks
        '
        Me.ViewBooks.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.ViewBooks.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ViewBooks.Appearance.Row.Options.UseTextOptions = True
        Me.ViewBooks.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ViewBooks.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colBookInclude, Me.colBookType, Me.colBookName, Me.colBookPrefix, Me.colBookCategories, Me.colBookSource, Me.colBookState})
        Me.ViewBooks.GridControl = Me.GridBooks
        Me.ViewBooks.Name = "ViewBooks"
        Me.ViewBooks.OptionsCustomization.AllowGroup = False
        Me.ViewBooks.OptionsView.ShowGroupPanel = False
        Me.ViewBooks.OptionsView.ShowIndicator = False
        '
        'colBookInclude
        '
        Me.colBookInclude.Caption = "إنشاء"
        Me.colBookInclude.AppearanceCell.Options.UseTextOptions = True
        Me.colBookInclude.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colBookInclude.AppearanceHeader.Options.UseTextOptions = True
        Me.colBookInclude.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colBookInclude.FieldName = "Include"
        Me.colBookInclude.Name = "colBookInclude"
        Me.colBookInclude.Visible = True
        Me.colBookInclude.VisibleIndex = 0
        Me.colBookInclude.Width = 56
        '
        'colBookType
        '
        Me.colBookType.Caption = "نوع المستند"
        Me.colBookType.AppearanceCell.Options.UseTextOptions = True
        Me.colBookType.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colBookType.AppearanceHeader.Options.UseTextOptions = True
        Me.colBookType.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colBookType.FieldName = "TypeName"
        Me.colBookType.Name = "colBookType"
        Me.colBookType.OptionsColumn.AllowEdit = False
        Me.colBookType.Visible = True
        Me.colBookType.VisibleIndex = 1
        Me.colBookType.Width = 140
        '
        'colBookName
        '
        Me.colBookName.Caption = "اسم دفتر الفرع"
        Me.colBookName.AppearanceCell.Options.UseTextOptions = True
        Me.colBookName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colBookName.AppearanceHeader.Options.UseTextOptions = True
        Me.colBookName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colBookName.FieldName = "Name"
        Me.colBookName.Name = "colBookName"
        Me.colBookName.Visible = True
        Me.colBookName.VisibleIndex = 2
        Me.colBookName.Width = 220
        '
        'colBookPrefix
        '
        Me.colBookPrefix.Caption = "البادئة"
        Me.colBookPrefix.AppearanceCell.Options.UseTextOptions = True
        Me.colBookPrefix.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colBookPrefix.AppearanceHeader.Options.UseTextOptions = True
        Me.colBookPrefix.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colBookPrefix.FieldName = "Prefix"
        Me.colBookPrefix.Name = "colBookPrefix"
        Me.colBookPrefix.Visible = True
        Me.colBookPrefix.VisibleIndex = 3
        Me.colBookPrefix.Width = 96
        '
        'colBookCategories
        '
        Me.colBookCategories.Caption = "الفئات الظاهرة"
        Me.colBookCategories.AppearanceCell.Options.UseTextOptions = True
        Me.colBookCategories.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colBookCategories.AppearanceHeader.Options.UseTextOptions = True
        Me.colBookCategories.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colBookCategories.ColumnEdit = Me.BookCategoriesEdit
        Me.colBookCategories.FieldName = "CategoryIds"
        Me.colBookCategories.Name = "colBookCategories"
        Me.colBookCategories.ToolTip = "فئات الأصناف التي تظهر في هذا الدفتر؛ بلا اختيار = كل الأصناف"
        Me.colBookCategories.Visible = True
        Me.colBookCategories.VisibleIndex = 4
        Me.colBookCategories.Width = 230
        '
        'BookCategoriesEdit
        '
        Me.BookCategoriesEdit.AutoHeight = False
        Me.BookCategoriesEdit.Name = "BookCategoriesEdit"
        Me.BookCategoriesEdit.NullText = "كل الأصناف"
        Me.BookCategoriesEdit.SelectAllItemCaption = "كل الفئات"
        '
        'colBookSource
        '
        Me.colBookSource.Caption = "يُنسخ من"
        Me.colBookSource.AppearanceCell.Options.UseTextOptions = True
        Me.colBookSource.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colBookSource.AppearanceHeader.Options.UseTextOptions = True
        Me.colBookSource.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colBookSource.FieldName = "SourceName"
        Me.colBookSource.Name = "colBookSource"
        Me.colBookSource.OptionsColumn.AllowEdit = False
        Me.colBookSource.Visible = True
        Me.colBookSource.VisibleIndex = 5
        Me.colBookSource.Width = 170
        '
        'colBookState
        '
        Me.colBookState.Caption = "الحالة"
        Me.colBookState.AppearanceCell.Options.UseTextOptions = True
        Me.colBookState.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colBookState.AppearanceHeader.Options.UseTextOptions = True
        Me.colBookState.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colBookState.FieldName = "State"
        Me.colBookState.Name = "colBookState"
        Me.colBookState.OptionsColumn.AllowEdit = False
        Me.colBookState.Visible = True
        Me.colBookState.VisibleIndex = 6
        Me.colBookState.Width = 140
        '
        'BooksBar
        '
        Me.BooksBar.ColumnCount = 3
        Me.BooksBar.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 170.0!))
        Me.BooksBar.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 45.0!))
        Me.BooksBar.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 55.0!))
        Me.BooksBar.Controls.Add(Me.LabelBranchCategories, 0, 0)
        Me.BooksBar.Controls.Add(Me.BranchCategories, 1, 0)
        Me.BooksBar.Controls.Add(Me.BranchCategoriesHint, 2, 0)
        Me.BooksBar.Dock = System.Windows.Forms.DockStyle.Top
        Me.BooksBar.Location = New System.Drawing.Point(4, 4)
        Me.BooksBar.Margin = New System.Windows.Forms.Padding(0)
        Me.BooksBar.Name = "BooksBar"
        Me.BooksBar.Padding = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.BooksBar.RowCount = 1
        Me.BooksBar.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.BooksBar.Size = New System.Drawing.Size(1050, 44)
        Me.BooksBar.TabIndex = 0
        '
        'LabelBranchCategories
        '
        Me.LabelBranchCategories.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.LabelBranchCategories.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.LabelBranchCategories.Appearance.Options.UseFont = True
        Me.LabelBranchCategories.ImageAlignToText = DevExpress.XtraEditors.ImageAlignToText.RightCenter
        Me.LabelBranchCategories.ImageOptions.SvgImage = CType(resources.GetObject("LabelBranchCategories.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.LabelBranchCategories.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.LabelBranchCategories.Name = "LabelBranchCategories"
        Me.LabelBranchCategories.TabIndex = 0
        Me.LabelBranchCategories.Text = "فئات أصناف الفرع :"
        '
        'BranchCategories
        '
        Me.BranchCategories.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BranchCategories.Name = "BranchCategories"
        Me.BranchCategories.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.BranchCategories.Properties.NullText = "كل الأصناف"
        Me.BranchCategories.Properties.SelectAllItemCaption = "كل الفئات"
        Me.BranchCategories.TabIndex = 1
        Me.BranchCategories.ToolTip = "الفئات التي يبيعها الفرع؛ تُطبق على كل دفاتر الأصناف في الجدول"
        '
        'BranchCategoriesHint
        '
        Me.BranchCategoriesHint.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.BranchCategoriesHint.Name = "BranchCategoriesHint"
        Me.BranchCategoriesHint.TabIndex = 2
        Me.BranchCategoriesHint.Text = "تُطبق على كل دفاتر الأصناف، ويمكن تغيير دفتر وحده من عمود «الفئات الظاهرة»."
        '
        'PageRoles
        '
        Me.PageRoles.Controls.Add(Me.RolesLayout)
        Me.PageRoles.ImageOptions.SvgImage = CType(resources.GetObject("PageRoles.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.PageRoles.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.PageRoles.Name = "PageRoles"
        Me.PageRoles.Padding = New System.Windows.Forms.Padding(4)
        Me.PageRoles.Size = New System.Drawing.Size(1058, 506)
        Me.PageRoles.Text = "3. الأدوار والمستخدمون"
        '
        'RolesLayout
        '
        Me.RolesLayout.ColumnCount = 1
        Me.RolesLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.RolesLayout.Controls.Add(Me.GroupRoles, 0, 0)
        Me.RolesLayout.Controls.Add(Me.GroupUsers, 0, 1)
        Me.RolesLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RolesLayout.Location = New System.Drawing.Point(4, 4)
        Me.RolesLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.RolesLayout.Name = "RolesLayout"
        Me.RolesLayout.RowCount = 2
        Me.RolesLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.RolesLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.RolesLayout.Size = New System.Drawing.Size(1050, 498)
        Me.RolesLayout.TabIndex = 0
        '
        'GroupRoles
        '
        Me.GroupRoles.AppearanceCaption.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        Me.GroupRoles.AppearanceCaption.Options.UseFont = True
        Me.GroupRoles.Controls.Add(Me.GridGroups)
        Me.GroupRoles.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupRoles.Margin = New System.Windows.Forms.Padding(0, 0, 0, 4)
        Me.GroupRoles.Name = "GroupRoles"
        Me.GroupRoles.Padding = New System.Windows.Forms.Padding(2)
        Me.GroupRoles.TabIndex = 0
        Me.GroupRoles.Text = "أدوار الفرع: اختر الأدوار التي تُنسخ للفرع (ترى دفاتر الفرع)"
        '
        'GridGroups
        '
        Me.GridGroups.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridGroups.MainView = Me.ViewGroups
        Me.GridGroups.Name = "GridGroups"
        Me.GridGroups.TabIndex = 0
        Me.GridGroups.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.ViewGroups})
        '
        'ViewGroups
        '
        Me.ViewGroups.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.ViewGroups.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ViewGroups.Appearance.Row.Options.UseTextOptions = True
        Me.ViewGroups.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ViewGroups.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colGroupInclude, Me.colGroupSource, Me.colGroupNewName})
        Me.ViewGroups.GridControl = Me.GridGroups
        Me.ViewGroups.Name = "ViewGroups"
        Me.ViewGroups.OptionsCustomization.AllowGroup = False
        Me.ViewGroups.OptionsView.ShowGroupPanel = False
        Me.ViewGroups.OptionsView.ShowIndicator = False
        '
        'colGroupInclude
        '
        Me.colGroupInclude.Caption = "نسخ"
        Me.colGroupInclude.AppearanceCell.Options.UseTextOptions = True
        Me.colGroupInclude.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colGroupInclude.AppearanceHeader.Options.UseTextOptions = True
        Me.colGroupInclude.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colGroupInclude.FieldName = "Include"
        Me.colGroupInclude.Name = "colGroupInclude"
        Me.colGroupInclude.Visible = True
        Me.colGroupInclude.VisibleIndex = 0
        Me.colGroupInclude.Width = 60
        '
        'colGroupSource
        '
        Me.colGroupSource.Caption = "الدور الأصلي"
        Me.colGroupSource.AppearanceCell.Options.UseTextOptions = True
        Me.colGroupSource.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colGroupSource.AppearanceHeader.Options.UseTextOptions = True
        Me.colGroupSource.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colGroupSource.FieldName = "SourceName"
        Me.colGroupSource.Name = "colGroupSource"
        Me.colGroupSource.OptionsColumn.AllowEdit = False
        Me.colGroupSource.Visible = True
        Me.colGroupSource.VisibleIndex = 1
        Me.colGroupSource.Width = 300
        '
        'colGroupNewName
        '
        Me.colGroupNewName.Caption = "اسم دور الفرع"
        Me.colGroupNewName.AppearanceCell.Options.UseTextOptions = True
        Me.colGroupNewName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colGroupNewName.AppearanceHeader.Options.UseTextOptions = True
        Me.colGroupNewName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colGroupNewName.FieldName = "NewName"
        Me.colGroupNewName.Name = "colGroupNewName"
        Me.colGroupNewName.Visible = True
        Me.colGroupNewName.VisibleIndex = 2
        Me.colGroupNewName.Width = 360
        '
        'GroupUsers
        '
        Me.GroupUsers.AppearanceCaption.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        Me.GroupUsers.AppearanceCaption.Options.UseFont = True
        Me.GroupUsers.Controls.Add(Me.GridUsers)
        Me.GroupUsers.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupUsers.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupUsers.Name = "GroupUsers"
        Me.GroupUsers.Padding = New System.Windows.Forms.Padding(2)
        Me.GroupUsers.TabIndex = 1
        Me.GroupUsers.Text = "مستخدمو الفرع: اكتب في السطر الأخير لإضافة مستخدم"
        '
        'GridUsers
        '
        Me.GridUsers.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridUsers.MainView = Me.ViewUsers
        Me.GridUsers.Name = "GridUsers"
        Me.GridUsers.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.RoleCombo, Me.PasswordEdit})
        Me.GridUsers.TabIndex = 0
        Me.GridUsers.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.ViewUsers})
        '
        'ViewUsers
        '
        Me.ViewUsers.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.ViewUsers.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ViewUsers.Appearance.Row.Options.UseTextOptions = True
        Me.ViewUsers.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ViewUsers.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colUserName, Me.colUserPassword, Me.colUserRole, Me.colUserOutcome})
        Me.ViewUsers.GridControl = Me.GridUsers
        Me.ViewUsers.Name = "ViewUsers"
        Me.ViewUsers.NewItemRowText = "اكتب هنا لإضافة مستخدم للفرع"
        Me.ViewUsers.OptionsCustomization.AllowGroup = False
        Me.ViewUsers.OptionsView.NewItemRowPosition = DevExpress.XtraGrid.Views.Grid.NewItemRowPosition.Bottom
        Me.ViewUsers.OptionsView.ShowGroupPanel = False
        Me.ViewUsers.OptionsView.ShowIndicator = False
        '
        'colUserName
        '
        Me.colUserName.Caption = "اسم المستخدم"
        Me.colUserName.AppearanceCell.Options.UseTextOptions = True
        Me.colUserName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colUserName.AppearanceHeader.Options.UseTextOptions = True
        Me.colUserName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colUserName.FieldName = "UserName"
        Me.colUserName.Name = "colUserName"
        Me.colUserName.Visible = True
        Me.colUserName.VisibleIndex = 0
        Me.colUserName.Width = 220
        '
        'colUserPassword
        '
        Me.colUserPassword.Caption = "كلمة المرور"
        Me.colUserPassword.AppearanceCell.Options.UseTextOptions = True
        Me.colUserPassword.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colUserPassword.AppearanceHeader.Options.UseTextOptions = True
        Me.colUserPassword.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colUserPassword.ColumnEdit = Me.PasswordEdit
        Me.colUserPassword.FieldName = "Password"
        Me.colUserPassword.Name = "colUserPassword"
        Me.colUserPassword.Visible = True
        Me.colUserPassword.VisibleIndex = 1
        Me.colUserPassword.Width = 160
        '
        'colUserRole
        '
        Me.colUserRole.Caption = "الدور"
        Me.colUserRole.AppearanceCell.Options.UseTextOptions = True
        Me.colUserRole.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colUserRole.AppearanceHeader.Options.UseTextOptions = True
        Me.colUserRole.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colUserRole.ColumnEdit = Me.RoleCombo
        Me.colUserRole.FieldName = "RoleName"
        Me.colUserRole.Name = "colUserRole"
        Me.colUserRole.Visible = True
        Me.colUserRole.VisibleIndex = 2
        Me.colUserRole.Width = 280
        '
        'colUserOutcome
        '
        Me.colUserOutcome.Caption = "النتيجة"
        Me.colUserOutcome.AppearanceCell.Options.UseTextOptions = True
        Me.colUserOutcome.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colUserOutcome.AppearanceHeader.Options.UseTextOptions = True
        Me.colUserOutcome.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colUserOutcome.FieldName = "Outcome"
        Me.colUserOutcome.Name = "colUserOutcome"
        Me.colUserOutcome.OptionsColumn.AllowEdit = False
        Me.colUserOutcome.Visible = True
        Me.colUserOutcome.VisibleIndex = 3
        Me.colUserOutcome.Width = 220
        '
        'RoleCombo
        '
        Me.RoleCombo.AutoHeight = False
        Me.RoleCombo.Name = "RoleCombo"
        Me.RoleCombo.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        '
        'PasswordEdit
        '
        Me.PasswordEdit.AutoHeight = False
        Me.PasswordEdit.Name = "PasswordEdit"
        Me.PasswordEdit.UseSystemPasswordChar = True
        '
        'PageReview
        '
        Me.PageReview.Controls.Add(Me.SummaryMemo)
        Me.PageReview.ImageOptions.SvgImage = CType(resources.GetObject("PageReview.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.PageReview.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.PageReview.Name = "PageReview"
        Me.PageReview.Padding = New System.Windows.Forms.Padding(4)
        Me.PageReview.Size = New System.Drawing.Size(1058, 506)
        Me.PageReview.Text = "4. المراجعة والتنفيذ"
        '
        'SummaryMemo
        '
        Me.SummaryMemo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SummaryMemo.Name = "SummaryMemo"
        Me.SummaryMemo.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.SummaryMemo.Properties.Appearance.Options.UseFont = True
        Me.SummaryMemo.Properties.ReadOnly = True
        Me.SummaryMemo.TabIndex = 0
        '
        'Commands
        '
        Me.Commands.ColumnCount = 5
        Me.Commands.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.Commands.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.Commands.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.Commands.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.Commands.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.Commands.Controls.Add(Me.BtnBack, 0, 0)
        Me.Commands.Controls.Add(Me.BtnNext, 1, 0)
        Me.Commands.Controls.Add(Me.BtnExecute, 2, 0)
        Me.Commands.Controls.Add(Me.BtnOpenBranch, 3, 0)
        Me.Commands.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Commands.Location = New System.Drawing.Point(0, 631)
        Me.Commands.Name = "Commands"
        Me.Commands.Padding = New System.Windows.Forms.Padding(4)
        Me.Commands.RowCount = 1
        Me.Commands.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.Commands.Size = New System.Drawing.Size(1060, 49)
        Me.Commands.TabIndex = 4
        '
        'BtnBack
        '
        Me.BtnBack.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnBack.Appearance.Options.UseFont = True
        Me.BtnBack.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.BtnBack.ImageOptions.SvgImage = CType(resources.GetObject("BtnBack.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnBack.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnBack.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnBack.Name = "BtnBack"
        Me.BtnBack.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnBack.Size = New System.Drawing.Size(140, 41)
        Me.BtnBack.TabIndex = 0
        Me.BtnBack.Text = "السابق"
        Me.BtnBack.ToolTip = "الخطوة السابقة"
        '
        'BtnNext
        '
        Me.BtnNext.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnNext.Appearance.Options.UseFont = True
        Me.BtnNext.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.BtnNext.ImageOptions.SvgImage = CType(resources.GetObject("BtnNext.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnNext.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnNext.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnNext.Name = "BtnNext"
        Me.BtnNext.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnNext.Size = New System.Drawing.Size(140, 41)
        Me.BtnNext.TabIndex = 1
        Me.BtnNext.Text = "التالي"
        Me.BtnNext.ToolTip = "الخطوة التالية"
        '
        'BtnExecute
        '
        Me.BtnExecute.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnExecute.Appearance.Options.UseFont = True
        Me.BtnExecute.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.BtnExecute.ImageOptions.SvgImage = CType(resources.GetObject("BtnExecute.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnExecute.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnExecute.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnExecute.Name = "BtnExecute"
        Me.BtnExecute.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnExecute.Size = New System.Drawing.Size(140, 41)
        Me.BtnExecute.TabIndex = 2
        Me.BtnExecute.Text = "تنفيذ التهيئة"
        Me.BtnExecute.ToolTip = "ينشئ كل ما في المراجعة دفعة واحدة؛ أي خطأ يلغي الكل"
        '
        'BtnOpenBranch
        '
        Me.BtnOpenBranch.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnOpenBranch.Appearance.Options.UseFont = True
        Me.BtnOpenBranch.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.BtnOpenBranch.ImageOptions.SvgImage = CType(resources.GetObject("BtnOpenBranch.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnOpenBranch.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnOpenBranch.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnOpenBranch.Name = "BtnOpenBranch"
        Me.BtnOpenBranch.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnOpenBranch.Size = New System.Drawing.Size(140, 41)
        Me.BtnOpenBranch.TabIndex = 3
        Me.BtnOpenBranch.Text = "العمل في الفرع"
        Me.BtnOpenBranch.ToolTip = "تبديل فرع الجلسة إلى هذا الفرع"
        Me.BtnOpenBranch.Visible = False
        '
        'StatusLine
        '
        Me.StatusLine.Appearance.Options.UseTextOptions = True
        Me.StatusLine.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        Me.StatusLine.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StatusLine.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.StatusLine.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.StatusLine.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.StatusLine.Location = New System.Drawing.Point(0, 599)
        Me.StatusLine.Name = "StatusLine"
        Me.StatusLine.Padding = New System.Windows.Forms.Padding(10, 3, 10, 3)
        Me.StatusLine.Size = New System.Drawing.Size(1060, 32)
        Me.StatusLine.TabIndex = 3
        '
        'FrmBranchSetupWizard
        '
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.KeyPreview = True
        Me.ClientSize = New System.Drawing.Size(1060, 680)
        Me.Controls.Add(Me.Steps)
        Me.Controls.Add(Me.StatusLine)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.LblDescription)
        Me.Controls.Add(Me.LblTitle)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.MinimumSize = New System.Drawing.Size(960, 620)
        Me.Name = "FrmBranchSetupWizard"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "تهيئة الفرع"
        CType(Me.Steps, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Steps.ResumeLayout(False)
        Me.PageBasics.ResumeLayout(False)
        CType(Me.CostCenterName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StoreName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.BasicsLayout.ResumeLayout(False)
        Me.BasicsLayout.PerformLayout()
        CType(Me.BasicsGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.BasicsGroup.ResumeLayout(False)
        Me.BasicsHost.ResumeLayout(False)
        Me.PageBooks.ResumeLayout(False)
        CType(Me.GridBooks, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ViewBooks, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BookCategoriesEdit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BranchCategories.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.BooksBar.ResumeLayout(False)
        Me.BooksBar.PerformLayout()
        Me.PageRoles.ResumeLayout(False)
        CType(Me.GridGroups, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ViewGroups, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupRoles, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupRoles.ResumeLayout(False)
        CType(Me.RoleCombo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PasswordEdit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridUsers, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ViewUsers, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupUsers, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupUsers.ResumeLayout(False)
        Me.RolesLayout.ResumeLayout(False)
        Me.PageReview.ResumeLayout(False)
        CType(Me.SummaryMemo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Commands.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents LblTitle As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LblDescription As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Steps As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents PageBasics As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents BasicsHost As TableLayoutPanel
    Friend WithEvents BasicsGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents BasicsLayout As TableLayoutPanel
    Friend WithEvents IconBranch As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelBranch As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BranchValue As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BranchState As DevExpress.XtraEditors.LabelControl
    Friend WithEvents IconCostCenter As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelCostCenter As DevExpress.XtraEditors.LabelControl
    Friend WithEvents CostCenterName As DevExpress.XtraEditors.TextEdit
    Friend WithEvents CostCenterState As DevExpress.XtraEditors.LabelControl
    Friend WithEvents IconStore As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelStore As DevExpress.XtraEditors.LabelControl
    Friend WithEvents StoreName As DevExpress.XtraEditors.TextEdit
    Friend WithEvents StoreState As DevExpress.XtraEditors.LabelControl
    Friend WithEvents IconCashbox As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelCashbox As DevExpress.XtraEditors.LabelControl
    Friend WithEvents CashboxValue As DevExpress.XtraEditors.LabelControl
    Friend WithEvents CashboxState As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BasicsNote As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PageBooks As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents GridBooks As DevExpress.XtraGrid.GridControl
    Friend WithEvents ViewBooks As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colBookInclude As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colBookType As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colBookName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colBookPrefix As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colBookCategories As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents BookCategoriesEdit As DevExpress.XtraEditors.Repository.RepositoryItemCheckedComboBoxEdit
    Friend WithEvents colBookSource As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colBookState As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents BooksBar As TableLayoutPanel
    Friend WithEvents LabelBranchCategories As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BranchCategories As DevExpress.XtraEditors.CheckedComboBoxEdit
    Friend WithEvents BranchCategoriesHint As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PageRoles As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents RolesLayout As TableLayoutPanel
    Friend WithEvents GroupRoles As DevExpress.XtraEditors.GroupControl
    Friend WithEvents GridGroups As DevExpress.XtraGrid.GridControl
    Friend WithEvents ViewGroups As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colGroupInclude As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colGroupSource As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colGroupNewName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GroupUsers As DevExpress.XtraEditors.GroupControl
    Friend WithEvents GridUsers As DevExpress.XtraGrid.GridControl
    Friend WithEvents ViewUsers As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colUserName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colUserPassword As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colUserRole As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colUserOutcome As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents RoleCombo As DevExpress.XtraEditors.Repository.RepositoryItemComboBox
    Friend WithEvents PasswordEdit As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Friend WithEvents PageReview As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents SummaryMemo As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents Commands As TableLayoutPanel
    Friend WithEvents BtnBack As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnNext As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnExecute As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnOpenBranch As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents StatusLine As DevExpress.XtraEditors.LabelControl
End Class
