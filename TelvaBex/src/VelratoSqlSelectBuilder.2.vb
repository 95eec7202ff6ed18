' Builds SQL Server SELECT text for receipt detail, receipt batch index, invoice movement and
' sales-invoice profit reports by concatenating column expressions, joins, a WHERE clause and an
' ORDER BY. Optional receipt columns are added only when a runtime schema check finds every column
' they reference, and a program setting gates that whole group. Each public builder gathers
' condition strings, either from SilaSqlFilterBuilder or from fixed literals, then passes them to
' a shared assembler. The assembler adds them through RenderWhereClause after the joins, because
' the conditions use the joined aliases. Column lists that come out empty fall back to a default
' set, so the SELECT never ends up without columns.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text

Partial Public NotInheritable Class SilaSqlSelectBuilder

    ''' <summary>
    ''' Appends optional columns to the caller's select and join lists. All expressions refer to
    ''' TblEsal through alias a, so the caller's FROM must use that alias. Nothing is added when
    ''' either list is Nothing or when the setting is off. Each block first checks every column it
    ''' touches, so no expression names a column the database lacks.
    ''' </summary>
    Private Shared Sub AddReceiptWelvezoColumns(selectExpressions As List(Of String),
                                               optionalJoins As List(Of String),
                                               logContext As SilaAiLogContext)
        If selectExpressions Is Nothing OrElse optionalJoins Is Nothing Then Return
        If Not IsWelvezoFeatureEnabled() Then Return

        Dim addedColumns As New List(Of String)()
        ' Both the key column on TblEsal and the key and name columns on the lookup table must
        ' exist before the join is written. If any one is missing, the whole join and its select
        ' expression are skipped together.
        Dim hasWelvezoNaqlList = HasRuntimeColumn("TblEsal", "WelvezoNaqlListID") AndAlso
                                HasRuntimeColumn("TblWelvezoNaqlList", "WelvezoNaqlListID") AndAlso
                                HasRuntimeColumn("TblWelvezoNaqlList", "WelvezoNaqlListName")
        Dim hasWelvezoNaqlCity = HasRuntimeColumn("TblEsal", "WelvezoNaqlCityID") AndAlso
                                HasRuntimeColumn("TblWelvezoNaqlCity", "WelvezoNaqlCityID") AndAlso
                                HasRuntimeColumn("TblWelvezoNaqlCity", "WelvezoNaqlCityName")

        If hasWelvezoNaqlList Then
            ' The join is a LEFT JOIN, so TblEsal rows with no match or a NULL WelvezoNaqlListID
            ' stay in the result. Their caption column comes out as empty text instead.
            optionalJoins.Add("LEFT JOIN TblWelvezoNaqlList enl ON enl.WelvezoNaqlListID = a.WelvezoNaqlListID")
            selectExpressions.Add("COALESCE(NULLIF(CONVERT(NVARCHAR(200), enl.WelvezoNaqlListName), N''), N'') AS [قائمة النقل]")
            addedColumns.Add("WelvezoNaqlListName")
        End If

        If hasWelvezoNaqlCity Then
            optionalJoins.Add("LEFT JOIN TblWelvezoNaqlCity enc ON enc.WelvezoNaqlCityID = a.WelvezoNaqlCityID")
            selectExpressions.Add("COALESCE(NULLIF(CONVERT(NVARCHAR(200), enc.WelvezoNaqlCityName), N''), N'') AS [مدينة النقل]")
            addedColumns.Add("WelvezoNaqlCityName")
        End If

        If HasRuntimeColumn("TblEsal", "WelvezoHajezType") Then
            ' Only the values 0 and 1 map to text. NULL or any other value falls to ELSE and
            ' yields an empty string, never NULL.
            selectExpressions.Add("CASE WHEN a.WelvezoHajezType = 0 THEN N'مكيس' WHEN a.WelvezoHajezType = 1 THEN N'سائب' ELSE N'' END AS [نوع الحجز]")
            addedColumns.Add("WelvezoHajezType")
        End If

        If HasRuntimeColumn("TblEsal", "WelvezoAlsefa") Then
            selectExpressions.Add("CASE WHEN a.WelvezoAlsefa = 0 THEN N'أفراد' WHEN a.WelvezoAlsefa = 1 THEN N'شركات' ELSE N'' END AS [الصفة]")
            addedColumns.Add("WelvezoAlsefa")
        End If

        ' The status applies only when ChDriverCost = 1 and WelvezoAlsefa = 0; all other rows get
        ' empty text. A NULL EsalSarfWelvezoDriver counts as 0.
        If HasRuntimeColumn("TblEsal", "ChDriverCost") AndAlso
           HasRuntimeColumn("TblEsal", "WelvezoAlsefa") AndAlso
           HasRuntimeColumn("TblEsal", "EsalSarfWelvezoDriver") Then
            ' The three columns are checked together because the expression reads all of them. For
            ' example, ChDriverCost = 1, WelvezoAlsefa = 0 and a NULL EsalSarfWelvezoDriver take
            ' the second branch.
            Dim driverSarfExpression As String =
                "CASE " &
                "WHEN (a.ChDriverCost = 1 AND a.WelvezoAlsefa = 0 AND ISNULL(a.EsalSarfWelvezoDriver, 0) <> 0) THEN N'مصروف' " &
                "WHEN (a.ChDriverCost = 1 AND a.WelvezoAlsefa = 0 AND ISNULL(a.EsalSarfWelvezoDriver, 0) = 0) THEN N'غير مصروف' " &
                "ELSE N'' END AS [حالة صرف السائق]"
            selectExpressions.Add(driverSarfExpression)
            addedColumns.Add("EsalSarfWelvezoDriverHala")
        End If

        ' These helpers perform their own schema check per column, so each of the four may or may
        ' not appear independently of the others.
        AddOptionalReceiptNumberColumn(selectExpressions, addedColumns, "WelvezoHajezKmia", "كمية الحجز")
        AddOptionalReceiptNumberColumn(selectExpressions, addedColumns, "WelvezoNaqlQema", "قيمة النقل")
        AddOptionalReceiptTextColumn(selectExpressions, addedColumns, "WelvezoFatoraNo", "رقم فاتورة الأسمنت")
        AddOptionalReceiptTextColumn(selectExpressions, addedColumns, "WelvezoFactory", "المصنع")
    End Sub

    ''' <summary>
    ''' Adds one TblEsal column, read through alias a, as text capped at NVARCHAR(200). NULL and
    ''' empty values both come out as an empty string. The call does nothing when the column is
    ''' absent at runtime.
    ''' </summary>
    Private Shared Sub AddOptionalReceiptTextColumn(selectExpressions As List(Of String),
                                                    addedColumns As List(Of String),
                                                    columnName As String,
                                                    caption As String)
        If Not HasRuntimeColumn("TblEsal", columnName) Then
            Return
        End If

        ' Any "]" in the column name or caption is doubled, so the bracketed identifier cannot be
        ' closed early. For example, a caption of A]B is written as [A]]B].
        selectExpressions.Add(
            "COALESCE(NULLIF(CONVERT(NVARCHAR(200), a.[" & columnName.Replace("]", "]]") & "]), N''), N'') AS [" &
            caption.Replace("]", "]]") & "]")
        If addedColumns IsNot Nothing Then
            addedColumns.Add(columnName)
        End If
    End Sub

    ''' <summary>
    ''' Adds one TblEsal column as DECIMAL(38,3), with NULL read as 0. A stored 12.3456 therefore
    ''' comes out as 12.346, and NULL comes out as 0.000.
    ''' </summary>
    Private Shared Sub AddOptionalReceiptNumberColumn(selectExpressions As List(Of String),
                                                      addedColumns As List(Of String),
                                                      columnName As String,
                                                      caption As String)
        If Not HasRuntimeColumn("TblEsal", columnName) Then
            Return
        End If

        selectExpressions.Add(
            "CAST(ISNULL(a.[" & columnName.Replace("]", "]]") & "], 0) AS DECIMAL(38,3)) AS [" &
            caption.Replace("]", "]]") & "]")
        If addedColumns IsNot Nothing Then
            addedColumns.Add(columnName)
        End If
    End Sub

    ''' <summary>
    ''' All optional-column decisions go through this single check, which passes the table and
    ''' column name to the runtime schema inspector.
    ''' </summary>
    Private Shared Function HasRuntimeColumn(tableName As String, columnName As String) As Boolean
        Return SilaRuntimeSchemaInspector.HasDatabaseColumn(tableName, columnName)
    End Function

    ''' <summary>
    ''' Decides whether the optional receipt columns are added. It first tries the in-memory ProgDr
    ''' row, then the database, and yields True only for a value of exactly 1.
    ''' </summary>
    Private Shared Function IsWelvezoFeatureEnabled() As Boolean
        Try
            ' When ProgDr carries the column, its value decides the result at once, and 0 returns
            ' False without querying the database. A conversion error is swallowed, and the code
            ' then falls through to the database path.
            If ProgDr IsNot Nothing AndAlso
               ProgDr.Table IsNot Nothing AndAlso
               ProgDr.Table.Columns.Contains("SystemEdit_Welvezo") Then

                Return Convert.ToInt32(ProgDr("SystemEdit_Welvezo"), CultureInfo.InvariantCulture) = 1
            End If
        Catch
        End Try

        ' The query below names SystemEdit_Welvezo directly, so it runs only when that column
        ' exists.
        If Not HasRuntimeColumn("TblProgSetting", "SystemEdit_Welvezo") Then
            Return False
        End If

        Try
            ' Reads the first settings row by IDNumber, with a NULL setting read as 0. An empty
            ' table, a failed query or an unconvertible value all end in False.
            Dim settingsTable = SilaSqlExecutor.ExecuteLookup(
                "SELECT TOP 1 ISNULL(SystemEdit_Welvezo, 0) AS SystemEdit_Welvezo FROM TblProgSetting ORDER BY IDNumber",
                New SqlParameter() {}, Nothing)
            If settingsTable IsNot Nothing AndAlso settingsTable.Rows.Count > 0 Then
                Return Convert.ToInt32(settingsTable.Rows(0)("SystemEdit_Welvezo"), CultureInfo.InvariantCulture) = 1
            End If
        Catch
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Builds receipt detail using the plan's filters against alias a. The logContext is passed on
    ''' to the shared assembler.
    ''' </summary>
    Public Shared Function BuildReceiptDetail(plan As SilaQueryPlan, Optional logContext As SilaAiLogContext = Nothing) As String
        Dim conditions = SilaSqlFilterBuilder.BuildReceiptsWhere(plan, "a")
        Return BuildReceiptDetailSql(conditions, plan, logContext)
    End Function

    ''' <summary>
    ''' Targets a single document by its id and document type, excluding rows marked deleted. The
    ''' integers are written with the invariant culture, so the SQL contains plain digits whatever
    ''' the current culture is. No plan is passed to the assembler.
    ''' </summary>
    Public Shared Function BuildReceiptDetailForHeader(receiptId As Integer, documentTypeId As Integer, Optional logContext As SilaAiLogContext = Nothing) As String
        Dim conditions = New List(Of String) From {
            "ISNULL(a.Del, 0) <> 1",
            "a.EsalID = " & receiptId.ToString(CultureInfo.InvariantCulture),
            "a.DocumentType = " & documentTypeId.ToString(CultureInfo.InvariantCulture)
        }
        Return BuildReceiptDetailSql(conditions, Nothing, logContext)
    End Function

    Private Shared Function BuildReceiptDetailSql(conditions As List(Of String), plan As SilaQueryPlan, Optional logContext As SilaAiLogContext = Nothing) As String
        ' A Nothing condition list is replaced with an empty list, so RenderWhereClause always
        ' receives a list.
        If conditions Is Nothing Then conditions = New List(Of String)()

        Dim sql As New StringBuilder()
        ' Passes 50 as the second argument, next to the plan, which is Nothing for the
        ' single-document call.
        sql.AppendLine(SilaReportOutputPolicy.BuildSelectPrefix(plan, 50))
        ' Several fields appear under two aliases, such as ReceiptId and EsalID, so either column
        ' name can be read from the same row.
        sql.AppendLine("  a.EsalID AS ReceiptId,")
        sql.AppendLine("  a.EsalID AS EsalID,")
        sql.AppendLine("  a.DocumentNo AS ReceiptNo,")
        sql.AppendLine("  a.DocumentNo AS DocumentNo,")
        sql.AppendLine("  a.DocumentType AS DocumentTypeId,")
        sql.AppendLine("  a.DocumentType AS DocumentType,")
        sql.AppendLine("  a.FatoraID AS FatoraID,")
        sql.AppendLine("  a.QaidID AS QaidID,")
        sql.AppendLine("  COALESCE(NULLIF(CONVERT(NVARCHAR(200), s.SheetName), N''), N'') AS DocumentTypeName,")
        sql.AppendLine("  s.DocumentType AS FormTypeNumber,")
        sql.AppendLine("  CAST(a.DocumentDate AS datetime) AS DocumentDate,")
        ' Style 108 formats the time as hh:mi:ss, and NVARCHAR(5) keeps only the first five
        ' characters. For example, 14:07:33 becomes 14:07.
        sql.AppendLine("  COALESCE(NULLIF(CONVERT(NVARCHAR(5), CAST(a.SaveTime AS time), 108), N''), N'') AS SaveTime,")
        sql.AppendLine("  a.TreeID_ma AS TreeID_ma,")
        sql.AppendLine("  a.TreeID_da AS TreeID_da,")
        sql.AppendLine("  a.TreeCostID_ma AS TreeCostID_ma,")
        sql.AppendLine("  a.TreeCostID_da AS TreeCostID_da,")
        sql.AppendLine("  a.CurrID AS CurrID,")
        sql.AppendLine("  a.CurrSarf AS CurrSarf,")
        ' Monetary fields read NULL as 0. The currency variants below first fall back to the base
        ' amount, so a NULL CurrEsalAlQema with EsalAlQema 125.5 yields 125.500.
        sql.AppendLine("  ISNULL(a.EsalAlQema, 0) AS EsalAlQema,")
        sql.AppendLine("  ISNULL(a.EsalAlkhasm, 0) AS EsalAlkhasm,")
        sql.AppendLine("  CAST(ISNULL(a.CurrEsalAlQema, ISNULL(a.EsalAlQema, 0)) AS DECIMAL(38,3)) AS CurrEsalAlQema,")
        sql.AppendLine("  CAST(ISNULL(a.CurrEsalAlkhasm, ISNULL(a.EsalAlkhasm, 0)) AS DECIMAL(38,3)) AS CurrEsalAlkhasm,")
        sql.AppendLine("  COALESCE(NULLIF(CONVERT(NVARCHAR(MAX), a.EsalNote), N''), N'') AS EsalNote,")
        sql.AppendLine("  a.SaveUser AS SaveUser,")
        ' Shows the joined user name when it is present and not empty. Otherwise it shows the
        ' numeric SaveUser as text, or empty text when both are NULL.
        sql.AppendLine("  COALESCE(NULLIF(CONVERT(NVARCHAR(200), u.UserName), N''), CONVERT(NVARCHAR(50), a.SaveUser), N'') AS SaveUserName,")
        ' A NULL TreeNum or TreeName makes the concatenation NULL, so the value falls back to
        ' TreeName alone and then to empty text. For example, TreeNum NULL with TreeName Cash
        ' yields Cash.
        sql.AppendLine("  COALESCE(NULLIF(CONVERT(NVARCHAR(300), ma.TreeNum + N'-' + ma.TreeName), N''), NULLIF(CONVERT(NVARCHAR(300), ma.TreeName), N''), N'') AS TreeName_ma,")
        sql.AppendLine("  COALESCE(NULLIF(CONVERT(NVARCHAR(300), da.TreeNum + N'-' + da.TreeName), N''), NULLIF(CONVERT(NVARCHAR(300), da.TreeName), N''), N'') AS TreeName_da,")
        sql.AppendLine("  COALESCE(NULLIF(CONVERT(NVARCHAR(200), tcma.TreeCostName), N''), N'') AS TreeCostName_ma,")
        sql.AppendLine("  COALESCE(NULLIF(CONVERT(NVARCHAR(200), tcda.TreeCostName), N''), N'') AS TreeCostName_da,")
        sql.AppendLine("  COALESCE(NULLIF(CONVERT(NVARCHAR(100), c.CurrName), N''), N'') AS CurrName,")
        sql.AppendLine("  COALESCE(NULLIF(CONVERT(NVARCHAR(100), c.CurrName), N''), N'') AS CurrencyName,")
        ' These repeat the TreeName_ma and TreeName_da expressions under the names that the batch
        ' index query also uses.
        sql.AppendLine("  COALESCE(NULLIF(CONVERT(NVARCHAR(300), ma.TreeNum + N'-' + ma.TreeName), N''), NULLIF(CONVERT(NVARCHAR(300), ma.TreeName), N''), N'') AS DebitAccountName,")
        sql.AppendLine("  COALESCE(NULLIF(CONVERT(NVARCHAR(300), da.TreeNum + N'-' + da.TreeName), N''), NULLIF(CONVERT(NVARCHAR(300), da.TreeName), N''), N'') AS CreditAccountName")
        sql.AppendLine("FROM TblEsal a")
        ' Every lookup is a LEFT JOIN, so a TblEsal row is kept even when its sheet, account, cost
        ' centre, currency or user is missing. The display column for that lookup then becomes
        ' empty text.
        sql.AppendLine("LEFT JOIN TblSheet s ON s.SheetID = a.DocumentType")
        sql.AppendLine("LEFT JOIN TblTree ma ON ma.TreeID = a.TreeID_ma")
        sql.AppendLine("LEFT JOIN TblTree da ON da.TreeID = a.TreeID_da")
        sql.AppendLine("LEFT JOIN TblTreeCost tcma ON tcma.TreeCostID = a.TreeCostID_ma")
        sql.AppendLine("LEFT JOIN TblTreeCost tcda ON tcda.TreeCostID = a.TreeCostID_da")
        sql.AppendLine("LEFT JOIN TblCurrency c ON c.CurrID = a.CurrID")
        sql.AppendLine("LEFT JOIN TblUser u ON u.UserNo = a.SaveUser")
        sql.AppendLine(SilaSqlFilterBuilder.RenderWhereClause(conditions))
        ' DocumentDate alone can tie, so EsalID and DocumentType are added to make the row order
        ' repeatable.
        sql.AppendLine("ORDER BY a.DocumentDate ASC, a.EsalID ASC, a.DocumentType ASC")
        Return sql.ToString().Trim()
    End Function

    ''' <summary>
    ''' Lists matching receipts with only identifying and account columns, using the same plan
    ''' filters as BuildReceiptDetail. The second prefix argument is one more than
    ''' InvoiceDetailBatchLimit.
    ''' </summary>
    Public Shared Function BuildReceiptDetailBatchIndex(plan As SilaQueryPlan, Optional logContext As SilaAiLogContext = Nothing) As String
        Dim conditions = SilaSqlFilterBuilder.BuildReceiptsWhere(plan, "a")

        Dim sql As New StringBuilder()
        sql.AppendLine(SilaReportOutputPolicy.BuildSelectPrefix(plan, SilaReportOutputPolicy.InvoiceDetailBatchLimit + 1))
        sql.AppendLine("  a.EsalID AS ReceiptId,")
        sql.AppendLine("  a.DocumentType AS DocumentTypeId,")
        sql.AppendLine("  COALESCE(NULLIF(CONVERT(NVARCHAR(200), s.SheetName), N''), N'') AS DocumentTypeName,")
        sql.AppendLine("  a.DocumentNo AS DocumentNo,")
        sql.AppendLine("  CAST(a.DocumentDate AS datetime) AS DocumentDate,")
        sql.AppendLine("  COALESCE(NULLIF(CONVERT(NVARCHAR(300), ma.TreeNum + N'-' + ma.TreeName), N''), NULLIF(CONVERT(NVARCHAR(300), ma.TreeName), N''), N'') AS DebitAccountName,")
        sql.AppendLine("  COALESCE(NULLIF(CONVERT(NVARCHAR(300), da.TreeNum + N'-' + da.TreeName), N''), NULLIF(CONVERT(NVARCHAR(300), da.TreeName), N''), N'') AS CreditAccountName,")
        ' The window count is computed over every row that passes WHERE, before any row limit
        ' applies. Each returned row therefore carries the full number of matches, even when fewer
        ' rows come back.
        sql.AppendLine("  COUNT(1) OVER() AS MatchedCount")
        sql.AppendLine("FROM TblEsal a")
        sql.AppendLine("LEFT JOIN TblSheet s ON s.SheetID = a.DocumentType")
        sql.AppendLine("LEFT JOIN TblTree ma ON ma.TreeID = a.TreeID_ma")
        sql.AppendLine("LEFT JOIN TblTree da ON da.TreeID = a.TreeID_da")
        sql.AppendLine("LEFT JOIN TblTreeCost tcma ON tcma.TreeCostID = a.TreeCostID_ma")
        sql.AppendLine("LEFT JOIN TblTreeCost tcda ON tcda.TreeCostID = a.TreeCostID_da")
        sql.AppendLine(SilaSqlFilterBuilder.RenderWhereClause(conditions))
        sql.AppendLine("ORDER BY a.DocumentDate ASC, a.EsalID ASC, a.DocumentType ASC")
        Return sql.ToString().Trim()
    End Function

    ''' <summary>
    ''' Profit columns are requested only when the plan asks for profit and the current context is
    ''' allowed to see cost and profit. A missing permission silently drops them instead of failing.
    ''' </summary>
    Public Shared Function BuildInvoiceMovementReport(plan As SilaQueryPlan, Optional logContext As SilaAiLogContext = Nothing) As String
        Dim conditions = SilaSqlFilterBuilder.BuildInvoiceMovementWhere(plan, "a", "s", logContext)
        Dim includeProfit = SilaBusinessRules.WantsInvoiceProfit(plan) AndAlso
                            SilaPermissionService.CanViewCostAndProfit(logContext)
        ' The document scope counts as specific when either the document_type filter or the
        ' invoice_form_type_number filter has a non-blank value. That flag is passed on to every
        ' column expression.
        Dim hasSpecificDocumentScope =
            Not String.IsNullOrWhiteSpace(SilaSqlFilterBuilder.GetFilterValue(plan, "document_type")) OrElse
            Not String.IsNullOrWhiteSpace(SilaSqlFilterBuilder.GetFilterValue(plan, "invoice_form_type_number"))
        Return BuildInvoiceMovementData(plan, conditions, includeProfit, hasSpecificDocumentScope)
    End Function

    Public Shared Function BuildSalesInvoiceProfitReport(plan As SilaQueryPlan, Optional logContext As SilaAiLogContext = Nothing) As String
        Dim conditions = BuildSalesInvoiceProfitWhere(plan, logContext)
        Return BuildSalesInvoiceProfitData(plan, conditions)
    End Function

    ''' <summary>
    ''' Turns resolved column keys into expressions and skips keys that yield blank text. The joins
    ''' come from the same resolved key list, so each expression's alias is joined.
    ''' </summary>
    Friend Shared Function BuildInvoiceMovementData(plan As SilaQueryPlan, conditions As List(Of String), includeProfit As Boolean, hasSpecificDocumentScope As Boolean) As String
        Dim resolvedColumns = ResolveInvoiceMovementColumns(plan, includeProfit)
        Dim selectExpressions As New List(Of String)()

        For Each columnKey In resolvedColumns
            Dim expression = BuildInvoiceMovementColumnExpressionPatched(columnKey, includeProfit, hasSpecificDocumentScope)
            If Not String.IsNullOrWhiteSpace(expression) Then
                selectExpressions.Add(expression)
            End If
        Next

        ' When no key produced an expression, the query falls back to invoice number, date and
        ' net, so the SELECT list is never empty.
        If selectExpressions.Count = 0 Then
            selectExpressions.Add(BuildInvoiceMovementColumnExpressionPatched("invoice_no", includeProfit, hasSpecificDocumentScope))
            selectExpressions.Add(BuildInvoiceMovementColumnExpressionPatched("document_date", includeProfit, hasSpecificDocumentScope))
            selectExpressions.Add(BuildInvoiceMovementColumnExpressionPatched("invoice_net", includeProfit, hasSpecificDocumentScope))
        End If

        Dim optionalJoins = ResolveInvoiceMovementJoins(resolvedColumns, includeProfit)
        Dim sql As New StringBuilder()
        sql.AppendLine(SilaReportOutputPolicy.BuildSelectPrefix(plan, 50))
        ' A comma follows every expression except the last, which keeps the list valid whatever
        ' its length.
        For i = 0 To selectExpressions.Count - 1
            sql.AppendLine("  " & selectExpressions(i) & If(i < selectExpressions.Count - 1, ",", ""))
        Next
        sql.AppendLine("FROM TblFatora a")
        For Each joinClause In optionalJoins
            sql.AppendLine(joinClause)
        Next
        sql.AppendLine(SilaSqlFilterBuilder.RenderWhereClause(conditions))
        sql.AppendLine("ORDER BY a.DocumentDate ASC, a.FatoraID ASC, a.DocumentNo ASC")
        Return sql.ToString().Trim()
    End Function

    ''' <summary>
    ''' Builds one row per sales invoice line joined to its item and unit. Per-line profit figures
    ''' come from the allocation clause aliased profitLine.
    ''' </summary>
    Friend Shared Function BuildSalesInvoiceProfitData(plan As SilaQueryPlan, conditions As List(Of String)) As String
        Dim resolvedColumns = ResolveSalesInvoiceProfitColumns(plan)
        Dim selectExpressions As New List(Of String)()

        For Each columnKey In resolvedColumns
            Dim expression = BuildSalesInvoiceProfitColumnExpression(columnKey)
            If Not String.IsNullOrWhiteSpace(expression) Then
                selectExpressions.Add(expression)
            End If
        Next

        ' When the plan's columns yield nothing, the default column set for a Nothing plan is
        ' resolved instead. resolvedColumns is replaced so that the joins below match the columns
        ' actually selected.
        If selectExpressions.Count = 0 Then
            resolvedColumns = ResolveSalesInvoiceProfitColumns(Nothing)
            For Each columnKey In resolvedColumns
                Dim expression = BuildSalesInvoiceProfitColumnExpression(columnKey)
                If Not String.IsNullOrWhiteSpace(expression) Then
                    selectExpressions.Add(expression)
                End If
            Next
        End If

        Dim optionalJoins = ResolveSalesInvoiceProfitJoins(resolvedColumns)
        ' Added after the fallback, so this column is always present and always last in the select
        ' list.
        selectExpressions.Add("profitLine.UnallocatedBase AS [مبالغ غير موزعة على البنود]")

        Dim sql As New StringBuilder()
        sql.AppendLine(SilaReportOutputPolicy.BuildSelectPrefix(plan, 200))
        For i = 0 To selectExpressions.Count - 1
            sql.AppendLine("  " & selectExpressions(i) & If(i < selectExpressions.Count - 1, ",", ""))
        Next
        sql.AppendLine("FROM TblFatora a")
        sql.AppendLine("INNER JOIN TblSheet s ON s.SheetID = a.DocumentType")
        ' INNER JOINs drop invoices with no line, item or unit match. Lines are limited to
        ' non-deleted sheets whose DocumentType is 1, matching both FatoraID and DocumentType.
        sql.AppendLine("INNER JOIN TblFatoraHaraka h ON a.FatoraID = h.FatoraID AND a.DocumentType = h.DocumentType AND h.DocumentType IN (SELECT SheetID FROM TblSheet WHERE ISNULL(Del, 0) <> 1 AND DocumentType = 1)")
        sql.AppendLine("INNER JOIN TblItem c ON h.ItemID = c.ItemID")
        sql.AppendLine("INNER JOIN TblUnity d ON h.UnitID = d.UnitID")
        For Each joinClause In optionalJoins
            sql.AppendLine(joinClause)
        Next
        ' The profitLine alias used in the select list is defined by the clause returned here.
        ' That clause must therefore come after the tables it reads, aliases a and h, and before
        ' WHERE.
        sql.AppendLine(VelratoInvoiceProfitCalculationService.BuildLineAllocationApply("a", "h", "profitLine"))
        sql.AppendLine(SilaSqlFilterBuilder.RenderWhereClause(conditions))
        sql.AppendLine("ORDER BY a.FatoraID ASC, h.DocumentType ASC, h.ItemID ASC")
        Return sql.ToString().Trim()
    End Function

    ''' <summary>
    ''' Starts from fixed filters that exclude deleted invoices, hidden lines and waiting documents,
    ''' and keep only sheets of DocumentType 1. A NULL DocumentWait counts as 1, so such invoices
    ''' are excluded.
    ''' </summary>
    Private Shared Function BuildSalesInvoiceProfitWhere(plan As SilaQueryPlan, logContext As SilaAiLogContext) As List(Of String)
        Dim conditions As New List(Of String) From {
            "ISNULL(a.Del, 0) <> 1",
            "ISNULL(a.DocumentWait, 1) <> 1",
            "ISNULL(h.HideRow, 0) <> 1",
            "s.DocumentType = 1",
            "a.DocumentType IN (SELECT SheetID FROM TblSheet WHERE ISNULL(Del, 0) <> 1 AND DocumentType = 1)"
        }

        ' A date filter is added only when a From value exists. A blank To reuses From, which
        ' gives a single-day range on the chosen column.
        If plan IsNot Nothing AndAlso plan.DateRange IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(plan.DateRange.From) Then
            Dim dateScope = SilaSqlFilterBuilder.GetFilterValue(plan, "invoice_date_scope")
            ' The invoice_date_scope value sadad, in any letter case, switches the filter to
            ' DocumentDateSadad. Any other value uses DocumentDate.
            Dim dateColumn = If(String.Equals(dateScope, "sadad", StringComparison.OrdinalIgnoreCase), "a.DocumentDateSadad", "a.DocumentDate")
            Dim dateTo = If(String.IsNullOrWhiteSpace(plan.DateRange.To), plan.DateRange.From.Trim(), plan.DateRange.To.Trim())
            ' Single quotes in the date texts are doubled so each value stays inside its N'...'
            ' literal. Both sides are cast to date, so any time part is ignored.
            conditions.Add("CAST(" & dateColumn & " AS date) BETWEEN CAST(N'" & plan.DateRange.From.Trim().Replace("'", "''") & "' AS date) AND CAST(N'" & dateTo.Replace("'", "''") & "' AS date)")
        End If

        AppendSalesInvoiceProfitPermissionConditions(conditions)
        ' The document scope text is appended directly after 1=1. An empty result therefore leaves
        ' a condition that is always true, and a non-empty result must begin with a connector such
        ' as AND.
        conditions.Add("1=1" & SilaAiFinancialReadPolicy.CurrentDocumentScope(logContext, "a", New Integer() {1}, "h"))

        If plan IsNot Nothing AndAlso plan.Entities IsNot Nothing Then
            ' Entity filters apply only for ids greater than zero. The account filters
            ' TreeID_Mandob when invoice_account_role is mandob, in any letter case, and TreeID
            ' otherwise.
            If plan.Entities.Account IsNot Nothing AndAlso plan.Entities.Account.Id.HasValue AndAlso plan.Entities.Account.Id.Value > 0 Then
                If SilaSqlFilterBuilder.GetFilterValue(plan, "invoice_account_role").ToLowerInvariant() = "mandob" Then
                    conditions.Add("a.TreeID_Mandob = " & plan.Entities.Account.Id.Value.ToString(CultureInfo.InvariantCulture))
                Else
                    conditions.Add("a.TreeID = " & plan.Entities.Account.Id.Value.ToString(CultureInfo.InvariantCulture))
                End If
            End If

            If plan.Entities.Item IsNot Nothing AndAlso plan.Entities.Item.Id.HasValue AndAlso plan.Entities.Item.Id.Value > 0 Then
                conditions.Add("h.ItemID = " & plan.Entities.Item.Id.Value.ToString(CultureInfo.InvariantCulture))
            End If

            If plan.Entities.Store IsNot Nothing AndAlso plan.Entities.Store.Id.HasValue AndAlso plan.Entities.Store.Id.Value > 0 Then
                conditions.Add("a.StoreID = " & plan.Entities.Store.Id.Value.ToString(CultureInfo.InvariantCulture))
            End If

            If plan.Entities.CostCenter IsNot Nothing AndAlso plan.Entities.CostCenter.Id.HasValue AndAlso plan.Entities.CostCenter.Id.Value > 0 Then
                conditions.Add("a.TreeCostID = " & plan.Entities.CostCenter.Id.Value.ToString(CultureInfo.InvariantCulture))
            End If
        End If

        ' Plan-specific filters are appended last, after the fixed, date, permission and entity
        ' conditions.
        AppendSalesInvoiceProfitFilters(conditions, plan)
        Return conditions
    End Function

    ''' <summary>
    ''' Adds the sheet permission condition and the invoice owner condition for the current user.
    ''' Each is added only when it is not blank, so an empty result does not add a condition.
    ''' </summary>
    Private Shared Sub AppendSalesInvoiceProfitPermissionConditions(conditions As List(Of String))
        If conditions Is Nothing Then Return

        Dim sheetCondition = SilaPermissionService.BuildCurrentSheetPermissionCondition("a.DocumentType", Nothing, "sales_invoice_profit")
        If Not String.IsNullOrWhiteSpace(sheetCondition) Then
            conditions.Add(sheetCondition)
        End If

        Dim invoiceOwnerCondition = SilaPermissionService.BuildCurrentInvoiceOwnerCondition("a.SaveUser", "a.FatoraType", Nothing)
        If Not String.IsNullOrWhiteSpace(invoiceOwnerCondition) Then
            conditions.Add(invoiceOwnerCondition)
        End If
    End Sub

End Class
