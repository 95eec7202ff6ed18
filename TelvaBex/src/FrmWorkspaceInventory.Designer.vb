<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmWorkspaceInventory
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmWorkspaceInventory))
        Me.pnlRibbonHost = New DevExpress.XtraEditors.PanelControl()
        Me.ribbonInventory = New DevExpress.XtraBars.Ribbon.RibbonControl()
        Me.barMaterialMovementReport = New DevExpress.XtraBars.BarButtonItem()
        Me.pnlRibbonSeparator = New System.Windows.Forms.Panel()
        Me.pageInventoryManagement = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.groupInventoryManagement = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.groupStockDocuments = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.groupMaterialMovements = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.groupInventoryCounts = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.groupInventoryReports = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.pageMaterialReceipt = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.groupMaterialReceiptBooks = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.groupMaterialReceiptReports = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.pageMaterialIssue = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.groupMaterialIssueBooks = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.groupMaterialIssueReports = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.viewTabs = New DevExpress.XtraTab.XtraTabControl()
        Me.pageMyWork = New DevExpress.XtraTab.XtraTabPage()
        Me.myWork = New TelvaBex.UcWorkspaceMyWork()
        Me.pageOrders = New DevExpress.XtraTab.XtraTabPage()
        Me.pageIndicators = New DevExpress.XtraTab.XtraTabPage()
        CType(Me.pnlRibbonHost, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlRibbonHost.SuspendLayout()
        CType(Me.ribbonInventory, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.viewTabs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.viewTabs.SuspendLayout()
        Me.pageMyWork.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlRibbonHost
        '
        Me.pnlRibbonHost.Appearance.BackColor = System.Drawing.Color.White
        Me.pnlRibbonHost.Appearance.Options.UseBackColor = True
        Me.pnlRibbonHost.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlRibbonHost.Controls.Add(Me.ribbonInventory)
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
        Me.pnlRibbonSeparator.BackColor = System.Drawing.Color.FromArgb(CType(CType(218, Byte), Integer), CType(CType(223, Byte), Integer), CType(CType(230, Byte), Integer))
        Me.pnlRibbonSeparator.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlRibbonSeparator.Location = New System.Drawing.Point(0, 128)
        Me.pnlRibbonSeparator.Name = "pnlRibbonSeparator"
        Me.pnlRibbonSeparator.Size = New System.Drawing.Size(1280, 1)
        Me.pnlRibbonSeparator.TabIndex = 1
        '
        'ribbonInventory
        '
        Me.ribbonInventory.AllowMinimizeRibbon = False
        Me.ribbonInventory.DrawGroupCaptions = DevExpress.Utils.DefaultBoolean.[True]
        Me.ribbonInventory.Dock = System.Windows.Forms.DockStyle.Top
        Me.ribbonInventory.ExpandCollapseItem.Id = 0
        Me.ribbonInventory.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.barMaterialMovementReport})
        Me.ribbonInventory.Location = New System.Drawing.Point(0, 0)
        Me.ribbonInventory.MaxItemId = 2
        Me.ribbonInventory.Name = "ribbonInventory"
        Me.ribbonInventory.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.pageInventoryManagement, Me.pageMaterialReceipt, Me.pageMaterialIssue})
        Me.ribbonInventory.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ribbonInventory.RibbonStyle = CType(9, DevExpress.XtraBars.Ribbon.RibbonControlStyle)
        Me.ribbonInventory.ShowApplicationButton = DevExpress.Utils.DefaultBoolean.[False]
        Me.ribbonInventory.ShowDisplayOptionsMenuButton = DevExpress.Utils.DefaultBoolean.[False]
        Me.ribbonInventory.ShowExpandCollapseButton = DevExpress.Utils.DefaultBoolean.[False]
        Me.ribbonInventory.ShowMoreCommandsButton = DevExpress.Utils.DefaultBoolean.[False]
        Me.ribbonInventory.ShowPageHeadersMode = CType(2, DevExpress.XtraBars.Ribbon.ShowPageHeadersMode)
        Me.ribbonInventory.ShowToolbarCustomizeItem = False
        Me.ribbonInventory.Size = New System.Drawing.Size(1280, 128)
        Me.ribbonInventory.Toolbar.ShowCustomizeItem = False
        Me.ribbonInventory.ToolbarLocation = DevExpress.XtraBars.Ribbon.RibbonQuickAccessToolbarLocation.Hidden
        '
        'pageInventoryManagement
        '
        Me.pageInventoryManagement.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.groupInventoryManagement, Me.groupStockDocuments, Me.groupMaterialMovements, Me.groupInventoryCounts, Me.groupInventoryReports})
        Me.pageInventoryManagement.ImageOptions.SvgImage = CType(resources.GetObject("pageInventoryManagement.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.pageInventoryManagement.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.pageInventoryManagement.Name = "pageInventoryManagement"
        Me.pageInventoryManagement.Text = "إدارة المخزون"
        '
        'groupInventoryManagement
        '
        Me.groupInventoryManagement.Name = "groupInventoryManagement"
        Me.groupInventoryManagement.Text = "الأصناف وعمليات الإدارة"
        '
        'groupStockDocuments
        '
        Me.groupStockDocuments.Name = "groupStockDocuments"
        Me.groupStockDocuments.Text = "المستندات المخزنية"
        '
        'groupMaterialMovements
        '
        Me.groupMaterialMovements.Name = "groupMaterialMovements"
        Me.groupMaterialMovements.Text = "حركة المواد"
        '
        'groupInventoryCounts
        '
        Me.groupInventoryCounts.Name = "groupInventoryCounts"
        Me.groupInventoryCounts.Text = "الجرد والتسويات"
        '
        'groupInventoryReports
        '
        Me.groupInventoryReports.Name = "groupInventoryReports"
        Me.groupInventoryReports.Text = "تقارير المخزون"
        '
        'pageMaterialReceipt
        '
        Me.pageMaterialReceipt.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.groupMaterialReceiptBooks, Me.groupMaterialReceiptReports})
        Me.pageMaterialReceipt.ImageOptions.SvgImage = CType(resources.GetObject("pageMaterialReceipt.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.pageMaterialReceipt.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.pageMaterialReceipt.Name = "pageMaterialReceipt"
        Me.pageMaterialReceipt.Text = "إذن استلام"
        '
        'groupMaterialReceiptBooks
        '
        Me.groupMaterialReceiptBooks.Name = "groupMaterialReceiptBooks"
        Me.groupMaterialReceiptBooks.Text = "دفاتر إذن الاستلام"
        '
        'groupMaterialReceiptReports
        '
        Me.groupMaterialReceiptReports.ItemLinks.Add(Me.barMaterialMovementReport)
        Me.groupMaterialReceiptReports.Name = "groupMaterialReceiptReports"
        Me.groupMaterialReceiptReports.Text = "التقارير"
        '
        'pageMaterialIssue
        '
        Me.pageMaterialIssue.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.groupMaterialIssueBooks, Me.groupMaterialIssueReports})
        Me.pageMaterialIssue.ImageOptions.SvgImage = CType(resources.GetObject("pageMaterialIssue.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.pageMaterialIssue.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.pageMaterialIssue.Name = "pageMaterialIssue"
        Me.pageMaterialIssue.Text = "إذن صرف"
        '
        'groupMaterialIssueBooks
        '
        Me.groupMaterialIssueBooks.Name = "groupMaterialIssueBooks"
        Me.groupMaterialIssueBooks.Text = "دفاتر إذن الصرف"
        '
        'groupMaterialIssueReports
        '
        Me.groupMaterialIssueReports.ItemLinks.Add(Me.barMaterialMovementReport)
        Me.groupMaterialIssueReports.Name = "groupMaterialIssueReports"
        Me.groupMaterialIssueReports.Text = "التقارير"
        '
        'barMaterialMovementReport
        '
        Me.barMaterialMovementReport.Caption = "تقرير حركة الفواتير"
        Me.barMaterialMovementReport.Id = 1
        Me.barMaterialMovementReport.Name = "barMaterialMovementReport"
        Me.barMaterialMovementReport.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.All
        Me.barMaterialMovementReport.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        '
        'groupInventoryReports
        '
        Me.groupInventoryReports.Text = "التقارير"
        '
        'myWork
        '
        Me.myWork.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(246, Byte), Integer), CType(CType(249, Byte), Integer))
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
        'FrmWorkspaceInventory
        '
        Me.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(246, Byte), Integer), CType(CType(249, Byte), Integer))
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1280, 820)
        Me.Controls.Add(Me.viewTabs)
        Me.Controls.Add(Me.pnlRibbonHost)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.KeyPreview = True
        Me.Name = "FrmWorkspaceInventory"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "إدارة المخزون"
        CType(Me.ribbonInventory, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlRibbonHost.ResumeLayout(False)
        Me.pnlRibbonHost.PerformLayout()
        CType(Me.pnlRibbonHost, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pageMyWork.ResumeLayout(False)
        CType(Me.viewTabs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.viewTabs.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents pnlRibbonHost As DevExpress.XtraEditors.PanelControl
    Friend WithEvents pnlRibbonSeparator As System.Windows.Forms.Panel
    Friend WithEvents ribbonInventory As DevExpress.XtraBars.Ribbon.RibbonControl
    Friend WithEvents barMaterialMovementReport As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents pageInventoryManagement As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents groupInventoryManagement As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents groupStockDocuments As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents groupMaterialMovements As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents groupInventoryCounts As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents groupInventoryReports As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents pageMaterialReceipt As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents groupMaterialReceiptBooks As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents groupMaterialReceiptReports As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents pageMaterialIssue As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents groupMaterialIssueBooks As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents groupMaterialIssueReports As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents viewTabs As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents pageMyWork As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents myWork As TelvaBex.UcWorkspaceMyWork
    Friend WithEvents pageOrders As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents pageIndicators As DevExpress.XtraTab.XtraTabPage
End Class
