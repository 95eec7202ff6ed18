<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmWorkspaceAccounting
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmWorkspaceAccounting))
        Me.pnlRibbonHost = New DevExpress.XtraEditors.PanelControl()
        Me.ribbonAccountingCommands = New DevExpress.XtraBars.Ribbon.RibbonControl()
        Me.pnlRibbonSeparator = New System.Windows.Forms.Panel()
        Me.barJournalReport = New DevExpress.XtraBars.BarButtonItem()
        Me.pageJournalEntries = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.groupJournalBooks = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.groupAccountingCommands = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.pageFinancialReports = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.groupJournalReports = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.viewTabs = New DevExpress.XtraTab.XtraTabControl()
        Me.pageMyWork = New DevExpress.XtraTab.XtraTabPage()
        Me.myWork = New TelvaBex.UcWorkspaceMyWork()
        Me.pageIndicators = New DevExpress.XtraTab.XtraTabPage()
        CType(Me.viewTabs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.viewTabs.SuspendLayout()
        Me.pageMyWork.SuspendLayout()
        CType(Me.pnlRibbonHost, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlRibbonHost.SuspendLayout()
        CType(Me.ribbonAccountingCommands, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlRibbonHost
        '
        Me.pnlRibbonHost.Appearance.BackColor = System.Drawing.Color.White
        Me.pnlRibbonHost.Appearance.Options.UseBackColor = True
        Me.pnlRibbonHost.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.[Default]
        Me.pnlRibbonHost.Controls.Add(Me.ribbonAccountingCommands)
        Me.pnlRibbonHost.Controls.Add(Me.pnlRibbonSeparator)
        Me.pnlRibbonHost.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlRibbonHost.Location = New System.Drawing.Point(0, 0)
        Me.pnlRibbonHost.Name = "pnlRibbonHost"
        Me.pnlRibbonHost.MinimumSize = New Size(0, 129)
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
        'ribbonAccountingCommands
        '
        Me.ribbonAccountingCommands.AllowMinimizeRibbon = False
        Me.ribbonAccountingCommands.Dock = System.Windows.Forms.DockStyle.Top
        Me.ribbonAccountingCommands.DrawGroupCaptions = DevExpress.Utils.DefaultBoolean.[True]
        Me.ribbonAccountingCommands.ExpandCollapseItem.Id = 0
        Me.ribbonAccountingCommands.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.ribbonAccountingCommands.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.ribbonAccountingCommands.ExpandCollapseItem, Me.barJournalReport})
        Me.ribbonAccountingCommands.Location = New System.Drawing.Point(0, 0)
        Me.ribbonAccountingCommands.MaxItemId = 2
        Me.ribbonAccountingCommands.Name = "ribbonAccountingCommands"
        Me.ribbonAccountingCommands.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.pageJournalEntries, Me.pageFinancialReports})
        Me.ribbonAccountingCommands.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ribbonAccountingCommands.RibbonStyle = CType(9, DevExpress.XtraBars.Ribbon.RibbonControlStyle)
        Me.ribbonAccountingCommands.ShowApplicationButton = DevExpress.Utils.DefaultBoolean.[False]
        Me.ribbonAccountingCommands.ShowDisplayOptionsMenuButton = DevExpress.Utils.DefaultBoolean.[False]
        Me.ribbonAccountingCommands.ShowExpandCollapseButton = DevExpress.Utils.DefaultBoolean.[False]
        Me.ribbonAccountingCommands.ShowMoreCommandsButton = DevExpress.Utils.DefaultBoolean.[False]
        Me.ribbonAccountingCommands.ShowPageHeadersMode = DevExpress.XtraBars.Ribbon.ShowPageHeadersMode.Hide
        Me.ribbonAccountingCommands.ShowToolbarCustomizeItem = False
        Me.ribbonAccountingCommands.Size = New System.Drawing.Size(1280, 128)
        Me.ribbonAccountingCommands.Toolbar.ShowCustomizeItem = False
        Me.ribbonAccountingCommands.ToolbarLocation = DevExpress.XtraBars.Ribbon.RibbonQuickAccessToolbarLocation.Hidden
        '
        'barJournalReport
        '
        Me.barJournalReport.Caption = "تقرير الحركة اليومية"
        Me.barJournalReport.Id = 1
        Me.barJournalReport.LargeWidth = 100
        Me.barJournalReport.Name = "barJournalReport"
        Me.barJournalReport.RibbonStyle = CType(((DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large Or DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithText) _
                    Or DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithoutText), DevExpress.XtraBars.Ribbon.RibbonItemStyles)
        '
        'pageJournalEntries
        '
        Me.pageJournalEntries.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.groupJournalBooks, Me.groupAccountingCommands})
        Me.pageJournalEntries.ImageOptions.SvgImage = CType(resources.GetObject("pageJournalEntries.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.pageJournalEntries.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.pageJournalEntries.Name = "pageJournalEntries"
        Me.pageJournalEntries.Text = "الحسابات"
        '
        'groupJournalBooks
        '
        Me.groupJournalBooks.Name = "groupJournalBooks"
        Me.groupJournalBooks.Text = "دفاتر القيود"
        '
        'groupAccountingCommands
        '
        Me.groupAccountingCommands.Name = "groupAccountingCommands"
        Me.groupAccountingCommands.Text = "عمليات الحسابات"
        Me.groupAccountingCommands.Visible = False
        '
        'pageFinancialReports
        '
        Me.pageFinancialReports.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.groupJournalReports})
        Me.pageFinancialReports.ImageOptions.SvgImage = CType(resources.GetObject("pageFinancialReports.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.pageFinancialReports.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.pageFinancialReports.Name = "pageFinancialReports"
        Me.pageFinancialReports.Text = "التقارير المالية"
        '
        'groupJournalReports
        '
        Me.groupJournalReports.ItemLinks.Add(Me.barJournalReport)
        Me.groupJournalReports.Name = "groupJournalReports"
        Me.groupJournalReports.Text = "الحركة والتقارير"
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
        Me.pageMyWork.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(DirectCast(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("TabMyWorkSvg"))), System.IO.Stream))
        Me.pageMyWork.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.pageMyWork.Name = "pageMyWork"
        Me.pageMyWork.Size = New System.Drawing.Size(1280, 660)
        Me.pageMyWork.Text = "عملي"
        '
        'pageIndicators
        '
        Me.pageIndicators.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(DirectCast(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("TabDashboardSvg"))), System.IO.Stream))
        Me.pageIndicators.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.pageIndicators.Name = "pageIndicators"
        Me.pageIndicators.PageVisible = False
        Me.pageIndicators.Size = New System.Drawing.Size(1280, 660)
        Me.pageIndicators.Text = "المؤشرات"
        '
        'viewTabs
        '
        Me.viewTabs.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.[Default]
        Me.viewTabs.BorderStylePage = DevExpress.XtraEditors.Controls.BorderStyles.[Default]
        Me.viewTabs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.viewTabs.Location = New System.Drawing.Point(0, 129)
        Me.viewTabs.Name = "viewTabs"
        Me.viewTabs.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.viewTabs.SelectedTabPage = Me.pageMyWork
        Me.viewTabs.ShowTabHeader = DevExpress.Utils.DefaultBoolean.[True]
        Me.viewTabs.Size = New System.Drawing.Size(1280, 691)
        Me.viewTabs.TabIndex = 2
        Me.viewTabs.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.pageMyWork, Me.pageIndicators})
        '
        'FrmWorkspaceAccounting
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
        Me.Name = "FrmWorkspaceAccounting"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "الحسابات"
        CType(Me.ribbonAccountingCommands, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlRibbonHost.ResumeLayout(False)
        Me.pnlRibbonHost.PerformLayout()
        CType(Me.pnlRibbonHost, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pageMyWork.ResumeLayout(False)
        CType(Me.viewTabs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.viewTabs.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlRibbonHost As DevExpress.XtraEditors.PanelControl
    Friend WithEvents pnlRibbonSeparator As Panel
    Friend WithEvents ribbonAccountingCommands As DevExpress.XtraBars.Ribbon.RibbonControl
    Friend WithEvents barJournalReport As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents pageJournalEntries As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents pageFinancialReports As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents groupJournalBooks As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents groupJournalReports As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents groupAccountingCommands As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents viewTabs As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents pageMyWork As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents myWork As UcWorkspaceMyWork
    Friend WithEvents pageIndicators As DevExpress.XtraTab.XtraTabPage

End Class
