<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UcSilaWorkspaceRibbonSurface
    Inherits DevExpress.XtraEditors.XtraUserControl

    'UserControl overrides dispose to clean up the component list.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UcSilaWorkspaceRibbonSurface))
        Me.ribbonCommands = New DevExpress.XtraBars.Ribbon.RibbonControl()
        Me.barCommandTemplate = New DevExpress.XtraBars.BarButtonItem()
        Me.pageCommands = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.groupCommandTemplate = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.lblEmpty = New DevExpress.XtraEditors.LabelControl()
        Me.pnlRibbonSeparator = New Panel()
        CType(Me.ribbonCommands, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        ' 
        ' ribbonCommands
        ' 
        Me.ribbonCommands.AllowMinimizeRibbon = False
        Me.ribbonCommands.Dock = DockStyle.Top
        Me.ribbonCommands.DrawGroupCaptions = DevExpress.Utils.DefaultBoolean.True
        Me.ribbonCommands.ExpandCollapseItem.Id = 0
        Me.ribbonCommands.Font = New Font("Segoe UI", 9.0F)
        Me.ribbonCommands.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.ribbonCommands.ExpandCollapseItem, Me.barCommandTemplate})
        Me.ribbonCommands.Location = New Point(0, 0)
        Me.ribbonCommands.MaxItemId = 2
        Me.ribbonCommands.Name = "ribbonCommands"
        Me.ribbonCommands.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.pageCommands})
        Me.ribbonCommands.RightToLeft = RightToLeft.Yes
        Me.ribbonCommands.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonControlStyle.Office365
        Me.ribbonCommands.ShowApplicationButton = DevExpress.Utils.DefaultBoolean.False
        Me.ribbonCommands.ShowDisplayOptionsMenuButton = DevExpress.Utils.DefaultBoolean.False
        Me.ribbonCommands.ShowExpandCollapseButton = DevExpress.Utils.DefaultBoolean.False
        Me.ribbonCommands.ShowMoreCommandsButton = DevExpress.Utils.DefaultBoolean.False
        Me.ribbonCommands.ShowPageHeadersMode = DevExpress.XtraBars.Ribbon.ShowPageHeadersMode.Show
        Me.ribbonCommands.ShowToolbarCustomizeItem = False
        Me.ribbonCommands.Size = New Size(1100, 100)
        Me.ribbonCommands.Toolbar.ShowCustomizeItem = False
        Me.ribbonCommands.ToolbarLocation = DevExpress.XtraBars.Ribbon.RibbonQuickAccessToolbarLocation.Hidden
        ' 
        ' barCommandTemplate
        ' 
        Me.barCommandTemplate.Caption = "العمليات"
        Me.barCommandTemplate.Id = 1
        Me.barCommandTemplate.LargeWidth = 100
        Me.barCommandTemplate.Name = "barCommandTemplate"
        Me.barCommandTemplate.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        ' 
        ' pageCommands
        ' 
        Me.pageCommands.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.groupCommandTemplate})
        Me.pageCommands.ImageOptions.SvgImage = CType(resources.GetObject("pageCommands.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.pageCommands.ImageOptions.SvgImageSize = New Size(18, 18)
        Me.pageCommands.Name = "pageCommands"
        Me.pageCommands.Text = "العمليات"
        ' 
        ' groupCommandTemplate
        ' 
        Me.groupCommandTemplate.ItemLinks.Add(Me.barCommandTemplate)
        Me.groupCommandTemplate.Name = "groupCommandTemplate"
        Me.groupCommandTemplate.ShowCaptionButton = False
        Me.groupCommandTemplate.Text = "مجموعة الأوامر"
        ' 
        ' lblEmpty
        ' 
        Me.lblEmpty.Appearance.Font = New Font("Segoe UI", 10.0F)
        Me.lblEmpty.Appearance.Options.UseFont = True
        Me.lblEmpty.Appearance.Options.UseTextOptions = True
        Me.lblEmpty.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblEmpty.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblEmpty.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.lblEmpty.Dock = DockStyle.Fill
        Me.lblEmpty.Location = New Point(0, 0)
        Me.lblEmpty.Name = "lblEmpty"
        Me.lblEmpty.Size = New Size(1100, 101)
        Me.lblEmpty.TabIndex = 1
        Me.lblEmpty.Text = "لا توجد أوامر مطابقة"
        Me.lblEmpty.Visible = False
        '
        'pnlRibbonSeparator
        '
        Me.pnlRibbonSeparator.BackColor = Color.FromArgb(CByte(218), CByte(223), CByte(230))
        Me.pnlRibbonSeparator.Dock = DockStyle.Bottom
        Me.pnlRibbonSeparator.Location = New Point(0, 100)
        Me.pnlRibbonSeparator.Name = "pnlRibbonSeparator"
        Me.pnlRibbonSeparator.Size = New Size(1100, 1)
        Me.pnlRibbonSeparator.TabIndex = 2
        ' 
        ' UcSilaWorkspaceRibbonSurface
        ' 
        Me.Appearance.BackColor = Color.White
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.ribbonCommands)
        Me.Controls.Add(Me.lblEmpty)
        Me.Controls.Add(Me.pnlRibbonSeparator)
        Me.Name = "UcSilaWorkspaceRibbonSurface"
        Me.MinimumSize = New Size(0, 101)
        Me.RightToLeft = RightToLeft.Yes
        Me.Size = New Size(1100, 101)
        CType(Me.ribbonCommands, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents ribbonCommands As DevExpress.XtraBars.Ribbon.RibbonControl
    Friend WithEvents barCommandTemplate As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents pageCommands As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents groupCommandTemplate As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents lblEmpty As DevExpress.XtraEditors.LabelControl
    Friend WithEvents pnlRibbonSeparator As System.Windows.Forms.Panel
End Class
