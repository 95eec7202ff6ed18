<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UcWorkspaceBranchesDashboard
    Inherits TelvaBex.UcWorkspaceModuleDashboard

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
        Me.pnlAnalysisDimension = New DevExpress.XtraEditors.PanelControl()
        Me.flowAnalysisDimension = New System.Windows.Forms.FlowLayoutPanel()
        Me.btnAnalysisProfit = New DevExpress.XtraEditors.CheckButton()
        Me.btnAnalysisRevenue = New DevExpress.XtraEditors.CheckButton()
        Me.btnAnalysisShare = New DevExpress.XtraEditors.CheckButton()
        Me.btnAnalysisDocuments = New DevExpress.XtraEditors.CheckButton()
        CType(Me.pnlAnalysisDimension, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlAnalysisDimension.SuspendLayout()
        Me.flowAnalysisDimension.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlAnalysisDimension
        '
        Me.pnlAnalysisDimension.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlAnalysisDimension.Controls.Add(Me.flowAnalysisDimension)
        Me.pnlAnalysisDimension.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlAnalysisDimension.Location = New System.Drawing.Point(10, 42)
        Me.pnlAnalysisDimension.Name = "pnlAnalysisDimension"
        Me.pnlAnalysisDimension.Size = New System.Drawing.Size(700, 36)
        Me.pnlAnalysisDimension.TabIndex = 1
        '
        'flowAnalysisDimension
        '
        Me.flowAnalysisDimension.Controls.Add(Me.btnAnalysisProfit)
        Me.flowAnalysisDimension.Controls.Add(Me.btnAnalysisRevenue)
        Me.flowAnalysisDimension.Controls.Add(Me.btnAnalysisShare)
        Me.flowAnalysisDimension.Controls.Add(Me.btnAnalysisDocuments)
        Me.flowAnalysisDimension.Dock = System.Windows.Forms.DockStyle.Fill
        Me.flowAnalysisDimension.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.flowAnalysisDimension.Location = New System.Drawing.Point(0, 0)
        Me.flowAnalysisDimension.Name = "flowAnalysisDimension"
        Me.flowAnalysisDimension.Padding = New System.Windows.Forms.Padding(0, 2, 0, 0)
        Me.flowAnalysisDimension.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.flowAnalysisDimension.Size = New System.Drawing.Size(700, 36)
        Me.flowAnalysisDimension.TabIndex = 0
        Me.flowAnalysisDimension.WrapContents = False
        '
        'btnAnalysisProfit
        '
        Me.btnAnalysisProfit.AllowAllUnchecked = False
        Me.btnAnalysisProfit.Checked = True
        Me.btnAnalysisProfit.GroupIndex = 1
        Me.btnAnalysisProfit.Location = New System.Drawing.Point(579, 5)
        Me.btnAnalysisProfit.Name = "btnAnalysisProfit"
        Me.btnAnalysisProfit.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btnAnalysisProfit.Size = New System.Drawing.Size(118, 28)
        Me.btnAnalysisProfit.TabIndex = 0
        Me.btnAnalysisProfit.Text = "صافي الربح"
        '
        'btnAnalysisRevenue
        '
        Me.btnAnalysisRevenue.AllowAllUnchecked = False
        Me.btnAnalysisRevenue.GroupIndex = 1
        Me.btnAnalysisRevenue.Location = New System.Drawing.Point(455, 5)
        Me.btnAnalysisRevenue.Name = "btnAnalysisRevenue"
        Me.btnAnalysisRevenue.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btnAnalysisRevenue.Size = New System.Drawing.Size(118, 28)
        Me.btnAnalysisRevenue.TabIndex = 1
        Me.btnAnalysisRevenue.Text = "الإيرادات"
        '
        'btnAnalysisShare
        '
        Me.btnAnalysisShare.AllowAllUnchecked = False
        Me.btnAnalysisShare.GroupIndex = 1
        Me.btnAnalysisShare.Location = New System.Drawing.Point(331, 5)
        Me.btnAnalysisShare.Name = "btnAnalysisShare"
        Me.btnAnalysisShare.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btnAnalysisShare.Size = New System.Drawing.Size(118, 28)
        Me.btnAnalysisShare.TabIndex = 2
        Me.btnAnalysisShare.Text = "حصة الإيرادات"
        '
        'btnAnalysisDocuments
        '
        Me.btnAnalysisDocuments.AllowAllUnchecked = False
        Me.btnAnalysisDocuments.GroupIndex = 1
        Me.btnAnalysisDocuments.Location = New System.Drawing.Point(207, 5)
        Me.btnAnalysisDocuments.Name = "btnAnalysisDocuments"
        Me.btnAnalysisDocuments.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btnAnalysisDocuments.Size = New System.Drawing.Size(118, 28)
        Me.btnAnalysisDocuments.TabIndex = 3
        Me.btnAnalysisDocuments.Text = "المستندات"
        '
        'pnlChart
        '
        Me.pnlChart.Controls.Add(Me.pnlAnalysisDimension)
        Me.pnlChart.Controls.SetChildIndex(Me.chartSummary, 0)
        Me.pnlChart.Controls.SetChildIndex(Me.pnlAnalysisDimension, 1)
        Me.pnlChart.Controls.SetChildIndex(Me.lblChartTitle, 2)
        '
        'chartSummary
        '
        Me.chartSummary.Location = New System.Drawing.Point(10, 78)
        Me.chartSummary.Size = New System.Drawing.Size(700, 162)
        CType(Me.chartSummary.Diagram, DevExpress.XtraCharts.XYDiagram).Rotated = True
        '
        'pnlMetric1
        '
        Me.pnlMetric1.AccentColor = System.Drawing.Color.FromArgb(CType(CType(51, Byte), Integer), CType(CType(65, Byte), Integer), CType(CType(85, Byte), Integer))
        '
        'pnlMetric2
        '
        Me.pnlMetric2.AccentColor = System.Drawing.Color.FromArgb(CType(CType(5, Byte), Integer), CType(CType(150, Byte), Integer), CType(CType(105, Byte), Integer))
        '
        'pnlMetric3
        '
        Me.pnlMetric3.AccentColor = System.Drawing.Color.FromArgb(CType(CType(37, Byte), Integer), CType(CType(99, Byte), Integer), CType(CType(235, Byte), Integer))
        '
        'pnlMetric4
        '
        Me.pnlMetric4.AccentColor = System.Drawing.Color.FromArgb(CType(CType(14, Byte), Integer), CType(CType(116, Byte), Integer), CType(CType(144, Byte), Integer))
        '
        'pnlMetric5
        '
        Me.pnlMetric5.AccentColor = System.Drawing.Color.FromArgb(CType(CType(217, Byte), Integer), CType(CType(119, Byte), Integer), CType(CType(6, Byte), Integer))
        '
        'pnlMetric6
        '
        Me.pnlMetric6.AccentColor = System.Drawing.Color.FromArgb(CType(CType(220, Byte), Integer), CType(CType(38, Byte), Integer), CType(CType(38, Byte), Integer))
        '
        'pnlMetric1
        '
        Me.pnlMetric1.Caption = "الفروع"
        '
        'pnlMetric2
        '
        Me.pnlMetric2.Caption = "صافي الإيرادات"
        '
        'pnlMetric3
        '
        Me.pnlMetric3.Caption = "صافي الربح"
        '
        'pnlMetric4
        '
        Me.pnlMetric4.Caption = "الفرع الأعلى ربحًا"
        '
        'pnlMetric5
        '
        Me.pnlMetric5.Caption = "حركات بين الفروع"
        '
        'pnlMetric6
        '
        Me.pnlMetric6.Caption = "فروق مطابقة الجاري"
        '
        'lblChartTitle
        '
        Me.lblChartTitle.Text = "صافي الربح لكل فرع"
        '
        'lblAlertsTitle
        '
        Me.lblAlertsTitle.Text = "تنبيهات الفروع"
        '
        'lblDetailsTitle
        '
        Me.lblDetailsTitle.Text = "مقارنة الفروع في الفترة"
        '
        'colDetail01
        '
        Me.colDetail01.FieldName = "الفرع"
        Me.colDetail01.Caption = "الفرع"
        '
        'colDetail02
        '
        Me.colDetail02.FieldName = "المستندات"
        Me.colDetail02.Caption = "المستندات"
        '
        'colDetail03
        '
        Me.colDetail03.FieldName = "صافي الإيرادات"
        Me.colDetail03.Caption = "صافي الإيرادات"
        '
        'colDetail04
        '
        Me.colDetail04.FieldName = "التكلفة"
        Me.colDetail04.Caption = "التكلفة"
        '
        'colDetail05
        '
        Me.colDetail05.FieldName = "المصروفات"
        Me.colDetail05.Caption = "المصروفات"
        '
        'colDetail06
        '
        Me.colDetail06.FieldName = "صافي الربح"
        Me.colDetail06.Caption = "صافي الربح"
        '
        'colDetail07
        '
        Me.colDetail07.FieldName = "الهامش %"
        Me.colDetail07.Caption = "الهامش %"
        '
        'colDetail08
        '
        Me.colDetail08.FieldName = "المقبوضات"
        Me.colDetail08.Caption = "المقبوضات"
        '
        'colDetail09
        '
        Me.colDetail09.FieldName = "حصة الإيرادات %"
        Me.colDetail09.Caption = "حصة الإيرادات %"
        '
        'colDetail10
        '
        Me.colDetail10.FieldName = "حصة الربح %"
        Me.colDetail10.Caption = "حصة الربح %"
        '
        'colDetail11
        '
        Me.colDetail11.FieldName = "الترتيب"
        Me.colDetail11.Caption = "الترتيب"
        '
        'colDetail12
        '
        Me.colDetail12.FieldName = "آخر مستند"
        Me.colDetail12.Caption = "آخر مستند"
        '
        'UcWorkspaceBranchesDashboard
        '
        Me.DashboardViewKind = TelvaBex.SilaWorkspaceDashboardViewKind.Branches
        Me.MetricSlotKeys = "BranchCount;NetRevenue;NetProfit;TopBranch;InterBranchDocs;Recon" &
    "cileDifferences"
        Me.Name = "UcWorkspaceBranchesDashboard"
        Me.Size = New System.Drawing.Size(1180, 620)
        CType(Me.pnlAnalysisDimension, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlAnalysisDimension.ResumeLayout(False)
        Me.flowAnalysisDimension.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents pnlAnalysisDimension As DevExpress.XtraEditors.PanelControl
    Friend WithEvents flowAnalysisDimension As FlowLayoutPanel
    Friend WithEvents btnAnalysisProfit As DevExpress.XtraEditors.CheckButton
    Friend WithEvents btnAnalysisRevenue As DevExpress.XtraEditors.CheckButton
    Friend WithEvents btnAnalysisShare As DevExpress.XtraEditors.CheckButton
    Friend WithEvents btnAnalysisDocuments As DevExpress.XtraEditors.CheckButton
End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UcWorkspacePayrollDashboard
    Inherits TelvaBex.UcWorkspaceModuleDashboard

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
        Me.SuspendLayout()
        '
        'chartSummary
        '
        CType(Me.chartSummary.Series(0), DevExpress.XtraCharts.SeriesBase).View = New DevExpress.XtraCharts.LineSeriesView()
        CType(CType(Me.chartSummary.Series(0), DevExpress.XtraCharts.SeriesBase).View, DevExpress.XtraCharts.LineSeriesView).LineStyle.Thickness = 2
        '
        'pnlMetric1
        '
        Me.pnlMetric1.AccentColor = System.Drawing.Color.FromArgb(CType(CType(37, Byte), Integer), CType(CType(99, Byte), Integer), CType(CType(235, Byte), Integer))
        '
        'pnlMetric2
        '
        Me.pnlMetric2.AccentColor = System.Drawing.Color.FromArgb(CType(CType(14, Byte), Integer), CType(CType(116, Byte), Integer), CType(CType(144, Byte), Integer))
        '
        'pnlMetric3
        '
        Me.pnlMetric3.AccentColor = System.Drawing.Color.FromArgb(CType(CType(5, Byte), Integer), CType(CType(150, Byte), Integer), CType(CType(105, Byte), Integer))
        '
        'pnlMetric4
        '
        Me.pnlMetric4.AccentColor = System.Drawing.Color.FromArgb(CType(CType(220, Byte), Integer), CType(CType(38, Byte), Integer), CType(CType(38, Byte), Integer))
        '
        'pnlMetric5
        '
        Me.pnlMetric5.AccentColor = System.Drawing.Color.FromArgb(CType(CType(124, Byte), Integer), CType(CType(58, Byte), Integer), CType(CType(237, Byte), Integer))
        '
        'pnlMetric6
        '
        Me.pnlMetric6.AccentColor = System.Drawing.Color.FromArgb(CType(CType(217, Byte), Integer), CType(CType(119, Byte), Integer), CType(CType(6, Byte), Integer))
        '
        'pnlMetric1
        '
        Me.pnlMetric1.Caption = "الموظفون في آخر كشف"
        '
        'pnlMetric2
        '
        Me.pnlMetric2.Caption = "الأساسي"
        '
        'pnlMetric3
        '
        Me.pnlMetric3.Caption = "الإضافات"
        '
        'pnlMetric4
        '
        Me.pnlMetric4.Caption = "الاستقطاعات"
        '
        'pnlMetric5
        '
        Me.pnlMetric5.Caption = "الصافي"
        '
        'pnlMetric6
        '
        Me.pnlMetric6.Caption = "المشكلات"
        '
        'lblChartTitle
        '
        Me.lblChartTitle.Text = "اتجاه صافي كشوف المرتبات"
        '
        'lblAlertsTitle
        '
        Me.lblAlertsTitle.Text = "مشكلات تحتاج مراجعة"
        '
        'lblDetailsTitle
        '
        Me.lblDetailsTitle.Text = "سجل كشوف المرتبات"
        '
        'colDetail01
        '
        Me.colDetail01.FieldName = "رقم الكشف"
        Me.colDetail01.Caption = "رقم الكشف"
        '
        'colDetail02
        '
        Me.colDetail02.FieldName = "من"
        Me.colDetail02.Caption = "من"
        '
        'colDetail03
        '
        Me.colDetail03.FieldName = "إلى"
        Me.colDetail03.Caption = "إلى"
        '
        'colDetail04
        '
        Me.colDetail04.FieldName = "المجموعة"
        Me.colDetail04.Caption = "المجموعة"
        '
        'colDetail05
        '
        Me.colDetail05.FieldName = "الموظفون"
        Me.colDetail05.Caption = "الموظفون"
        '
        'colDetail06
        '
        Me.colDetail06.FieldName = "الأساسي"
        Me.colDetail06.Caption = "الأساسي"
        '
        'colDetail07
        '
        Me.colDetail07.FieldName = "الإضافات"
        Me.colDetail07.Caption = "الإضافات"
        '
        'colDetail08
        '
        Me.colDetail08.FieldName = "الاستقطاعات"
        Me.colDetail08.Caption = "الاستقطاعات"
        '
        'colDetail09
        '
        Me.colDetail09.FieldName = "الصافي"
        Me.colDetail09.Caption = "الصافي"
        '
        'colDetail10
        '
        Me.colDetail10.FieldName = "المشكلات"
        Me.colDetail10.Caption = "المشكلات"
        '
        'colDetail11
        '
        Me.colDetail11.FieldName = "الحالة"
        Me.colDetail11.Caption = "الحالة"
        '
        'colDetail12
        '
        Me.colDetail12.Visible = False
        '
        'UcWorkspacePayrollDashboard
        '
        Me.DashboardViewKind = TelvaBex.SilaWorkspaceDashboardViewKind.Payroll
        Me.MetricSlotKeys = "EmployeeCount;BaseSalary;Increase;Deduction;Net;Problems"
        Me.Name = "UcWorkspacePayrollDashboard"
        Me.Size = New System.Drawing.Size(1180, 620)
        Me.ResumeLayout(False)

    End Sub

End Class
