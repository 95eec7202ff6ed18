<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UcWorkspaceRoomsDashboard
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
        pnlRoomReportAction = New DevExpress.XtraEditors.PanelControl()
        lblRoomMovementReportDescription = New DevExpress.XtraEditors.LabelControl()
        btnRoomMovementReport = New DevExpress.XtraEditors.SimpleButton()
        CType(pnlRoomReportAction, System.ComponentModel.ISupportInitialize).BeginInit()
        pnlRoomReportAction.SuspendLayout()
        SuspendLayout()
        ' 
        ' pnlRoomReportAction
        ' 
        pnlRoomReportAction.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        pnlRoomReportAction.Controls.Add(lblRoomMovementReportDescription)
        pnlRoomReportAction.Controls.Add(btnRoomMovementReport)
        pnlRoomReportAction.Dock = DockStyle.Right
        pnlRoomReportAction.Location = New Point(840, 0)
        pnlRoomReportAction.Name = "pnlRoomReportAction"
        pnlRoomReportAction.Padding = New Padding(6)
        pnlRoomReportAction.Size = New Size(340, 52)
        pnlRoomReportAction.TabIndex = 1
        pnlRoomReportAction.Visible = False
        ' 
        ' lblRoomMovementReportDescription
        ' 
        lblRoomMovementReportDescription.Appearance.Font = New Font("Segoe UI", 9F)
        lblRoomMovementReportDescription.Appearance.Options.UseFont = True
        lblRoomMovementReportDescription.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        lblRoomMovementReportDescription.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        lblRoomMovementReportDescription.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        lblRoomMovementReportDescription.Dock = DockStyle.Fill
        lblRoomMovementReportDescription.Location = New Point(6, 6)
        lblRoomMovementReportDescription.Name = "lblRoomMovementReportDescription"
        lblRoomMovementReportDescription.Padding = New Padding(8, 0, 8, 0)
        lblRoomMovementReportDescription.Size = New Size(148, 40)
        lblRoomMovementReportDescription.TabIndex = 0
        lblRoomMovementReportDescription.Text = "عرض حركة وحجوزات الغرف"
        ' 
        ' btnRoomMovementReport
        ' 
        btnRoomMovementReport.Appearance.Font = New Font("Segoe UI", 10F, FontStyle.Bold)
        btnRoomMovementReport.Appearance.Options.UseFont = True
        btnRoomMovementReport.Dock = DockStyle.Right
        btnRoomMovementReport.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.RightCenter
        btnRoomMovementReport.ImageOptions.SvgImageSize = New Size(22, 22)
        btnRoomMovementReport.Location = New Point(154, 6)
        btnRoomMovementReport.Name = "btnRoomMovementReport"
        btnRoomMovementReport.Size = New Size(180, 40)
        btnRoomMovementReport.TabIndex = 1
        btnRoomMovementReport.Text = "حركة الغرف"
        ' 
        ' UcWorkspaceRoomsDashboard
        ' 
        pnlTop.Controls.Add(pnlRoomReportAction)
        pnlTop.Controls.SetChildIndex(pnlRoomReportAction, 0)
        CType(chartSummary.Diagram, DevExpress.XtraCharts.XYDiagram).Rotated = True
        pnlMetric1.AccentColor = Color.FromArgb(CByte(5), CByte(150), CByte(105))
        pnlMetric2.AccentColor = Color.FromArgb(CByte(37), CByte(99), CByte(235))
        pnlMetric3.AccentColor = Color.FromArgb(CByte(14), CByte(116), CByte(144))
        pnlMetric4.AccentColor = Color.FromArgb(CByte(124), CByte(58), CByte(237))
        pnlMetric5.AccentColor = Color.FromArgb(CByte(217), CByte(119), CByte(6))
        pnlMetric6.AccentColor = Color.FromArgb(CByte(220), CByte(38), CByte(38))
        pnlMetric1.Caption = "الغرف المتاحة"
        pnlMetric2.Caption = "الحجز المبدئي"
        pnlMetric3.Caption = "الغرف المشغولة"
        pnlMetric4.Caption = "نسبة الإشغال"
        pnlMetric5.Caption = "تنظيف / صيانة / خارج الخدمة"
        pnlMetric6.Caption = "تجاوز موعد الخروج"
        lblChartTitle.Text = "توزيع حالة الغرف"
        lblAlertsTitle.Text = "غرف تحتاج متابعة"
        lblDetailsTitle.Text = "الحالة الحالية للغرف"
        colDetail01.FieldName = "رقم الغرفة"
        colDetail01.Caption = "رقم الغرفة"
        colDetail02.FieldName = "اسم الغرفة"
        colDetail02.Caption = "اسم الغرفة"
        colDetail03.FieldName = "الطابق"
        colDetail03.Caption = "الطابق"
        colDetail04.FieldName = "الحالة"
        colDetail04.Caption = "الحالة"
        colDetail05.FieldName = "تجاوز الخروج"
        colDetail05.Caption = "تجاوز الخروج"
        colDetail06.Visible = False
        colDetail07.Visible = False
        colDetail08.Visible = False
        colDetail09.Visible = False
        colDetail10.Visible = False
        colDetail11.Visible = False
        colDetail12.Visible = False
        DashboardViewKind = SilaWorkspaceDashboardViewKind.Rooms
        MetricSlotKeys = "AvailableRooms;PreliminaryRooms;OccupiedRooms;OccupancyRate;UnavailableRooms;OverdueRooms"
        Name = "UcWorkspaceRoomsDashboard"
        Size = New Size(1180, 620)
        CType(pnlRoomReportAction, System.ComponentModel.ISupportInitialize).EndInit()
        pnlRoomReportAction.ResumeLayout(False)
        ResumeLayout(False)
    End Sub

    Friend WithEvents pnlRoomReportAction As DevExpress.XtraEditors.PanelControl
    Friend WithEvents lblRoomMovementReportDescription As DevExpress.XtraEditors.LabelControl
    Friend WithEvents btnRoomMovementReport As DevExpress.XtraEditors.SimpleButton

End Class
