Partial Class FrmWorkspaceReceipts
    Inherits DevExpress.XtraEditors.XtraForm

    Friend WithEvents pnlRibbonHost As DevExpress.XtraEditors.PanelControl
    Friend WithEvents pnlRibbonSeparator As System.Windows.Forms.Panel
    Friend WithEvents ribbonReceiptCommands As DevExpress.XtraBars.Ribbon.RibbonControl
    Friend WithEvents barReceiptReport As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents barSettlementCash As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents barSettlementCard As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents barFinancialVoucher As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents pageReceipts As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents groupReceipts As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents groupPayments As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents groupTransfers As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents groupTransfersActions As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents groupFinancialVouchers As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents groupReceiptReports As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents groupReceiptMore As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents viewTabs As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents pageMyWork As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents myWork As UcWorkspaceMyWork
    Friend WithEvents pageIndicators As DevExpress.XtraTab.XtraTabPage

    Private WithEvents dashboard As UcWorkspaceReceiptsDashboard

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmWorkspaceReceipts))
        Me.pnlRibbonHost = New DevExpress.XtraEditors.PanelControl()
        Me.ribbonReceiptCommands = New DevExpress.XtraBars.Ribbon.RibbonControl()
        Me.pnlRibbonSeparator = New System.Windows.Forms.Panel()
        Me.barReceiptReport = New DevExpress.XtraBars.BarButtonItem()
        Me.barSettlementCash = New DevExpress.XtraBars.BarButtonItem()
        Me.barSettlementCard = New DevExpress.XtraBars.BarButtonItem()
        Me.barFinancialVoucher = New DevExpress.XtraBars.BarButtonItem()
        Me.pageReceipts = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.groupReceipts = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.groupPayments = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.groupTransfers = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.groupTransfersActions = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.groupFinancialVouchers = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.groupReceiptReports = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.groupReceiptMore = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.viewTabs = New DevExpress.XtraTab.XtraTabControl()
        Me.pageMyWork = New DevExpress.XtraTab.XtraTabPage()
        Me.myWork = New UcWorkspaceMyWork()
        Me.pageIndicators = New DevExpress.XtraTab.XtraTabPage()
        CType(Me.viewTabs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.viewTabs.SuspendLayout()
        Me.pageMyWork.SuspendLayout()
        CType(Me.pnlRibbonHost, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlRibbonHost.SuspendLayout()
        CType(Me.ribbonReceiptCommands, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlRibbonHost
        '
        Me.pnlRibbonHost.Appearance.BackColor = System.Drawing.Color.White
        Me.pnlRibbonHost.Appearance.Options.UseBackColor = True
        Me.pnlRibbonHost.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlRibbonHost.Controls.Add(Me.ribbonReceiptCommands)
        Me.pnlRibbonHost.Controls.Add(Me.pnlRibbonSeparator)
        Me.pnlRibbonHost.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlRibbonHost.Location = New System.Drawing.Point(0, 0)
        Me.pnlRibbonHost.Name = "pnlRibbonHost"
        Me.pnlRibbonHost.MinimumSize = New System.Drawing.Size(0, 101)
        Me.pnlRibbonHost.Size = New System.Drawing.Size(1280, 101)
        Me.pnlRibbonHost.TabIndex = 0
        '
        'pnlRibbonSeparator
        '
        Me.pnlRibbonSeparator.BackColor = System.Drawing.Color.FromArgb(218, 223, 230)
        Me.pnlRibbonSeparator.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlRibbonSeparator.Location = New System.Drawing.Point(0, 100)
        Me.pnlRibbonSeparator.Name = "pnlRibbonSeparator"
        Me.pnlRibbonSeparator.Size = New System.Drawing.Size(1280, 1)
        Me.pnlRibbonSeparator.TabIndex = 1
        '
        'ribbonReceiptCommands
        '
        Me.ribbonReceiptCommands.AllowMinimizeRibbon = False
        Me.ribbonReceiptCommands.Dock = System.Windows.Forms.DockStyle.Top
        Me.ribbonReceiptCommands.DrawGroupCaptions = DevExpress.Utils.DefaultBoolean.True
        Me.ribbonReceiptCommands.ExpandCollapseItem.Id = 0
        Me.ribbonReceiptCommands.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.ribbonReceiptCommands.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.ribbonReceiptCommands.ExpandCollapseItem, Me.barReceiptReport, Me.barSettlementCash, Me.barSettlementCard, Me.barFinancialVoucher})
        Me.ribbonReceiptCommands.Location = New System.Drawing.Point(0, 0)
        Me.ribbonReceiptCommands.MaxItemId = 5
        Me.ribbonReceiptCommands.Name = "ribbonReceiptCommands"
        Me.ribbonReceiptCommands.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.pageReceipts})
        Me.ribbonReceiptCommands.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ribbonReceiptCommands.RibbonStyle = CType(9, DevExpress.XtraBars.Ribbon.RibbonControlStyle)
        Me.ribbonReceiptCommands.ShowApplicationButton = DevExpress.Utils.DefaultBoolean.False
        Me.ribbonReceiptCommands.ShowDisplayOptionsMenuButton = DevExpress.Utils.DefaultBoolean.False
        Me.ribbonReceiptCommands.ShowExpandCollapseButton = DevExpress.Utils.DefaultBoolean.False
        Me.ribbonReceiptCommands.ShowMoreCommandsButton = DevExpress.Utils.DefaultBoolean.False
        Me.ribbonReceiptCommands.ShowPageHeadersMode = CType(1, DevExpress.XtraBars.Ribbon.ShowPageHeadersMode)
        Me.ribbonReceiptCommands.ShowToolbarCustomizeItem = False
        Me.ribbonReceiptCommands.Size = New System.Drawing.Size(1280, 100)
        Me.ribbonReceiptCommands.Toolbar.ShowCustomizeItem = False
        Me.ribbonReceiptCommands.ToolbarLocation = DevExpress.XtraBars.Ribbon.RibbonQuickAccessToolbarLocation.Hidden
        '
        'barReceiptReport
        '
        Me.barReceiptReport.Caption = "تقرير حركة المقبوضات والمدفوعات"
        Me.barReceiptReport.Id = 1
        Me.barReceiptReport.LargeWidth = 100
        Me.barReceiptReport.Name = "barReceiptReport"
        Me.barReceiptReport.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.All
        '
        'barSettlementCash
        '
        Me.barSettlementCash.Caption = "تسوية خزينة"
        Me.barSettlementCash.Id = 2
        Me.barSettlementCash.LargeWidth = 100
        Me.barSettlementCash.Name = "barSettlementCash"
        Me.barSettlementCash.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.All
        '
        'barSettlementCard
        '
        Me.barSettlementCard.Caption = "تسوية بطاقة"
        Me.barSettlementCard.Id = 3
        Me.barSettlementCard.LargeWidth = 100
        Me.barSettlementCard.Name = "barSettlementCard"
        Me.barSettlementCard.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.All
        '
        'barFinancialVoucher
        '
        Me.barFinancialVoucher.Caption = "سند مالي"
        Me.barFinancialVoucher.Id = 4
        Me.barFinancialVoucher.LargeWidth = 100
        Me.barFinancialVoucher.Name = "barFinancialVoucher"
        Me.barFinancialVoucher.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.All
        Me.barFinancialVoucher.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        '
        'pageReceipts
        '
        Me.pageReceipts.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.groupReceipts, Me.groupPayments, Me.groupTransfers, Me.groupTransfersActions, Me.groupFinancialVouchers, Me.groupReceiptReports, Me.groupReceiptMore})
        Me.pageReceipts.ImageOptions.SvgImage = CType(resources.GetObject("pageReceipts.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.pageReceipts.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.pageReceipts.Name = "pageReceipts"
        Me.pageReceipts.Text = "العمليات"
        '
        'groupReceipts
        '
        Me.groupReceipts.Name = "groupReceipts"
        Me.groupReceipts.Text = "دفاتر المقبوضات"
        '
        'groupPayments
        '
        Me.groupPayments.Name = "groupPayments"
        Me.groupPayments.Text = "دفاتر المدفوعات"
        '
        'groupTransfers
        '
        Me.groupTransfers.Name = "groupTransfers"
        Me.groupTransfers.Text = "دفاتر التسويات"
        '
        'groupTransfersActions
        '
        Me.groupTransfersActions.ItemLinks.Add(Me.barSettlementCash)
        Me.groupTransfersActions.ItemLinks.Add(Me.barSettlementCard)
        Me.groupTransfersActions.Name = "groupTransfersActions"
        Me.groupTransfersActions.Text = "التسويات"
        '
        'groupFinancialVouchers
        '
        Me.groupFinancialVouchers.Name = "groupFinancialVouchers"
        Me.groupFinancialVouchers.Text = "السندات المالية"
        Me.groupFinancialVouchers.ItemLinks.Add(Me.barFinancialVoucher)
        Me.groupFinancialVouchers.Visible = False
        '
        'groupReceiptReports
        '
        Me.groupReceiptReports.ItemLinks.Add(Me.barReceiptReport)
        Me.groupReceiptReports.Name = "groupReceiptReports"
        Me.groupReceiptReports.Text = "التقارير"
        '
        'groupReceiptMore
        '
        Me.groupReceiptMore.Name = "groupReceiptMore"
        Me.groupReceiptMore.Text = "عمليات إضافية"
        Me.groupReceiptMore.Visible = False
        '
        'myWork
        '
        Me.myWork.Appearance.BackColor = System.Drawing.Color.FromArgb(244, 246, 249)
        Me.myWork.Appearance.Options.UseBackColor = True
        Me.myWork.Dock = System.Windows.Forms.DockStyle.Fill
        Me.myWork.Location = New System.Drawing.Point(0, 0)
        Me.myWork.Name = "myWork"
        Me.myWork.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.myWork.Size = New System.Drawing.Size(1280, 688)
        Me.myWork.TabIndex = 0
        '
        'pageMyWork
        '
        Me.pageMyWork.Controls.Add(Me.myWork)
        Me.pageMyWork.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("TabMyWorkSvg"))))
        Me.pageMyWork.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.pageMyWork.Name = "pageMyWork"
        Me.pageMyWork.Size = New System.Drawing.Size(1280, 688)
        Me.pageMyWork.Text = "عملي"
        '
        'pageIndicators
        '
        Me.pageIndicators.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("TabDashboardSvg"))))
        Me.pageIndicators.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.pageIndicators.Name = "pageIndicators"
        Me.pageIndicators.PageVisible = False
        Me.pageIndicators.Size = New System.Drawing.Size(1280, 688)
        Me.pageIndicators.Text = "المؤشرات"
        '
        'viewTabs
        '
        Me.viewTabs.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.viewTabs.BorderStylePage = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.viewTabs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.viewTabs.Location = New System.Drawing.Point(0, 101)
        Me.viewTabs.Name = "viewTabs"
        Me.viewTabs.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.viewTabs.SelectedTabPage = Me.pageMyWork
        Me.viewTabs.ShowTabHeader = DevExpress.Utils.DefaultBoolean.True
        Me.viewTabs.Size = New System.Drawing.Size(1280, 719)
        Me.viewTabs.TabIndex = 2
        Me.viewTabs.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.pageMyWork, Me.pageIndicators})
        '
        'FrmWorkspaceReceipts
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
        Me.Name = "FrmWorkspaceReceipts"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "المقبوضات والمدفوعات"
        CType(Me.ribbonReceiptCommands, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlRibbonHost.ResumeLayout(False)
        Me.pnlRibbonHost.PerformLayout()
        CType(Me.pnlRibbonHost, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pageMyWork.ResumeLayout(False)
        CType(Me.viewTabs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.viewTabs.ResumeLayout(False)
        Me.ResumeLayout(False)
    End Sub
End Class
