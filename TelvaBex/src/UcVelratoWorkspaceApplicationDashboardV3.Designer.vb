<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class UcVelratoWorkspaceApplicationDashboardV3
    Inherits DevExpress.XtraEditors.XtraUserControl

    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UcVelratoWorkspaceApplicationDashboardV3))
        Me.layoutWorkspace = New DevExpress.XtraLayout.LayoutControl()
        Me.viewsTabs = New DevExpress.XtraTab.XtraTabControl()
        Me.pageAccountCards = New DevExpress.XtraTab.XtraTabPage()
        Me.pageForeignCurrency = New DevExpress.XtraTab.XtraTabPage()
        Me.pageFixedAssets = New DevExpress.XtraTab.XtraTabPage()
        Me.pagePayroll = New DevExpress.XtraTab.XtraTabPage()
        Me.pageRooms = New DevExpress.XtraTab.XtraTabPage()
        Me.pageHospital = New DevExpress.XtraTab.XtraTabPage()
        Me.pageSystemStatus = New DevExpress.XtraTab.XtraTabPage()
        Me.pageProjects = New DevExpress.XtraTab.XtraTabPage()
        Me.pageBranches = New DevExpress.XtraTab.XtraTabPage()
        Me.pageCommands = New DevExpress.XtraTab.XtraTabPage()
        Me.layoutRoot = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.layoutViews = New DevExpress.XtraLayout.LayoutControlItem()
        CType(Me.layoutWorkspace, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.layoutWorkspace.SuspendLayout()
        CType(Me.viewsTabs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.viewsTabs.SuspendLayout()
        Me.pageAccountCards.SuspendLayout()
        Me.pageForeignCurrency.SuspendLayout()
        Me.pageFixedAssets.SuspendLayout()
        Me.pagePayroll.SuspendLayout()
        Me.pageRooms.SuspendLayout()
        Me.pageHospital.SuspendLayout()
        Me.pageSystemStatus.SuspendLayout()
        Me.pageProjects.SuspendLayout()
        Me.pageBranches.SuspendLayout()
        Me.pageCommands.SuspendLayout()
        CType(Me.layoutRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.layoutViews, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'layoutWorkspace
        '
        Me.layoutWorkspace.Controls.Add(Me.viewsTabs)
        Me.layoutWorkspace.Dock = System.Windows.Forms.DockStyle.Fill
        Me.layoutWorkspace.Location = New System.Drawing.Point(0, 0)
        Me.layoutWorkspace.Name = "layoutWorkspace"
        Me.layoutWorkspace.Padding = New System.Windows.Forms.Padding(0)
        Me.layoutWorkspace.OptionsView.RightToLeftMirroringApplied = True
        Me.layoutWorkspace.Root = Me.layoutRoot
        Me.layoutWorkspace.Size = New System.Drawing.Size(1180, 680)
        Me.layoutWorkspace.TabIndex = 0
        Me.layoutWorkspace.Text = "layoutWorkspace"
        '
        'viewsTabs
        '
        Me.viewsTabs.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.viewsTabs.BorderStylePage = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.viewsTabs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.viewsTabs.Location = New System.Drawing.Point(0, 0)
        Me.viewsTabs.Name = "viewsTabs"
        Me.viewsTabs.SelectedTabPage = Me.pageCommands
        Me.viewsTabs.ShowTabHeader = DevExpress.Utils.DefaultBoolean.[False]
        Me.viewsTabs.Size = New System.Drawing.Size(1180, 680)
        Me.viewsTabs.TabIndex = 0
        Me.viewsTabs.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.pageAccountCards, Me.pageForeignCurrency, Me.pageFixedAssets, Me.pagePayroll, Me.pageRooms, Me.pageHospital, Me.pageSystemStatus, Me.pageProjects, Me.pageBranches, Me.pageCommands})
        '
        'pageAccountCards
        '
        Me.pageAccountCards.ImageOptions.SvgImage = CType(resources.GetObject("pageAccountCards.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.pageAccountCards.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.pageAccountCards.Name = "pageAccountCards"
        Me.pageAccountCards.Size = New System.Drawing.Size(1178, 678)
        Me.pageAccountCards.Text = "بطاقات الحسابات"
        '
        'pageForeignCurrency
        '
        Me.pageForeignCurrency.ImageOptions.SvgImage = CType(resources.GetObject("pageForeignCurrency.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.pageForeignCurrency.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.pageForeignCurrency.Name = "pageForeignCurrency"
        Me.pageForeignCurrency.Size = New System.Drawing.Size(1178, 678)
        Me.pageForeignCurrency.Text = "العملات الأجنبية"
        '
        'pageFixedAssets
        '
        Me.pageFixedAssets.ImageOptions.SvgImage = CType(resources.GetObject("pageFixedAssets.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.pageFixedAssets.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.pageFixedAssets.Name = "pageFixedAssets"
        Me.pageFixedAssets.Size = New System.Drawing.Size(1178, 678)
        Me.pageFixedAssets.Text = "الأصول الثابتة"
        '
        'pagePayroll
        '
        Me.pagePayroll.ImageOptions.SvgImage = CType(resources.GetObject("pagePayroll.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.pagePayroll.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.pagePayroll.Name = "pagePayroll"
        Me.pagePayroll.Size = New System.Drawing.Size(1178, 678)
        Me.pagePayroll.Text = "المرتبات"
        '
        'pageRooms
        '
        Me.pageRooms.ImageOptions.SvgImage = CType(resources.GetObject("pageRooms.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.pageRooms.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.pageRooms.Name = "pageRooms"
        Me.pageRooms.Size = New System.Drawing.Size(1178, 678)
        Me.pageRooms.Text = "الغرف"
        '
        'pageHospital
        '
        Me.pageHospital.ImageOptions.SvgImage = CType(resources.GetObject("pageHospital.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.pageHospital.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.pageHospital.Name = "pageHospital"
        Me.pageHospital.Size = New System.Drawing.Size(1178, 678)
        Me.pageHospital.Text = "المستشفى"
        '
        'pageSystemStatus
        '
        Me.pageSystemStatus.ImageOptions.SvgImage = CType(resources.GetObject("pageSystemStatus.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.pageSystemStatus.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.pageSystemStatus.Name = "pageSystemStatus"
        Me.pageSystemStatus.Size = New System.Drawing.Size(1178, 678)
        Me.pageSystemStatus.Text = "مركز حالة النظام"
        '
        'pageProjects
        '
        Me.pageProjects.ImageOptions.SvgImage = CType(resources.GetObject("pageProjects.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.pageProjects.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.pageProjects.Name = "pageProjects"
        Me.pageProjects.Size = New System.Drawing.Size(1178, 678)
        Me.pageProjects.Text = "المشاريع"
        '
        'pageBranches
        '
        Me.pageBranches.ImageOptions.SvgImage = CType(resources.GetObject("pageBranches.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.pageBranches.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.pageBranches.Name = "pageBranches"
        Me.pageBranches.Size = New System.Drawing.Size(1178, 678)
        Me.pageBranches.Text = "الفروع"
        '
        'pageCommands
        '
        Me.pageCommands.ImageOptions.SvgImage = CType(resources.GetObject("pageCommands.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.pageCommands.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.pageCommands.Name = "pageCommands"
        Me.pageCommands.Size = New System.Drawing.Size(1178, 678)
        Me.pageCommands.Text = "العمليات"
        '
        'layoutRoot
        '
        Me.layoutRoot.EnableIndentsWithoutBorders = DevExpress.Utils.DefaultBoolean.[False]
        Me.layoutRoot.GroupBordersVisible = False
        Me.layoutRoot.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.layoutViews})
        Me.layoutRoot.Name = "layoutRoot"
        Me.layoutRoot.Size = New System.Drawing.Size(1180, 680)
        Me.layoutRoot.TextVisible = False
        '
        'layoutViews
        '
        Me.layoutViews.Control = Me.viewsTabs
        Me.layoutViews.Location = New System.Drawing.Point(0, 0)
        Me.layoutViews.Name = "layoutViews"
        Me.layoutViews.Size = New System.Drawing.Size(1180, 680)
        Me.layoutViews.TextSize = New System.Drawing.Size(0, 0)
        Me.layoutViews.TextVisible = False
        '
        'UcVelratoWorkspaceApplicationDashboardV3
        '
        Me.Appearance.BackColor = System.Drawing.Color.FromArgb(244, 246, 249)
        Me.Appearance.Options.UseBackColor = True
        Me.Controls.Add(Me.layoutWorkspace)
        Me.Name = "UcVelratoWorkspaceApplicationDashboardV3"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.Size = New System.Drawing.Size(1180, 680)
        CType(Me.layoutWorkspace, System.ComponentModel.ISupportInitialize).EndInit()
        Me.layoutWorkspace.ResumeLayout(False)
        CType(Me.viewsTabs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.viewsTabs.ResumeLayout(False)
        Me.pageAccountCards.ResumeLayout(False)
        Me.pageForeignCurrency.ResumeLayout(False)
        Me.pageFixedAssets.ResumeLayout(False)
        Me.pagePayroll.ResumeLayout(False)
        Me.pageRooms.ResumeLayout(False)
        Me.pageHospital.ResumeLayout(False)
        Me.pageSystemStatus.ResumeLayout(False)
        Me.pageProjects.ResumeLayout(False)
        Me.pageBranches.ResumeLayout(False)
        Me.pageCommands.ResumeLayout(False)
        CType(Me.layoutRoot, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.layoutViews, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents layoutWorkspace As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents viewsTabs As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents pageAccountCards As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents pageForeignCurrency As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents pageFixedAssets As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents pagePayroll As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents pageRooms As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents pageHospital As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents pageSystemStatus As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents pageProjects As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents pageBranches As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents pageCommands As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents layoutRoot As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents layoutViews As DevExpress.XtraLayout.LayoutControlItem
End Class
