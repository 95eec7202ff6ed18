<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class UcWorkspaceForeignCurrencyDashboard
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
        ' UcWorkspaceForeignCurrencyDashboard
        ' 
        CType(chartSummary.Diagram, DevExpress.XtraCharts.XYDiagram).Rotated = True
        pnlMetric1.AccentColor = Color.FromArgb(CByte(14), CByte(116), CByte(144))
        pnlMetric2.AccentColor = Color.FromArgb(CByte(5), CByte(150), CByte(105))
        pnlMetric3.AccentColor = Color.FromArgb(CByte(37), CByte(99), CByte(235))
        pnlMetric4.AccentColor = Color.FromArgb(CByte(217), CByte(119), CByte(6))
        pnlMetric5.AccentColor = Color.FromArgb(CByte(124), CByte(58), CByte(237))
        pnlMetric6.AccentColor = Color.FromArgb(CByte(220), CByte(38), CByte(38))
        pnlMetric1.Caption = "عمليات الشراء المعتمدة"
        pnlMetric2.Caption = "عمليات البيع المعتمدة"
        pnlMetric3.Caption = "مقابل المشتريات"
        pnlMetric4.Caption = "مقابل المبيعات"
        pnlMetric5.Caption = "العملات المتداولة"
        pnlMetric6.Caption = "الحركات المعلقة"
        lblChartTitle.Text = "الحركة حسب العملة"
        lblAlertsTitle.Text = "أرصدة العملات"
        lblDetailsTitle.Text = "أحدث حركات العملات الأجنبية"
        colDetail01.FieldName = "نوع الحركة"
        colDetail01.Caption = "نوع الحركة"
        colDetail02.FieldName = "الرقم"
        colDetail02.Caption = "الرقم"
        colDetail03.FieldName = "التاريخ"
        colDetail03.Caption = "التاريخ"
        colDetail04.FieldName = "الدفتر"
        colDetail04.Caption = "الدفتر"
        colDetail05.FieldName = "العملة"
        colDetail05.Caption = "العملة"
        colDetail06.FieldName = "قيمة العملة"
        colDetail06.Caption = "قيمة العملة"
        colDetail07.FieldName = "سعر الصرف"
        colDetail07.Caption = "سعر الصرف"
        colDetail08.FieldName = "القيمة المقابلة"
        colDetail08.Caption = "القيمة المقابلة"
        colDetail09.FieldName = "الرصيد الحالي"
        colDetail09.Caption = "الرصيد الحالي"
        colDetail10.FieldName = "الحالة"
        colDetail10.Caption = "الحالة"
        colDetail11.Visible = False
        colDetail12.Visible = False
        DashboardViewKind = SilaWorkspaceDashboardViewKind.ForeignCurrency
        MetricSlotKeys = "PurchaseCount;SaleCount;PurchaseBaseValue;SaleBaseValue;CurrencyCount;WaitingCount"
        Name = "UcWorkspaceForeignCurrencyDashboard"
        Size = New Size(1180, 620)
        ResumeLayout(False)

    End Sub

End Class
