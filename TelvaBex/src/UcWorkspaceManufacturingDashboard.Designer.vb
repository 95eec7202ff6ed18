<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UcWorkspaceManufacturingDashboard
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
        Me.pnlMetric1.AccentColor = System.Drawing.Color.FromArgb(CType(CType(217, Byte), Integer), CType(CType(119, Byte), Integer), CType(CType(6, Byte), Integer))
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
        Me.pnlMetric4.AccentColor = System.Drawing.Color.FromArgb(CType(CType(220, Byte), Integer), CType(CType(38, Byte), Integer), CType(CType(38, Byte), Integer))
        '
        'pnlMetric5
        '
        Me.pnlMetric5.AccentColor = System.Drawing.Color.FromArgb(CType(CType(124, Byte), Integer), CType(CType(58, Byte), Integer), CType(CType(237, Byte), Integer))
        '
        'pnlMetric6
        '
        Me.pnlMetric6.AccentColor = System.Drawing.Color.FromArgb(CType(CType(14, Byte), Integer), CType(CType(116, Byte), Integer), CType(CType(144, Byte), Integer))
        Me.pnlMetric1.Caption = "أوامر العمل المعلقة"
        Me.pnlMetric2.Caption = "أوامر تحت الإنجاز"
        Me.pnlMetric3.Caption = "أوامر العمل المنجزة"
        Me.pnlMetric4.Caption = "أوامر العمل المتأخرة"
        Me.pnlMetric5.Caption = "مستندات الإنتاج المعتمدة"
        Me.pnlMetric6.Caption = "حركات المواد المعتمدة"
        Me.lblChartTitle.Text = "اتجاه الإنتاج وحركة المواد"
        Me.lblTopAccountsTitle.Text = "أكثر الأصناف حركة"
        Me.lblSecondaryAccountsTitle.Text = "حركة المواد المقابلة"
        Me.lblMovementTitle.Text = "سجل التصنيع وأوامر العمل"
        Me.colMovementNo.Caption = "الرقم"
        Me.colMovementDate.Caption = "التاريخ"
        Me.colMovementSheet.Caption = "الدفتر"
        Me.colMovementPrimaryAccount.Caption = "الحساب / الصنف المرتبط"
        Me.colMovementSecondaryAccount.Visible = False
        Me.colMovementAmount.FieldName = "LineCount"
        Me.colMovementAmount.Caption = "بنود الحركة"
        Me.colMovementSecondaryAmount.Visible = False
        Me.colMovementStatus.Caption = "الحالة"
        Me.MetricSlotKeys = "PendingWorkOrders;InProgressWorkOrders;CompletedWorkOrders;OverdueWorkOrders;ProductionDocuments;MaterialMovementDocuments"
        '
        'UcWorkspaceManufacturingDashboard
        '
        Me.Name = "UcWorkspaceManufacturingDashboard"
        Me.Size = New System.Drawing.Size(1280, 720)
        Me.ResumeLayout(False)

    End Sub

End Class
