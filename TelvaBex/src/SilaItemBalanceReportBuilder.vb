' Turns a raw query DataTable of item balances into a typed SilaItemBalanceReport, and that report
' into a generic table report whose file name is a PDF name. Build finds the id, name and balance
' columns by matching several Arabic and English header spellings after normalization. It then
' reads rows up to the cap that SilaReportOutputPolicy resolves, and records the source count and
' whether rows were cut. ToGenericTableReport takes Build's output, copies those header fields,
' adds the price and reorder columns only when some row has them, and formats every cell as text.
' Lookup and parsing go through the shared private helpers below.
Imports System.Collections.Generic
Imports System.Data
Imports System.Globalization

Public NotInheritable Class SilaItemBalanceReportBuilder

    ''' <summary>
    ''' The private constructor blocks instantiation, so the class is used only through its shared
    ''' members.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns Nothing for a null or empty table, or when any of the id, name or balance columns
    ''' cannot be found. Otherwise it returns a report holding at most the capped number of rows.
    ''' </summary>
    Public Shared Function Build(plan As SilaQueryPlan,
                                 rawData As DataTable,
                                 Optional logContext As SilaAiLogContext = Nothing) As SilaItemBalanceReport

        If rawData Is Nothing OrElse rawData.Rows.Count = 0 Then
            Return Nothing
        End If

        ' The Required and Optional finders behave identically and both return "" when nothing
        ' matches. Only the check below makes the first three columns mandatory.
        Dim itemIdColumn As String = FindRequiredColumn(rawData, "رقم الصنف", "ItemID", "ItemId", "item_id")
        Dim itemNameColumn As String = FindRequiredColumn(rawData, "اسم الصنف", "ItemName", "item_name")
        Dim balanceColumn As String = FindRequiredColumn(rawData, "الرصيد", "ItemMelsavel", "Balance", "item_balance")
        Dim sellingPriceColumn As String = FindOptionalColumn(rawData, "سعر البيع", "ItemSar", "price", "selling_price")
        Dim reorderColumn As String = FindOptionalColumn(rawData, "حد الطلب", "ItemMelsavelLow", "reorder_level")

        Dim debugMap As New Dictionary(Of String, Object)()
        debugMap.Add("item_id", itemIdColumn)
        debugMap.Add("item_name", itemNameColumn)
        debugMap.Add("balance", balanceColumn)

        ' A missing required column gives no report at all, not a partial one.
        If itemIdColumn = "" OrElse itemNameColumn = "" OrElse balanceColumn = "" Then

            Return Nothing
        End If

        Dim report As New SilaItemBalanceReport() With {
            .Title = SilaResultFormatter.BuildPdfReportTitle(plan, logContext),
            .ExecutedAt = DateTime.Now,
            .SourceRowCount = rawData.Rows.Count
        }

        ' A cap of Nothing means no limit. WasTruncated is set only when a cap exists and the
        ' source is larger: 500 source rows with a cap of 200 gives True, and only 200 rows are
        ' read.
        report.AppliedRowCap = SilaReportOutputPolicy.ResolvePdfProjectionCap(plan, report.SourceRowCount)
        report.WasTruncated = report.AppliedRowCap.HasValue AndAlso
                              report.SourceRowCount > report.AppliedRowCap.Value
        report.Subtitle = SilaResultFormatter.BuildPdfReportSubtitle(plan,
                                                                     report.SourceRowCount,
                                                                     report.AppliedRowCap,
                                                                     report.WasTruncated,
                                                                     logContext)

        ' The cap can exceed the data: a cap of 200 on 150 rows reads all 150.
        Dim count As Integer = If(report.AppliedRowCap.HasValue,
                              Math.Min(report.AppliedRowCap.Value, rawData.Rows.Count),
                              rawData.Rows.Count)

        For i As Integer = 0 To count - 1

            Dim row As DataRow = rawData.Rows(i)
            If row Is Nothing Then Continue For

            ' An unparseable id or balance becomes 0. The optional fields stay Nothing when their
            ' column is absent, null or unparseable, which keeps "no value" apart from zero.
            Dim entry As New ItemBalanceReportRow() With {
                .ItemId = ReadInt(row, itemIdColumn),
                .ItemName = ReadText(row, itemNameColumn),
                .Balance = ReadDecimal(row, balanceColumn),
                .SellingPrice = ReadNullableDecimal(row, sellingPriceColumn),
                .ReorderLevel = ReadNullableDecimal(row, reorderColumn)
            }

            report.Rows.Add(entry)

        Next

        Return report

    End Function

    ''' <summary>
    ''' Returns Nothing when the report is missing or has no rows. The header fields and cap state
    ''' are copied unchanged from the typed report.
    ''' </summary>
    Public Shared Function ToGenericTableReport(plan As SilaQueryPlan,
                                                report As SilaItemBalanceReport,
                                                sqlRowCount As Integer,
                                                Optional logContext As SilaAiLogContext = Nothing) As SilaGenericTableReport

        If report Is Nothing OrElse report.Rows Is Nothing OrElse report.Rows.Count = 0 Then
            Return Nothing
        End If

        Dim tbl As New SilaGenericTableReport() With {
        .Title = report.Title,
        .Subtitle = report.Subtitle,
        .ExecutedAt = report.ExecutedAt,
        .Caption = SilaResultFormatter.BuildTelegramReportCaption(plan, report.Title),
        .FileName = "item_balance.pdf",
        .SourceRowCount = report.SourceRowCount,
        .AppliedRowCap = report.AppliedRowCap,
        .WasTruncated = report.WasTruncated
    }
        ' The subtitle, when present, becomes the first metadata line, ahead of the row-count line
        ' added after the loop.
        If tbl.Subtitle <> "" Then tbl.MetadataLines.Add(tbl.Subtitle)

        ' Cells are matched to columns by position, so these three columns must stay in the same
        ' order as the first three cells added per row below.
        tbl.Columns.Add(New SilaGenericTableColumn With {.FieldName = "item_id", .Caption = "رقم الصنف", .Alignment = "center", .Width = 95})
        tbl.Columns.Add(New SilaGenericTableColumn With {.FieldName = "item_name", .Caption = "اسم الصنف", .Alignment = "center", .Width = 240})
        tbl.Columns.Add(New SilaGenericTableColumn With {.FieldName = "balance", .Caption = "الرصيد", .Alignment = "center", .Width = 120})

        ' An optional column is added when at least one non-null row has a value for it. Rows
        ' lacking that value then get "-" in its place, so every row keeps the same cell count as
        ' the column list.
        Dim hasSellingPrice As Boolean = report.Rows.Exists(Function(x) x IsNot Nothing AndAlso x.SellingPrice.HasValue)
        Dim hasReorderLevel As Boolean = report.Rows.Exists(Function(x) x IsNot Nothing AndAlso x.ReorderLevel.HasValue)

        If hasSellingPrice Then
            tbl.Columns.Add(New SilaGenericTableColumn With {.FieldName = "selling_price", .Caption = "سعر البيع", .Alignment = "center", .Width = 120})
        End If

        If hasReorderLevel Then
            tbl.Columns.Add(New SilaGenericTableColumn With {.FieldName = "reorder_level", .Caption = "حد الطلب", .Alignment = "center", .Width = 120})
        End If

        For Each row As ItemBalanceReportRow In report.Rows
            If row Is Nothing Then Continue For

            Dim gr As New SilaGenericTableRow()
            gr.Cells.Add(SilaResultFormatter.FormatIdentifierValue(row.ItemId))
            gr.Cells.Add(SilaResultFormatter.NormalizeOutgoingText(row.ItemName, Nothing))
            gr.Cells.Add(SilaResultFormatter.FormatQuantityValue(row.Balance, 3))
            If hasSellingPrice Then
                gr.Cells.Add(If(row.SellingPrice.HasValue,
                                SilaResultFormatter.FormatMoneyValue(row.SellingPrice.Value, 2),
                                "-"))
            End If
            If hasReorderLevel Then
                gr.Cells.Add(If(row.ReorderLevel.HasValue,
                                SilaResultFormatter.FormatQuantityValue(row.ReorderLevel.Value, 3),
                                "-"))
            End If
            tbl.Rows.Add(gr)
        Next

        tbl.MetadataLines.Add("عدد الصفوف المصدرية: " &
                              SilaResultFormatter.FormatIdentifierValue(report.SourceRowCount))
        ' The safety-cap note appears only when Build found more source rows than the cap allowed.
        If tbl.WasTruncated Then tbl.MetadataLines.Add("تم تطبيق حد الأمان على النتائج")

        Return tbl

    End Function

    Private Shared Function FindRequiredColumn(rawData As DataTable, ParamArray candidates() As String) As String

        Return FindColumn(rawData, candidates)

    End Function

    Private Shared Function FindOptionalColumn(rawData As DataTable, ParamArray candidates() As String) As String

        Return FindColumn(rawData, candidates)

    End Function

    ''' <summary>
    ''' Candidates are tried in the order given, and the first one that matches any column wins. The
    ''' table's actual column name is returned, so later reads use the exact header. For example, a
    ''' header "Item_Id" normalizes to "itemid" and matches the candidate "ItemID". Returns "" when
    ''' nothing matches.
    ''' </summary>
    Private Shared Function FindColumn(rawData As DataTable, ParamArray candidates() As String) As String

        If rawData Is Nothing OrElse rawData.Columns Is Nothing OrElse candidates Is Nothing Then Return ""
        For Each candidate As String In candidates
            Dim normalizedCandidate As String = NormalizeColumnName(candidate)
            For Each col As DataColumn In rawData.Columns
                If col Is Nothing Then Continue For
                If NormalizeColumnName(col.ColumnName) = normalizedCandidate Then Return col.ColumnName
            Next

        Next

        Return ""

    End Function

    ''' <summary>
    ''' Null is treated as "". Arabic text is normalized through VelratoCanonicalTerms, then spaces
    ''' and underscores are removed and the result is lower-cased invariantly, so "Item Name" and
    ''' "item_name" compare equal.
    ''' </summary>
    Private Shared Function NormalizeColumnName(value As String) As String

        Return VelratoCanonicalTerms.NormalizeArabic(If(value, "")) _
        .Replace(" ", "") _
        .Replace("_", "") _
        .ToLowerInvariant()

    End Function

    ''' <summary>
    ''' Lists the table's column names in order, skipping null entries. Returns an empty list when
    ''' the table or its column collection is null.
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

    ''' <summary>
    ''' Returns "" for a null row, a blank or unknown column name, Nothing or DBNull. Other values
    ''' are converted with the invariant culture and trimmed.
    ''' </summary>
    Private Shared Function ReadText(row As DataRow, columnName As String) As String

        If row Is Nothing OrElse columnName = "" OrElse row.Table Is Nothing OrElse Not row.Table.Columns.Contains(columnName) Then Return ""

        If row(columnName) Is Nothing OrElse row(columnName) Is DBNull.Value Then Return ""

        Return Convert.ToString(row(columnName), CultureInfo.InvariantCulture).Trim()

    End Function

    ''' <summary>
    ''' NumberStyles.Any with the invariant culture accepts group separators, so "1,234" reads as
    ''' 1234. Text that fails to parse leaves number at 0.
    ''' </summary>
    Private Shared Function ReadInt(row As DataRow, columnName As String) As Integer

        Dim number As Integer = 0
        Integer.TryParse(ReadText(row, columnName), NumberStyles.Any, CultureInfo.InvariantCulture, number)
        Return number

    End Function

    Private Shared Function ReadDecimal(row As DataRow, columnName As String) As Decimal

        Dim number As Decimal = 0D
        Decimal.TryParse(ReadText(row, columnName), NumberStyles.Any, CultureInfo.InvariantCulture, number)
        Return number

    End Function

    ''' <summary>
    ''' Unlike ReadDecimal, a missing column, a DBNull value or unparseable text gives Nothing
    ''' instead of 0. Whitespace-only text trims to "", fails to parse, and also yields Nothing.
    ''' </summary>
    Private Shared Function ReadNullableDecimal(row As DataRow, columnName As String) As Decimal?

        If columnName = "" Then Return Nothing
        If row Is Nothing OrElse row.Table Is Nothing OrElse Not row.Table.Columns.Contains(columnName) Then Return Nothing
        If row(columnName) Is Nothing OrElse row(columnName) Is DBNull.Value Then Return Nothing
        Dim number As Decimal = 0D
        If Decimal.TryParse(ReadText(row, columnName), NumberStyles.Any, CultureInfo.InvariantCulture, number) Then Return number
        Return Nothing

    End Function

End Class

''' <summary>
''' SellingPrice and ReorderLevel are nullable so an absent value differs from zero.
''' ToGenericTableReport relies on this to decide whether those columns appear.
''' </summary>
Public Class ItemBalanceReportRow
    Public Property ItemId As Integer = 0
    Public Property ItemName As String = ""
    Public Property Balance As Decimal = 0D
    Public Property SellingPrice As Decimal? = Nothing
    Public Property ReorderLevel As Decimal? = Nothing
End Class


''' <summary>
''' These defaults apply until Build replaces the title, time and source count with values from the
''' plan and the data.
''' </summary>
Public Class SilaItemBalanceReport
    Public Property Title As String = "رصيد الصنف"
    Public Property Subtitle As String = ""
    Public Property ExecutedAt As DateTime = DateTime.Now
    Public Property SourceRowCount As Integer = 0
    Public Property AppliedRowCap As Integer? = Nothing
    Public Property WasTruncated As Boolean = False
    ''' <summary>
    ''' Rows starts as an empty list, so Build can add to it without creating one first.
    ''' </summary>
    Public Property Rows As New List(Of ItemBalanceReportRow)()
End Class
Public Class SilaGenericTableColumn
    Public Property FieldName As String = ""
    Public Property Caption As String = ""
    Public Property Alignment As String = "center"
    Public Property Width As Integer = 120
End Class

''' <summary>
''' Cells holds display text in column order, and each cell is paired with a SilaGenericTableColumn
''' by index.
''' </summary>
Public Class SilaGenericTableRow
    Public Property Cells As New List(Of String)()
    Public Property RowKind As String = "normal"
End Class
