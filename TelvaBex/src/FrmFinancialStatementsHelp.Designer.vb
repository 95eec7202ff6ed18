<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmFinancialStatementsHelp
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmFinancialStatementsHelp))
        Me.SidePanelTop = New DevExpress.XtraEditors.SidePanel()
        Me.GroupTitle = New DevExpress.XtraEditors.GroupControl()
        Me.LblTitle = New DevExpress.XtraEditors.LabelControl()
        Me.TabsHelp = New DevExpress.XtraTab.XtraTabControl()
        Me.PageWorkflow = New DevExpress.XtraTab.XtraTabPage()
        Me.MemoWorkflow = New DevExpress.XtraEditors.MemoEdit()
        Me.PagePosition = New DevExpress.XtraTab.XtraTabPage()
        Me.MemoPosition = New DevExpress.XtraEditors.MemoEdit()
        Me.PagePerformance = New DevExpress.XtraTab.XtraTabPage()
        Me.MemoPerformance = New DevExpress.XtraEditors.MemoEdit()
        Me.PageEquity = New DevExpress.XtraTab.XtraTabPage()
        Me.MemoEquity = New DevExpress.XtraEditors.MemoEdit()
        Me.PageCashFlow = New DevExpress.XtraTab.XtraTabPage()
        Me.MemoCashFlow = New DevExpress.XtraEditors.MemoEdit()
        Me.PageNotes = New DevExpress.XtraTab.XtraTabPage()
        Me.MemoNotes = New DevExpress.XtraEditors.MemoEdit()
        Me.PageDiagnostics = New DevExpress.XtraTab.XtraTabPage()
        Me.MemoDiagnostics = New DevExpress.XtraEditors.MemoEdit()
        Me.PanelActions = New DevExpress.XtraEditors.PanelControl()
        Me.SidePanelTop.SuspendLayout()
        CType(Me.GroupTitle, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupTitle.SuspendLayout()
        CType(Me.TabsHelp, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabsHelp.SuspendLayout()
        Me.PageWorkflow.SuspendLayout()
        CType(Me.MemoWorkflow.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PagePosition.SuspendLayout()
        CType(Me.MemoPosition.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PagePerformance.SuspendLayout()
        CType(Me.MemoPerformance.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PageEquity.SuspendLayout()
        CType(Me.MemoEquity.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PageCashFlow.SuspendLayout()
        CType(Me.MemoCashFlow.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PageNotes.SuspendLayout()
        CType(Me.MemoNotes.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PageDiagnostics.SuspendLayout()
        CType(Me.MemoDiagnostics.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelActions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelActions.SuspendLayout()
        Me.SuspendLayout()
        '
        'SidePanelTop
        '
        Me.SidePanelTop.BorderThickness = 0
        Me.SidePanelTop.Controls.Add(Me.GroupTitle)
        Me.SidePanelTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.SidePanelTop.Location = New System.Drawing.Point(0, 0)
        Me.SidePanelTop.Name = "SidePanelTop"
        Me.SidePanelTop.Size = New System.Drawing.Size(984, 68)
        '
        'GroupTitle
        '
        Me.GroupTitle.Controls.Add(Me.LblTitle)
        Me.GroupTitle.Dock = System.Windows.Forms.DockStyle.Right
        Me.GroupTitle.Location = New System.Drawing.Point(364, 0)
        Me.GroupTitle.Name = "GroupTitle"
        Me.GroupTitle.Size = New System.Drawing.Size(620, 68)
        Me.GroupTitle.Text = "دليل القوائم المالية"
        '
        'LblTitle
        '
        Me.LblTitle.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.LblTitle.Appearance.Options.UseFont = True
        Me.LblTitle.Appearance.Options.UseTextOptions = True
        Me.LblTitle.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblTitle.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblTitle.Name = "LblTitle"
        Me.LblTitle.Text = "شرح القوائم، ترتيب التجهيز، الصلاحيات، الأدوات والمطابقات"
        '
        'TabsHelp
        '
        Me.TabsHelp.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabsHelp.Location = New System.Drawing.Point(0, 68)
        Me.TabsHelp.Name = "TabsHelp"
        Me.TabsHelp.SelectedTabPage = Me.PageWorkflow
        Me.TabsHelp.Size = New System.Drawing.Size(984, 548)
        Me.TabsHelp.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.PageWorkflow, Me.PagePosition, Me.PagePerformance, Me.PageEquity, Me.PageCashFlow, Me.PageNotes, Me.PageDiagnostics})
        '
        'PageWorkflow
        '
        ConfigureHelpPage(Me.PageWorkflow, Me.MemoWorkflow, "ترتيب العمل والأدوات", "TabWorkflowSvg", resources)
        '
        'PagePosition
        '
        ConfigureHelpPage(Me.PagePosition, Me.MemoPosition, "المركز المالي", "TabPositionSvg", resources)
        '
        'PagePerformance
        '
        ConfigureHelpPage(Me.PagePerformance, Me.MemoPerformance, "الربح أو الخسارة والدخل الشامل", "TabPerformanceSvg", resources)
        '
        'PageEquity
        '
        ConfigureHelpPage(Me.PageEquity, Me.MemoEquity, "التغيرات في حقوق الملكية", "TabEquitySvg", resources)
        '
        'PageCashFlow
        '
        ConfigureHelpPage(Me.PageCashFlow, Me.MemoCashFlow, "التدفقات النقدية", "TabCashFlowSvg", resources)
        '
        'PageNotes
        '
        ConfigureHelpPage(Me.PageNotes, Me.MemoNotes, "الإيضاحات والسياسات", "TabNotesSvg", resources)
        '
        'PageDiagnostics
        '
        ConfigureHelpPage(Me.PageDiagnostics, Me.MemoDiagnostics, "التشخيصات والمطابقات", "TabDiagnosticsSvg", resources)
        '
        'PanelActions
        '
        Me.PanelActions.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelActions.Location = New System.Drawing.Point(0, 616)
        Me.PanelActions.Name = "PanelActions"
        Me.PanelActions.Size = New System.Drawing.Size(984, 45)
        '
        'FrmFinancialStatementsHelp
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(984, 661)
        Me.Controls.Add(Me.TabsHelp)
        Me.Controls.Add(Me.PanelActions)
        Me.Controls.Add(Me.SidePanelTop)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Name = "FrmFinancialStatementsHelp"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "معلومات القوائم المالية"
        Me.SidePanelTop.ResumeLayout(False)
        CType(Me.GroupTitle, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupTitle.ResumeLayout(False)
        CType(Me.TabsHelp, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabsHelp.ResumeLayout(False)
        Me.PageWorkflow.ResumeLayout(False)
        CType(Me.MemoWorkflow.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PagePosition.ResumeLayout(False)
        CType(Me.MemoPosition.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PagePerformance.ResumeLayout(False)
        CType(Me.MemoPerformance.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PageEquity.ResumeLayout(False)
        CType(Me.MemoEquity.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PageCashFlow.ResumeLayout(False)
        CType(Me.MemoCashFlow.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PageNotes.ResumeLayout(False)
        CType(Me.MemoNotes.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PageDiagnostics.ResumeLayout(False)
        CType(Me.MemoDiagnostics.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelActions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelActions.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents SidePanelTop As DevExpress.XtraEditors.SidePanel
    Friend WithEvents GroupTitle As DevExpress.XtraEditors.GroupControl
    Friend WithEvents LblTitle As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TabsHelp As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents PageWorkflow As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents PagePosition As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents PagePerformance As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents PageEquity As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents PageCashFlow As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents PageNotes As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents PageDiagnostics As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents MemoWorkflow As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents MemoPosition As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents MemoPerformance As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents MemoEquity As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents MemoCashFlow As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents MemoNotes As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents MemoDiagnostics As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents PanelActions As DevExpress.XtraEditors.PanelControl
End Class
