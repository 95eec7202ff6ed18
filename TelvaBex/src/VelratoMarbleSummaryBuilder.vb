' Folds a table of invoice lines into two display tables: materials grouped by name, with pieces,
' area in square metres and an optional amount, and services grouped by description and unit, with
' quantity and an optional amount. Each table ends with a total row. Build walks the rows in the
' order SilaMarbleReportProjection.OrderedRows gives for the print mode, and the mode decides
' which amounts appear and which column they come from. BuildForWagesSheet reads a wages sheet
' made of header and service lines instead. Both methods collect values in ordinal-keyed
' dictionaries, keep first-seen order in a list, and read fields through Text, Number and Flag,
' which treat a missing column or null as empty, zero or false.
Imports System.Globalization

''' <summary>ملخص المصنعيات والخامات حسب الأصناف لكل نمط طباعة (عرض فقط).</summary>
Public NotInheritable Class VelratoMarbleSummaryBuilder

    Public Const TotalCaption As String = "الإجمالي"

    Private Sub New()
    End Sub

    ''' <summary>يبني الملخص من جدول الأسطر الموحد.</summary>
    Public Shared Function Build(source As DataTable, mode As SilaMarblePrintMode,
                                 canViewWorkerWages As Boolean) As SilaMarbleSummary
        If source Is Nothing Then Throw New ArgumentNullException("source")
        ' The permission check runs before any work, so an unauthorised worker-pay request yields
        ' no partial summary.
        If mode = SilaMarblePrintMode.InternalWorkerPay AndAlso Not canViewWorkerWages Then
            Throw New UnauthorizedAccessException("لا تتوفر لديك صلاحية عرض وطباعة أجور الفنيين.")
        End If

        Dim result As New SilaMarbleSummary()
        Dim isCustomer As Boolean = mode = SilaMarblePrintMode.CustomerInvoice
        Dim isServices As Boolean = mode = SilaMarblePrintMode.ServicesInvoice
        Dim isWorker As Boolean = mode = SilaMarblePrintMode.InternalWorkerPay
        ' In worker mode with a NetAmount column, NetAmount supplies both material and service
        ' amounts; without it, services fall back to WorkerAmount.
        Dim hasWorkerAmount As Boolean = isWorker AndAlso source.Columns.Contains("NetAmount")

        ' The services-invoice mode never shows material amounts.
        result.ShowItemAmount = (isCustomer AndAlso source.Columns.Contains("GrossAmount")) OrElse hasWorkerAmount
        result.ShowServiceAmount = ((isCustomer OrElse isServices) AndAlso source.Columns.Contains("GrossAmount")) _
            OrElse hasWorkerAmount _
            OrElse (isWorker AndAlso source.Columns.Contains("WorkerAmount"))
        ' The alternative caption is used only when worker amounts come from WorkerAmount.
        result.ServiceAmountCaption = If(isWorker AndAlso Not hasWorkerAmount, "المستحق", "المبلغ")
        Dim amountField As String = If(hasWorkerAmount, "NetAmount", "GrossAmount")

        ' قسم الخامات.
        Dim itemOrder As New List(Of String)()
        Dim itemPieces As New Dictionary(Of String, Decimal)(StringComparer.Ordinal)
        Dim itemArea As New Dictionary(Of String, Decimal)(StringComparer.Ordinal)
        Dim itemAmount As New Dictionary(Of String, Decimal)(StringComparer.Ordinal)
        ' Maps each GroupID to the material name chosen from the first line of that group; an
        ' empty name keeps the group out of the materials table.
        Dim itemByGroup As New Dictionary(Of String, String)(StringComparer.Ordinal)

        ' قسم المصنعيات.
        Dim serviceOrder As New List(Of String())()
        Dim serviceQuantity As New Dictionary(Of String, Decimal)(StringComparer.Ordinal)
        Dim serviceAmount As New Dictionary(Of String, Decimal)(StringComparer.Ordinal)
        ' Records which service keys received any amount, so services with none leave Amount null
        ' instead of printing zero.
        Dim serviceAmountKeys As New HashSet(Of String)(StringComparer.Ordinal)

        For Each line As DataRow In SilaMarbleReportProjection.OrderedRows(source, mode)
            Dim groupId As String = Text(line, "GroupID")
            Dim isService As Boolean = Flag(line, "IsService")
            Dim isImplicit As Boolean = Flag(line, "IsImplicit")

            ' Pieces and area are taken only from the first line seen for a GroupID, because they
            ' sit inside the ContainsKey check; lines with no GroupID add nothing to materials.
            If groupId.Length > 0 Then
                If Not itemByGroup.ContainsKey(groupId) Then
                    Dim material As String = Text(line, "MaterialName")
                    ' The name falls back from MaterialName to Description, but the fallback
                    ' applies only to non-service lines.
                    Dim group As String = If(material.Length > 0, material, If(Not isService, Text(line, "Description"), String.Empty))
                    itemByGroup(groupId) = group
                    If group.Length > 0 Then
                        If Not itemPieces.ContainsKey(group) Then
                            itemOrder.Add(group)
                            itemPieces(group) = 0D
                            itemArea(group) = 0D
                            itemAmount(group) = 0D
                        End If
                        Dim lengthCm As Decimal = Number(line, "LengthCm")
                        Dim widthCm As Decimal = Number(line, "WidthCm")
                        Dim pieces As Decimal = Number(line, "PieceCount")
                        itemPieces(group) += pieces
                        If lengthCm > 0 AndAlso widthCm > 0 Then
                            ' Centimetres become square metres: 200 × 60 × 3 pieces / 10000 = 3.6.
                            itemArea(group) += lengthCm * widthCm * pieces / 10000D
                        ElseIf Not isService AndAlso String.Equals(Text(line, "UnitName"), VelratoMarbleMath.UnitName(SilaMarbleUnit.SquareMeter), StringComparison.Ordinal) Then
                            itemArea(group) += Number(line, "Quantity")
                        End If
                    End If
                End If

                ' Unlike pieces and area, amounts accumulate from every non-service line of the
                ' group, using the name recorded above.
                If Not isService AndAlso result.ShowItemAmount Then
                    Dim group As String = itemByGroup(groupId)
                    If group.Length > 0 Then
                        itemAmount(group) += Number(line, amountField)
                    End If
                End If
            End If

            If isService Then
                ' Customer invoices drop implicit services entirely, quantity included.
                If isCustomer AndAlso isImplicit Then Continue For
                Dim description As String = Text(line, "Description")
                Dim unit As String = Text(line, "UnitName")
                ' The same description in two units gives two separate rows.
                Dim serviceKey As String = description & "|" & unit
                If Not serviceQuantity.ContainsKey(serviceKey) Then
                    serviceOrder.Add(New String() {description, unit})
                    serviceQuantity(serviceKey) = 0D
                    serviceAmount(serviceKey) = 0D
                End If
                serviceQuantity(serviceKey) += Number(line, "Quantity")
                ' Implicit lines add quantity but no amount, except the worker case below where
                ' WorkerAmount is used. With NetAmount present, implicit lines add no amount at
                ' all.
                If result.ShowServiceAmount AndAlso Not isImplicit Then
                    Dim amount As Decimal = If(hasWorkerAmount, Number(line, "NetAmount"),
                                          If(isWorker, Number(line, "WorkerAmount"), Number(line, "GrossAmount")))
                    serviceAmount(serviceKey) += amount
                    serviceAmountKeys.Add(serviceKey)
                ElseIf isWorker AndAlso isImplicit AndAlso Not hasWorkerAmount Then
                    serviceAmount(serviceKey) += Number(line, "WorkerAmount")
                    serviceAmountKeys.Add(serviceKey)
                End If
            End If
        Next

        Dim totalPieces As Decimal = 0D
        Dim totalArea As Decimal = 0D
        Dim totalItemAmount As Decimal = 0D
        For Each item As String In itemOrder
            Dim row As DataRow = result.Items.NewRow()
            row("Name") = item
            row("Pieces") = itemPieces(item)
            ' Each row's area is rounded on its own, while the total rounds the unrounded sum, so
            ' they can disagree. For example, two groups of 0.0004 show 0.000 each, but the total
            ' shows 0.001.
            row("Area") = Math.Round(itemArea(item), 3)
            ' When amounts are hidden, Amount is left unset (null).
            If result.ShowItemAmount Then row("Amount") = itemAmount(item)
            row("IsTotal") = False
            result.Items.Rows.Add(row)
            totalPieces += itemPieces(item)
            totalArea += itemArea(item)
            totalItemAmount += itemAmount(item)
        Next
        If itemOrder.Count > 0 Then
            Dim totalRow As DataRow = result.Items.NewRow()
            totalRow("Name") = TotalCaption
            totalRow("Pieces") = totalPieces
            totalRow("Area") = Math.Round(totalArea, 3)
            If result.ShowItemAmount Then totalRow("Amount") = totalItemAmount
            totalRow("IsTotal") = True
            result.Items.Rows.Add(totalRow)
        End If

        Dim totalServiceAmount As Decimal = 0D
        For Each service As String() In serviceOrder
            Dim key As String = service(0) & "|" & service(1)
            Dim row As DataRow = result.Services.NewRow()
            row("Name") = service(0)
            row("Unit") = service(1)
            row("Quantity") = serviceQuantity(key)
            ' The format drops trailing zeros: 3 becomes "3" and 12.50 becomes "12.5", followed by
            ' the short unit when a unit exists.
            row("QuantityText") = serviceQuantity(key).ToString("0.###", CultureInfo.CurrentCulture) _
                & If(service(1).Length > 0, " " & SilaMarbleReportProjection.ShortUnit(service(1)), String.Empty)
            If result.ShowServiceAmount AndAlso serviceAmountKeys.Contains(key) Then
                row("Amount") = serviceAmount(key)
                totalServiceAmount += serviceAmount(key)
            End If
            row("IsTotal") = False
            result.Services.Rows.Add(row)
        Next
        ' The services total appears only when amounts are shown; otherwise quantities in
        ' different units would be summed meaninglessly.
        If serviceOrder.Count > 0 AndAlso result.ShowServiceAmount Then
            Dim totalRow As DataRow = result.Services.NewRow()
            totalRow("Name") = TotalCaption
            totalRow("QuantityText") = String.Empty
            totalRow("Amount") = totalServiceAmount
            totalRow("IsTotal") = True
            result.Services.Rows.Add(totalRow)
        End If

        Return result
    End Function

    ''' <summary>ملخص ورقة المصنعيات ضمن كشف الأجور (بدون أسعار خامات).</summary>
    Public Shared Function BuildForWagesSheet(sheet As DataTable) As SilaMarbleSummary
        If sheet Is Nothing Then Throw New ArgumentNullException("sheet")
        Dim result As New SilaMarbleSummary()
        result.ShowItemAmount = False
        result.ShowServiceAmount = True
        result.ServiceAmountCaption = "المستحق"

        Dim itemOrder As New List(Of String)()
        Dim itemPieces As New Dictionary(Of String, Decimal)(StringComparer.Ordinal)
        Dim itemArea As New Dictionary(Of String, Decimal)(StringComparer.Ordinal)
        Dim serviceOrder As New List(Of String())()
        Dim serviceQuantity As New Dictionary(Of String, Decimal)(StringComparer.Ordinal)
        Dim serviceAmount As New Dictionary(Of String, Decimal)(StringComparer.Ordinal)

        For Each rawLine As Object In sheet.Rows
            Dim line As DataRow = CType(rawLine, DataRow)
            ' Header lines define the material groups and supply PieceCount and AreaM2 directly,
            ' with no dimension arithmetic; a header with a blank name is skipped.
            If Flag(line, "IsHeader") Then
                Dim heading As String = Text(line, "ItemName")
                If heading.Length = 0 Then Continue For
                If Not itemPieces.ContainsKey(heading) Then
                    itemOrder.Add(heading)
                    itemPieces(heading) = 0D
                    itemArea(heading) = 0D
                End If
                itemPieces(heading) += Number(line, "PieceCount")
                itemArea(heading) += Number(line, "AreaM2")
            Else
                ' Descriptions are trimmed here, unlike in Build, so trailing spaces do not split
                ' one service into two keys.
                Dim description As String = Text(line, "Description").Trim()
                Dim unit As String = Text(line, "UnitName")
                Dim serviceKey As String = description & "|" & unit
                If Not serviceQuantity.ContainsKey(serviceKey) Then
                    serviceOrder.Add(New String() {description, unit})
                    serviceQuantity(serviceKey) = 0D
                    serviceAmount(serviceKey) = 0D
                End If
                serviceQuantity(serviceKey) += Number(line, "Quantity")
                serviceAmount(serviceKey) += Number(line, "Amount")
            End If
        Next

        Dim totalPieces As Decimal = 0D
        Dim totalArea As Decimal = 0D
        For Each item As String In itemOrder
            Dim row As DataRow = result.Items.NewRow()
            row("Name") = item
            row("Pieces") = itemPieces(item)
            row("Area") = Math.Round(itemArea(item), 3)
            row("IsTotal") = False
            result.Items.Rows.Add(row)
            totalPieces += itemPieces(item)
            totalArea += itemArea(item)
        Next
        If itemOrder.Count > 0 Then
            ' Values are positional (Name, Pieces, Area, Amount, IsTotal), so they must follow the
            ' Items table's column order.
            result.Items.Rows.Add(New Object() {TotalCaption, totalPieces, Math.Round(totalArea, 3), DBNull.Value, True})
        End If

        Dim totalServices As Decimal = 0D
        For Each service As String() In serviceOrder
            Dim key As String = service(0) & "|" & service(1)
            result.Services.Rows.Add(New Object() {service(0), service(1), serviceQuantity(key),
                serviceQuantity(key).ToString("0.###", CultureInfo.CurrentCulture) _
                    & If(service(1).Length > 0, " " & SilaMarbleReportProjection.ShortUnit(service(1)), String.Empty),
                serviceAmount(key), False})
            totalServices += serviceAmount(key)
        Next
        ' Amounts are always shown for this sheet, so a total follows whenever any service exists.
        If serviceOrder.Count > 0 Then
            result.Services.Rows.Add(New Object() {TotalCaption, DBNull.Value, DBNull.Value, String.Empty,
                totalServices, True})
        End If

        Return result
    End Function

    Private Shared Function Text(ByVal row As DataRow, ByVal field As String) As String
        If Not row.Table.Columns.Contains(field) OrElse row.IsNull(field) Then Return String.Empty
        ' Text converts with the current culture, whereas Number and Flag use the invariant
        ' culture, so a numeric string such as "1.5" parses the same under any locale.
        Return Convert.ToString(row(field), CultureInfo.CurrentCulture)
    End Function

    Private Shared Function Number(ByVal row As DataRow, ByVal field As String) As Decimal
        If Not row.Table.Columns.Contains(field) OrElse row.IsNull(field) Then Return 0D
        ' Non-numeric text in a numeric column throws here rather than counting as zero.
        Return Convert.ToDecimal(row(field), CultureInfo.InvariantCulture)
    End Function

    Private Shared Function Flag(ByVal row As DataRow, ByVal field As String) As Boolean
        If Not row.Table.Columns.Contains(field) OrElse row.IsNull(field) Then Return False
        Return Convert.ToBoolean(row(field), CultureInfo.InvariantCulture)
    End Function

End Class
