' Turns a query plan and its raw result DataTable into a SilaGenericTableReport for PDF output.
' Build sets the title, subtitle, caption and file name, projects columns and capped rows, and
' then attaches footer totals. Journal movement group plans take a separate grouped projection
' that writes header, detail and total rows for each parent. Other plans get one report column per
' source column, plus a leading sequence column for account statements. Footer builders are chosen
' by plan measure and read every source row, not just the capped ones; some of them replace the
' report caption set at creation.
Imports System.Globalization
Imports System.Runtime.CompilerServices
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>
''' Holds only Shared members and no fields, and its private constructor prevents instances, so
''' calls share no state.
''' </summary>
Public NotInheritable Class SilaGenericTableReportBuilder

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns Nothing when there is nothing to show; otherwise it returns a fully populated
    ''' report. The row cap limits only the projected rows, while the footer builders later read the
    ''' whole rawData, so footer totals can cover rows the grid omits.
    ''' </summary>
    Public Shared Function Build(plan As SilaQueryPlan, rawData As DataTable, Optional logContext As SilaAiLogContext = Nothing) As SilaGenericTableReport
        If rawData Is Nothing OrElse rawData.Columns.Count = 0 OrElse rawData.Rows.Count = 0 Then
            Return Nothing
        End If

        Dim columnNames As List(Of String) = GetColumnNames(rawData)
        Dim sourceRowCount As Integer = rawData.Rows.Count
        ' A null cap means no limit; any value limits how many rows are copied into the report
        ' below.
        Dim appliedRowCap As Integer? = SilaReportOutputPolicy.ResolvePdfProjectionCap(plan, sourceRowCount)
        ' The report counts as truncated only when the rows strictly exceed the cap: with a cap of
        ' 500, a table of 500 rows is not truncated but one of 501 is.
        Dim wasTruncated As Boolean = appliedRowCap.HasValue AndAlso sourceRowCount > appliedRowCap.Value

        ' The caption set here is only a default; the receipt, journal and inventory footer
        ' builders replace it with a caption that carries their totals.
        Dim report As New SilaGenericTableReport With {
            .Title = SilaResultFormatter.BuildPdfReportTitle(plan, logContext),
            .Subtitle = SilaResultFormatter.BuildPdfReportSubtitle(plan, sourceRowCount, appliedRowCap, wasTruncated, logContext),
            .ExecutedAt = DateTime.Now,
            .Caption = SilaResultFormatter.BuildTelegramReportCaption(plan, ""),
            .FileName = BuildFileName(plan),
            .SourceRowCount = sourceRowCount,
            .AppliedRowCap = appliedRowCap,
            .WasTruncated = wasTruncated
        }

        ' A non-empty subtitle is repeated as the first metadata line.
        If report.Subtitle <> "" Then
            report.MetadataLines.Add(report.Subtitle)
        End If

        ' Keep grouped journal movement as a dedicated labeled grid instead of repeating
        ' the account name beside every detail row. Each account block is introduced once
        ' by its indented label and closed by an indented total line.
        If IsJournalMovementGroupReportPlan(plan) Then
            ' This path adds its own seven fixed columns and its own rows; the flat column loop
            ' and LogFinalColumnSet below do not run for grouped plans.
            BuildJournalMovementGroupedProjection(report, plan, rawData, appliedRowCap, logContext)
        Else
            ' Account statement plans, recognised by measure or query shape, get a leading
            ' sequence column; it must be added before the data columns because row cells are
            ' matched to columns by position.
            Dim accountStatement As Boolean = IsAccountStatementPlan(plan)

            If accountStatement Then
                report.Columns.Add(New SilaGenericTableColumn With {
                    .FieldName = "row_index",
                    .Caption = "ت.ت",
                    .Alignment = "center",
                    .Width = 55
                })
            End If

            For i = 0 To rawData.Columns.Count - 1
                Dim column As DataColumn = rawData.Columns(i)
                If column Is Nothing Then
                    Continue For
                End If

                ' Field names are positional (c1, c2, ...) and built from the source ordinal, so
                ' the leading row_index column does not shift them; the caption keeps the source
                ' column name after outgoing-text normalization.
                Dim reportColumn As New SilaGenericTableColumn With {
                    .FieldName = "c" & (i + 1).ToString(CultureInfo.InvariantCulture),
                    .Caption = SilaResultFormatter.NormalizeOutgoingText(column.ColumnName),
                    .Alignment = "center",
                    .Width = ResolveWidth(column.ColumnName)
                }
                report.Columns.Add(reportColumn)
            Next

            ' Runs after every column has been added, so the comparison sees the final projected
            ' captions.
            LogFinalColumnSet(plan, report, logContext)

            ' The upper bound is the smaller of the cap and the row count: a cap of 50 with 120
            ' rows copies rows 0 to 49, and no cap copies all 120.
            For rowIndex = 0 To (If(appliedRowCap.HasValue, Math.Min(appliedRowCap.Value, rawData.Rows.Count), rawData.Rows.Count)) - 1
                Dim row As DataRow = rawData.Rows(rowIndex)
                If row Is Nothing Then
                    Continue For
                End If

                Dim reportRow As New SilaGenericTableRow()
                If accountStatement Then
                    ' The sequence number is the 1-based position in rawData, so it stays aligned
                    ' with the source row even if a null row was skipped.
                    reportRow.Cells.Add(SilaResultFormatter.FormatIdentifierValue(rowIndex + 1))
                End If

                ' Adds one cell per source column in collection order, matching the column order
                ' added above; FormatCellValue receives the column name so formatting can depend
                ' on it.
                For Each column As DataColumn In rawData.Columns
                    reportRow.Cells.Add(SilaResultFormatter.FormatCellValue(plan, column.ColumnName, row(column)))
                Next

                report.Rows.Add(reportRow)
            Next
        End If

        ' Footer items are built last because several footer builders set FooterTitle and replace
        ' Caption on the report already created; an empty list leaves FooterItems unchanged.
        Dim footerItems As List(Of SilaReportFooterItem) = BuildFooterItems(plan, rawData, report, logContext)

        If footerItems.Count > 0 Then
            report.FooterItems.AddRange(footerItems)
        End If

        Return report
    End Function

    ''' <summary>
    ''' Writes a fixed seven-column grid and walks the capped rows once, grouping consecutive rows
    ''' that share a parent key. Rows are not sorted, so a parent that appears in two separate runs
    ''' produces two blocks. Example: parent ids 5, 5, 9 give header 5, two details, total 5, header
    ''' 9, one detail, total 9.
    ''' </summary>
    Private Shared Sub BuildJournalMovementGroupedProjection(report As SilaGenericTableReport, plan As SilaQueryPlan, rawData As DataTable, appliedRowCap As Integer?, logContext As SilaAiLogContext)
        If report Is Nothing OrElse rawData Is Nothing OrElse rawData.Columns Is Nothing Then
            Return
        End If

        ' These seven columns fix the cell count: every header, detail and total row below adds
        ' exactly seven cells in this order.
        AddJournalGroupColumn(report, "account_no", U("0631062706280634"), "center", 95)
        AddJournalGroupColumn(report, "account_name", U("0627064406340639"), "right", 210)
        AddJournalGroupColumn(report, "opening_balance", U("0627064406310635064A062F"), "center", 95)
        AddJournalGroupColumn(report, "total_debit", U("062C0645064406270638064A"), "center", 95)
        AddJournalGroupColumn(report, "total_credit", U("0625062C0645064406270644064A"), "center", 95)
        AddJournalGroupColumn(report, "net_movement", U("06240630063506270641064A"), "center", 95)
        AddJournalGroupColumn(report, "current_balance", U("0627064406310635064A062F"), "center", 95)

        ' Parent columns are looked up by exact name and may be absent (-1). In that case
        ' ReadColumnText yields "", every row gets the key no_parent, and all rows fall into one
        ' group.
        Dim parentIdIndex As Integer = GetColumnIndex(rawData, "__ParentTreeID")
        Dim parentNoIndex As Integer = GetColumnIndex(rawData, "__ParentTreeNum")
        Dim parentNameIndex As Integer = GetColumnIndex(rawData, "__ParentTreeName")
        ' Data columns are matched by normalized caption, so differences in spacing, tatweel or
        ' underscores in the source headers still match; a missing column reads as "" or 0.
        Dim accountNoIndex As Integer = FindColumnIndex(rawData, U("0631062706280634"))
        Dim accountNameIndex As Integer = FindColumnIndex(rawData, U("0627064406340639"))
        Dim openingIndex As Integer = FindColumnIndex(rawData, U("0627064406310635064A062F"))
        Dim debitIndex As Integer = FindColumnIndex(rawData, U("062C0645064406270638064A"))
        Dim creditIndex As Integer = FindColumnIndex(rawData, U("0625062C0645064406270644064A"))
        Dim netIndex As Integer = FindColumnIndex(rawData, U("06240630063506270641064A"))
        Dim currentIndex As Integer = FindColumnIndex(rawData, U("0627064406310635064A062F"))
        ' Applies the same cap rule as the flat path in Build.
        Dim rowLimit As Integer = If(appliedRowCap.HasValue, Math.Min(appliedRowCap.Value, rawData.Rows.Count), rawData.Rows.Count)
        ' Nothing marks that no group is open yet, so the first row opens a group without writing
        ' a total first.
        Dim currentGroupKey As String = Nothing
        Dim currentGroupLabel As String = ""
        Dim groupOpening As Decimal = 0D
        Dim groupDebit As Decimal = 0D
        Dim groupCredit As Decimal = 0D
        Dim groupNet As Decimal = 0D
        Dim groupCurrent As Decimal = 0D
        Dim groupedRowsCount As Integer = 0

        For rowIndex = 0 To rowLimit - 1
            Dim row As DataRow = rawData.Rows(rowIndex)
            If row Is Nothing Then
                Continue For
            End If

            Dim groupKey As String = BuildJournalGroupKey(row, parentIdIndex, parentNoIndex, parentNameIndex)
            Dim groupLabel As String = BuildJournalGroupLabel(row, parentNoIndex, parentNameIndex)

            ' Keys are compared case-insensitively. A change of key closes the previous group with
            ' its totals, resets the accumulators and writes the new header before this row's
            ' detail.
            If currentGroupKey Is Nothing OrElse Not String.Equals(currentGroupKey, groupKey, StringComparison.OrdinalIgnoreCase) Then
                If currentGroupKey IsNot Nothing Then
                    report.Rows.Add(BuildJournalGroupTotalRow(currentGroupLabel, groupOpening, groupDebit, groupCredit, groupNet, groupCurrent))
                End If

                currentGroupKey = groupKey
                currentGroupLabel = groupLabel
                groupOpening = 0D
                groupDebit = 0D
                groupCredit = 0D
                groupNet = 0D
                groupCurrent = 0D
                groupedRowsCount = 0
                report.Rows.Add(BuildJournalGroupHeaderRow(groupLabel))
            End If

            ' Missing or unreadable cells count as 0, both in the detail cells shown and in the
            ' group sums.
            Dim opening As Decimal = ReadColumnDecimal(row, openingIndex)
            Dim debit As Decimal = ReadColumnDecimal(row, debitIndex)
            Dim credit As Decimal = ReadColumnDecimal(row, creditIndex)
            Dim net As Decimal = ReadColumnDecimal(row, netIndex)
            Dim current As Decimal = ReadColumnDecimal(row, currentIndex)

            Dim detailRow As New SilaGenericTableRow()
            detailRow.Cells.Add(ReadColumnText(row, accountNoIndex))
            ' Two leading spaces indent the account name under its group header.
            detailRow.Cells.Add("  " & ReadColumnText(row, accountNameIndex))
            detailRow.Cells.Add(SilaResultFormatter.FormatMoneyValue(opening))
            detailRow.Cells.Add(SilaResultFormatter.FormatMoneyValue(debit))
            detailRow.Cells.Add(SilaResultFormatter.FormatMoneyValue(credit))
            detailRow.Cells.Add(SilaResultFormatter.FormatMoneyValue(net))
            detailRow.Cells.Add(SilaResultFormatter.FormatMoneyValue(current))
            report.Rows.Add(detailRow)

            ' Group totals accumulate the parsed Decimal values rather than the formatted text, so
            ' money formatting cannot affect the sums.
            groupOpening += opening
            groupDebit += debit
            groupCredit += credit
            groupNet += net
            groupCurrent += current
            groupedRowsCount += 1
        Next

        ' Closes the last open group. When every row was skipped no group was ever opened, and no
        ' total is written.
        If currentGroupKey IsNot Nothing Then
            report.Rows.Add(BuildJournalGroupTotalRow(currentGroupLabel, groupOpening, groupDebit, groupCredit, groupNet, groupCurrent))
        End If
    End Sub

    ''' <summary>
    ''' Used only by the grouped projection; FieldName here is a fixed name, unlike the positional
    ''' c1, c2 names of the flat path.
    ''' </summary>
    Private Shared Sub AddJournalGroupColumn(report As SilaGenericTableReport, fieldName As String, caption As String, alignment As String, width As Integer)
        report.Columns.Add(New SilaGenericTableColumn With {
            .FieldName = fieldName,
            .Caption = caption,
            .Alignment = alignment,
            .Width = width
        })
    End Sub

    ''' <summary>
    ''' RowKind tags the row for the renderer. Only the second (name) cell carries text, and the
    ''' other six stay empty to keep the seven-cell layout.
    ''' </summary>
    Private Shared Function BuildJournalGroupHeaderRow(groupLabel As String) As SilaGenericTableRow
        Dim headerRow As New SilaGenericTableRow With {
            .RowKind = "journal_group_header"
        }
        headerRow.Cells.Add("")
        headerRow.Cells.Add(U("0627064406310635064A062F064406640020") & groupLabel)
        headerRow.Cells.Add("")
        headerRow.Cells.Add("")
        headerRow.Cells.Add("")
        headerRow.Cells.Add("")
        headerRow.Cells.Add("")
        Return headerRow
    End Function

    ''' <summary>
    ''' Uses the same seven-cell layout as the detail rows: the label goes in the name cell and the
    ''' group sums are formatted as money in the value cells.
    ''' </summary>
    Private Shared Function BuildJournalGroupTotalRow(groupLabel As String, openingValue As Decimal, debitValue As Decimal, creditValue As Decimal, netValue As Decimal, currentValue As Decimal) As SilaGenericTableRow
        Dim totalRow As New SilaGenericTableRow With {
            .RowKind = "journal_group_total"
        }
        totalRow.Cells.Add("")
        totalRow.Cells.Add(U("0625062C06450627064A064A003D0020") & groupLabel)
        totalRow.Cells.Add(SilaResultFormatter.FormatMoneyValue(openingValue))
        totalRow.Cells.Add(SilaResultFormatter.FormatMoneyValue(debitValue))
        totalRow.Cells.Add(SilaResultFormatter.FormatMoneyValue(creditValue))
        totalRow.Cells.Add(SilaResultFormatter.FormatMoneyValue(netValue))
        totalRow.Cells.Add(SilaResultFormatter.FormatMoneyValue(currentValue))
        Return totalRow
    End Function

    ''' <summary>
    ''' Prefers a parent id other than "" and "0" (for example "id:42"). Otherwise it uses number
    ''' and name (for example "text:100|Cash", even if one side is empty), and otherwise
    ''' "no_parent". The prefixes keep an id key from colliding with a text key.
    ''' </summary>
    Private Shared Function BuildJournalGroupKey(row As DataRow, parentIdIndex As Integer, parentNoIndex As Integer, parentNameIndex As Integer) As String
        Dim parentId As String = ReadColumnText(row, parentIdIndex)
        Dim parentNo As String = ReadColumnText(row, parentNoIndex)
        Dim parentName As String = ReadColumnText(row, parentNameIndex)

        If parentId <> "" AndAlso parentId <> "0" Then
            Return "id:" & parentId
        End If

        If parentNo <> "" OrElse parentName <> "" Then
            Return "text:" & parentNo & "|" & parentName
        End If

        Return "no_parent"
    End Function

    ''' <summary>
    ''' CombineCodeAndName already returns whichever part exists, so the later FirstNonEmpty
    ''' arguments matter only when it yields blank; when both parts are empty the fixed fallback
    ''' label is used.
    ''' </summary>
    Private Shared Function BuildJournalGroupLabel(row As DataRow, parentNoIndex As Integer, parentNameIndex As Integer) As String
        Dim parentNo As String = ReadColumnText(row, parentNoIndex)
        Dim parentName As String = ReadColumnText(row, parentNameIndex)
        Dim fullLabel As String = FirstNonEmpty(CombineCodeAndName(parentNo, parentName), parentName, parentNo)

        If fullLabel <> "" Then
            Return fullLabel
        End If

        Return U("0644064706440020064506460020063306460648064806250020063A064A0631")
    End Function

    ''' <summary>
    ''' "100" and "Cash" give "100 - Cash". When only one part is non-blank, that part is returned
    ''' trimmed; two blank parts give "". Nothing is treated as "".
    ''' </summary>
    Private Shared Function CombineCodeAndName(code As String, name As String) As String
        Dim left As String = (If(code, "")).Trim()
        Dim right As String = (If(name, "")).Trim()

        If left <> "" AndAlso right <> "" Then
            Return left & " - " & right
        End If

        If left <> "" Then
            Return left
        End If

        Return right
    End Function

    ''' <summary>
    ''' Returns the first value that is not null or whitespace, trimmed; returns "" when there is
    ''' none or when the array itself is Nothing.
    ''' </summary>
    Private Shared Function FirstNonEmpty(ParamArray values As String()) As String
        If values Is Nothing Then
            Return ""
        End If

        For Each value In values
            If Not String.IsNullOrWhiteSpace(value) Then
                Return value.Trim()
            End If
        Next

        Return ""
    End Function

    ''' <summary>
    ''' Looks the name up directly in DataColumnCollection, unlike FindColumnIndex, which compares
    ''' normalized captions; -1 signals absence to the readers below.
    ''' </summary>
    Private Shared Function GetColumnIndex(table As DataTable, columnName As String) As Integer
        If table Is Nothing OrElse table.Columns Is Nothing OrElse String.IsNullOrWhiteSpace(columnName) Then
            Return -1
        End If

        If Not table.Columns.Contains(columnName) Then
            Return -1
        End If

        Return table.Columns(columnName).Ordinal
    End Function

    ''' <summary>
    ''' Negative or out-of-range indexes, null rows and DBNull all read as "", so callers can pass
    ''' -1 for a missing column without checking first.
    ''' </summary>
    Private Shared Function ReadColumnText(row As DataRow, columnIndex As Integer) As String
        If row Is Nothing OrElse columnIndex < 0 OrElse row.Table Is Nothing OrElse columnIndex >= row.Table.Columns.Count Then
            Return ""
        End If

        Dim value As Object = row(columnIndex)
        If value Is Nothing OrElse value Is DBNull.Value Then
            Return ""
        End If

        ' Invariant conversion keeps numbers and dates culture-independent before the text is
        ' normalized and trimmed.
        Return SilaResultFormatter.NormalizeOutgoingText(Convert.ToString(value, CultureInfo.InvariantCulture)).Trim()
    End Function

    ''' <summary>
    ''' Follows the same bounds rule as ReadColumnText; a missing column or an unparsable value
    ''' gives 0.
    ''' </summary>
    Private Shared Function ReadColumnDecimal(row As DataRow, columnIndex As Integer) As Decimal
        If row Is Nothing OrElse columnIndex < 0 OrElse row.Table Is Nothing OrElse columnIndex >= row.Table.Columns.Count Then
            Return 0D
        End If

        Return ReadDecimal(row(columnIndex))
    End Function

    ''' <summary>
    ''' Dispatch order matters. An account statement plan wins even if it is also a journal plan,
    ''' and journal plans (grouped or not) are checked before the receipt measure. Anything else
    ''' goes to the generic builder, which can itself divert to the inventory builder.
    ''' </summary>
    Private Shared Function BuildFooterItems(plan As SilaQueryPlan, rawData As DataTable, report As SilaGenericTableReport, logContext As SilaAiLogContext) As List(Of SilaReportFooterItem)
        If IsAccountStatementPlan(plan) Then
            Return BuildAccountStatementFooterItems(plan, rawData, report, logContext)
        End If

        If IsJournalMovementReportPlan(plan) Then
            Return BuildJournalMovementReportFooterItems(plan, rawData, report, logContext)
        End If

        If plan IsNot Nothing AndAlso String.Equals(If(plan.Measure, ""), "receipt_movement_report", StringComparison.OrdinalIgnoreCase) Then
            Return BuildReceiptMovementReportFooterItems(plan, rawData, report, logContext)
        End If

        Return BuildGenericFooterItems(plan, rawData, report, logContext)
    End Function

    ''' <summary>
    ''' Requires the debit, credit, balance and document type columns; if any one is missing, the
    ''' footer is empty. Totals use every row of rawData, not only the capped rows.
    ''' </summary>
    Private Shared Function BuildAccountStatementFooterItems(plan As SilaQueryPlan, rawData As DataTable, report As SilaGenericTableReport, logContext As SilaAiLogContext) As List(Of SilaReportFooterItem)
        Dim footerItems As New List(Of SilaReportFooterItem)()

        If rawData Is Nothing OrElse rawData.Columns Is Nothing Then
            Return footerItems
        End If

        ' Each column may appear under several spellings; normalization removes tatweel, so the
        ' stretched spellings match the plain ones.
        Dim debitIndex As Integer = FindColumnIndex(rawData, "مدين", "مـديـن")
        Dim creditIndex As Integer = FindColumnIndex(rawData, "دائن", "دائــن")
        Dim balanceIndex As Integer = FindColumnIndex(rawData, "الرصيد", "الرصيـد")
        Dim documentTypeIndex As Integer = FindColumnIndex(rawData, "نوع المستند")

        If debitIndex < 0 OrElse creditIndex < 0 OrElse balanceIndex < 0 OrElse documentTypeIndex < 0 Then
            Return footerItems
        End If

        Dim hasExplicitPeriod As Boolean = HasExplicitStatementPeriod(plan)
        ' An opening-balance row is recognised only when there is an explicit period, and only in
        ' row 0. Example: row 0 is the previous-balance document with balance 100, followed by
        ' debits 50 and 0 and credits 0 and 30. The opening balance is 100 and the sums start at
        ' row 1, giving debit 50 and credit 30.
        Dim hasOpeningBalanceRow As Boolean = hasExplicitPeriod AndAlso rawData.Rows.Count > 0 AndAlso IsOpeningBalanceRow(rawData.Rows(0), documentTypeIndex)
        Dim openingBalance As Decimal = If(hasOpeningBalanceRow, ReadDecimal(rawData.Rows(0)(balanceIndex)), 0D)
        Dim startIndex As Integer = If(hasOpeningBalanceRow, 1, 0)
        Dim totalDebit As Decimal = SumColumn(rawData, debitIndex, startIndex)
        Dim totalCredit As Decimal = SumColumn(rawData, creditIndex, startIndex)
        ' The final balance is read from the last row's balance column, not computed from the
        ' totals.
        Dim finalBalance As Decimal = If(rawData.Rows.Count = 0, 0D, ReadDecimal(rawData.Rows(rawData.Rows.Count - 1)(balanceIndex)))
        Dim derivedFinalBalance As Decimal = If(hasExplicitPeriod, openingBalance + totalDebit - totalCredit, totalDebit - totalCredit)
        Dim difference As Decimal = finalBalance - derivedFinalBalance

        If report IsNot Nothing Then
            report.FooterTitle = "إجماليات كشف الحساب"
        End If

        ' With a period, the footer shows the opening balance and the period totals; without one,
        ' it shows plain totals. Both variants end with the highlighted final balance.
        If hasExplicitPeriod Then
            footerItems.Add(New SilaReportFooterItem With {
                .Caption = "الرصيد السابق",
                .ValueText = SilaResultFormatter.FormatMoneyValue(openingBalance),
                .ValueKind = "opening_balance"
            })
            footerItems.Add(New SilaReportFooterItem With {
                .Caption = "إجمالي المدين خلال الفترة",
                .ValueText = SilaResultFormatter.FormatMoneyValue(totalDebit),
                .ValueKind = "period_total_debit"
            })
            footerItems.Add(New SilaReportFooterItem With {
                .Caption = "إجمالي الدائن خلال الفترة",
                .ValueText = SilaResultFormatter.FormatMoneyValue(totalCredit),
                .ValueKind = "period_total_credit"
            })
        Else
            footerItems.Add(New SilaReportFooterItem With {
                .Caption = "إجمالي المدين",
                .ValueText = SilaResultFormatter.FormatMoneyValue(totalDebit),
                .ValueKind = "total_debit"
            })
            footerItems.Add(New SilaReportFooterItem With {
                .Caption = "إجمالي الدائن",
                .ValueText = SilaResultFormatter.FormatMoneyValue(totalCredit),
                .ValueKind = "total_credit"
            })
        End If

        footerItems.Add(New SilaReportFooterItem With {
            .Caption = "الرصيد النهائي",
            .ValueText = SilaResultFormatter.FormatMoneyValue(finalBalance),
            .ValueKind = "final_balance",
            .Highlight = True
        })

        Return footerItems
    End Function

    ''' <summary>
    ''' Counts every source row as a receipt and sums the value and discount columns, found by
    ''' Arabic caption or by raw field name. Returns an empty list when the table is empty or both
    ''' columns are missing; a single missing column contributes 0.
    ''' </summary>
    Private Shared Function BuildReceiptMovementReportFooterItems(plan As SilaQueryPlan, rawData As DataTable, report As SilaGenericTableReport, logContext As SilaAiLogContext) As List(Of SilaReportFooterItem)
        Dim footerItems As New List(Of SilaReportFooterItem)()

        If rawData Is Nothing OrElse rawData.Columns Is Nothing OrElse rawData.Rows.Count = 0 Then
            Return footerItems
        End If

        Dim totalValueIndex As Integer = FindColumnIndex(rawData, "القيمة", "EsalAlQema")
        Dim totalDiscountIndex As Integer = FindColumnIndex(rawData, "الخصم", "EsalAlkhasm")

        If totalValueIndex < 0 AndAlso totalDiscountIndex < 0 Then
            Return footerItems
        End If

        Dim totalValue As Decimal = If(totalValueIndex < 0, 0D, SumColumn(rawData, totalValueIndex))
        Dim totalDiscount As Decimal = If(totalDiscountIndex < 0, 0D, SumColumn(rawData, totalDiscountIndex))
        Dim netValue As Decimal = totalValue + totalDiscount
        Dim totalValueText As String = SilaResultFormatter.FormatMoneyValue(totalValue)
        Dim totalDiscountText As String = SilaResultFormatter.FormatMoneyValue(totalDiscount)
        Dim netValueText As String = SilaResultFormatter.FormatMoneyValue(netValue)

        footerItems.Add(New SilaReportFooterItem With {
            .Caption = "عدد الإيصالات",
            .ValueText = SilaResultFormatter.FormatIdentifierValue(rawData.Rows.Count),
            .ValueKind = "receipt_count"
        })
        footerItems.Add(New SilaReportFooterItem With {
            .Caption = "إجمالي القيمة",
            .ValueText = totalValueText,
            .ValueKind = "receipt_total_value"
        })
        footerItems.Add(New SilaReportFooterItem With {
            .Caption = "إجمالي الخصم",
            .ValueText = totalDiscountText,
            .ValueKind = "receipt_total_discount"
        })
        footerItems.Add(New SilaReportFooterItem With {
            .Caption = "الصافي",
            .ValueText = netValueText,
            .ValueKind = "receipt_net_value",
            .Highlight = True
        })

        ' Replaces the default caption with one that carries the three formatted totals. The texts
        ' are computed once and reused, so the footer and the caption always show the same
        ' figures.
        If report IsNot Nothing Then
            report.FooterTitle = "إجماليات حركة الإيصالات"
            report.Caption = BuildReceiptMovementCaption(plan, totalValueText, totalDiscountText, netValueText)
        End If

        Return footerItems
    End Function

    ''' <summary>
    ''' Reached only for journal plans, so plan is non-null when Measure is read. The grouped
    ''' measure looks for its own debit and credit captions, and the flat measure looks for
    ''' different ones. The count item is the number of source rows: accounts for the grouped
    ''' report, entries otherwise.
    ''' </summary>
    Private Shared Function BuildJournalMovementReportFooterItems(plan As SilaQueryPlan, rawData As DataTable, report As SilaGenericTableReport, logContext As SilaAiLogContext) As List(Of SilaReportFooterItem)
        Dim footerItems As New List(Of SilaReportFooterItem)()

        If rawData Is Nothing OrElse rawData.Columns Is Nothing OrElse rawData.Rows.Count = 0 Then
            Return footerItems
        End If

        Dim isGroupedInternal As Boolean = String.Equals(If(plan.Measure, ""), "journal_movement_group_report", StringComparison.OrdinalIgnoreCase)
        Dim debitCandidates As String() = If(isGroupedInternal,
            New String() {U("062C0645064406270638064A")},
            New String() {U("0645062F064A0646")})
        Dim creditCandidates As String() = If(isGroupedInternal,
            New String() {U("0625062C0645064406270644064A")},
            New String() {U("062F0627064A0646")})
        Dim debitIndex As Integer = FindColumnIndex(rawData, debitCandidates)
        Dim creditIndex As Integer = FindColumnIndex(rawData, creditCandidates)

        If debitIndex < 0 AndAlso creditIndex < 0 Then
            Return footerItems
        End If

        Dim totalDebit As Decimal = If(debitIndex < 0, 0D, SumColumn(rawData, debitIndex))
        Dim totalCredit As Decimal = If(creditIndex < 0, 0D, SumColumn(rawData, creditIndex))
        ' Example: a debit total of 1000 and a credit total of 750 give 250, which is shown as the
        ' highlighted item.
        Dim difference As Decimal = totalDebit - totalCredit
        Dim totalDebitText As String = SilaResultFormatter.FormatMoneyValue(totalDebit)
        Dim totalCreditText As String = SilaResultFormatter.FormatMoneyValue(totalCredit)
        Dim differenceText As String = SilaResultFormatter.FormatMoneyValue(difference)

        footerItems.Add(New SilaReportFooterItem With {
            .Caption = If(isGroupedInternal, U("0639062F062F0020064806350641064806450020064406640020064406360627064A0627"), U("0639062F062F0020062706440642064A064806320627062A")),
            .ValueText = SilaResultFormatter.FormatIdentifierValue(rawData.Rows.Count),
            .ValueKind = If(isGroupedInternal, "journal_account_count", "journal_entry_count")
        })
        footerItems.Add(New SilaReportFooterItem With {
            .Caption = U("0625062C06450627064A064A00200627064406450649063800"),
            .ValueText = totalDebitText,
            .ValueKind = "journal_total_debit"
        })
        footerItems.Add(New SilaReportFooterItem With {
            .Caption = U("0625062C06450627064A064A00200627064406440627062006"),
            .ValueText = totalCreditText,
            .ValueKind = "journal_total_credit"
        })
        footerItems.Add(New SilaReportFooterItem With {
            .Caption = U("0627064406310635064A062F00200627064406400061002006340627064A"),
            .ValueText = differenceText,
            .ValueKind = "journal_difference",
            .Highlight = True
        })

        ' Sets the footer title and replaces the caption, as the receipt builder does.
        If report IsNot Nothing Then
            report.FooterTitle = U("0625062C064506270644064A06440627062A0020063A0634063306280020062706440633006A0067006C02")
            report.Caption = BuildJournalMovementCaption(plan, totalDebitText, totalCreditText, differenceText)
        End If

        Return footerItems
    End Function

    ''' <summary>
    ''' Builds a caption of the title, the optional filter parts and the three totals, joined with "
    ''' - ". Each optional part is added only when its value is non-empty.
    ''' </summary>
    Private Shared Function BuildJournalMovementCaption(plan As SilaQueryPlan, totalDebitText As String, totalCreditText As String, differenceText As String) As String
        Dim parts As New List(Of String) From {
            SilaResultFormatter.BuildTitle(plan)
        }

        ' The period is added only when both From and To are non-blank.
        If plan IsNot Nothing AndAlso plan.DateRange IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(plan.DateRange.From) AndAlso Not String.IsNullOrWhiteSpace(plan.DateRange.To) Then
            parts.Add(U("0627064406310641063906420627063A00200645062606340020063306300020242780020") & ": " & plan.DateRange.From.Trim() & " " & U("0627064606240630") & " " & plan.DateRange.To.Trim())
        End If

        ' A document type name takes precedence over the raw document type value, and at most one
        ' of the two is shown.
        Dim documentTypeName As String = SilaSqlFilterBuilder.GetFilterValue(plan, "document_type_name")
        Dim documentType As String = SilaSqlFilterBuilder.GetFilterValue(plan, "document_type")

        If documentTypeName <> "" Then
            parts.Add(U("0646064206370627064A0627003A0020") & ": " & documentTypeName)
        ElseIf documentType <> "" Then
            parts.Add(U("0646064206370627064A0627003A0020") & ": " & documentType)
        End If

        Dim accountName As String = ""
        ' The account label falls back from Name to Text and then to the numeric Id in invariant
        ' form.
        If plan IsNot Nothing AndAlso plan.Entities IsNot Nothing AndAlso plan.Entities.Account IsNot Nothing Then
            accountName = If(plan.Entities.Account.Name, "").Trim()
            If accountName = "" Then
                accountName = If(plan.Entities.Account.Text, "").Trim()
            End If
            If accountName = "" AndAlso plan.Entities.Account.Id.HasValue Then
                accountName = plan.Entities.Account.Id.Value.ToString(CultureInfo.InvariantCulture)
            End If
        End If

        If accountName <> "" Then
            parts.Add(U("0627064406310635064A062F00200627064406310626062E06390403") & ": " & accountName)
        End If

        ' Tree cost and currency each prefer a name filter and fall back to the matching id
        ' filter.
        Dim treeCostName As String = SilaSqlFilterBuilder.GetFilterValue(plan, "tree_cost_name")
        If treeCostName = "" Then
            treeCostName = SilaSqlFilterBuilder.GetFilterValue(plan, "tree_cost_id")
        End If
        If treeCostName <> "" Then
            parts.Add(U("0645064A062F0627063A00200627064406330646062F0648064106270020002000640670063600920062") & ": " & treeCostName)
        End If

        Dim currencyName As String = SilaSqlFilterBuilder.GetFilterValue(plan, "currency_name")
        If currencyName = "" Then
            currencyName = SilaSqlFilterBuilder.GetFilterValue(plan, "currency_id")
        End If
        If currencyName <> "" Then
            parts.Add(U("0639064306260639806A0020") & ": " & currencyName)
        End If

        ' "deleted" equal to "1" wins over "document_wait" equal to "1", so at most one status
        ' part is added.
        If String.Equals(SilaSqlFilterBuilder.GetFilterValue(plan, "deleted"), "1", StringComparison.OrdinalIgnoreCase) Then
            parts.Add(U("0627064406310649063906200639005E0020") & ": " & U("0645063406340648062800260000006B"))
        ElseIf String.Equals(SilaSqlFilterBuilder.GetFilterValue(plan, "document_wait"), "1", StringComparison.OrdinalIgnoreCase) Then
            parts.Add(U("0627064406310649063906200639005E0020") & ": " & U("0645063306390637065B0006"))
        End If

        parts.Add(U("0625062C064506270644064A064A00200627064406450649063800200020") & ": " & totalDebitText)
        parts.Add(U("0625062C064506270644064A00200627064406440627062006450072007A") & ": " & totalCreditText)
        parts.Add(U("0627064406310635064A062F00200627064406400061002006340627064A") & ": " & differenceText)

        ' The whole caption passes through outgoing-text normalization once, after joining.
        Return SilaResultFormatter.NormalizeOutgoingText(String.Join(" - ", parts))
    End Function

    ''' <summary>
    ''' Has the same structure as the journal caption, but document type comes before the period,
    ''' and there is no account, cost or currency part.
    ''' </summary>
    Private Shared Function BuildReceiptMovementCaption(plan As SilaQueryPlan, totalValueText As String, totalDiscountText As String, netValueText As String) As String
        Dim parts As New List(Of String) From {
            SilaResultFormatter.BuildTitle(plan)
        }

        Dim documentTypeName As String = SilaSqlFilterBuilder.GetFilterValue(plan, "document_type_name")
        Dim documentType As String = SilaSqlFilterBuilder.GetFilterValue(plan, "document_type")

        If documentTypeName <> "" Then
            parts.Add("نوع الدفتر: " & documentTypeName)
        ElseIf documentType <> "" Then
            parts.Add("نوع الدفتر: " & documentType)
        End If

        If plan IsNot Nothing AndAlso plan.DateRange IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(plan.DateRange.From) AndAlso Not String.IsNullOrWhiteSpace(plan.DateRange.To) Then
            parts.Add("الفترة: " & plan.DateRange.From.Trim() & " إلى " & plan.DateRange.To.Trim())
        End If

        If String.Equals(SilaSqlFilterBuilder.GetFilterValue(plan, "deleted"), "1", StringComparison.OrdinalIgnoreCase) Then
            parts.Add("الحالة: محذوفة")
        ElseIf String.Equals(SilaSqlFilterBuilder.GetFilterValue(plan, "document_wait"), "1", StringComparison.OrdinalIgnoreCase) Then
            parts.Add("الحالة: معلقة")
        End If

        parts.Add("إجمالي القيمة: " & totalValueText)
        parts.Add("إجمالي الخصم: " & totalDiscountText)
        parts.Add("الصافي: " & netValueText)

        Return SilaResultFormatter.NormalizeOutgoingText(String.Join(" - ", parts))
    End Function

    ''' <summary>
    ''' Inventory value plans are diverted before the generic logic. Other plans get one total per
    ''' column that ShouldSumVisibleColumn accepts, in source column order.
    ''' </summary>
    Private Shared Function BuildGenericFooterItems(plan As SilaQueryPlan, rawData As DataTable, report As SilaGenericTableReport, logContext As SilaAiLogContext) As List(Of SilaReportFooterItem)
        If plan IsNot Nothing AndAlso String.Equals(If(plan.Measure, ""), "inventory_value_report", StringComparison.OrdinalIgnoreCase) Then
            Return BuildInventoryValueReportFooterItems(plan, rawData, report, logContext)
        End If

        Dim footerItems As New List(Of SilaReportFooterItem)()

        If rawData Is Nothing OrElse rawData.Columns Is Nothing OrElse rawData.Rows.Count = 0 Then
            Return footerItems
        End If

        Dim footerSafeColumns As New List(Of String)()

        For columnIndex = 0 To rawData.Columns.Count - 1
            Dim column As DataColumn = rawData.Columns(columnIndex)
            If column Is Nothing OrElse Not ShouldSumVisibleColumn(plan, column, rawData) Then
                Continue For
            End If

            Dim footerTotal As Decimal = SumColumn(rawData, columnIndex)
            ' Receipt and invoice plans use the default money format; all other plans pass 2 to
            ' the two-argument overload.
            Dim totalText As String = If(SilaBusinessRules.IsReceiptsPlan(plan) OrElse SilaBusinessRules.IsInvoicesPlan(plan), SilaResultFormatter.FormatMoneyValue(footerTotal), SilaResultFormatter.FormatMoneyValue(footerTotal, 2))

            footerItems.Add(New SilaReportFooterItem With {
                .Caption = SilaResultFormatter.NormalizeOutgoingText(column.ColumnName),
                .ValueText = totalText,
                .ValueKind = "visible_numeric_total"
            })

            footerSafeColumns.Add(column.ColumnName)
        Next

        ' FooterTitle is set only when at least one column qualified, so a report without summable
        ' columns gets no footer title.
        If footerItems.Count > 0 AndAlso report IsNot Nothing Then
            report.FooterTitle = "إجمالي القيم المعروضة"
        End If

        Return footerItems
    End Function

    ''' <summary>
    ''' Sums one value column, found by an Arabic caption or by ItemQema, over all rows; an empty
    ''' table or a missing column yields no footer.
    ''' </summary>
    Private Shared Function BuildInventoryValueReportFooterItems(plan As SilaQueryPlan, rawData As DataTable, report As SilaGenericTableReport, logContext As SilaAiLogContext) As List(Of SilaReportFooterItem)
        Dim footerItems As New List(Of SilaReportFooterItem)()

        If rawData Is Nothing OrElse rawData.Columns Is Nothing OrElse rawData.Rows.Count = 0 Then
            Return footerItems
        End If

        Dim valueIndex As Integer = FindColumnIndex(rawData, U("0642064506310649063A0635064A0647"), "ItemQema")
        If valueIndex < 0 Then
            Return footerItems
        End If

        Dim totalValue As Decimal = SumColumn(rawData, valueIndex)
        ' The value basis comes from the plan filter; when the filter is absent it is detected
        ' from the user's text. Its label is appended to the footer caption.
        Dim basisValue As String = SilaSqlFilterBuilder.GetFilterValue(plan, "inventory_value_basis")
        If basisValue = "" AndAlso plan IsNot Nothing Then
            basisValue = SilaBusinessRules.DetectInventoryValueBasis(plan.UserText)
        End If
        Dim basisLabel As String = SilaBusinessRules.GetInventoryValueBasisLabel(basisValue)
        Dim totalValueText As String = SilaResultFormatter.FormatMoneyValue(totalValue, 2)
        Dim inventoryCaptionLabel As String = U("0642063506410649283A") & " " & basisLabel

        footerItems.Add(New SilaReportFooterItem With {
            .Caption = inventoryCaptionLabel,
            .ValueText = totalValueText,
            .ValueKind = "inventory_value_total",
            .Highlight = True
        })

        ' Replaces the caption with the plan title followed by the formatted inventory total.
        If report IsNot Nothing Then
            report.FooterTitle = U("0625062C064506270644064A064106270054")
            report.Caption = SilaResultFormatter.NormalizeOutgoingText(SilaResultFormatter.BuildTitle(plan) & " - " & U("0642063506410649282EC02636006A00") & ": " & totalValueText)
        End If

        Return footerItems
    End Function

    ''' <summary>
    ''' Either the measure or the query shape can mark a plan as a statement; both comparisons
    ''' ignore case but do not trim.
    ''' </summary>
    Private Shared Function IsAccountStatementPlan(plan As SilaQueryPlan) As Boolean
        If plan Is Nothing Then
            Return False
        End If

        Return String.Equals(If(plan.Measure, ""), "account_statement", StringComparison.OrdinalIgnoreCase) OrElse
               String.Equals(If(plan.QueryShape, ""), "statement", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Requires the journals domain plus either journal movement measure, compared trimmed and
    ''' case-insensitively, so every grouped plan is also accepted here.
    ''' </summary>
    Private Shared Function IsJournalMovementReportPlan(plan As SilaQueryPlan) As Boolean
        If plan Is Nothing Then
            Return False
        End If

        Dim measure As String = (If(plan.Measure, "")).Trim()
        Return String.Equals((If(plan.Domain, "")).Trim(), "journals", StringComparison.OrdinalIgnoreCase) AndAlso
               (String.Equals(measure, "journal_movement_report", StringComparison.OrdinalIgnoreCase) OrElse
                String.Equals(measure, "journal_movement_group_report", StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>
    ''' Narrower than IsJournalMovementReportPlan: only the grouped measure selects the grouped
    ''' projection in Build.
    ''' </summary>
    Private Shared Function IsJournalMovementGroupReportPlan(plan As SilaQueryPlan) As Boolean
        If plan Is Nothing Then
            Return False
        End If

        Return String.Equals((If(plan.Domain, "")).Trim(), "journals", StringComparison.OrdinalIgnoreCase) AndAlso
               String.Equals((If(plan.Measure, "")).Trim(), "journal_movement_group_report", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' A period counts only when both ends are non-blank; a single open end means there is no
    ''' explicit period.
    ''' </summary>
    Private Shared Function HasExplicitStatementPeriod(plan As SilaQueryPlan) As Boolean
        If plan Is Nothing OrElse plan.DateRange Is Nothing Then
            Return False
        End If

        Return Not String.IsNullOrWhiteSpace(plan.DateRange.From) AndAlso Not String.IsNullOrWhiteSpace(plan.DateRange.To)
    End Function

    ''' <summary>
    ''' Compares the normalized document-type text with the normalized literal, so spacing and
    ''' tatweel differences are ignored; DBNull converts to "" and never matches.
    ''' </summary>
    Private Shared Function IsOpeningBalanceRow(row As DataRow, documentTypeIndex As Integer) As Boolean
        If row Is Nothing OrElse documentTypeIndex < 0 Then
            Return False
        End If

        Dim documentType As String = NormalizeCaption(Convert.ToString(row(documentTypeIndex), CultureInfo.InvariantCulture))
        Return documentType = NormalizeCaption("رصيد سابق")
    End Function

    ''' <summary>
    ''' Rules run in order and the first match decides. Blank names and names containing date,
    ''' identifier, price or running-balance words are excluded by substring. Next, the column needs
    ''' at least one parseable value. Finally, a numeric hint word or a numeric DataType admits it.
    ''' Matching ignores case, spaces and underscores.
    ''' </summary>
    Private Shared Function ShouldSumVisibleColumn(plan As SilaQueryPlan, column As DataColumn, rawData As DataTable) As Boolean
        If column Is Nothing OrElse rawData Is Nothing Then
            Return False
        End If

        Dim normalizedColumnName As String = NormalizeCaption(column.ColumnName)
        If normalizedColumnName = "" Then
            Return False
        End If

        If ContainsAny(normalizedColumnName, New String() {"تاريخ", "date"}) Then
            Return False
        End If

        ' This identifier exclusion runs before the numeric hints, so a name that contains both an
        ' identifier word and a hint word is never summed.
        If ContainsAny(normalizedColumnName, New String() {"رقم", "كود", "مستند", "قيد", "سطر", "id", "code", "number", "document", "qaid", "line", "row"}) Then
            Return False
        End If

        If ContainsAny(normalizedColumnName, New String() {"سعر", "price", "rate"}) Then
            Return False
        End If

        If ContainsAny(normalizedColumnName, New String() {"الرصيدالجاري", "runningbalance", "running_balance"}) Then
            Return False
        End If

        ' A column whose values all fail parsing is rejected here, even if its name contains a
        ' hint word.
        If Not ColumnHasNumericValues(rawData, column.Ordinal) Then
            Return False
        End If

        Dim numericHints As String() = {"كمية", "اجمالي", "إجمالي", "مجموع", "قيمة", "مدين", "دائن", "رصيد", "quantity", "qty", "amount", "total", "value", "debit", "credit", "balance"}
        If ContainsAny(normalizedColumnName, numericHints) Then
            Return True
        End If

        ' A column without a hint word is summed only when its DataType is one of the listed
        ' integer or floating-point types.
        Return IsNumericType(column.DataType)
    End Function

    ''' <summary>
    ''' Candidate order takes precedence: the first candidate that matches any column wins, and the
    ''' leftmost matching column is returned for it; -1 when nothing matches.
    ''' </summary>
    Private Shared Function FindColumnIndex(rawData As DataTable, ParamArray candidates As String()) As Integer
        If rawData Is Nothing OrElse rawData.Columns Is Nothing OrElse candidates Is Nothing Then
            Return -1
        End If

        For Each candidate In candidates
            Dim normalizedCandidate As String = NormalizeCaption(candidate)
            For columnIndex = 0 To rawData.Columns.Count - 1
                Dim column As DataColumn = rawData.Columns(columnIndex)
                If column IsNot Nothing AndAlso NormalizeCaption(column.ColumnName) = normalizedCandidate Then
                    Return columnIndex
                End If
            Next
        Next

        Return -1
    End Function

    ''' <summary>
    ''' Null, DBNull and unparsable cells add 0. A negative startRowIndex is treated as 0, and a
    ''' start past the last row gives 0.
    ''' </summary>
    Private Shared Function SumColumn(rawData As DataTable, columnIndex As Integer, Optional startRowIndex As Integer = 0) As Decimal
        If rawData Is Nothing OrElse columnIndex < 0 OrElse columnIndex >= rawData.Columns.Count Then
            Return 0D
        End If

        Dim result As Decimal = 0D
        For rowIndex = Math.Max(0, startRowIndex) To rawData.Rows.Count - 1
            Dim row As DataRow = rawData.Rows(rowIndex)
            If row IsNot Nothing Then
                result += ReadDecimal(row(columnIndex))
            End If
        Next

        Return result
    End Function

    ''' <summary>
    ''' Stops at the first parseable cell; a column holding only nulls, blanks or "-" returns False.
    ''' </summary>
    Private Shared Function ColumnHasNumericValues(rawData As DataTable, columnIndex As Integer) As Boolean
        If rawData Is Nothing OrElse columnIndex < 0 OrElse columnIndex >= rawData.Columns.Count Then
            Return False
        End If

        For Each row As DataRow In rawData.Rows
            If row Is Nothing Then
                Continue For
            End If

            Dim parsedValue As Decimal = 0D
            If TryReadDecimal(row(columnIndex), parsedValue) Then
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Collapses a parse failure to 0, so callers cannot tell an unreadable value from a real zero.
    ''' </summary>
    Private Shared Function ReadDecimal(value As Object) As Decimal
        Dim parsedValue As Decimal = 0D

        If TryReadDecimal(value, parsedValue) Then
            Return parsedValue
        End If

        Return 0D
    End Function

    ''' <summary>
    ''' The result is reset to 0 first, so it is 0 whenever False is returned.
    ''' </summary>
    Private Shared Function TryReadDecimal(value As Object, ByRef result As Decimal) As Boolean
        result = 0D

        ' Booleans are refused explicitly, because Convert.ToDecimal would otherwise turn True
        ' into 1 and a flag column would be summed.
        If value Is Nothing OrElse value Is DBNull.Value OrElse TypeOf value Is Boolean Then
            Return False
        End If

        Try
            ' Boxed numbers convert directly. A Double or Single too large for Decimal throws an
            ' OverflowException, which is swallowed, and the value falls through to text parsing.
            If TypeOf value Is Byte OrElse TypeOf value Is Int16 OrElse TypeOf value Is Int32 OrElse TypeOf value Is Int64 OrElse TypeOf value Is Decimal OrElse TypeOf value Is Double OrElse TypeOf value Is Single Then
                result = Convert.ToDecimal(value, CultureInfo.InvariantCulture)
                Return True
            End If
        Catch
        End Try

        ' Other values, such as strings, are parsed as text after normalization; a lone "-"
        ' placeholder counts as no value.
        Dim text As String = SilaResultFormatter.NormalizeOutgoingText(Convert.ToString(value, CultureInfo.InvariantCulture))
        If text = "" OrElse text = "-" Then
            Return False
        End If

        ' NumberStyles.Any with the invariant culture accepts signs, thousands separators,
        ' parentheses for negatives and exponents, so "(1,250.50)" parses as -1250.50.
        Return Decimal.TryParse(text, NumberStyles.Any, CultureInfo.InvariantCulture, result)
    End Function

    ''' <summary>
    ''' Only these seven types count; unsigned integers and every other type return False.
    ''' </summary>
    Private Shared Function IsNumericType(typeValue As Type) As Boolean
        If typeValue Is Nothing Then
            Return False
        End If

        Return typeValue Is GetType(Byte) OrElse
               typeValue Is GetType(Int16) OrElse
               typeValue Is GetType(Int32) OrElse
               typeValue Is GetType(Int64) OrElse
               typeValue Is GetType(Decimal) OrElse
               typeValue Is GetType(Double) OrElse
               typeValue Is GetType(Single)
    End Function

    ''' <summary>
    ''' The value is expected to be normalized already. Each candidate is normalized the same way,
    ''' blank candidates are ignored, and Contains is an ordinal substring test.
    ''' </summary>
    Private Shared Function ContainsAny(value As String, candidates As IEnumerable(Of String)) As Boolean
        If value = "" OrElse candidates Is Nothing Then
            Return False
        End If

        For Each candidate In candidates
            Dim normalizedCandidate As String = NormalizeCaption(candidate)
            If normalizedCandidate <> "" AndAlso value.Contains(normalizedCandidate) Then
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Produces the comparison form used by every caption match in this class. The text goes
    ''' through outgoing-text and Arabic normalization, is lower-cased invariantly, and loses
    ''' spaces, tatweel and underscores, so "Running Balance" and "running_balance" compare equal.
    ''' </summary>
    Private Shared Function NormalizeCaption(value As String) As String
        Return VelratoCanonicalTerms.NormalizeArabic(SilaResultFormatter.NormalizeOutgoingText(value)).ToLowerInvariant().Replace(" ", "").Replace("ـ", "").Replace("_", "")
    End Function

    ''' <summary>
    ''' Collects the normalized captions of the projected columns and of the plan's requested
    ''' fields. Requested fields are mapped through GetCanonicalFieldCaption, and fields without a
    ''' caption are skipped. It then lists the requested captions missing from the projected ones,
    ''' using an exact, case-sensitive match.
    ''' </summary>
    Private Shared Sub LogFinalColumnSet(plan As SilaQueryPlan, report As SilaGenericTableReport, logContext As SilaAiLogContext)
        Dim projectedColumns As New List(Of String)()
        If report IsNot Nothing AndAlso report.Columns IsNot Nothing Then
            For Each column In report.Columns
                If column IsNot Nothing Then
                    projectedColumns.Add(SilaResultFormatter.NormalizeOutgoingText(column.Caption))
                End If
            Next
        End If

        Dim requestedColumns As New List(Of String)()
        If plan IsNot Nothing AndAlso plan.RequestedFields IsNot Nothing Then
            For Each fieldName In plan.RequestedFields
                Dim caption As String = SilaBusinessRules.GetCanonicalFieldCaption(fieldName)
                If caption <> "" Then
                    requestedColumns.Add(SilaResultFormatter.NormalizeOutgoingText(caption))
                End If
            Next
        End If

        Dim missingColumns As New List(Of String)()
        For Each caption In requestedColumns
            If Not projectedColumns.Contains(caption) Then
                missingColumns.Add(caption)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Skips null entries and returns an empty list rather than Nothing when there are no columns.
    ''' </summary>
    Private Shared Function GetColumnNames(rawData As DataTable) As List(Of String)
        Dim result As New List(Of String)()

        If rawData Is Nothing OrElse rawData.Columns Is Nothing Then
            Return result
        End If

        For Each column As DataColumn In rawData.Columns
            If column IsNot Nothing Then
                result.Add(column.ColumnName)
            End If
        Next

        Return result
    End Function

    ''' <summary>
    ''' Picks a width from the normalized, lower-cased name, and the first matching rule wins.
    ''' Specific phrases come before the broad "اسم" and "تاريخ" rules, so a name containing "اسم
    ''' الحساب" gets 180 rather than 220. Unmatched names get 130.
    ''' </summary>
    Private Shared Function ResolveWidth(columnName As String) As Integer
        Dim key As String = VelratoCanonicalTerms.NormalizeArabic(If(columnName, "")).ToLowerInvariant()

        If key = "ت.ت" Then
            Return 55
        End If

        If key.Contains("التاريخ") Then
            Return 95
        End If

        If key.Contains("رقم المستند") Then
            Return 95
        End If

        If key.Contains("رقم القيد") Then
            Return 80
        End If

        If key.Contains("نوع المستند") Then
            Return 115
        End If

        If key.Contains("اسم الحساب") Then
            Return 180
        End If

        ' Uses exact equality, not substring, so only bare debit, credit and balance headers get
        ' 95.
        If key = "مدين" OrElse key = "دائن" OrElse key = "الرصيد" Then
            Return 95
        End If

        If key.Contains("البيان") OrElse key.Contains("بيان") Then
            Return 360
        End If

        If key.Contains("اسم") OrElse key.Contains("بيان") OrElse key.Contains("المجموعة") OrElse key.Contains("التصنيف") Then
            Return 220
        End If

        If key.Contains("تاريخ") Then
            Return 110
        End If

        Return 130
    End Function

    ''' <summary>
    ''' Known measures map to fixed file names. Any other plan gets a slug of domain and measure,
    ''' and a blank domain or a missing plan gives sila_result.pdf. Example: domain "Journals" with
    ''' measure "journal_movement_report" gives "journals_journal_movement_report.pdf".
    ''' </summary>
    Private Shared Function BuildFileName(plan As SilaQueryPlan) As String
        Dim baseName As String = "sila_result"

        If plan IsNot Nothing Then
            ' The measure is trimmed and lower-cased, so " Item_Balance " still selects
            ' item_balance.pdf.
            Dim measure As String = If(plan.Measure, "").Trim().ToLowerInvariant()

            Select Case measure
                Case "item_balance"
                    Return "item_balance.pdf"
                Case "item_details"
                    Return "item_details.pdf"
                Case "sales_lines"
                    Return "sales_lines.pdf"
                Case "account_statement"
                    Return "account_statement.pdf"
                Case "debtor_customers"
                    Return "debtor_customers.pdf"
                Case "top_debtors"
                    Return "top_debtors.pdf"
                Case "customer_contacts"
                    Return "customer_contacts.pdf"
                Case "account_group_balance_report"
                    Return "account_group_balance_report.pdf"
                Case Else
                    ' The slug uses the raw Measure. A null measure leaves a trailing underscore
                    ' that Slugify strips, so domain "sales" alone gives "sales.pdf".
                    baseName = If(If(plan.Domain, "").Trim() = "", "sila_result", Slugify(plan.Domain & "_" & plan.Measure))
            End Select
        End If

        Return baseName & ".pdf"
    End Function

    ''' <summary>
    ''' Lower-cases the text, replaces each run of characters outside a-z and 0-9 with one
    ''' underscore, collapses repeated underscores and trims them from the ends, so "Sales / Lines"
    ''' becomes "sales_lines". Text with no ASCII letters or digits ends up empty and falls back to
    ''' sila_result.
    ''' </summary>
    Private Shared Function Slugify(value As String) As String
        Dim result As String = (If(value, ""))
        result = result.Trim().ToLowerInvariant()

        If result = "" Then
            Return "sila_result"
        End If

        result = Regex.Replace(result, "[^a-z0-9]+", "_")
        result = Regex.Replace(result, "_{2,}", "_").Trim("_"c)

        Return If(result = "", "sila_result", result)
    End Function

    ''' <summary>
    ''' Builds a string from hexadecimal code points separated by spaces or tabs, one code point per
    ''' token. Tokens that do not parse as a hexadecimal Integer are skipped, and blank input
    ''' returns "".
    ''' </summary>
    Private Shared Function U(hexText As String) As String
        Dim source As String = (If(hexText, "")).Trim()
        If source = "" Then
            Return ""
        End If

        Dim hexParts As String() = source.Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
        Dim builder As New StringBuilder()

        For Each part In hexParts
            Dim codePoint As Integer = 0
            If Integer.TryParse(part, NumberStyles.HexNumber, CultureInfo.InvariantCulture, codePoint) Then
                builder.Append(Char.ConvertFromUtf32(codePoint))
            End If
        Next

        Return builder.ToString()
    End Function

End Class
