' Builds report footers as a list of captioned lines, each holding named numeric metrics, from
' DataTable or DataRow input or from precomputed totals. Each shared From factory creates an empty
' model, adds lines with AddLine, and attaches metrics through the returned line's AddMetric,
' tagging each metric as a quantity or an amount and giving it a format string. Column values go
' through ToDecimalSafe, so Nothing, DBNull, blank or unparseable cells count as zero rather than
' throwing. A finished model can be queried by caption with FindLine and FindMetric, or flattened
' to text with ToPrintText. Two friend classes only hold layout data and contain no logic.
Imports System.Globalization

Public NotInheritable Class VelratoInventoryReportFooterModel
    ''' <summary>
    ''' Always shows three decimals with no group separators, so 1234.5 prints as 1234.500 where the
    ''' culture uses a period; ValueFormat "N3" adds group separators and prints 1,234.500.
    ''' </summary>
    Public Const QuantityFormat As String = "0.000"
    Public Const ValueFormat As String = "N3"
    Public Const IncomingCaption As String = "الوارد"
    Public Const OutgoingCaption As String = "الصادر"
    Public Const DifferenceCaption As String = "الفرق"
    Public Const BalanceCaption As String = "الـرصـيد"

    ''' <summary>
    ''' Line order in this list is the order in which ToPrintText prints the lines.
    ''' </summary>
    Private _Lines As New List(Of SilaInventoryReportFooterLine)

    Public ReadOnly Property Lines As List(Of SilaInventoryReportFooterLine)
        Get
            Return _Lines
        End Get
    End Property

    ''' <summary>
    ''' Creates a fresh instance on each read, so lines one caller adds to it never appear for
    ''' another caller.
    ''' </summary>
    Public Shared ReadOnly Property Empty As VelratoInventoryReportFooterModel
        Get
            Return New VelratoInventoryReportFooterModel()
        End Get
    End Property

    ''' <summary>
    ''' Returns the new line so the caller can attach metrics to it directly; duplicate captions are
    ''' allowed, but FindLine only ever finds the first.
    ''' </summary>
    Public Function AddLine(caption As String) As SilaInventoryReportFooterLine
        Dim line As New SilaInventoryReportFooterLine() With {.Caption = caption}
        Lines.Add(line)
        Return line
    End Function

    ''' <summary>
    ''' Uses the current culture, so decimal and group separators follow the machine's regional
    ''' settings.
    ''' </summary>
    Public Shared Function FormatDecimal(value As Decimal, format As String) As String
        Return value.ToString(format, CultureInfo.CurrentCulture)
    End Function

    ''' <summary>
    ''' Returns Decimals unchanged and zero for Nothing, DBNull or whitespace-only text; any other
    ''' value becomes current-culture text, goes through up to three parse attempts, and gives zero
    ''' if all of them fail.
    ''' </summary>
    Public Shared Function ToDecimalSafe(value As Object) As Decimal
        If value Is Nothing OrElse value Is DBNull.Value Then Return 0D
        If TypeOf value Is Decimal Then Return CType(value, Decimal)

        Dim parsed As Decimal
        Dim text = Convert.ToString(value, CultureInfo.CurrentCulture).Trim()
        If text.Length = 0 Then Return 0D
        ' Current culture comes first, so "1,5" in a culture with comma decimals reads as 1.5; the
        ' invariant culture would treat that comma as a thousands separator and read 15.
        If Decimal.TryParse(text, NumberStyles.Any, CultureInfo.CurrentCulture, parsed) Then Return parsed
        If Decimal.TryParse(text, NumberStyles.Any, CultureInfo.InvariantCulture, parsed) Then Return parsed
        ' The last attempt strips commas and spaces, so text such as "12 345.6", which can fail
        ' the earlier attempts because of the inner space, parses here as 12345.6.
        If Decimal.TryParse(text.Replace(",", String.Empty).Replace(" ", String.Empty), NumberStyles.Any, CultureInfo.InvariantCulture, parsed) Then Return parsed
        Return 0D
    End Function

    ''' <summary>
    ''' Skips Nothing rows and rows whose table lacks the column, so a missing column adds zero
    ''' instead of raising an error; a Nothing sequence also gives zero.
    ''' </summary>
    Public Shared Function SumColumn(rows As IEnumerable(Of DataRow), columnName As String) As Decimal
        If rows Is Nothing Then Return 0D
        Dim result As Decimal
        For Each row In rows
            If row IsNot Nothing AndAlso row.Table.Columns.Contains(columnName) Then
                result += ToDecimalSafe(row(columnName))
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Returns an empty array for a Nothing table so callers can enumerate without a null check;
    ''' the cast sequence is lazy and is read again by each SumColumn call.
    ''' </summary>
    Public Shared Function MovementRows(table As DataTable) As IEnumerable(Of DataRow)
        If table Is Nothing Then Return New DataRow() {}
        Return table.Rows.Cast(Of DataRow)()
    End Function

    ''' <summary>
    ''' Drops rows whose trimmed DocumentTypeName equals the marker text. The column is read without
    ''' a Contains check, so the table must have it; DBNull converts to an empty string, and those
    ''' rows are kept.
    ''' </summary>
    Public Shared Function ItemMovementRows(table As DataTable) As IEnumerable(Of DataRow)
        If table Is Nothing Then Return New DataRow() {}
        Return table.Rows.Cast(Of DataRow)().
            Where(Function(r) Convert.ToString(r("DocumentTypeName")).Trim() <> "رصيد سابق")
    End Function

    ''' <summary>
    ''' includeCost is only consulted when includeValueAndCost is True. The quantity difference is
    ''' incoming minus outgoing, but the value and cost differences are outgoing minus incoming.
    ''' </summary>
    Public Shared Function FromMovementRows(table As DataTable, includeValueAndCost As Boolean, Optional includeCost As Boolean = True) As VelratoInventoryReportFooterModel
        Dim model As New VelratoInventoryReportFooterModel()
        Dim rows = MovementRows(table)
        Dim quantityLine = model.AddLine("الكمية")
        quantityLine.AddMetric(IncomingCaption, SumColumn(rows, "KmiaShra"), QuantityFormat).NumberKind = VelratoNumberKind.Quantity
        quantityLine.AddMetric(OutgoingCaption, SumColumn(rows, "KmiaPay"), QuantityFormat).NumberKind = VelratoNumberKind.Quantity
        ' Example: KmiaShra totals 10 and KmiaPay totals 4, so the difference shows 6.000.
        quantityLine.AddMetric(DifferenceCaption, SumColumn(rows, "KmiaShra") - SumColumn(rows, "KmiaPay"), QuantityFormat).NumberKind = VelratoNumberKind.Quantity

        If includeValueAndCost Then
            Dim salesLine = model.AddLine("قيمـة البيـع")
            ' A row's value is assigned by which quantity is non-zero: Sum 100 with KmiaShra 5 and
            ' KmiaPay 0 adds 100 to incoming only, while a row with both quantities non-zero adds
            ' its Sum to both sides.
            salesLine.AddMetric(IncomingCaption, SumWhereNonZero(rows, "Sum", "KmiaShra"), ValueFormat).NumberKind = VelratoNumberKind.Amount
            salesLine.AddMetric(OutgoingCaption, SumWhereNonZero(rows, "Sum", "KmiaPay"), ValueFormat).NumberKind = VelratoNumberKind.Amount
            salesLine.AddMetric(DifferenceCaption, SumWhereNonZero(rows, "Sum", "KmiaPay") - SumWhereNonZero(rows, "Sum", "KmiaShra"), ValueFormat).NumberKind = VelratoNumberKind.Amount

            If includeCost Then
                Dim costLine = model.AddLine("التكلفـة")
                costLine.AddMetric(IncomingCaption, SumWhereNonZero(rows, "ItemCostSum", "KmiaShra"), ValueFormat).NumberKind = VelratoNumberKind.Amount
                costLine.AddMetric(OutgoingCaption, SumWhereNonZero(rows, "ItemCostSum", "KmiaPay"), ValueFormat).NumberKind = VelratoNumberKind.Amount
                costLine.AddMetric(DifferenceCaption, SumWhereNonZero(rows, "ItemCostSum", "KmiaPay") - SumWhereNonZero(rows, "ItemCostSum", "KmiaShra"), ValueFormat).NumberKind = VelratoNumberKind.Amount
            End If
        End If

        Return model
    End Function

    ''' <summary>
    ''' Filters out the marker rows and then delegates; the rows overload filters again, which
    ''' changes nothing here.
    ''' </summary>
    Public Shared Function FromItemMovementRows(table As DataTable) As VelratoInventoryReportFooterModel
        Return FromItemMovementRows(ItemMovementRows(table))
    End Function

    ''' <summary>
    ''' Rows without a DocumentTypeName column are skipped entirely, whereas SumColumn would still
    ''' count them. KmiaShra and KmiaPay are read by name, so any row that passes the check must
    ''' have both columns. Example: 10 in and 3.5 out give a balance of 6.500.
    ''' </summary>
    Public Shared Function FromItemMovementRows(rows As IEnumerable(Of DataRow)) As VelratoInventoryReportFooterModel
        Dim model As New VelratoInventoryReportFooterModel()
        Dim qtyIn As Decimal = 0D
        Dim qtyOut As Decimal = 0D
        If rows IsNot Nothing Then
            For Each row In rows
                If row IsNot Nothing AndAlso row.Table.Columns.Contains("DocumentTypeName") Then
                    If Convert.ToString(row("DocumentTypeName")).Trim() <> "رصيد سابق" Then
                        qtyIn += ToDecimalSafe(row("KmiaShra"))
                        qtyOut += ToDecimalSafe(row("KmiaPay"))
                    End If
                End If
            Next
        End If

        Dim balanceLine = model.AddLine("الكمية")
        balanceLine.AddMetric(IncomingCaption, qtyIn, QuantityFormat).NumberKind = VelratoNumberKind.Quantity
        balanceLine.AddMetric(OutgoingCaption, qtyOut, QuantityFormat).NumberKind = VelratoNumberKind.Quantity
        balanceLine.AddMetric(BalanceCaption, qtyIn - qtyOut, QuantityFormat).NumberKind = VelratoNumberKind.Quantity

        Return model
    End Function

    ''' <summary>
    ''' The profit metric is added last and only when includeProfit is True, so the other three
    ''' metrics keep the same positions either way.
    ''' </summary>
    Public Shared Function FromInvoiceRows(table As DataTable, Optional includeProfit As Boolean = True) As VelratoInventoryReportFooterModel
        Dim model As New VelratoInventoryReportFooterModel()
        Dim rows = MovementRows(table)
        Dim totalsLine = model.AddLine("الإجماليات")
        totalsLine.AddMetric("الإجمالي", SumColumn(rows, "FatoraTotal"), ValueFormat).NumberKind = VelratoNumberKind.Amount
        totalsLine.AddMetric("الخصم", SumColumn(rows, "FatoraAlkhasm"), ValueFormat).NumberKind = VelratoNumberKind.Amount
        totalsLine.AddMetric("الصافي", SumColumn(rows, "FatoraAlsafy"), ValueFormat).NumberKind = VelratoNumberKind.Amount
        If includeProfit Then totalsLine.AddMetric("الربح", SumColumn(rows, "FatoraRebah"), ValueFormat).NumberKind = VelratoNumberKind.Amount
        Return model
    End Function

    ''' <summary>
    ''' Passes the given figures through unchanged and does not check that income equals sales minus
    ''' cost.
    ''' </summary>
    Public Shared Function FromIncomeTotals(sales As Decimal, cost As Decimal, income As Decimal) As VelratoInventoryReportFooterModel
        Dim model As New VelratoInventoryReportFooterModel()
        Dim totalsLine = model.AddLine("الإجماليات")
        totalsLine.AddMetric("المبيعات", sales, ValueFormat).NumberKind = VelratoNumberKind.Amount
        totalsLine.AddMetric("التكلفة", cost, ValueFormat).NumberKind = VelratoNumberKind.Amount
        totalsLine.AddMetric("مجمل الدخل", income, ValueFormat).NumberKind = VelratoNumberKind.Amount
        Return model
    End Function

    ''' <summary>
    ''' The profit line reads the Alrebah column directly instead of deriving it from the other
    ''' totals. A Nothing sequence makes every metric zero. Example: Sar 500 and KmiaCost 320 give a
    ''' difference of 180.000.
    ''' </summary>
    Public Shared Function FromIncomeRows(rows As IEnumerable(Of DataRow)) As VelratoInventoryReportFooterModel
        Dim model As New VelratoInventoryReportFooterModel()
        Dim sarTotal = SumColumn(rows, "Sar")
        Dim costTotal = SumColumn(rows, "KmiaCost")
        Dim mandobTotal = SumColumn(rows, "MandobQema")
        Dim discountBaseTotal = SumColumn(rows, "AllocatedDiscountBase")

        Dim salesLine = model.AddLine("المبيعات والتكلفة")
        salesLine.AddMetric("المبيعات", sarTotal, ValueFormat).NumberKind = VelratoNumberKind.Amount
        salesLine.AddMetric("التكلفة", costTotal, ValueFormat).NumberKind = VelratoNumberKind.Amount
        salesLine.AddMetric(DifferenceCaption, sarTotal - costTotal, ValueFormat).NumberKind = VelratoNumberKind.Amount

        Dim invoiceDiscountLine = model.AddLine("خصومات الفواتير")
        invoiceDiscountLine.AddMetric("العمولات", mandobTotal, ValueFormat).NumberKind = VelratoNumberKind.Amount
        invoiceDiscountLine.AddMetric("خصم الفواتير", discountBaseTotal, ValueFormat).NumberKind = VelratoNumberKind.Amount
        invoiceDiscountLine.AddMetric("الإجمالي", mandobTotal + discountBaseTotal, ValueFormat).NumberKind = VelratoNumberKind.Amount

        model.AddLine("ربح الفواتير").AddMetric("بعد الخصم والعمولات", SumColumn(rows, "Alrebah"), ValueFormat).NumberKind = VelratoNumberKind.Amount
        Return model
    End Function

    ''' <summary>
    ''' Both quantity metrics are always added; the amount-formatted value metric is added only when
    ''' includeValue is True.
    ''' </summary>
    Public Shared Function FromBalanceRows(rows As IEnumerable(Of DataRow), includeValue As Boolean) As VelratoInventoryReportFooterModel
        Dim model As New VelratoInventoryReportFooterModel()
        Dim totalsLine = model.AddLine("رصيد المخزون")
        totalsLine.AddMetric("الرصيد", SumColumn(rows, "ItemMelsavel"), QuantityFormat).NumberKind = VelratoNumberKind.Quantity
        totalsLine.AddMetric("المحجوز", SumColumn(rows, "StoreMelsavelHajez"), QuantityFormat).NumberKind = VelratoNumberKind.Quantity
        If includeValue Then
            totalsLine.AddMetric("القيمة", SumColumn(rows, "ItemQema"), ValueFormat).NumberKind = VelratoNumberKind.Amount
        End If
        Return model
    End Function

    Public Function FindLine(caption As String) As SilaInventoryReportFooterLine
        Return Lines.FirstOrDefault(Function(l) l.Caption = caption)
    End Function

    ''' <summary>
    ''' Returns Nothing when either the line or the metric is absent, so callers must check before
    ''' using the result.
    ''' </summary>
    Public Function FindMetric(lineCaption As String, metricCaption As String) As SilaInventoryReportFooterMetric
        Dim line = FindLine(lineCaption)
        If line Is Nothing Then Return Nothing
        Return line.Metrics.FirstOrDefault(Function(m) m.Caption = metricCaption)
    End Function

    ''' <summary>
    ''' Each line prints as its caption, a spaced dash, then "caption: value" pairs joined by six
    ''' spaces; lines are separated by a blank line, and a model with no lines gives an empty
    ''' string.
    ''' </summary>
    Public Function ToPrintText() As String
        Dim result As New List(Of String)()
        For Each line In Lines
            Dim metrics = String.Join("      ", line.Metrics.Select(Function(m) m.Caption & ": " & FormatDecimal(m.Value, m.Format)))
            result.Add(line.Caption & "  -  " & metrics)
        Next
        Return String.Join(vbCrLf & vbCrLf, result)
    End Function

    ''' <summary>
    ''' Counts a row only if its selectorColumn converts to a non-zero value, so negative quantities
    ''' count too; Nothing rows and rows missing either column are skipped.
    ''' </summary>
    Private Shared Function SumWhereNonZero(rows As IEnumerable(Of DataRow), valueColumn As String, selectorColumn As String) As Decimal
        If rows Is Nothing Then Return 0D
        Dim result As Decimal
        For Each row In rows
            If row IsNot Nothing AndAlso row.Table.Columns.Contains(valueColumn) AndAlso row.Table.Columns.Contains(selectorColumn) Then
                If ToDecimalSafe(row(selectorColumn)) <> 0D Then
                    result += ToDecimalSafe(row(valueColumn))
                End If
            End If
        Next
        Return result
    End Function
End Class

''' <summary>
''' Plain property bag; nothing in this class computes or checks the text or the bounds.
''' </summary>
Friend NotInheritable Class VelratoInventoryReportFooterLayoutItem
    Public Property Text As String
    Public Property ValueText As String
    Public Property ValueFontSize As Single
    Public Property ValueDisplayText As String
    Public Property ValueWrap As Boolean
    Public Property TextBounds As Rectangle
    Public Property ValueBounds As Rectangle
    Public Property IsHeading As Boolean
    Public Property Wrap As Boolean
End Class

''' <summary>
''' Both lists are created with the instance and are read-only properties, so callers fill them but
''' cannot replace them.
''' </summary>
Friend NotInheritable Class VelratoInventoryReportFooterLayout
    Public Property Width As Integer
    Public Property Height As Integer
    Public ReadOnly Property Items As New List(Of VelratoInventoryReportFooterLayoutItem)()
    Public ReadOnly Property Separators As New List(Of Integer)()
End Class
