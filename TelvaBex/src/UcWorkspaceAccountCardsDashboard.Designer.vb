<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class UcWorkspaceAccountCardsDashboard
    Inherits UcWorkspaceModuleDashboard

    Friend WithEvents pnlAnalysisDimension As DevExpress.XtraEditors.PanelControl
    Friend WithEvents flowAnalysisDimension As FlowLayoutPanel
    Friend WithEvents btnAnalysisBusiness As DevExpress.XtraEditors.CheckButton
    Friend WithEvents btnAnalysisType As DevExpress.XtraEditors.CheckButton
    Friend WithEvents btnAnalysisGroup As DevExpress.XtraEditors.CheckButton

    'UserControl overrides dispose to clean up the component list.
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
        pnlAnalysisDimension = New DevExpress.XtraEditors.PanelControl()
        flowAnalysisDimension = New FlowLayoutPanel()
        btnAnalysisBusiness = New DevExpress.XtraEditors.CheckButton()
        btnAnalysisType = New DevExpress.XtraEditors.CheckButton()
        btnAnalysisGroup = New DevExpress.XtraEditors.CheckButton()
        CType(pnlAnalysisDimension, ComponentModel.ISupportInitialize).BeginInit()
        pnlAnalysisDimension.SuspendLayout()
        flowAnalysisDimension.SuspendLayout()
        SuspendLayout()
        ' 
        ' pnlAnalysisDimension
        ' 
        pnlAnalysisDimension.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        pnlAnalysisDimension.Controls.Add(flowAnalysisDimension)
        pnlAnalysisDimension.Dock = DockStyle.Top
        pnlAnalysisDimension.Location = New Point(10, 42)
        pnlAnalysisDimension.Name = "pnlAnalysisDimension"
        pnlAnalysisDimension.Size = New Size(700, 36)
        pnlAnalysisDimension.TabIndex = 1
        ' 
        ' flowAnalysisDimension
        ' 
        flowAnalysisDimension.Controls.Add(btnAnalysisBusiness)
        flowAnalysisDimension.Controls.Add(btnAnalysisType)
        flowAnalysisDimension.Controls.Add(btnAnalysisGroup)
        flowAnalysisDimension.Dock = DockStyle.Fill
        flowAnalysisDimension.FlowDirection = FlowDirection.RightToLeft
        flowAnalysisDimension.Location = New Point(0, 0)
        flowAnalysisDimension.Name = "flowAnalysisDimension"
        flowAnalysisDimension.Padding = New Padding(0, 2, 0, 0)
        flowAnalysisDimension.RightToLeft = RightToLeft.Yes
        flowAnalysisDimension.Size = New Size(700, 36)
        flowAnalysisDimension.TabIndex = 0
        flowAnalysisDimension.WrapContents = False
        ' 
        ' btnAnalysisBusiness
        ' 
        btnAnalysisBusiness.AllowAllUnchecked = False
        btnAnalysisBusiness.Checked = True
        btnAnalysisBusiness.GroupIndex = 1
        btnAnalysisBusiness.Location = New Point(579, 5)
        btnAnalysisBusiness.Name = "btnAnalysisBusiness"
        btnAnalysisBusiness.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        btnAnalysisBusiness.Size = New Size(118, 28)
        btnAnalysisBusiness.TabIndex = 0
        btnAnalysisBusiness.Text = "تصنيف النشاط"
        ' 
        ' btnAnalysisType
        ' 
        btnAnalysisType.AllowAllUnchecked = False
        btnAnalysisType.GroupIndex = 1
        btnAnalysisType.Location = New Point(455, 5)
        btnAnalysisType.Name = "btnAnalysisType"
        btnAnalysisType.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        btnAnalysisType.Size = New Size(118, 28)
        btnAnalysisType.TabIndex = 1
        btnAnalysisType.Text = "نوع الحساب"
        ' 
        ' btnAnalysisGroup
        ' 
        btnAnalysisGroup.AllowAllUnchecked = False
        btnAnalysisGroup.GroupIndex = 1
        btnAnalysisGroup.Location = New Point(331, 5)
        btnAnalysisGroup.Name = "btnAnalysisGroup"
        btnAnalysisGroup.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        btnAnalysisGroup.Size = New Size(118, 28)
        btnAnalysisGroup.TabIndex = 2
        btnAnalysisGroup.Text = "المجموعة"
        ' 
        ' UcWorkspaceAccountCardsDashboard
        ' 
        pnlChart.Controls.Add(pnlAnalysisDimension)
        pnlChart.Controls.SetChildIndex(chartSummary, 0)
        pnlChart.Controls.SetChildIndex(pnlAnalysisDimension, 1)
        pnlChart.Controls.SetChildIndex(lblChartTitle, 2)
        chartSummary.Location = New Point(10, 78)
        chartSummary.Size = New Size(700, 162)
        CType(chartSummary.Diagram, DevExpress.XtraCharts.XYDiagram).Rotated = True
        pnlMetric1.AccentColor = Color.FromArgb(CByte(37), CByte(99), CByte(235))
        pnlMetric2.AccentColor = Color.FromArgb(CByte(14), CByte(116), CByte(144))
        pnlMetric3.AccentColor = Color.FromArgb(CByte(5), CByte(150), CByte(105))
        pnlMetric4.AccentColor = Color.FromArgb(CByte(217), CByte(119), CByte(6))
        pnlMetric5.AccentColor = Color.FromArgb(CByte(220), CByte(38), CByte(38))
        pnlMetric6.AccentColor = Color.FromArgb(CByte(100), CByte(116), CByte(139))
        pnlMetric1.Caption = "الحسابات النهائية الظاهرة"
        pnlMetric2.Caption = "حسابات جديدة"
        pnlMetric3.Caption = "ذات حركة خلال الفترة"
        pnlMetric4.Caption = "بلا حركة خلال الفترة"
        pnlMetric5.Caption = "الحسابات المخفية"
        pnlMetric6.Caption = "العملات المستخدمة"
        lblChartTitle.Text = "تصنيف الحسابات حسب نشاط الأعمال"
        lblAlertsTitle.Text = "الحسابات الأقدم بلا حركة"
        lblDetailsTitle.Text = "دليل الحسابات النهائي"
        colDetail01.FieldName = "اسم الحساب"
        colDetail01.Caption = "اسم الحساب"
        colDetail02.FieldName = "تصنيف الأعمال"
        colDetail02.Caption = "تصنيف الأعمال"
        colDetail03.FieldName = "النوع"
        colDetail03.Caption = "النوع"
        colDetail04.FieldName = "المجموعة"
        colDetail04.Caption = "المجموعة"
        colDetail05.FieldName = "الهاتف"
        colDetail05.Caption = "الهاتف"
        colDetail06.FieldName = "آخر حركة"
        colDetail06.Caption = "آخر حركة"
        colDetail07.FieldName = "تاريخ الإضافة"
        colDetail07.Caption = "تاريخ الإضافة"
        colDetail08.FieldName = "الحالة"
        colDetail08.Caption = "الحالة"
        colDetail09.Visible = False
        colDetail10.Visible = False
        colDetail11.Visible = False
        colDetail12.Visible = False
        DashboardViewKind = SilaWorkspaceDashboardViewKind.AccountCards
        MetricSlotKeys = "LeafAccounts;NewAccounts;AccountsWithMovement;AccountsWithoutMovement;HiddenAccounts;CurrencyCount"
        Name = "UcWorkspaceAccountCardsDashboard"
        Size = New Size(1180, 620)
        CType(pnlAnalysisDimension, ComponentModel.ISupportInitialize).EndInit()
        pnlAnalysisDimension.ResumeLayout(False)
        flowAnalysisDimension.ResumeLayout(False)
        ResumeLayout(False)

    End Sub

End Class
