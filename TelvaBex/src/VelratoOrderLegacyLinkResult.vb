''' <summary>
''' Holds the counts from linking legacy document lines to their order lines and turns them into one
''' Arabic summary sentence.
''' </summary>
Public NotInheritable Class VelratoOrderLegacyLinkResult
    Public Property LinksWritten As Integer
    Public Property WorkOrdersCreated As Integer
    Public Property OrdersTouched As Integer

    Public Function Summary() As String
        ' With no links and no work orders, a fixed message is returned and OrdersTouched is
        ' ignored.
        If LinksWritten = 0 AndAlso WorkOrdersCreated = 0 Then
            Return "لا توجد مستندات قديمة بانتظار الربط؛ لم يُكتب شيء."
        End If

        Dim sb As New System.Text.StringBuilder()
        ' "n0" with the current culture adds group separators and no decimals.
        sb.Append("رُبط ").Append(LinksWritten.ToString("n0", System.Globalization.CultureInfo.CurrentCulture)).Append(" سطرًا من المستندات القديمة بسطور أوامرها")
        ' The work-order clause appears only for a positive count; for example, 5 links, 0 work
        ' orders and 2 orders give just the link clause plus the orders count.
        If WorkOrdersCreated > 0 Then
            sb.Append("، وأُنشئ ").Append(WorkOrdersCreated.ToString("n0", System.Globalization.CultureInfo.CurrentCulture)).Append(" أمر عمل")
        End If
        sb.Append(" (").Append(OrdersTouched.ToString("n0", System.Globalization.CultureInfo.CurrentCulture)).Append(" أمر بيع).")
        Return sb.ToString()
    End Function
End Class
