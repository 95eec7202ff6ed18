<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UcWorkspaceHospitalDashboard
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
        SuspendLayout()
        CType(chartSummary.Series(0), DevExpress.XtraCharts.SeriesBase).View = New DevExpress.XtraCharts.LineSeriesView()
        CType(CType(chartSummary.Series(0), DevExpress.XtraCharts.SeriesBase).View, DevExpress.XtraCharts.LineSeriesView).LineStyle.Thickness = 2
        pnlMetric1.AccentColor = Color.FromArgb(CByte(14), CByte(116), CByte(144))
        pnlMetric2.AccentColor = Color.FromArgb(CByte(37), CByte(99), CByte(235))
        pnlMetric3.AccentColor = Color.FromArgb(CByte(5), CByte(150), CByte(105))
        pnlMetric4.AccentColor = Color.FromArgb(CByte(124), CByte(58), CByte(237))
        pnlMetric5.AccentColor = Color.FromArgb(CByte(217), CByte(119), CByte(6))
        pnlMetric6.AccentColor = Color.FromArgb(CByte(220), CByte(38), CByte(38))
        pnlMetric1.Caption = "حركة أو ملفات الفترة"
        pnlMetric2.Caption = "المرضى"
        pnlMetric3.Caption = "المكتمل"
        pnlMetric4.Caption = "قيد المتابعة"
        pnlMetric5.Caption = "الإيواء الحالي"
        pnlMetric6.Caption = "قيمة الخدمات"
        lblChartTitle.Text = "اتجاه نشاط المستشفى"
        lblAlertsTitle.Text = "متابعة المستشفى"
        lblDetailsTitle.Text = "أحدث ملفات وحركات المرضى"
        colDetail01.FieldName = "رقم الملف"
        colDetail01.Caption = "رقم الملف"
        colDetail02.FieldName = "المريض"
        colDetail02.Caption = "المريض"
        colDetail03.FieldName = "التاريخ"
        colDetail03.Caption = "التاريخ"
        colDetail04.FieldName = "نوع الزيارة"
        colDetail04.Caption = "نوع الزيارة"
        colDetail05.FieldName = "الشكوى الرئيسية"
        colDetail05.Caption = "الشكوى الرئيسية"
        colDetail06.FieldName = "صافي الخدمة"
        colDetail06.Caption = "صافي الخدمة"
        colDetail07.FieldName = "الحالة"
        colDetail07.Caption = "الحالة"
        colDetail08.Visible = False
        colDetail09.Visible = False
        colDetail10.Visible = False
        colDetail11.Visible = False
        colDetail12.Visible = False
        DashboardViewKind = SilaWorkspaceDashboardViewKind.Hospital
        Name = "UcWorkspaceHospitalDashboard"
        Size = New Size(1180, 620)
        ResumeLayout(False)
    End Sub

End Class
