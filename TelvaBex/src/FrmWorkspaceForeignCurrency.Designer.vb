Imports DevExpress.Utils.Svg
Imports DevExpress.XtraEditors
Imports DevExpress.XtraTab
Imports System
Imports System.ComponentModel
Imports System.IO
Imports System.Text

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmWorkspaceForeignCurrency
    Inherits XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As ComponentModel.ComponentResourceManager = New ComponentModel.ComponentResourceManager(GetType(FrmWorkspaceForeignCurrency))
        Me.workspaceRibbonSurface = New TelvaBex.UcSilaWorkspaceRibbonSurface()
        Me.moduleDashboard = New TelvaBex.UcVelratoWorkspaceApplicationDashboardV3()
        Me.viewTabs = New DevExpress.XtraTab.XtraTabControl()
        Me.pageMyWork = New DevExpress.XtraTab.XtraTabPage()
        Me.myWork = New TelvaBex.UcWorkspaceMyWork()
        Me.pageIndicators = New DevExpress.XtraTab.XtraTabPage()
        CType(Me.viewTabs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.viewTabs.SuspendLayout()
        Me.pageMyWork.SuspendLayout()
        Me.pageIndicators.SuspendLayout()
        Me.SuspendLayout()
        '
        'workspaceRibbonSurface
        '
        Me.workspaceRibbonSurface.Appearance.BackColor = System.Drawing.Color.White
        Me.workspaceRibbonSurface.Appearance.Options.UseBackColor = True
        Me.workspaceRibbonSurface.Dock = System.Windows.Forms.DockStyle.Top
        Me.workspaceRibbonSurface.Location = New System.Drawing.Point(0, 0)
        Me.workspaceRibbonSurface.Name = "workspaceRibbonSurface"
        Me.workspaceRibbonSurface.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.workspaceRibbonSurface.MinimumSize = New System.Drawing.Size(0, 101)
        Me.workspaceRibbonSurface.Size = New System.Drawing.Size(1280, 101)
        Me.workspaceRibbonSurface.TabIndex = 0
        '
        'moduleDashboard
        '
        Me.moduleDashboard.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(246, Byte), Integer), CType(CType(249, Byte), Integer))
        Me.moduleDashboard.Appearance.Options.UseBackColor = True
        Me.moduleDashboard.DeferViewCreation = True
        Me.moduleDashboard.Dock = System.Windows.Forms.DockStyle.Fill
        Me.moduleDashboard.Location = New System.Drawing.Point(0, 0)
        Me.moduleDashboard.Name = "moduleDashboard"
        Me.moduleDashboard.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.moduleDashboard.Size = New System.Drawing.Size(1280, 688)
        Me.moduleDashboard.TabIndex = 0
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
        'pageMyWork
        '
        Me.pageMyWork.Controls.Add(Me.myWork)
        Me.pageMyWork.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("TabMyWorkSvg"))))
        Me.pageMyWork.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.pageMyWork.Name = "pageMyWork"
        Me.pageMyWork.Size = New System.Drawing.Size(1280, 688)
        Me.pageMyWork.Text = "عملي"
        '
        'myWork
        '
        Me.myWork.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(246, Byte), Integer), CType(CType(249, Byte), Integer))
        Me.myWork.Appearance.Options.UseBackColor = True
        Me.myWork.Dock = System.Windows.Forms.DockStyle.Fill
        Me.myWork.Location = New System.Drawing.Point(0, 0)
        Me.myWork.Name = "myWork"
        Me.myWork.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.myWork.Size = New System.Drawing.Size(1280, 688)
        Me.myWork.TabIndex = 0
        '
        'pageIndicators
        '
        Me.pageIndicators.Controls.Add(Me.moduleDashboard)
        Me.pageIndicators.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("TabDashboardSvg"))))
        Me.pageIndicators.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.pageIndicators.Name = "pageIndicators"
        Me.pageIndicators.PageVisible = False
        Me.pageIndicators.Size = New System.Drawing.Size(1280, 688)
        Me.pageIndicators.Text = "المؤشرات"
        '
        'FrmWorkspaceForeignCurrency
        '
        Me.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(246, Byte), Integer), CType(CType(249, Byte), Integer))
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1280, 820)
        Me.Controls.Add(Me.viewTabs)
        Me.Controls.Add(Me.workspaceRibbonSurface)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.KeyPreview = True
        Me.MinimumSize = New System.Drawing.Size(900, 560)
        Me.Name = "FrmWorkspaceForeignCurrency"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "إدارة العملات الأجنبية"
        Me.pageMyWork.ResumeLayout(False)
        Me.pageIndicators.ResumeLayout(False)
        CType(Me.viewTabs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.viewTabs.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents workspaceRibbonSurface As UcSilaWorkspaceRibbonSurface
    Friend WithEvents moduleDashboard As UcVelratoWorkspaceApplicationDashboardV3
    Friend WithEvents viewTabs As XtraTabControl
    Friend WithEvents pageMyWork As XtraTabPage
    Friend WithEvents myWork As UcWorkspaceMyWork
    Friend WithEvents pageIndicators As XtraTabPage
End Class
