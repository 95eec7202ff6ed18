<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UcWorkspaceProjectsDashboard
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
        Me.btnAnalysisState = New DevExpress.XtraEditors.CheckButton()
        Me.btnAnalysisTopProfit = New DevExpress.XtraEditors.CheckButton()
        Me.btnAnalysisCustomer = New DevExpress.XtraEditors.CheckButton()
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
        Me.flowAnalysisDimension.Controls.Add(Me.btnAnalysisState)
        Me.flowAnalysisDimension.Controls.Add(Me.btnAnalysisTopProfit)
        Me.flowAnalysisDimension.Controls.Add(Me.btnAnalysisCustomer)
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
        'btnAnalysisState
        '
        Me.btnAnalysisState.AllowAllUnchecked = False
        Me.btnAnalysisState.Checked = True
        Me.btnAnalysisState.GroupIndex = 1
        Me.btnAnalysisState.Location = New System.Drawing.Point(579, 5)
        Me.btnAnalysisState.Name = "btnAnalysisState"
        Me.btnAnalysisState.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btnAnalysisState.Size = New System.Drawing.Size(118, 28)
        Me.btnAnalysisState.TabIndex = 0
        Me.btnAnalysisState.Text = "حسب الحالة"
        '
        'btnAnalysisTopProfit
        '
        Me.btnAnalysisTopProfit.AllowAllUnchecked = False
        Me.btnAnalysisTopProfit.GroupIndex = 1
        Me.btnAnalysisTopProfit.Location = New System.Drawing.Point(455, 5)
        Me.btnAnalysisTopProfit.Name = "btnAnalysisTopProfit"
        Me.btnAnalysisTopProfit.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btnAnalysisTopProfit.Size = New System.Drawing.Size(118, 28)
        Me.btnAnalysisTopProfit.TabIndex = 1
        Me.btnAnalysisTopProfit.Text = "الأعلى ربحًا"
        '
        'btnAnalysisCustomer
        '
        Me.btnAnalysisCustomer.AllowAllUnchecked = False
        Me.btnAnalysisCustomer.GroupIndex = 1
        Me.btnAnalysisCustomer.Location = New System.Drawing.Point(331, 5)
        Me.btnAnalysisCustomer.Name = "btnAnalysisCustomer"
        Me.btnAnalysisCustomer.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btnAnalysisCustomer.Size = New System.Drawing.Size(118, 28)
        Me.btnAnalysisCustomer.TabIndex = 2
        Me.btnAnalysisCustomer.Text = "حسب العميل"
        '
        'pnlChart — add analysis container above chart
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
        'pnlMetric1 — Projects accent
        '
        Me.pnlMetric1.AccentColor = System.Drawing.Color.FromArgb(CType(CType(37, Byte), Integer), CType(CType(99, Byte), Integer), CType(CType(235, Byte), Integer))
        Me.pnlMetric2.AccentColor = System.Drawing.Color.FromArgb(CType(CType(220, Byte), Integer), CType(CType(38, Byte), Integer), CType(CType(38, Byte), Integer))
        Me.pnlMetric3.AccentColor = System.Drawing.Color.FromArgb(CType(CType(5, Byte), Integer), CType(CType(150, Byte), Integer), CType(CType(105, Byte), Integer))
        Me.pnlMetric4.AccentColor = System.Drawing.Color.FromArgb(CType(CType(217, Byte), Integer), CType(CType(119, Byte), Integer), CType(CType(6, Byte), Integer))
        Me.pnlMetric5.AccentColor = System.Drawing.Color.FromArgb(CType(CType(14, Byte), Integer), CType(CType(116, Byte), Integer), CType(CType(144, Byte), Integer))
        Me.pnlMetric6.AccentColor = System.Drawing.Color.FromArgb(CType(CType(124, Byte), Integer), CType(CType(58, Byte), Integer), CType(CType(237, Byte), Integer))
        '
        'Titles
        '
        Me.pnlMetric1.Caption = "المشاريع الجارية"
        Me.pnlMetric2.Caption = "مشاريع متأخرة"
        Me.pnlMetric3.Caption = "صافي الإيرادات"
        Me.pnlMetric4.Caption = "إجمالي التكلفة"
        Me.pnlMetric5.Caption = "صافي الربح"
        Me.pnlMetric6.Caption = "تجاوزت الموازنة"
        '
        'Section titles
        '
        Me.lblChartTitle.Text = "المشاريع حسب الحالة"
        Me.lblAlertsTitle.Text = "تنبيهات المشاريع"
        Me.lblDetailsTitle.Text = "المشاريع — أرقام الفترة واستهلاك الموازنة منذ البداية"
        '
        'Grid columns
        '
        Me.colDetail01.FieldName = "المشروع"
        Me.colDetail01.Caption = "المشروع"
        Me.colDetail02.FieldName = "العميل"
        Me.colDetail02.Caption = "العميل"
        Me.colDetail03.FieldName = "الحالة"
        Me.colDetail03.Caption = "الحالة"
        Me.colDetail04.FieldName = "قيمة العقد"
        Me.colDetail04.Caption = "قيمة العقد"
        Me.colDetail05.FieldName = "صافي الإيرادات"
        Me.colDetail05.Caption = "صافي الإيرادات"
        Me.colDetail06.FieldName = "التكلفة"
        Me.colDetail06.Caption = "التكلفة"
        Me.colDetail07.FieldName = "صافي الربح"
        Me.colDetail07.Caption = "صافي الربح"
        Me.colDetail08.FieldName = "الهامش %"
        Me.colDetail08.Caption = "الهامش %"
        Me.colDetail09.FieldName = "استهلاك الموازنة %"
        Me.colDetail09.Caption = "استهلاك الموازنة %"
        Me.colDetail10.FieldName = "الإنجاز الزمني %"
        Me.colDetail10.Caption = "الإنجاز الزمني %"
        Me.colDetail11.FieldName = "المؤشر"
        Me.colDetail11.Caption = "المؤشر"
        Me.colDetail12.FieldName = "المستندات"
        Me.colDetail12.Caption = "المستندات"
        '
        'UcWorkspaceProjectsDashboard
        '
        Me.DashboardViewKind = SilaWorkspaceDashboardViewKind.Projects
        Me.MetricSlotKeys = "ActiveProjects;LateProjects;NetRevenue;TotalCost;NetProfit;OverBudget"
        Me.Name = "UcWorkspaceProjectsDashboard"
        Me.Size = New System.Drawing.Size(1180, 620)
        CType(Me.pnlAnalysisDimension, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlAnalysisDimension.ResumeLayout(False)
        Me.flowAnalysisDimension.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents pnlAnalysisDimension As DevExpress.XtraEditors.PanelControl
    Friend WithEvents flowAnalysisDimension As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents btnAnalysisState As DevExpress.XtraEditors.CheckButton
    Friend WithEvents btnAnalysisTopProfit As DevExpress.XtraEditors.CheckButton
    Friend WithEvents btnAnalysisCustomer As DevExpress.XtraEditors.CheckButton
End Class
