<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmWorkspaceModuleHub
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmWorkspaceModuleHub))
        workspaceRibbonSurface = New UcSilaWorkspaceRibbonSurface()
        moduleDashboard = New UcVelratoWorkspaceApplicationDashboardV3()
        viewTabs = New DevExpress.XtraTab.XtraTabControl()
        pageMyWork = New DevExpress.XtraTab.XtraTabPage()
        myWork = New UcWorkspaceMyWork()
        pageIndicators = New DevExpress.XtraTab.XtraTabPage()
        CType(viewTabs, System.ComponentModel.ISupportInitialize).BeginInit()
        viewTabs.SuspendLayout()
        pageMyWork.SuspendLayout()
        pageIndicators.SuspendLayout()
        SuspendLayout()
        ' 
        ' workspaceRibbonSurface
        ' 
        workspaceRibbonSurface.Appearance.BackColor = Color.White
        workspaceRibbonSurface.Appearance.Options.UseBackColor = True
        workspaceRibbonSurface.Dock = DockStyle.Top
        workspaceRibbonSurface.Location = New Point(0, 0)
        workspaceRibbonSurface.Name = "workspaceRibbonSurface"
        workspaceRibbonSurface.RightToLeft = RightToLeft.Yes
        workspaceRibbonSurface.MinimumSize = New Size(0, 101)
        workspaceRibbonSurface.Size = New Size(1180, 101)
        workspaceRibbonSurface.TabIndex = 0
        ' 
        ' moduleDashboard
        ' 
        moduleDashboard.Appearance.BackColor = Color.FromArgb(CByte(244), CByte(246), CByte(249))
        moduleDashboard.Appearance.Options.UseBackColor = True
        moduleDashboard.DeferViewCreation = True
        moduleDashboard.Dock = DockStyle.Fill
        moduleDashboard.Location = New Point(0, 0)
        moduleDashboard.Name = "moduleDashboard"
        moduleDashboard.RightToLeft = RightToLeft.Yes
        moduleDashboard.Size = New Size(1180, 588)
        moduleDashboard.TabIndex = 0
        ' 
        ' myWork
        ' 
        myWork.Appearance.BackColor = Color.FromArgb(CByte(244), CByte(246), CByte(249))
        myWork.Appearance.Options.UseBackColor = True
        myWork.Dock = DockStyle.Fill
        myWork.Location = New Point(0, 0)
        myWork.Name = "myWork"
        myWork.RightToLeft = RightToLeft.Yes
        myWork.Size = New Size(1180, 588)
        myWork.TabIndex = 0
        ' 
        ' pageMyWork
        ' 
        pageMyWork.Controls.Add(myWork)
        pageMyWork.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("TabMyWorkSvg"))))
        pageMyWork.ImageOptions.SvgImageSize = New Size(18, 18)
        pageMyWork.Name = "pageMyWork"
        pageMyWork.Size = New Size(1180, 588)
        pageMyWork.Text = "عملي"
        ' 
        ' pageIndicators
        ' 
        pageIndicators.Controls.Add(moduleDashboard)
        pageIndicators.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("TabDashboardSvg"))))
        pageIndicators.ImageOptions.SvgImageSize = New Size(18, 18)
        pageIndicators.Name = "pageIndicators"
        pageIndicators.PageVisible = False
        pageIndicators.Size = New Size(1180, 588)
        pageIndicators.Text = "المؤشرات"
        ' 
        ' viewTabs
        ' 
        viewTabs.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        viewTabs.BorderStylePage = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        viewTabs.Dock = DockStyle.Fill
        viewTabs.Location = New Point(0, 101)
        viewTabs.Name = "viewTabs"
        viewTabs.RightToLeft = RightToLeft.Yes
        viewTabs.SelectedTabPage = pageMyWork
        viewTabs.ShowTabHeader = DevExpress.Utils.DefaultBoolean.[True]
        viewTabs.Size = New Size(1180, 619)
        viewTabs.TabIndex = 2
        viewTabs.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {pageMyWork, pageIndicators})
        ' 
        ' FrmWorkspaceModuleHub
        ' 
        Appearance.BackColor = Color.FromArgb(CByte(244), CByte(246), CByte(249))
        Appearance.Options.UseBackColor = True
        AutoScaleDimensions = New SizeF(7F, 16F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(1180, 720)
        Controls.Add(viewTabs)
        Controls.Add(workspaceRibbonSurface)
        FormBorderStyle = FormBorderStyle.None
        KeyPreview = True
        MinimumSize = New Size(820, 520)
        Name = "FrmWorkspaceModuleHub"
        RightToLeft = RightToLeft.Yes
        RightToLeftLayout = True
        ShowInTaskbar = False
        StartPosition = FormStartPosition.Manual
        Text = "الموديول"
        pageMyWork.ResumeLayout(False)
        pageIndicators.ResumeLayout(False)
        CType(viewTabs, System.ComponentModel.ISupportInitialize).EndInit()
        viewTabs.ResumeLayout(False)
        ResumeLayout(False)
    End Sub

    Friend WithEvents workspaceRibbonSurface As UcSilaWorkspaceRibbonSurface
    Friend WithEvents moduleDashboard As UcVelratoWorkspaceApplicationDashboardV3
    Friend WithEvents viewTabs As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents pageMyWork As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents myWork As UcWorkspaceMyWork
    Friend WithEvents pageIndicators As DevExpress.XtraTab.XtraTabPage
End Class
