<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UcWorkspaceInvoicesDashboard
    Inherits TelvaBex.UcWorkspaceTransactionDashboard

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'pnlMetric1
        '
        Me.pnlMetric1.AccentColor = System.Drawing.Color.FromArgb(CType(CType(5, Byte), Integer), CType(CType(150, Byte), Integer), CType(CType(105, Byte), Integer))
        '
        'pnlMetric2
        '
        Me.pnlMetric2.AccentColor = System.Drawing.Color.FromArgb(CType(CType(37, Byte), Integer), CType(CType(99, Byte), Integer), CType(CType(235, Byte), Integer))
        '
        'pnlMetric3
        '
        Me.pnlMetric3.AccentColor = System.Drawing.Color.FromArgb(CType(CType(14, Byte), Integer), CType(CType(116, Byte), Integer), CType(CType(144, Byte), Integer))
        '
        'pnlMetric4
        '
        Me.pnlMetric4.AccentColor = System.Drawing.Color.FromArgb(CType(CType(124, Byte), Integer), CType(CType(58, Byte), Integer), CType(CType(237, Byte), Integer))
        '
        'pnlMetric5
        '
        Me.pnlMetric5.AccentColor = System.Drawing.Color.FromArgb(CType(CType(217, Byte), Integer), CType(CType(119, Byte), Integer), CType(CType(6, Byte), Integer))
        '
        'pnlMetric6
        '
        Me.pnlMetric6.AccentColor = System.Drawing.Color.FromArgb(CType(CType(220, Byte), Integer), CType(CType(38, Byte), Integer), CType(CType(38, Byte), Integer))
        Me.pnlMetric1.Caption = "قيمة المستندات المعتمدة"
        Me.pnlMetric2.Caption = "المستندات المعتمدة"
        Me.pnlMetric3.Caption = "متوسط المستند المعتمد"
        Me.pnlMetric4.Caption = "المتبقي على المعتمد"
        Me.pnlMetric5.Caption = "قيمة المعلق / الحجز"
        Me.pnlMetric6.Caption = "المعلق / الحجز"
        Me.lblChartTitle.Text = "اتجاه قيمة المستندات"
        Me.lblTopAccountsTitle.Text = "أعلى العملاء أو الموردين"
        Me.lblSecondaryAccountsTitle.Text = "الحسابات المقابلة"
        Me.lblMovementTitle.Text = "سجل حركة المستندات"
        Me.colMovementNo.Caption = "الرقم"
        Me.colMovementDate.Caption = "التاريخ"
        Me.colMovementSheet.Caption = "الدفتر"
        Me.colMovementPrimaryAccount.Caption = "العميل / المورد"
        Me.colMovementSecondaryAccount.Caption = "الحساب المقابل"
        Me.colMovementAmount.Caption = "الصافي"
        Me.colMovementSecondaryAmount.Caption = "المتبقي"
        Me.colMovementStatus.Caption = "الحالة"
        Me.MetricSlotKeys = "ApprovedValue;ApprovedCount;ApprovedAverage;ApprovedOutstanding|PartyCount;WaitingValue;WaitingCount"
        '
        'UcWorkspaceInvoicesDashboard
        '
        Me.Name = "UcWorkspaceInvoicesDashboard"
        Me.Size = New System.Drawing.Size(1280, 720)
        Me.ResumeLayout(False)

    End Sub

End Class
