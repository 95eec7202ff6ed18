<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmWorkspaceManufacturing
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmWorkspaceManufacturing))
        pnlRibbonHost = New DevExpress.XtraEditors.PanelControl()
        ribbonManufacturing = New DevExpress.XtraBars.Ribbon.RibbonControl()
        pageWorkOrders = New DevExpress.XtraBars.Ribbon.RibbonPage()
        groupWorkOrderOperations = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        groupWorkOrderReports = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        groupWorkOrderAdditional = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        pageManufacturing = New DevExpress.XtraBars.Ribbon.RibbonPage()
        groupManufacturingTemplates = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        groupManufacturingBooks = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        groupManufacturingAdditional = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        pageMaterialMovements = New DevExpress.XtraBars.Ribbon.RibbonPage()
        groupMaterialIssueBooks = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        groupMaterialReceiptBooks = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        groupMaterialAdditional = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        pnlRibbonSeparator = New System.Windows.Forms.Panel()
        dashboard = New UcWorkspaceTransactionDashboardHost()
        viewTabs = New DevExpress.XtraTab.XtraTabControl()
        pageMyWork = New DevExpress.XtraTab.XtraTabPage()
        myWork = New UcWorkspaceMyWork()
        pageIndicators = New DevExpress.XtraTab.XtraTabPage()
        CType(viewTabs, System.ComponentModel.ISupportInitialize).BeginInit()
        viewTabs.SuspendLayout()
        pageMyWork.SuspendLayout()
        pageIndicators.SuspendLayout()
        CType(pnlRibbonHost, System.ComponentModel.ISupportInitialize).BeginInit()
        pnlRibbonHost.SuspendLayout()
        CType(ribbonManufacturing, System.ComponentModel.ISupportInitialize).BeginInit()
        SuspendLayout()
        ' 
        ' pnlRibbonHost
        ' 
        pnlRibbonHost.Appearance.BackColor = Color.White
        pnlRibbonHost.Appearance.Options.UseBackColor = True
        pnlRibbonHost.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        pnlRibbonHost.Controls.Add(ribbonManufacturing)
        pnlRibbonHost.Controls.Add(pnlRibbonSeparator)
        pnlRibbonHost.Dock = DockStyle.Top
        pnlRibbonHost.Location = New Point(0, 0)
        pnlRibbonHost.MinimumSize = New Size(0, 129)
        pnlRibbonHost.Name = "pnlRibbonHost"
        pnlRibbonHost.Size = New Size(1280, 129)
        pnlRibbonHost.TabIndex = 0
        ' 
        ' ribbonManufacturing
        ' 
        ribbonManufacturing.AllowMinimizeRibbon = False
        ribbonManufacturing.Dock = DockStyle.Top
        ribbonManufacturing.DrawGroupCaptions = DevExpress.Utils.DefaultBoolean.[True]
        ribbonManufacturing.ExpandCollapseItem.Id = 0
        ribbonManufacturing.Font = New Font("Segoe UI", 9F)
        ribbonManufacturing.Items.AddRange(New DevExpress.XtraBars.BarItem() {ribbonManufacturing.ExpandCollapseItem})
        ribbonManufacturing.Location = New Point(0, 0)
        ribbonManufacturing.MaxItemId = 1
        ribbonManufacturing.Name = "ribbonManufacturing"
        ribbonManufacturing.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {pageWorkOrders, pageManufacturing, pageMaterialMovements})
        ribbonManufacturing.RightToLeft = RightToLeft.Yes
        ribbonManufacturing.RibbonStyle = CType(9, DevExpress.XtraBars.Ribbon.RibbonControlStyle)
        ribbonManufacturing.ShowApplicationButton = DevExpress.Utils.DefaultBoolean.[False]
        ribbonManufacturing.ShowDisplayOptionsMenuButton = DevExpress.Utils.DefaultBoolean.[False]
        ribbonManufacturing.ShowMoreCommandsButton = DevExpress.Utils.DefaultBoolean.[False]
        ribbonManufacturing.Size = New Size(1280, 128)
        ribbonManufacturing.ToolbarLocation = DevExpress.XtraBars.Ribbon.RibbonQuickAccessToolbarLocation.Hidden
        ' 
        ' pageWorkOrders
        ' 
        pageWorkOrders.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {groupWorkOrderOperations, groupWorkOrderReports, groupWorkOrderAdditional})
        pageWorkOrders.ImageOptions.SvgImage = CType(resources.GetObject("pageWorkOrders.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        pageWorkOrders.ImageOptions.SvgImageSize = New Size(18, 18)
        pageWorkOrders.Name = "pageWorkOrders"
        pageWorkOrders.Text = "أوامر العمل"
        ' 
        ' groupWorkOrderOperations
        ' 
        groupWorkOrderOperations.Name = "groupWorkOrderOperations"
        groupWorkOrderOperations.Text = "أوامر العمل"
        ' 
        ' groupWorkOrderReports
        ' 
        groupWorkOrderReports.Name = "groupWorkOrderReports"
        groupWorkOrderReports.Text = "الحركة والتقارير"
        ' 
        ' groupWorkOrderAdditional
        ' 
        groupWorkOrderAdditional.Name = "groupWorkOrderAdditional"
        groupWorkOrderAdditional.Text = "عمليات إضافية"
        ' 
        ' pageManufacturing
        ' 
        pageManufacturing.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {groupManufacturingTemplates, groupManufacturingBooks, groupManufacturingAdditional})
        pageManufacturing.ImageOptions.SvgImage = CType(resources.GetObject("pageManufacturing.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        pageManufacturing.ImageOptions.SvgImageSize = New Size(18, 18)
        pageManufacturing.Name = "pageManufacturing"
        pageManufacturing.Text = "التصنيع"
        ' 
        ' groupManufacturingTemplates
        ' 
        groupManufacturingTemplates.Name = "groupManufacturingTemplates"
        groupManufacturingTemplates.Text = "التركيبات"
        ' 
        ' groupManufacturingBooks
        ' 
        groupManufacturingBooks.Name = "groupManufacturingBooks"
        groupManufacturingBooks.Text = "دفاتر التصنيع"
        ' 
        ' groupManufacturingAdditional
        ' 
        groupManufacturingAdditional.Name = "groupManufacturingAdditional"
        groupManufacturingAdditional.Text = "عمليات التصنيع"
        ' 
        ' pageMaterialMovements
        ' 
        pageMaterialMovements.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {groupMaterialIssueBooks, groupMaterialReceiptBooks, groupMaterialAdditional})
        pageMaterialMovements.ImageOptions.SvgImage = CType(resources.GetObject("pageMaterialMovements.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        pageMaterialMovements.ImageOptions.SvgImageSize = New Size(18, 18)
        pageMaterialMovements.Name = "pageMaterialMovements"
        pageMaterialMovements.Text = "حركة المواد"
        ' 
        ' groupMaterialIssueBooks
        ' 
        groupMaterialIssueBooks.Name = "groupMaterialIssueBooks"
        groupMaterialIssueBooks.Text = "صرف المواد"
        ' 
        ' groupMaterialReceiptBooks
        ' 
        groupMaterialReceiptBooks.Name = "groupMaterialReceiptBooks"
        groupMaterialReceiptBooks.Text = "استلام المواد"
        ' 
        ' groupMaterialAdditional
        ' 
        groupMaterialAdditional.Name = "groupMaterialAdditional"
        groupMaterialAdditional.Text = "عمليات حركة المواد"
        ' 
        ' pnlRibbonSeparator
        ' 
        pnlRibbonSeparator.BackColor = Color.FromArgb(CByte(218), CByte(223), CByte(230))
        pnlRibbonSeparator.Dock = DockStyle.Bottom
        pnlRibbonSeparator.Location = New Point(0, 128)
        pnlRibbonSeparator.Name = "pnlRibbonSeparator"
        pnlRibbonSeparator.Size = New Size(1280, 1)
        pnlRibbonSeparator.TabIndex = 1
        ' 
        ' dashboard
        ' 
        dashboard.Appearance.BackColor = Color.FromArgb(CByte(244), CByte(246), CByte(249))
        dashboard.Appearance.Options.UseBackColor = True
        dashboard.DeferViewCreation = True
        dashboard.Dock = DockStyle.Fill
        dashboard.Location = New Point(0, 0)
        dashboard.Name = "dashboard"
        dashboard.RightToLeft = RightToLeft.Yes
        dashboard.Size = New Size(1280, 660)
        dashboard.TabIndex = 0
        ' 
        ' myWork
        ' 
        myWork.Appearance.BackColor = Color.FromArgb(CByte(244), CByte(246), CByte(249))
        myWork.Appearance.Options.UseBackColor = True
        myWork.Dock = DockStyle.Fill
        myWork.Location = New Point(0, 0)
        myWork.Name = "myWork"
        myWork.RightToLeft = RightToLeft.Yes
        myWork.Size = New Size(1280, 660)
        myWork.TabIndex = 0
        ' 
        ' pageMyWork
        ' 
        pageMyWork.Controls.Add(myWork)
        pageMyWork.ImageOptions.SvgImage = CType(DevExpress.Utils.Svg.SvgImage.FromStream(New IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("TabMyWorkSvg")))), DevExpress.Utils.Svg.SvgImage)
        pageMyWork.ImageOptions.SvgImageSize = New Size(18, 18)
        pageMyWork.Name = "pageMyWork"
        pageMyWork.Size = New Size(1280, 660)
        pageMyWork.Text = "عملي"
        ' 
        ' pageIndicators
        ' 
        pageIndicators.Controls.Add(dashboard)
        pageIndicators.ImageOptions.SvgImage = CType(DevExpress.Utils.Svg.SvgImage.FromStream(New IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("TabDashboardSvg")))), DevExpress.Utils.Svg.SvgImage)
        pageIndicators.ImageOptions.SvgImageSize = New Size(18, 18)
        pageIndicators.Name = "pageIndicators"
        pageIndicators.PageVisible = False
        pageIndicators.Size = New Size(1280, 660)
        pageIndicators.Text = "المؤشرات"
        ' 
        ' viewTabs
        ' 
        viewTabs.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        viewTabs.BorderStylePage = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        viewTabs.Dock = DockStyle.Fill
        viewTabs.Location = New Point(0, 129)
        viewTabs.Name = "viewTabs"
        viewTabs.RightToLeft = RightToLeft.Yes
        viewTabs.SelectedTabPage = pageMyWork
        viewTabs.ShowTabHeader = DevExpress.Utils.DefaultBoolean.[True]
        viewTabs.Size = New Size(1280, 691)
        viewTabs.TabIndex = 2
        viewTabs.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {pageMyWork, pageIndicators})
        ' 
        ' FrmWorkspaceManufacturing
        ' 
        Appearance.BackColor = Color.FromArgb(CByte(244), CByte(246), CByte(249))
        Appearance.Options.UseBackColor = True
        AutoScaleDimensions = New SizeF(7F, 16F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(1280, 820)
        Controls.Add(viewTabs)
        Controls.Add(pnlRibbonHost)
        FormBorderStyle = FormBorderStyle.None
        KeyPreview = True
        Name = "FrmWorkspaceManufacturing"
        RightToLeft = RightToLeft.Yes
        RightToLeftLayout = True
        StartPosition = FormStartPosition.Manual
        Text = "أوامر العمل والتصنيع"
        CType(ribbonManufacturing, System.ComponentModel.ISupportInitialize).EndInit()
        pnlRibbonHost.ResumeLayout(False)
        pnlRibbonHost.PerformLayout()
        CType(pnlRibbonHost, System.ComponentModel.ISupportInitialize).EndInit()
        pageMyWork.ResumeLayout(False)
        pageIndicators.ResumeLayout(False)
        CType(viewTabs, System.ComponentModel.ISupportInitialize).EndInit()
        viewTabs.ResumeLayout(False)
        ResumeLayout(False)
    End Sub

    Friend WithEvents pnlRibbonHost As DevExpress.XtraEditors.PanelControl
    Friend WithEvents ribbonManufacturing As DevExpress.XtraBars.Ribbon.RibbonControl
    Friend WithEvents pageWorkOrders As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents groupWorkOrderOperations As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents groupWorkOrderReports As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents groupWorkOrderAdditional As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents pageManufacturing As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents groupManufacturingTemplates As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents groupManufacturingBooks As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents groupManufacturingAdditional As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents pageMaterialMovements As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents groupMaterialIssueBooks As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents groupMaterialReceiptBooks As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents groupMaterialAdditional As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents pnlRibbonSeparator As Panel
    Friend WithEvents dashboard As UcWorkspaceTransactionDashboardHost
    Friend WithEvents viewTabs As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents pageMyWork As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents myWork As UcWorkspaceMyWork
    Friend WithEvents pageIndicators As DevExpress.XtraTab.XtraTabPage
End Class
