<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmFiscalYearClosingHelp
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
        Dim resources = New System.ComponentModel.ComponentResourceManager(GetType(FrmFiscalYearClosingHelp))
        Me.SidePanelTop = New DevExpress.XtraEditors.SidePanel()
        Me.GroupTitle = New DevExpress.XtraEditors.GroupControl()
        Me.LblTitle = New DevExpress.XtraEditors.LabelControl()
        Me.TabsHelp = New DevExpress.XtraTab.XtraTabControl()
        Me.PageWorkflow = New DevExpress.XtraTab.XtraTabPage()
        Me.MemoWorkflow = New DevExpress.XtraEditors.MemoEdit()
        Me.PageActions = New DevExpress.XtraTab.XtraTabPage()
        Me.MemoActions = New DevExpress.XtraEditors.MemoEdit()
        Me.PageOpening = New DevExpress.XtraTab.XtraTabPage()
        Me.MemoOpening = New DevExpress.XtraEditors.MemoEdit()
        Me.PageWarnings = New DevExpress.XtraTab.XtraTabPage()
        Me.MemoWarnings = New DevExpress.XtraEditors.MemoEdit()
        Me.PageArchive = New DevExpress.XtraTab.XtraTabPage()
        Me.MemoArchive = New DevExpress.XtraEditors.MemoEdit()
        Me.PanelActions = New DevExpress.XtraEditors.PanelControl()
        Me.SidePanelTop.SuspendLayout()
        CType(Me.GroupTitle, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupTitle.SuspendLayout()
        CType(Me.TabsHelp, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabsHelp.SuspendLayout()
        Me.PageWorkflow.SuspendLayout()
        CType(Me.MemoWorkflow.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PageActions.SuspendLayout()
        CType(Me.MemoActions.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PageOpening.SuspendLayout()
        CType(Me.MemoOpening.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PageWarnings.SuspendLayout()
        CType(Me.MemoWarnings.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PageArchive.SuspendLayout()
        CType(Me.MemoArchive.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelActions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelActions.SuspendLayout()
        Me.SuspendLayout()
        '
        'SidePanelTop
        '
        Me.SidePanelTop.Controls.Add(Me.GroupTitle)
        Me.SidePanelTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.SidePanelTop.Location = New System.Drawing.Point(0, 0)
        Me.SidePanelTop.Name = "SidePanelTop"
        Me.SidePanelTop.Size = New System.Drawing.Size(820, 68)
        Me.SidePanelTop.TabIndex = 0
        '
        'GroupTitle
        '
        Me.GroupTitle.Controls.Add(Me.LblTitle)
        Me.GroupTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupTitle.Location = New System.Drawing.Point(0, 0)
        Me.GroupTitle.Name = "GroupTitle"
        Me.GroupTitle.Size = New System.Drawing.Size(820, 67)
        Me.GroupTitle.TabIndex = 0
        Me.GroupTitle.Text = "دليل إقفال وترحيل السنة"
        '
        'LblTitle
        '
        Me.LblTitle.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.LblTitle.Appearance.Options.UseFont = True
        Me.LblTitle.Appearance.Options.UseTextOptions = True
        Me.LblTitle.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblTitle.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblTitle.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LblTitle.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblTitle.Name = "LblTitle"
        Me.LblTitle.Padding = New System.Windows.Forms.Padding(10)
        Me.LblTitle.Text = "شرح خطوات المعالج وما ينتج عن كل اختيار"
        '
        'TabsHelp
        '
        Me.TabsHelp.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabsHelp.Name = "TabsHelp"
        Me.TabsHelp.SelectedTabPage = Me.PageWorkflow
        Me.TabsHelp.Location = New System.Drawing.Point(0, 68)
        Me.TabsHelp.Size = New System.Drawing.Size(820, 367)
        Me.TabsHelp.TabIndex = 1
        Me.TabsHelp.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.PageWorkflow, Me.PageActions, Me.PageOpening, Me.PageWarnings, Me.PageArchive})
        Me.ConfigureHelpPage(Me.PageWorkflow, Me.MemoWorkflow, "1- اختيار العملية", "TabWorkflowSvg", resources)
        Me.ConfigureHelpPage(Me.PageActions, Me.MemoActions, "2- بيانات السنة", "TabYearDataSvg", resources)
        Me.ConfigureHelpPage(Me.PageOpening, Me.MemoOpening, "3- إثبات الأرصدة", "TabBalancesSvg", resources)
        Me.ConfigureHelpPage(Me.PageWarnings, Me.MemoWarnings, "4- الفحص والتنفيذ", "TabCheckRunSvg", resources)
        Me.ConfigureHelpPage(Me.PageArchive, Me.MemoArchive, "عمليات متقدمة", "TabAdvancedSvg", resources)
        '
        'PanelActions
        '
        Me.PanelActions.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelActions.Name = "PanelActions"
        Me.PanelActions.Location = New System.Drawing.Point(0, 435)
        Me.PanelActions.MaximumSize = New System.Drawing.Size(0, 45)
        Me.PanelActions.MinimumSize = New System.Drawing.Size(0, 45)
        Me.PanelActions.Size = New System.Drawing.Size(820, 45)
        Me.PanelActions.TabIndex = 2
        '
        'FrmFiscalYearClosingHelp
        '
        Me.Appearance.Options.UseFont = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(820, 480)
        Me.Controls.Add(Me.TabsHelp)
        Me.Controls.Add(Me.PanelActions)
        Me.Controls.Add(Me.SidePanelTop)
        Me.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.IconOptions.Image = Global.TelvaBex.My.Resources.Resources.OS_png
        Me.MinimumSize = New System.Drawing.Size(760, 440)
        Me.Name = "FrmFiscalYearClosingHelp"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "معلومات إقفال وترحيل السنة"
        Me.SidePanelTop.ResumeLayout(False)
        CType(Me.GroupTitle, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupTitle.ResumeLayout(False)
        CType(Me.TabsHelp, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabsHelp.ResumeLayout(False)
        Me.PageWorkflow.ResumeLayout(False)
        CType(Me.MemoWorkflow.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PageActions.ResumeLayout(False)
        CType(Me.MemoActions.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PageOpening.ResumeLayout(False)
        CType(Me.MemoOpening.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PageWarnings.ResumeLayout(False)
        CType(Me.MemoWarnings.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PageArchive.ResumeLayout(False)
        CType(Me.MemoArchive.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelActions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelActions.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents SidePanelTop As DevExpress.XtraEditors.SidePanel
    Friend WithEvents GroupTitle As DevExpress.XtraEditors.GroupControl
    Friend WithEvents LblTitle As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TabsHelp As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents PageWorkflow As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents MemoWorkflow As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents PageActions As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents MemoActions As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents PageOpening As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents MemoOpening As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents PageWarnings As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents MemoWarnings As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents PageArchive As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents MemoArchive As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents PanelActions As DevExpress.XtraEditors.PanelControl
End Class
