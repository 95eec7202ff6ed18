''' <summary>
''' Builds a PDF account statement in which each statement row can be followed by the item lines of
''' the invoice it refers to. Export first gathers the distinct invoice keys from the hidden
''' __DocumentID and __DocumentType columns. It loads every matching item line in one parameterised
''' query and groups the lines by key. BuildReport then places a header row and the detail rows
''' after each matching statement row before the report goes to SilaPdfResultExporter. The same
''' "type|id" key from BuildInvoiceKey groups the loaded lines and looks them up per statement row,
''' so both sides must build it the same way.
''' </summary>
Public NotInheritable Class VelratoAccountStatementWithItemsPdfExporter

    ''' <summary>
    ''' The private constructor blocks instantiation, because every member is Shared.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns Nothing when the input is null or empty, when the built report has no rows, or when
    ''' any step throws, so a caller cannot tell an empty result from a failure.
    ''' </summary>
    Public Shared Function Export(statementRows As DataTable, plan As SilaQueryPlan, Optional logContext As SilaAiLogContext = Nothing) As SilaPdfExportResult
        If statementRows Is Nothing OrElse statementRows.Rows.Count = 0 Then Return Nothing

        Try
            ' Details are loaded before the report is built, so one database round trip covers
            ' every invoice in the statement.
            Dim itemDetails = LoadInvoiceItemDetails(statementRows, plan, logContext)
            Dim report = BuildReport(statementRows, itemDetails, plan, logContext)
            If report Is Nothing OrElse report.Rows Is Nothing OrElse report.Rows.Count = 0 Then Return Nothing

            ' The exporter's result gets the report's title and caption afterwards, so the PDF
            ' document and its caption carry the same title as the report.
            Dim pdfResult = SilaPdfResultExporter.Export(report, logContext)
            If pdfResult IsNot Nothing Then
                pdfResult.Title = report.Title
                pdfResult.DocumentCaption = report.Caption
            End If
            Return pdfResult
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Defines ten columns, and every row added later must supply exactly ten cells in that order.
    ''' Detail rows reuse this grid with three blank leading cells. The counter numbers only
    ''' non-null statement rows, and header and detail rows never advance it.
    ''' </summary>
    Private Shared Function BuildReport(statementRows As DataTable, itemDetails As Dictionary(Of String, List(Of DataRow)), plan As SilaQueryPlan, logContext As SilaAiLogContext) As SilaGenericTableReport
        Dim title = BuildTitle(plan)
        Dim report As New SilaGenericTableReport With {
            .Title = title,
            .Caption = SilaResultFormatter.BuildTelegramReportCaption(plan, title),
            .FileName = "account_statement_with_items.pdf",
            .ExecutedAt = DateTime.Now,
            .SourceRowCount = statementRows.Rows.Count,
            .SuppressFooter = True,
            .UseGrayHeader = True
        }

        ' Captions come from hex code-point strings through U, and widths are passed through to
        ' the report column unchanged.
        AddColumn(report, "row_index", U("0648"), "center", 45)
        AddColumn(report, "document_date", U("0627064B0631064A062E"), "center", 82)
        AddColumn(report, "document_no", U("0631002E0642"), "center", 78)
        AddColumn(report, "qaid_no", U("0631002E0642002E0627"), "center", 70)
        AddColumn(report, "document_type", U("0627064406440019062706440020 0641064A"), "center", 110)
        AddColumn(report, "account_item", U("0628064406440020062706440025"), "right", 190)
        AddColumn(report, "debit", U("0634003A0631"), "center", 80)
        AddColumn(report, "credit", U("062F0627"), "center", 80)
        AddColumn(report, "balance", U("0627064406D90020062706440631062906D90020064706D90020"), "center", 90)
        AddColumn(report, "note", U("0645002906D90020063106DB064A064406DD002006DB00200627644BD98006CC064B0645"), "right", 330)

        Dim counter As Integer = 0
        For Each row As DataRow In statementRows.Rows
            If row Is Nothing Then Continue For

            counter += 1

            Dim reportRow As New SilaGenericTableRow()
            reportRow.Cells.Add(SilaResultFormatter.FormatIdentifierValue(counter))
            ' Each cell first tries the named candidates and then falls back to a fixed ordinal.
            ' For example, for the debit cell row("ma") is used if that column exists, otherwise
            ' row("DebitValue"), otherwise the sixth column (ordinal 5), otherwise DBNull.
            reportRow.Cells.Add(FormatValue(plan, "DocumentDateValue", ReadByCandidatesOrOrdinal(row, 0, "DocumentDate", "DocumentDateValue")))
            reportRow.Cells.Add(FormatValue(plan, "DocumentNoValue", ReadByCandidatesOrOrdinal(row, 1, "DocumentNo", "DocumentNoValue")))
            reportRow.Cells.Add(FormatValue(plan, "SortQaidDisplay", ReadByCandidatesOrOrdinal(row, 2, "QaidID", "SortQaidDisplay", "SortQaidNumeric")))
            reportRow.Cells.Add(FormatValue(plan, "DocumentTypeValue", ReadByCandidatesOrOrdinal(row, 3, "DocumentTypeName", "DocumentTypeValue")))
            reportRow.Cells.Add(FormatValue(plan, "AccountName", ReadByCandidatesOrOrdinal(row, 4, "TreeName", "AccountName")))
            reportRow.Cells.Add(FormatValue(plan, "DebitValue", ReadByCandidatesOrOrdinal(row, 5, "ma", "DebitValue")))
            reportRow.Cells.Add(FormatValue(plan, "CreditValue", ReadByCandidatesOrOrdinal(row, 6, "da", "CreditValue")))
            reportRow.Cells.Add(FormatValue(plan, "RunningBalance", ReadByCandidatesOrOrdinal(row, 7, "Melsavel", "RunningBalance")))
            reportRow.Cells.Add(FormatValue(plan, "StatementDescriptionValue", ReadByCandidatesOrOrdinal(row, 8, "Note", "StatementDescriptionValue")))
            report.Rows.Add(reportRow)

            Dim details As List(Of DataRow) = Nothing
            ' A statement row without positive document id and type gets the key "", which has no
            ' entry, so it gets no detail rows. The header is added only when at least one detail
            ' line exists, and detail rows keep the query's ORDER BY order.
            If itemDetails IsNot Nothing AndAlso itemDetails.TryGetValue(BuildInvoiceKey(row), details) AndAlso details IsNot Nothing Then
                If details.Count > 0 Then
                    report.Rows.Add(BuildItemDetailHeaderRow())
                End If
                For Each detailRow In details
                    report.Rows.Add(BuildItemDetailReportRow(detailRow, plan))
                Next
            End If
        Next

        Return report
    End Function

    ''' <summary>
    ''' The first three cells are blank, so the captions line up from the qaid_no column onward. The
    ''' fifth cell switches on the same UseCarCaption setting that BuildItemDetailSql uses to choose
    ''' between the car number and the unit name.
    ''' </summary>
    Private Shared Function BuildItemDetailHeaderRow() As SilaGenericTableRow
        Dim row As New SilaGenericTableRow With {
            .RowKind = "item_header"
        }
        row.Cells.Add("")
        row.Cells.Add("")
        row.Cells.Add("")
        row.Cells.Add(U("0623003A"))
        row.Cells.Add(If(UseCarCaption(), U("0627064406D9006A00410631"), U("0648064D0629")))
        row.Cells.Add(U("0635064006640066"))
        row.Cells.Add(U("5603002000"))
        row.Cells.Add(U("163002E0804300"))
        row.Cells.Add(U("07AF002830F805A5"))
        row.Cells.Add(U("00270644002806440645002800250627064406D90020"))
        Return row
    End Function

    ''' <summary>
    ''' Cells line up under the statement columns: account under qaid_no, unit or car under
    ''' document_type, and the item name, indented by two spaces, under account_item. Quantity,
    ''' price and total fall under debit, credit and balance, each formatted to 3 decimals, and the
    ''' line note falls under note.
    ''' </summary>
    Private Shared Function BuildItemDetailReportRow(detailRow As DataRow, plan As SilaQueryPlan) As SilaGenericTableRow
        Dim row As New SilaGenericTableRow With {
            .RowKind = "item_detail"
        }
        row.Cells.Add("")
        row.Cells.Add("")
        row.Cells.Add("")
        row.Cells.Add(ReadText(detailRow, "AccountName"))
        row.Cells.Add(ReadText(detailRow, "UnitOrCar"))
        row.Cells.Add("  " & ReadText(detailRow, "ItemName"))
        row.Cells.Add(SilaResultFormatter.FormatQuantityValue(ReadObject(detailRow, "Quantity"), 3))
        row.Cells.Add(SilaResultFormatter.FormatMoneyValue(ReadObject(detailRow, "Price"), 3))
        row.Cells.Add(SilaResultFormatter.FormatMoneyValue(ReadObject(detailRow, "LineTotal"), 3))
        row.Cells.Add(ReadText(detailRow, "LineIndexte"))
        Return row
    End Function

    Private Shared Function LoadInvoiceItemDetails(statementRows As DataTable, plan As SilaQueryPlan, logContext As SilaAiLogContext) As Dictionary(Of String, List(Of DataRow))
        Dim invoiceKeys = CollectInvoiceKeys(statementRows)
        Dim result As New Dictionary(Of String, List(Of DataRow))(StringComparer.OrdinalIgnoreCase)
        If invoiceKeys.Count = 0 Then Return result

        Dim sql = BuildItemDetailSql(invoiceKeys.Count, HasExplicitCurrencyFilter(plan))
        Dim parameters As New List(Of System.Data.SqlClient.SqlParameter)()
        For index = 0 To invoiceKeys.Count - 1
            parameters.Add(New System.Data.SqlClient.SqlParameter("@fid" & index.ToString(Globalization.CultureInfo.InvariantCulture), invoiceKeys(index).Item1))
            parameters.Add(New System.Data.SqlClient.SqlParameter("@dt" & index.ToString(Globalization.CultureInfo.InvariantCulture), invoiceKeys(index).Item2))
        Next

        Dim detailTable = SilaSqlExecutor.ExecuteLookup(sql, parameters, logContext)
        If detailTable Is Nothing Then Return result

        For Each detailRow As DataRow In detailTable.Rows
            If detailRow Is Nothing Then Continue For

            ' Lines are grouped with the same key format as the statement rows. A line whose id or
            ' type reads as zero or below gets "" and is dropped.
            Dim key = BuildInvoiceKey(ReadInteger(detailRow, "DocumentIdValue"), ReadInteger(detailRow, "DocumentTypeIdValue"))
            If key = "" Then Continue For
            If Not result.ContainsKey(key) Then
                result(key) = New List(Of DataRow)()
            End If
            result(key).Add(detailRow)
        Next

        Return result
    End Function

    Private Shared Function BuildItemDetailSql(keyCount As Integer, useCurrencyAmounts As Boolean) As String
        Dim lineIndexteExpression = BuildLineIndexteExpression()
        Dim unitExpression As String = If(
            UseCarCaption(),
            "COALESCE(NULLIF(CONVERT(NVARCHAR(120), i.CarIDNo), N''), N'')",
            "COALESCE(NULLIF(CONVERT(NVARCHAR(120), u.UnitName), N''), N'')")
        Dim priceExpression As String = If(useCurrencyAmounts, "h.CurrSar", "h.Sar")
        Dim totalExpression As String = If(
            useCurrencyAmounts,
            "ISNULL(h.FatoraKmia, 0) * ISNULL(h.CurrSar, 0)",
            "h.[Sum]")

        Dim filters As New List(Of String)()
        For index = 0 To Math.Max(0, keyCount - 1)
            filters.Add("(a.FatoraID = @fid" & index.ToString(Globalization.CultureInfo.InvariantCulture) &
                        " AND a.DocumentType = @dt" & index.ToString(Globalization.CultureInfo.InvariantCulture) & ")")
        Next

        Dim sql As New Text.StringBuilder()
        sql.AppendLine("SELECT")
        sql.AppendLine("  CAST(a.FatoraID AS INT) AS DocumentIdValue,")
        sql.AppendLine("  CAST(a.DocumentType AS INT) AS DocumentTypeIdValue,")
        sql.AppendLine("  COALESCE(NULLIF(CONVERT(NVARCHAR(300), t.TreeNum + N'-' + t.TreeName), N''), N'') AS AccountName,")
        sql.AppendLine("  COALESCE(NULLIF(CONVERT(NVARCHAR(300), h.ItemName), N''), NULLIF(CONVERT(NVARCHAR(300), i.ItemName), N''), N'') AS ItemName,")
        sql.AppendLine("  " & unitExpression & " AS UnitOrCar,")
        sql.AppendLine("  CAST(ISNULL(h.FatoraKmia, 0) AS DECIMAL(38,3)) AS Quantity,")
        sql.AppendLine("  CAST(ISNULL(" & priceExpression & ", 0) AS DECIMAL(38,3)) AS Price,")
        sql.AppendLine("  CAST(ISNULL(" & totalExpression & ", 0) AS DECIMAL(38,3)) AS LineTotal,")
        sql.AppendLine("  " & lineIndexteExpression & " AS LineIndexte")
        sql.AppendLine("FROM TblFatora a")
        sql.AppendLine("JOIN TblFatoraHaraka h ON a.FatoraID = h.FatoraID AND a.DocumentType = h.DocumentType")
        sql.AppendLine("JOIN TblItem i ON h.ItemID = i.ItemID")
        sql.AppendLine("LEFT JOIN TblUnity u ON h.UnitID = u.UnitID")
        sql.AppendLine("LEFT JOIN TblTree t ON a.TreeID = t.TreeID")
        sql.AppendLine("WHERE (h.HideRow IS NULL OR h.HideRow = 0)")
        If filters.Count > 0 Then
            sql.AppendLine("  AND (" & String.Join(" OR ", filters.ToArray()) & ")")
        End If
        ' Ordering by date, invoice, type and then line number keeps each invoice's lines in entry
        ' order inside their list.
        sql.AppendLine("ORDER BY a.DocumentDate ASC, a.FatoraID ASC, a.DocumentType ASC, h.IDNumber ASC")
        Return sql.ToString().Trim()
    End Function

    ''' <summary>
    ''' Probes the live schema, so only note columns that exist are referenced, and the first
    ''' non-empty one wins in the order FatoraGridNote, Note, ItemBayan. For example, if only Note
    ''' and ItemBayan exist, the result is COALESCE(NULLIF(h.Note), NULLIF(h.ItemBayan), N''). With
    ''' none of them it is the empty literal.
    ''' </summary>
    Private Shared Function BuildLineIndexteExpression() As String
        Dim parts As New List(Of String)()
        If SilaRuntimeSchemaInspector.HasDatabaseColumn("TblFatora", "FatoraGridNote") Then
            parts.Add("NULLIF(CONVERT(NVARCHAR(500), a.FatoraGridNote), N'')")
        End If
        If SilaRuntimeSchemaInspector.HasDatabaseColumn("TblFatoraHaraka", "Note") Then
            parts.Add("NULLIF(CONVERT(NVARCHAR(500), h.Note), N'')")
        End If
        If SilaRuntimeSchemaInspector.HasDatabaseColumn("TblFatoraHaraka", "ItemBayan") Then
            parts.Add("NULLIF(CONVERT(NVARCHAR(500), h.ItemBayan), N'')")
        End If

        If parts.Count = 0 Then Return "N''"
        Return "COALESCE(" & String.Join(", ", parts.ToArray()) & ", N'')"
    End Function

    ''' <summary>
    ''' Returns distinct keys in first-seen order. The HashSet drops a repeat such as two statement
    ''' rows from the same invoice, so each invoice is queried once.
    ''' </summary>
    Private Shared Function CollectInvoiceKeys(statementRows As DataTable) As List(Of Tuple(Of Integer, Integer))
        Dim result As New List(Of Tuple(Of Integer, Integer))()
        Dim seen As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        If statementRows Is Nothing Then Return result

        For Each row As DataRow In statementRows.Rows
            Dim documentId = ReadInteger(row, "__DocumentID")
            Dim documentType = ReadInteger(row, "__DocumentType")
            Dim key = BuildInvoiceKey(documentId, documentType)
            If key = "" OrElse seen.Contains(key) Then Continue For

            seen.Add(key)
            result.Add(Tuple.Create(documentId, documentType))
        Next

        Return result
    End Function

    Private Shared Function BuildInvoiceKey(row As DataRow) As String
        Return BuildInvoiceKey(ReadInteger(row, "__DocumentID"), ReadInteger(row, "__DocumentType"))
    End Function

    ''' <summary>
    ''' Both parts must be positive, otherwise "" means no invoice. For example, id 1502 with type 3
    ''' gives "3|1502", with the type first.
    ''' </summary>
    Private Shared Function BuildInvoiceKey(documentId As Integer, documentType As Integer) As String
        If documentId <= 0 OrElse documentType <= 0 Then Return ""
        Return documentType.ToString(Globalization.CultureInfo.InvariantCulture) & "|" &
               documentId.ToString(Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Checks only whether a currency_id or currency_name filter is present, trimmed and
    ''' case-insensitive. The filter's value is never inspected.
    ''' </summary>
    Private Shared Function HasExplicitCurrencyFilter(plan As SilaQueryPlan) As Boolean
        If plan Is Nothing OrElse plan.Filters Is Nothing Then Return False
        For Each filter As VelratoPlanFilter In plan.Filters
            If filter Is Nothing Then Continue For
            Dim fieldName = If(filter.Field, "").Trim()
            If String.Equals(fieldName, "currency_id", StringComparison.OrdinalIgnoreCase) OrElse
               String.Equals(fieldName, "currency_name", StringComparison.OrdinalIgnoreCase) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' The fixed caption gets " - " plus the first non-blank of the account's Name, Text and Code.
    ''' Without an account the caption stands alone.
    ''' </summary>
    Private Shared Function BuildTitle(plan As SilaQueryPlan) As String
        Dim accountName As String = ""
        If plan IsNot Nothing AndAlso plan.Entities IsNot Nothing AndAlso plan.Entities.Account IsNot Nothing Then
            accountName = FirstNonEmpty(plan.Entities.Account.Name, plan.Entities.Account.Text, plan.Entities.Account.Code)
        End If

        Dim title As String = U("0643064A062F002006440020")
        If accountName <> "" Then
            title &= " - " & accountName
        End If
        Return title
    End Function

    Private Shared Sub AddColumn(report As SilaGenericTableReport, fieldName As String, caption As String, alignment As String, width As Integer)
        report.Columns.Add(New SilaGenericTableColumn With {
            .FieldName = fieldName,
            .Caption = caption,
            .Alignment = alignment,
            .Width = width
        })
    End Sub

    Private Shared Function FormatValue(plan As SilaQueryPlan, columnName As String, value As Object) As String
        Return SilaResultFormatter.FormatCellValue(plan, columnName, value)
    End Function

    ''' <summary>
    ''' Candidates are tried in the order given and blank names are skipped. An out-of-range
    ''' ordinal, or a null row or table, yields DBNull.
    ''' </summary>
    Private Shared Function ReadByCandidatesOrOrdinal(row As DataRow, ordinal As Integer, ParamArray candidates() As String) As Object
        If row Is Nothing OrElse row.Table Is Nothing Then Return DBNull.Value
        If candidates IsNot Nothing Then
            For Each candidate In candidates
                If Not String.IsNullOrWhiteSpace(candidate) AndAlso row.Table.Columns.Contains(candidate) Then
                    Return row(candidate)
                End If
            Next
        End If
        If ordinal >= 0 AndAlso ordinal < row.Table.Columns.Count Then
            Return row(ordinal)
        End If
        Return DBNull.Value
    End Function

    Private Shared Function ReadObject(row As DataRow, columnName As String) As Object
        If row Is Nothing OrElse row.Table Is Nothing OrElse Not row.Table.Columns.Contains(columnName) Then
            Return DBNull.Value
        End If
        Return row(columnName)
    End Function

    ''' <summary>
    ''' Missing columns and DBNull become "". Other values are converted with the invariant culture,
    ''' normalised and then trimmed.
    ''' </summary>
    Private Shared Function ReadText(row As DataRow, columnName As String) As String
        Dim value = ReadObject(row, columnName)
        If value Is Nothing OrElse value Is DBNull.Value Then Return ""
        Return SilaResultFormatter.NormalizeOutgoingText(Convert.ToString(value, Globalization.CultureInfo.InvariantCulture), Nothing).Trim()
    End Function

    ''' <summary>
    ''' Missing, DBNull or unparsable values all read as 0, which BuildInvoiceKey then treats as
    ''' having no key.
    ''' </summary>
    Private Shared Function ReadInteger(row As DataRow, columnName As String) As Integer
        Dim value = ReadObject(row, columnName)
        If value Is Nothing OrElse value Is DBNull.Value Then Return 0
        Dim parsed As Integer = 0
        If Integer.TryParse(Convert.ToString(value, Globalization.CultureInfo.InvariantCulture), Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, parsed) Then
            Return parsed
        End If
        Return 0
    End Function

    Private Shared Function FirstNonEmpty(ParamArray values() As String) As String
        If values Is Nothing Then Return ""
        For Each value In values
            If Not String.IsNullOrWhiteSpace(value) Then Return value.Trim()
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Returns True only when the SystemEdit_Car setting converts to 1. Any conversion failure
    ''' reads as False. It is evaluated separately for the header and the SQL.
    ''' </summary>
    Private Shared Function UseCarCaption() As Boolean
        Try
            Return Convert.ToInt32(ProgDr("SystemEdit_Car"), Globalization.CultureInfo.InvariantCulture) = 1
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Splits on spaces and tabs and reads each token as one hexadecimal code point of any length,
    ''' for example "0041 0042" gives "AB". Tokens that do not parse are silently dropped, while a
    ''' value outside the Unicode range makes ConvertFromUtf32 throw.
    ''' </summary>
    Private Shared Function U(hexText As String) As String
        Dim cleaned = If(hexText, "").Trim()
        If cleaned = "" Then Return ""

        Dim parts = cleaned.Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
        Dim builder As New Text.StringBuilder()
        For Each part In parts
            Dim codePoint As Integer = 0
            If Integer.TryParse(part, Globalization.NumberStyles.HexNumber, Globalization.CultureInfo.InvariantCulture, codePoint) Then
                builder.Append(Char.ConvertFromUtf32(codePoint))
            End If
        Next
        Return builder.ToString()
    End Function

End Class
