<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class UcWorkspaceFixedAssetsDashboard
    Inherits UcWorkspaceModuleDashboard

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
        SuspendLayout()
        ' 
        ' UcWorkspaceFixedAssetsDashboard
        ' 
        CType(chartSummary.Diagram, DevExpress.XtraCharts.XYDiagram).Rotated = True
        pnlMetric1.AccentColor = Color.FromArgb(CByte(51), CByte(65), CByte(85))
        pnlMetric2.AccentColor = Color.FromArgb(CByte(5), CByte(150), CByte(105))
        pnlMetric3.AccentColor = Color.FromArgb(CByte(37), CByte(99), CByte(235))
        pnlMetric4.AccentColor = Color.FromArgb(CByte(217), CByte(119), CByte(6))
        pnlMetric5.AccentColor = Color.FromArgb(CByte(14), CByte(116), CByte(144))
        pnlMetric6.AccentColor = Color.FromArgb(CByte(124), CByte(58), CByte(237))
        pnlMetric1.Caption = "إجمالي الأصول"
        pnlMetric2.Caption = "الأصول العاملة"
        pnlMetric3.Caption = "التكلفة الرأسمالية"
        pnlMetric4.Caption = "مجمع الإهلاك"
        pnlMetric5.Caption = "القيمة الدفترية"
        pnlMetric6.Caption = "حركات الفترة"
        lblChartTitle.Text = "توزيع الأصول حسب الحالة"
        lblAlertsTitle.Text = "تنبيهات الأصول"
        lblDetailsTitle.Text = "حركات الأصول الثابتة"
        colDetail01.FieldName = "كود الأصل"
        colDetail01.Caption = "كود الأصل"
        colDetail02.FieldName = "الأصل"
        colDetail02.Caption = "الأصل"
        colDetail03.FieldName = "التاريخ"
        colDetail03.Caption = "التاريخ"
        colDetail04.FieldName = "نوع الحركة"
        colDetail04.Caption = "نوع الحركة"
        colDetail05.FieldName = "التكلفة"
        colDetail05.Caption = "التكلفة"
        colDetail06.FieldName = "القيمة الدفترية"
        colDetail06.Caption = "القيمة الدفترية"
        colDetail07.FieldName = "المتحصلات"
        colDetail07.Caption = "المتحصلات"
        colDetail08.FieldName = "الحالة"
        colDetail08.Caption = "الحالة"
        colDetail09.FieldName = "البيان"
        colDetail09.Caption = "البيان"
        colDetail10.Visible = False
        colDetail11.Visible = False
        colDetail12.Visible = False
        DashboardViewKind = SilaWorkspaceDashboardViewKind.FixedAssets
        MetricSlotKeys = "AssetCount;ActiveCount;CapitalizedCost;AccumulatedDepreciation;BookValue;MovementCount"
        Name = "UcWorkspaceFixedAssetsDashboard"
        Size = New Size(1180, 620)
        ResumeLayout(False)

    End Sub

End Class
