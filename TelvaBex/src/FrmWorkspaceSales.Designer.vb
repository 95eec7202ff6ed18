<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmWorkspaceSales
    Inherits DevExpress.XtraEditors.XtraForm
    Implements ISilaWorkspaceModuleRoot
    Implements ISilaWorkspaceRefreshableModule
    Implements ISilaWorkspaceActivatableModule
    Implements ISilaWorkspaceModuleLifecycle
    Implements ISilaWorkspacePersistentViewModule

    Private components As System.ComponentModel.IContainer

    Friend WithEvents pnlRibbonHost As DevExpress.XtraEditors.PanelControl
    Friend WithEvents pnlRibbonSeparator As Panel
    Friend WithEvents ribbonSalesCommands As DevExpress.XtraBars.Ribbon.RibbonControl
    Friend WithEvents barSalesReport As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents pageSalesInvoices As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents groupSalesInvoices As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents groupSalesInvoicesReport As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents pageSalesReturns As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents groupSalesReturns As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents groupSalesReturnsReport As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents pageSalesTemporary As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents groupSalesTemporary As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents groupSalesTemporaryReport As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents pageSalesOrders As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents groupSalesOrders As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents groupSalesOrdersReport As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents pageSalesMore As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents groupSalesMore As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents dashboard As UcWorkspaceTransactionDashboardHost
    Friend WithEvents viewTabs As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents pageMyWork As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents myWork As UcWorkspaceMyWork
    Friend WithEvents pageOrders As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents pageIndicators As DevExpress.XtraTab.XtraTabPage

    Private _WorkspaceRibbonCommands As List(Of SilaWorkspaceRibbonCommand)

    Public Event SearchRequested As SearchRequestedEventHandler
    Public Event FatoraRequested As FatoraRequestedEventHandler
    Public Event ReportRequested As ReportRequestedEventHandler
    Public Event CommandRequested As CommandRequestedEventHandler

    Private _dashboardProvider As ISilaWorkspaceDashboardProvider
    Private _analyticsCancellation As System.Threading.CancellationTokenSource
    Private _movementCancellation As System.Threading.CancellationTokenSource
    Private _analyticsVersion As Integer
    Private _movementVersion As Integer
    Private _refreshVersion As Long
    Private _pendingLoads As Integer
    Private _activeDocumentType As Integer
    Private _workspaceReady As Boolean
    Private _closing As Boolean
    Private _changingPage As Boolean
    Private _canViewDashboard As Boolean
    Private _authorizationInitialized As Boolean
    Private _configuredCanViewAmounts As Boolean
    Private _configuredCanOpenReport As Boolean
    Private _ordersProvider As SilaOrderWorkflowDashboardProvider
    Private _ordersModule As VelratoWorkspaceModuleDefinition
    Private _ordersLoaded As Boolean
    Private _ordersVersion As Integer
    Private _ordersCancellation As System.Threading.CancellationTokenSource
    Private _ordersTabShown As Boolean
    Private _ordersSnapshot As SilaWorkspaceModuleDashboardSnapshot
    Private Const MyWorkStaleSeconds As Integer = 60
    Private _myWorkCancellation As System.Threading.CancellationTokenSource
    Private _myWorkVersion As Integer
    Private _myWorkLoading As Boolean
    Private _myWorkQuickDocumentType As Integer
    Private _myWorkKpiDocumentType As Integer

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmWorkspaceSales))
        Me.pnlRibbonHost = New DevExpress.XtraEditors.PanelControl()
        Me.ribbonSalesCommands = New DevExpress.XtraBars.Ribbon.RibbonControl()
        Me.pnlRibbonSeparator = New System.Windows.Forms.Panel()
        Me.barSalesReport = New DevExpress.XtraBars.BarButtonItem()
        Me.pageSalesInvoices = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.groupSalesInvoices = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.groupSalesInvoicesReport = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.pageSalesReturns = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.groupSalesReturns = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.groupSalesReturnsReport = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.pageSalesTemporary = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.groupSalesTemporary = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.groupSalesTemporaryReport = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.pageSalesOrders = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.groupSalesOrders = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.groupSalesOrdersReport = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.pageSalesMore = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.groupSalesMore = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.dashboard = New UcWorkspaceTransactionDashboardHost()
        Me.viewTabs = New DevExpress.XtraTab.XtraTabControl()
        Me.pageMyWork = New DevExpress.XtraTab.XtraTabPage()
        Me.myWork = New UcWorkspaceMyWork()
        Me.pageOrders = New DevExpress.XtraTab.XtraTabPage()
        Me.pageIndicators = New DevExpress.XtraTab.XtraTabPage()
        CType(Me.viewTabs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.viewTabs.SuspendLayout()
        Me.pageMyWork.SuspendLayout()
        Me.pageIndicators.SuspendLayout()
        CType(Me.pnlRibbonHost, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlRibbonHost.SuspendLayout()
        CType(Me.ribbonSalesCommands, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlRibbonHost
        '
        Me.pnlRibbonHost.Appearance.BackColor = System.Drawing.Color.White
        Me.pnlRibbonHost.Appearance.Options.UseBackColor = True
        Me.pnlRibbonHost.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlRibbonHost.Controls.Add(Me.ribbonSalesCommands)
        Me.pnlRibbonHost.Controls.Add(Me.pnlRibbonSeparator)
        Me.pnlRibbonHost.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlRibbonHost.Location = New System.Drawing.Point(0, 0)
        Me.pnlRibbonHost.Name = "pnlRibbonHost"
        Me.pnlRibbonHost.MinimumSize = New System.Drawing.Size(0, 129)
        Me.pnlRibbonHost.Size = New System.Drawing.Size(1280, 129)
        Me.pnlRibbonHost.TabIndex = 0
        '
        'pnlRibbonSeparator
        '
        Me.pnlRibbonSeparator.BackColor = System.Drawing.Color.FromArgb(218, 223, 230)
        Me.pnlRibbonSeparator.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlRibbonSeparator.Location = New System.Drawing.Point(0, 128)
        Me.pnlRibbonSeparator.Name = "pnlRibbonSeparator"
        Me.pnlRibbonSeparator.Size = New System.Drawing.Size(1280, 1)
        Me.pnlRibbonSeparator.TabIndex = 1
        '
        'ribbonSalesCommands
        '
        Me.ribbonSalesCommands.AllowMinimizeRibbon = False
        Me.ribbonSalesCommands.Dock = System.Windows.Forms.DockStyle.Top
        Me.ribbonSalesCommands.DrawGroupCaptions = DevExpress.Utils.DefaultBoolean.[True]
        Me.ribbonSalesCommands.ExpandCollapseItem.Id = 0
        Me.ribbonSalesCommands.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.ribbonSalesCommands.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.ribbonSalesCommands.ExpandCollapseItem, Me.barSalesReport})
        Me.ribbonSalesCommands.Location = New System.Drawing.Point(0, 0)
        Me.ribbonSalesCommands.MaxItemId = 2
        Me.ribbonSalesCommands.Name = "ribbonSalesCommands"
        Me.ribbonSalesCommands.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.pageSalesInvoices, Me.pageSalesReturns, Me.pageSalesTemporary, Me.pageSalesOrders, Me.pageSalesMore})
        Me.ribbonSalesCommands.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ribbonSalesCommands.RibbonStyle = CType(9, DevExpress.XtraBars.Ribbon.RibbonControlStyle)
        Me.ribbonSalesCommands.ShowApplicationButton = DevExpress.Utils.DefaultBoolean.[False]
        Me.ribbonSalesCommands.ShowDisplayOptionsMenuButton = DevExpress.Utils.DefaultBoolean.[False]
        Me.ribbonSalesCommands.ShowMoreCommandsButton = DevExpress.Utils.DefaultBoolean.[False]
        Me.ribbonSalesCommands.Size = New System.Drawing.Size(1280, 128)
        Me.ribbonSalesCommands.ToolbarLocation = DevExpress.XtraBars.Ribbon.RibbonQuickAccessToolbarLocation.Hidden
        '
        'barSalesReport
        '
        Me.barSalesReport.Caption = "تقرير حركة الفواتير"
        Me.barSalesReport.Id = 1
        Me.barSalesReport.LargeWidth = 100
        Me.barSalesReport.Name = "barSalesReport"
        Me.barSalesReport.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.All
        '
        'pageSalesInvoices
        '
        Me.pageSalesInvoices.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.groupSalesInvoices, Me.groupSalesInvoicesReport})
        Me.pageSalesInvoices.ImageOptions.SvgImage = CType(resources.GetObject("pageSalesInvoices.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.pageSalesInvoices.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.pageSalesInvoices.Name = "pageSalesInvoices"
        Me.pageSalesInvoices.Text = "فواتير المبيعات"
        '
        'groupSalesInvoices
        '
        Me.groupSalesInvoices.Name = "groupSalesInvoices"
        Me.groupSalesInvoices.Text = "الدفاتر"
        '
        'groupSalesInvoicesReport
        '
        Me.groupSalesInvoicesReport.ItemLinks.Add(Me.barSalesReport)
        Me.groupSalesInvoicesReport.Name = "groupSalesInvoicesReport"
        Me.groupSalesInvoicesReport.Text = "التقارير"
        '
        'pageSalesReturns
        '
        Me.pageSalesReturns.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.groupSalesReturns, Me.groupSalesReturnsReport})
        Me.pageSalesReturns.ImageOptions.SvgImage = CType(resources.GetObject("pageSalesReturns.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.pageSalesReturns.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.pageSalesReturns.Name = "pageSalesReturns"
        Me.pageSalesReturns.Text = "مردودات المبيعات"
        '
        'groupSalesReturns
        '
        Me.groupSalesReturns.Name = "groupSalesReturns"
        Me.groupSalesReturns.Text = "الدفاتر"
        '
        'groupSalesReturnsReport
        '
        Me.groupSalesReturnsReport.ItemLinks.Add(Me.barSalesReport)
        Me.groupSalesReturnsReport.Name = "groupSalesReturnsReport"
        Me.groupSalesReturnsReport.Text = "التقارير"
        '
        'pageSalesTemporary
        '
        Me.pageSalesTemporary.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.groupSalesTemporary, Me.groupSalesTemporaryReport})
        Me.pageSalesTemporary.ImageOptions.SvgImage = CType(resources.GetObject("pageSalesTemporary.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.pageSalesTemporary.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.pageSalesTemporary.Name = "pageSalesTemporary"
        Me.pageSalesTemporary.Text = "المبيعات المبدئية"
        '
        'groupSalesTemporary
        '
        Me.groupSalesTemporary.Name = "groupSalesTemporary"
        Me.groupSalesTemporary.Text = "الدفاتر"
        '
        'groupSalesTemporaryReport
        '
        Me.groupSalesTemporaryReport.ItemLinks.Add(Me.barSalesReport)
        Me.groupSalesTemporaryReport.Name = "groupSalesTemporaryReport"
        Me.groupSalesTemporaryReport.Text = "التقارير"
        '
        'pageSalesOrders
        '
        Me.pageSalesOrders.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.groupSalesOrders, Me.groupSalesOrdersReport})
        Me.pageSalesOrders.ImageOptions.SvgImage = CType(resources.GetObject("pageSalesOrders.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.pageSalesOrders.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.pageSalesOrders.Name = "pageSalesOrders"
        Me.pageSalesOrders.Text = "أمر بيع"
        '
        'groupSalesOrders
        '
        Me.groupSalesOrders.Name = "groupSalesOrders"
        Me.groupSalesOrders.Text = "الدفاتر"
        '
        'groupSalesOrdersReport
        '
        Me.groupSalesOrdersReport.ItemLinks.Add(Me.barSalesReport)
        Me.groupSalesOrdersReport.Name = "groupSalesOrdersReport"
        Me.groupSalesOrdersReport.Text = "التقارير"
        '
        'pageSalesMore
        '
        Me.pageSalesMore.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.groupSalesMore})
        Me.pageSalesMore.ImageOptions.SvgImage = CType(resources.GetObject("pageSalesMore.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.pageSalesMore.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.pageSalesMore.Name = "pageSalesMore"
        Me.pageSalesMore.Text = "عمليات أخرى"
        Me.pageSalesMore.Visible = False
        '
        'groupSalesMore
        '
        Me.groupSalesMore.Name = "groupSalesMore"
        Me.groupSalesMore.Text = "عمليات المبيعات"
        '
        'dashboard
        '
        Me.dashboard.Appearance.BackColor = System.Drawing.Color.FromArgb(244, 246, 249)
        Me.dashboard.Appearance.Options.UseBackColor = True
        Me.dashboard.DeferViewCreation = True
        Me.dashboard.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dashboard.Location = New System.Drawing.Point(0, 0)
        Me.dashboard.Name = "dashboard"
        Me.dashboard.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.dashboard.Size = New System.Drawing.Size(1280, 660)
        Me.dashboard.TabIndex = 0
        '
        'myWork
        '
        Me.myWork.Appearance.BackColor = System.Drawing.Color.FromArgb(244, 246, 249)
        Me.myWork.Appearance.Options.UseBackColor = True
        Me.myWork.Dock = System.Windows.Forms.DockStyle.Fill
        Me.myWork.Location = New System.Drawing.Point(0, 0)
        Me.myWork.Name = "myWork"
        Me.myWork.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.myWork.Size = New System.Drawing.Size(1280, 660)
        Me.myWork.TabIndex = 0
        '
        'pageMyWork
        '
        Me.pageMyWork.Controls.Add(Me.myWork)
        Me.pageMyWork.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("TabMyWorkSvg"))))
        Me.pageMyWork.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.pageMyWork.Name = "pageMyWork"
        Me.pageMyWork.Size = New System.Drawing.Size(1280, 660)
        Me.pageMyWork.Text = "عملي"
        '
        'pageOrders
        '
        Me.pageOrders.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("TabOrdersSvg"))))
        Me.pageOrders.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.pageOrders.Name = "pageOrders"
        Me.pageOrders.PageVisible = False
        Me.pageOrders.Size = New System.Drawing.Size(1280, 660)
        Me.pageOrders.Text = "الأوامر"
        '
        'pageIndicators
        '
        Me.pageIndicators.Controls.Add(Me.dashboard)
        Me.pageIndicators.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("TabDashboardSvg"))))
        Me.pageIndicators.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.pageIndicators.Name = "pageIndicators"
        Me.pageIndicators.PageVisible = False
        Me.pageIndicators.Size = New System.Drawing.Size(1280, 660)
        Me.pageIndicators.Text = "المؤشرات"
        '
        'viewTabs
        '
        Me.viewTabs.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.viewTabs.BorderStylePage = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.viewTabs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.viewTabs.Location = New System.Drawing.Point(0, 129)
        Me.viewTabs.Name = "viewTabs"
        Me.viewTabs.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.viewTabs.SelectedTabPage = Me.pageMyWork
        Me.viewTabs.ShowTabHeader = DevExpress.Utils.DefaultBoolean.[True]
        Me.viewTabs.Size = New System.Drawing.Size(1280, 691)
        Me.viewTabs.TabIndex = 2
        Me.viewTabs.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.pageMyWork, Me.pageOrders, Me.pageIndicators})
        '
        'FrmWorkspaceSales
        '
        Me.Appearance.BackColor = System.Drawing.Color.FromArgb(244, 246, 249)
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1280, 820)
        Me.Controls.Add(Me.viewTabs)
        Me.Controls.Add(Me.pnlRibbonHost)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.KeyPreview = True
        Me.Name = "FrmWorkspaceSales"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "المبيعات"
        CType(Me.ribbonSalesCommands, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlRibbonHost.ResumeLayout(False)
        Me.pnlRibbonHost.PerformLayout()
        CType(Me.pnlRibbonHost, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pageMyWork.ResumeLayout(False)
        Me.pageIndicators.ResumeLayout(False)
        CType(Me.viewTabs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.viewTabs.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
