<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class UcWorkspaceSystemStatusDashboard
    Inherits UcWorkspaceModuleDashboard

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.SuspendLayout()
        CType(chartSummary.Diagram, DevExpress.XtraCharts.XYDiagram).Rotated = True
        pnlMetric1.AccentColor = Color.FromArgb(CType(CType(5, Byte), Integer), CType(CType(150, Byte), Integer), CType(CType(105, Byte), Integer))
        pnlMetric2.AccentColor = Color.FromArgb(CType(CType(37, Byte), Integer), CType(CType(99, Byte), Integer), CType(CType(235, Byte), Integer))
        pnlMetric3.AccentColor = Color.FromArgb(CType(CType(14, Byte), Integer), CType(CType(116, Byte), Integer), CType(CType(144, Byte), Integer))
        pnlMetric4.AccentColor = Color.FromArgb(CType(CType(124, Byte), Integer), CType(CType(58, Byte), Integer), CType(CType(237, Byte), Integer))
        pnlMetric5.AccentColor = Color.FromArgb(CType(CType(217, Byte), Integer), CType(CType(119, Byte), Integer), CType(CType(6, Byte), Integer))
        pnlMetric6.AccentColor = Color.FromArgb(CType(CType(71, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(105, Byte), Integer))
        pnlMetric1.Caption = "حالة التفعيل"
        pnlMetric2.Caption = "نوع النشاط"
        pnlMetric3.Caption = "المستخدم والمجموعة"
        pnlMetric4.Caption = "الشركة الحالية"
        pnlMetric5.Caption = "إصدار النظام"
        pnlMetric6.Caption = "النسخ التلقائي"
        lblChartTitle.Text = "نشاط المستخدم والتنبيهات"
        lblAlertsTitle.Text = "تنبيهات النظام"
        lblDetailsTitle.Text = "الموديولات المفعلة للترخيص"
        colDetail01.FieldName = "الموديول"
        colDetail01.Caption = "الموديول"
        colDetail02.FieldName = "نوع الإتاحة"
        colDetail02.Caption = "نوع الإتاحة"
        colDetail03.FieldName = "الحالة"
        colDetail03.Caption = "الحالة"
        colDetail04.Visible = False
        colDetail05.Visible = False
        colDetail06.Visible = False
        colDetail07.Visible = False
        colDetail08.Visible = False
        colDetail09.Visible = False
        colDetail10.Visible = False
        colDetail11.Visible = False
        colDetail12.Visible = False
        DashboardViewKind = SilaWorkspaceDashboardViewKind.SystemStatus
        MetricSlotKeys = "LicenseStatus;ActivityType;CurrentUser;CurrentCompany;SystemVersion;AutoBackupStatus"
        Name = "UcWorkspaceSystemStatusDashboard"
        Size = New System.Drawing.Size(1180, 620)
        ResumeLayout(False)

    End Sub
End Class
