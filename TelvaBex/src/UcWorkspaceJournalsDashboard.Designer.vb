<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UcWorkspaceJournalsDashboard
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
        Me.pnlMetric4.AccentColor = System.Drawing.Color.FromArgb(CType(CType(217, Byte), Integer), CType(CType(119, Byte), Integer), CType(CType(6, Byte), Integer))
        '
        'pnlMetric5
        '
        Me.pnlMetric5.AccentColor = System.Drawing.Color.FromArgb(CType(CType(220, Byte), Integer), CType(CType(38, Byte), Integer), CType(CType(38, Byte), Integer))
        '
        'pnlMetric6
        '
        Me.pnlMetric6.AccentColor = System.Drawing.Color.FromArgb(CType(CType(100, Byte), Integer), CType(CType(116, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.pnlMetric1.Caption = "إجمالي المدين المرحل"
        Me.pnlMetric2.Caption = "إجمالي الدائن المرحل"
        Me.pnlMetric3.Caption = "القيود المرحلة"
        Me.pnlMetric4.Caption = "القيود المعلقة"
        Me.pnlMetric5.Caption = "قيود غير متوازنة"
        Me.pnlMetric6.Caption = "قيود بلا بيان"
        Me.lblChartTitle.Text = "اتجاه حركة القيود المرحلة"
        Me.lblTopAccountsTitle.Text = "أكثر الحسابات حركة"
        Me.lblSecondaryAccountsTitle.Text = "الحسابات المقابلة"
        Me.lblMovementTitle.Text = "سجل حركة القيود المالية"
        Me.colMovementNo.Caption = "الرقم"
        Me.colMovementDate.Caption = "التاريخ"
        Me.colMovementSheet.Caption = "الدفتر"
        Me.colMovementPrimaryAccount.Caption = "الحساب المدين"
        Me.colMovementSecondaryAccount.Caption = "الحساب الدائن"
        Me.colMovementAmount.Caption = "إجمالي المدين"
        Me.colMovementSecondaryAmount.Caption = "إجمالي الدائن"
        Me.colMovementStatus.Caption = "الحالة"
        Me.MetricSlotKeys = "PostedDebit;PostedCredit;PostedCount;WaitingCount;UnbalancedCount;MissingNoteCount"
        '
        'UcWorkspaceJournalsDashboard
        '
        Me.Name = "UcWorkspaceJournalsDashboard"
        Me.Size = New System.Drawing.Size(1280, 720)
        Me.ResumeLayout(False)

    End Sub

End Class
