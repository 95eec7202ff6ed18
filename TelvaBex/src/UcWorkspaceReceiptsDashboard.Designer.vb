<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UcWorkspaceReceiptsDashboard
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
        Me.pnlMetric1.AccentColor = System.Drawing.Color.FromArgb(CType(CType(14, Byte), Integer), CType(CType(116, Byte), Integer), CType(CType(144, Byte), Integer))
        '
        'pnlMetric2
        '
        Me.pnlMetric2.AccentColor = System.Drawing.Color.FromArgb(CType(CType(37, Byte), Integer), CType(CType(99, Byte), Integer), CType(CType(235, Byte), Integer))
        '
        'pnlMetric3
        '
        Me.pnlMetric3.AccentColor = System.Drawing.Color.FromArgb(CType(CType(5, Byte), Integer), CType(CType(150, Byte), Integer), CType(CType(105, Byte), Integer))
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
        Me.pnlMetric1.Caption = "قيمة الحركات المعتمدة"
        Me.pnlMetric2.Caption = "الحركات المعتمدة"
        Me.pnlMetric3.Caption = "متوسط الحركة المعتمدة"
        Me.pnlMetric4.Caption = "حسابات الطرف التجاري"
        Me.pnlMetric5.Caption = "قيمة الحركات المعلقة"
        Me.pnlMetric6.Caption = "الحركات المعلقة"
        Me.lblChartTitle.Text = "اتجاه قيمة الإيصالات المعتمدة"
        Me.lblTopAccountsTitle.Text = "الحسابات التجارية"
        Me.lblSecondaryAccountsTitle.Text = "الخزائن والبنوك / الحساب المقابل"
        Me.lblMovementTitle.Text = "سجل حركة الإيصالات"
        Me.colMovementNo.Caption = "الرقم"
        Me.colMovementDate.Caption = "التاريخ"
        Me.colMovementSheet.Caption = "الدفتر"
        Me.colMovementPrimaryAccount.Caption = "الحساب التجاري / المصدر"
        Me.colMovementSecondaryAccount.Caption = "حساب التحصيل أو الدفع / الوجهة"
        Me.colMovementAmount.Caption = "القيمة"
        Me.colMovementSecondaryAmount.Visible = False
        Me.colMovementStatus.Caption = "الحالة"
        Me.MetricSlotKeys = "ApprovedValue;ApprovedCount;ApprovedAverage;AccountCount;WaitingValue;WaitingCount"
        '
        'UcWorkspaceReceiptsDashboard
        '
        Me.Name = "UcWorkspaceReceiptsDashboard"
        Me.Size = New System.Drawing.Size(1280, 720)
        Me.ResumeLayout(False)

    End Sub

End Class
