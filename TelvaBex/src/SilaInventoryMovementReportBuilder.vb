' Builds a SilaInventoryMovementReport from a raw inventory-movement DataTable, with a running
' stock balance and totals. Build checks the required columns and parses every row through the
' null-tolerant Read helpers. It then sorts the rows chronologically, applies the PDF row cap, and
' walks the kept rows, adding incoming minus outgoing to an opening balance that must arrive in
' the table's ExtendedProperties. A synthetic opening row goes first when the plan has a start
' date. Most failures return Nothing, but a missing opening balance throws.
Option Strict On
Option Explicit On
Imports System.Data
Imports System.Globalization
Imports System.Linq

Public NotInheritable Class SilaInventoryMovementReportBuilder
    ''' <summary>
    ''' If any of these columns is absent, Build logs the failure and returns Nothing before any row
    ''' is parsed.
    ''' </summary>
    Private Shared ReadOnly RequiredColumns As String() = {
        "MovementDate",
        "DocumentId",
        "CanonicalDocumentType",
        "ItemNumber",
        "ItemName",
        "QuantityBase",
        "IncomingQtyRaw",
        "OutgoingQtyRaw",
        "IsProductionRow",
        "LineId"
    }

    ''' <summary>
    ''' The parser reads these columns when they are present. An absent one yields empty text, zero
    ''' or DateTime.MinValue instead of an error.
    ''' </summary>
    Private Shared ReadOnly OptionalColumns As String() = {
        "SortDocumentDate",
        "DocumentReference",
        "DocumentTypeName",
        "AccountName",
        "StoreName",
        "UnitPrice",
        "LineValue",
        "CostPrice",
        "CostValue",
        "LineIndexte"
    }

    ''' <summary>
    ''' All members are Shared, and the private constructor prevents instances.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns Nothing for a null or empty table, for missing required columns, or when no report
    ''' line is produced. The plan may be Nothing, and then no opening row is added and the item is
    ''' taken from the first sorted row.
    ''' </summary>
    Public Shared Function Build(plan As SilaQueryPlan, rawData As DataTable, Optional logContext As SilaAiLogContext = Nothing) As SilaInventoryMovementReport
        If rawData Is Nothing OrElse rawData.Rows.Count = 0 Then Return Nothing

        Dim sourceColumns = GetColumnNames(rawData)
        Dim missingColumns = GetMissingColumns(rawData, RequiredColumns)
        If missingColumns.Count > 0 Then
            LogProjectionFailure(logContext, rawData.Rows.Count, sourceColumns, "missing_required_columns", missingColumns)
            Return Nothing
        End If

        ' Every DataRow yields exactly one parsed row, so this list has as many entries as rawData
        ' has rows.
        Dim rawRows = ParseRawRows(rawData)
        If rawData.Rows.Count > 0 AndAlso rawRows.Count = 0 Then
            LogProjectionFailure(logContext, rawData.Rows.Count, sourceColumns, "projected_raw_rows_empty")
            Return Nothing
        End If

        ' Rows are ordered by SortDocumentDate, or by MovementDate when that is unset, then by
        ' DocumentId, with non-production lines before production lines, then by LineId. The
        ' running balance depends on this order, and the cap below keeps the earliest rows.
        rawRows = rawRows.OrderBy(Function(x) GetSortMoment(x)) _
            .ThenBy(Function(x) x.DocumentId) _
            .ThenBy(Function(x) If(x.IsProductionRow, 1, 0)) _
            .ThenBy(Function(x) x.LineId) _
            .ToList()

        ' The selected item is resolved after sorting, so its fallback comes from the
        ' chronologically first row.
        Dim report As New SilaInventoryMovementReport() With {
            .Title = SilaResultFormatter.BuildPdfReportTitle(plan, logContext),
            .ExecutedAt = DateTime.Now,
            .SelectedItemId = ResolveSelectedItemId(plan, rawRows),
            .SelectedItemName = ResolveSelectedItemName(plan, rawRows),
            .SourceRowCount = rawData.Rows.Count
        }
        report.AppliedRowCap = SilaReportOutputPolicy.ResolvePdfProjectionCap(plan, report.SourceRowCount)
        ' Costs count as available only when both cost columns exist and no row holds DBNull in
        ' either. A single null makes the whole report cost-less, even though parsing turns that
        ' null into 0.
        report.CostsAvailable = rawData.Columns.Contains("CostValue") AndAlso rawData.Columns.Contains("CostPrice") AndAlso rawData.AsEnumerable().All(Function(row) Not IsDBNull(row("CostValue")) AndAlso Not IsDBNull(row("CostPrice")))
        report.ValuesAvailable = rawData.Columns.Contains("LineValue") AndAlso rawData.Columns.Contains("UnitPrice") AndAlso rawData.AsEnumerable().All(Function(row) Not IsDBNull(row("LineValue")) AndAlso Not IsDBNull(row("UnitPrice")))
        ' Example: with 1,200 source rows and a cap of 1,000, the report is flagged as truncated
        ' and only the first 1,000 sorted rows become lines.
        report.WasTruncated = report.AppliedRowCap.HasValue AndAlso report.SourceRowCount > report.AppliedRowCap.Value
        report.Subtitle = SilaResultFormatter.BuildPdfReportSubtitle(plan, report.SourceRowCount, report.AppliedRowCap, report.WasTruncated, logContext)

        ' The opening balance must be supplied by the same read that produced the movement rows.
        ' Without it, the method throws rather than returning Nothing, after the title and
        ' subtitle are already computed.
        If Not rawData.ExtendedProperties.ContainsKey("SilaNativeInventoryOpening") Then
            Throw New InvalidOperationException("لم يُثبت الرصيد الافتتاحي وحركة الفترة في قراءة واحدة.")
        End If

        report.OpeningBalance = Convert.ToDecimal(rawData.ExtendedProperties("SilaNativeInventoryOpening"), CultureInfo.InvariantCulture)
        Dim typeCounters As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
        Dim runningBalance = report.OpeningBalance
        Dim projectedRawRows As IList(Of VelratoInventoryMovementRawRow) = rawRows
        ' Totals, the running balance and FinalBalance cover only the kept rows, not the rows
        ' dropped by the cap.
        If report.AppliedRowCap.HasValue AndAlso rawRows.Count > report.AppliedRowCap.Value Then
            projectedRawRows = rawRows.Take(report.AppliedRowCap.Value).ToList()
        End If

        ' The opening row is added only when the plan's DateRange.From is non-blank. It shows the
        ' opening balance with zero quantities and values.
        If plan IsNot Nothing AndAlso plan.DateRange IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(plan.DateRange.From) Then
            report.Lines.Add(BuildOpeningBalanceLine(plan, report, logContext))
        End If

        For Each rawRow In projectedRawRows
            Dim qty = VelratoInventoryMovementSemantics.ResolveQuantities(
                rawRow.CanonicalDocumentType,
                rawRow.QuantityBase,
                rawRow.IncomingQtyRaw,
                rawRow.OutgoingQtyRaw,
                rawRow.IsProductionRow)

            ' The raw incoming and outgoing quantities replace the quantities returned by
            ' ResolveQuantities. Only the resolver's DirectionLabel is used afterwards.
            qty.IncomingQuantity = rawRow.IncomingQtyRaw
            qty.OutgoingQuantity = rawRow.OutgoingQtyRaw

            ' A null or blank direction label is counted under a fixed fallback label, so every
            ' row lands in exactly one counter.
            Dim documentTypeLabel = If(qty.DirectionLabel, "").Trim()
            If documentTypeLabel = "" Then
                documentTypeLabel = "غير مصنف"
            End If

            If Not typeCounters.ContainsKey(documentTypeLabel) Then
                typeCounters(documentTypeLabel) = 0
            End If

            typeCounters(documentTypeLabel) += 1
            ' Example: an opening balance of 10, then a row with 3 in, gives 13. A following row
            ' with 5 out gives 8.
            runningBalance += (qty.IncomingQuantity - qty.OutgoingQuantity)

            report.TotalIncomingQuantity += qty.IncomingQuantity
            report.TotalOutgoingQuantity += qty.OutgoingQuantity
            ' A row with both quantities positive adds its LineValue and absolute cost to both the
            ' incoming and the outgoing totals.
            If qty.IncomingQuantity > 0D Then
                report.TotalIncomingValue += rawRow.LineValue
                report.TotalIncomingCost += Math.Abs(rawRow.CostValue)
            End If

            If qty.OutgoingQuantity > 0D Then
                report.TotalOutgoingValue += rawRow.LineValue
                report.TotalOutgoingCost += Math.Abs(rawRow.CostValue)
            End If

            ' For rows with no quantity, the sign of CostValue decides the side. A CostValue of -5
            ' adds 5 to outgoing cost, and +5 adds 5 to incoming cost.
            If qty.IncomingQuantity = 0D AndAlso qty.OutgoingQuantity = 0D Then
                report.TotalIncomingCost += Math.Max(rawRow.CostValue, 0D)
                report.TotalOutgoingCost += Math.Max(-rawRow.CostValue, 0D)
            End If

            report.Lines.Add(New InventoryMovementReportRow() With {
                .MovementDate = rawRow.MovementDate,
                .DocumentId = rawRow.DocumentId,
                .ItemNumber = rawRow.ItemNumber,
                .ItemName = rawRow.ItemName,
                .DocumentType = ResolveDocumentTypeLabel(rawRow),
                .DocumentReference = ResolveDocumentReference(rawRow),
                .AccountName = rawRow.AccountName,
                .StoreName = rawRow.StoreName,
                .IncomingQuantity = qty.IncomingQuantity,
                .OutgoingQuantity = qty.OutgoingQuantity,
                .RunningBalance = runningBalance,
                .UnitPrice = rawRow.UnitPrice,
                .LineValue = rawRow.LineValue,
                .CostPrice = rawRow.CostPrice,
                .CostValue = rawRow.CostValue,
                .Note = rawRow.LineIndexte
            })
        Next

        ' When only the opening row was added, the final balance equals the opening balance.
        report.FinalBalance = If(report.Lines.Count = 0, report.OpeningBalance, report.Lines(report.Lines.Count - 1).RunningBalance)
        report.NetValue = report.TotalIncomingValue - report.TotalOutgoingValue
        report.NetCost = report.TotalIncomingCost - report.TotalOutgoingCost

        ' This case occurs only when the cap is zero and the plan has no start date, because any
        ' kept row or the opening row adds a line.
        If rawData.Rows.Count > 0 AndAlso report.Lines.Count = 0 Then
            LogProjectionFailure(logContext, rawData.Rows.Count, sourceColumns, "projection_completed_without_rows")
            Return Nothing
        End If

        Return report
    End Function

    ''' <summary>
    ''' Missing, null or unparseable cells become defaults, so parsing never fails on a bad value.
    ''' IsProductionRow is true for any nonzero integer.
    ''' </summary>
    Private Shared Function ParseRawRows(rawData As DataTable) As List(Of VelratoInventoryMovementRawRow)
        Dim rows As New List(Of VelratoInventoryMovementRawRow)()

        For Each row As DataRow In rawData.Rows
            rows.Add(New VelratoInventoryMovementRawRow() With {
                .MovementDate = ReadDate(row, "MovementDate"),
                .SortDocumentDate = ReadDate(row, "SortDocumentDate"),
                .DocumentId = ReadLong(row, "DocumentId"),
                .DocumentReference = ReadText(row, "DocumentReference"),
                .CanonicalDocumentType = ReadInt(row, "CanonicalDocumentType"),
                .DocumentTypeName = ReadText(row, "DocumentTypeName"),
                .AccountName = ReadText(row, "AccountName"),
                .StoreName = ReadText(row, "StoreName"),
                .ItemNumber = ReadInt(row, "ItemNumber"),
                .ItemName = ReadText(row, "ItemName"),
                .QuantityBase = ReadDecimal(row, "QuantityBase"),
                .IncomingQtyRaw = ReadDecimal(row, "IncomingQtyRaw"),
                .OutgoingQtyRaw = ReadDecimal(row, "OutgoingQtyRaw"),
                .UnitPrice = ReadDecimal(row, "UnitPrice"),
                .LineValue = ReadDecimal(row, "LineValue"),
                .CostPrice = ReadDecimal(row, "CostPrice"),
                .CostValue = ReadDecimal(row, "CostValue"),
                .LineIndexte = ReadText(row, "LineIndexte"),
                .IsProductionRow = ReadInt(row, "IsProductionRow") <> 0,
                .LineId = ReadLong(row, "LineId")
            })
        Next

        Return rows
    End Function

    ''' <summary>
    ''' The start date is parsed with the invariant culture. If parsing fails, or the plan has no
    ''' date range, today's date is used.
    ''' </summary>
    Private Shared Function BuildOpeningBalanceLine(plan As SilaQueryPlan, report As SilaInventoryMovementReport, logContext As SilaAiLogContext) As InventoryMovementReportRow
        Dim openingDate As DateTime = DateTime.MinValue
        If plan IsNot Nothing AndAlso plan.DateRange IsNot Nothing Then
            DateTime.TryParse(If(plan.DateRange.From, ""), CultureInfo.InvariantCulture, DateTimeStyles.None, openingDate)
        End If
        If openingDate = DateTime.MinValue Then
            openingDate = DateTime.Today
        End If

        Return New InventoryMovementReportRow() With {
            .IsOpeningBalanceRow = True,
            .MovementDate = openingDate,
            .DocumentId = 0,
            .ItemNumber = report.SelectedItemId,
            .ItemName = report.SelectedItemName,
            .DocumentType = "رصيد سابق",
            .DocumentReference = "",
            .AccountName = "",
            .StoreName = "",
            .IncomingQuantity = 0D,
            .OutgoingQuantity = 0D,
            .RunningBalance = report.OpeningBalance,
            .UnitPrice = 0D,
            .LineValue = 0D,
            .CostPrice = 0D,
            .CostValue = 0D,
            .Note = "رصيد سابق قبل الفترة"
        }
    End Function

    ''' <summary>
    ''' A generic movement request reports no single item and returns 0. Otherwise the plan's item
    ''' id wins, then the first sorted row's item number.
    ''' </summary>
    Private Shared Function ResolveSelectedItemId(plan As SilaQueryPlan, rawRows As IList(Of VelratoInventoryMovementRawRow)) As Integer
        If SilaBusinessRules.IsGenericInventoryMovementRequest(plan) Then
            Return 0
        End If

        If plan IsNot Nothing AndAlso plan.Entities IsNot Nothing AndAlso plan.Entities.Item IsNot Nothing AndAlso plan.Entities.Item.Id.HasValue Then
            Return plan.Entities.Item.Id.Value
        End If

        Return If(rawRows IsNot Nothing AndAlso rawRows.Count > 0, rawRows(0).ItemNumber, 0)
    End Function

    ''' <summary>
    ''' This follows the same precedence as ResolveSelectedItemId. A plan name is trimmed, but the
    ''' fallback row name is used as already trimmed by ReadText.
    ''' </summary>
    Private Shared Function ResolveSelectedItemName(plan As SilaQueryPlan, rawRows As IList(Of VelratoInventoryMovementRawRow)) As String
        If SilaBusinessRules.IsGenericInventoryMovementRequest(plan) Then
            Return ""
        End If

        If plan IsNot Nothing AndAlso plan.Entities IsNot Nothing AndAlso plan.Entities.Item IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(plan.Entities.Item.Name) Then
            Return plan.Entities.Item.Name.Trim()
        End If

        Return If(rawRows IsNot Nothing AndAlso rawRows.Count > 0, rawRows(0).ItemName, "")
    End Function

    Private Shared Function ResolveDocumentTypeLabel(rawRow As VelratoInventoryMovementRawRow) As String
        If rawRow Is Nothing Then Return ""
        If Not String.IsNullOrWhiteSpace(rawRow.DocumentTypeName) Then Return rawRow.DocumentTypeName
        Return VelratoInventoryMovementSemantics.GetEntry(rawRow.CanonicalDocumentType).DisplayName
    End Function

    Private Shared Function ResolveDocumentReference(rawRow As VelratoInventoryMovementRawRow) As String
        If rawRow Is Nothing Then Return ""
        If Not String.IsNullOrWhiteSpace(rawRow.DocumentReference) Then
            Return rawRow.DocumentReference.Trim()
        End If
        Return rawRow.DocumentId.ToString(CultureInfo.InvariantCulture)
    End Function

    Private Shared Function GetSortMoment(rawRow As VelratoInventoryMovementRawRow) As DateTime
        If rawRow Is Nothing Then Return Date.MinValue
        ' DateTime.MinValue marks an absent or unparseable sort date. That is why ReadDate returns
        ' MinValue on failure.
        Return If(rawRow.SortDocumentDate > Date.MinValue, rawRow.SortDocumentDate, rawRow.MovementDate)
    End Function

    ''' <summary>
    ''' Blank required names are skipped. A null table reports every required name as missing.
    ''' </summary>
    Private Shared Function GetMissingColumns(rawData As DataTable, requiredColumns As IEnumerable(Of String)) As List(Of String)
        Dim result As New List(Of String)()
        If rawData Is Nothing OrElse rawData.Columns Is Nothing Then
            If requiredColumns IsNot Nothing Then result.AddRange(requiredColumns)
            Return result
        End If

        For Each columnName In requiredColumns
            If String.IsNullOrWhiteSpace(columnName) Then Continue For
            If Not rawData.Columns.Contains(columnName) Then result.Add(columnName)
        Next

        Return result
    End Function

    ''' <summary>
    ''' The collected column names are passed only to failure logging.
    ''' </summary>
    Private Shared Function GetColumnNames(rawData As DataTable) As List(Of String)
        Dim result As New List(Of String)()
        If rawData Is Nothing OrElse rawData.Columns Is Nothing Then Return result

        For Each col As DataColumn In rawData.Columns
            If col Is Nothing Then Continue For
            result.Add(col.ColumnName)
        Next

        Return result
    End Function

    Private Shared Sub LogProjectionFailure(logContext As SilaAiLogContext, sqlRowCount As Integer, sourceColumns As IEnumerable(Of String), reason As String, Optional details As Object = Nothing)
    End Sub

    Private Shared Function ReadText(row As DataRow, columnName As String) As String
        If row Is Nothing OrElse row.Table Is Nothing OrElse Not row.Table.Columns.Contains(columnName) Then Return ""
        ' Both DBNull and Nothing map to an empty string, and other values are trimmed after
        ' invariant conversion.
        If row(columnName) Is DBNull.Value OrElse row(columnName) Is Nothing Then Return ""
        Return Convert.ToString(row(columnName), CultureInfo.InvariantCulture).Trim()
    End Function

    Private Shared Function ReadInt(row As DataRow, columnName As String) As Integer
        Dim value As Integer = 0
        ' On a failed parse TryParse sets value to 0, so text that is not an integer gives 0.
        ' NumberStyles.Any also accepts signs, thousands separators and currency symbols.
        Integer.TryParse(ReadText(row, columnName), NumberStyles.Any, CultureInfo.InvariantCulture, value)
        Return value
    End Function

    Private Shared Function ReadLong(row As DataRow, columnName As String) As Long
        Dim value As Long = 0L
        Long.TryParse(ReadText(row, columnName), NumberStyles.Any, CultureInfo.InvariantCulture, value)
        Return value
    End Function

    Private Shared Function ReadDecimal(row As DataRow, columnName As String) As Decimal
        Dim value As Decimal = 0D
        Decimal.TryParse(ReadText(row, columnName), NumberStyles.Any, CultureInfo.InvariantCulture, value)
        Return value
    End Function

    Private Shared Function ReadDate(row As DataRow, columnName As String) As DateTime
        If row Is Nothing OrElse row.Table Is Nothing OrElse Not row.Table.Columns.Contains(columnName) Then
            Return DateTime.MinValue
        End If
        If row(columnName) Is DBNull.Value OrElse row(columnName) Is Nothing Then
            Return DateTime.MinValue
        End If

        Dim value As DateTime = DateTime.MinValue
        ' The stored value is turned into invariant text and parsed back. Text that does not parse
        ' leaves DateTime.MinValue.
        DateTime.TryParse(Convert.ToString(row(columnName), CultureInfo.InvariantCulture), CultureInfo.InvariantCulture, DateTimeStyles.None, value)
        Return value
    End Function
End Class
