' Two report dataset providers expose sales and purchase invoices to the report studio: one at the
' level of invoice headers, one at the level of invoice lines. Each provider has two methods.
' Describe publishes the dimensions, measures and parameters a report may use. Load checks the
' report permission, reads the date and filter parameters, builds one SQL SELECT and hands it to
' the scoped reader. Describe and Load run the same column probes and the same amount-viewing
' permission check, so the advertised fields match the columns the query returns. Both queries
' keep only invoices that are not deleted or waiting and whose sheet has legal type 1 to 4.
Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports System.Linq
Imports System.Text

''' <summary>
''' رؤوس فواتير البيع والشراء ورصيدها وتسديدها. dataset المرتجع يُطرح مرة في المقاييس الموقعة.
''' </summary>
Friend NotInheritable Class SilaInvoiceHeadersProvider
    Inherits SilaReportDatasetProvider

    ''' <summary>
    ''' Key under which the studio addresses this dataset; Describe copies it into DatasetId.
    ''' </summary>
    Public Overrides ReadOnly Property Id As String
        Get
            Return "invoice_headers"
        End Get
    End Property

    ''' <summary>
    ''' Permission flag tested at the start of Load; without it the result is Denied.
    ''' </summary>
    Public Overrides ReadOnly Property ReportFlag As String
        Get
            Return "BarFatoraHaraka"
        End Get
    End Property

    ''' <summary>
    ''' Returns True unconditionally; it is a Friend member, not an override of the base provider.
    ''' </summary>
    Friend ReadOnly Property SupportsYears As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides Function Describe(ctx As VelratoReportStudioContext) As SilaReportDatasetMetadata
        Dim metadata As New SilaReportDatasetMetadata With {
            .DatasetId = Id,
            .Title = "رؤوس الفواتير",
            .Grain = "رأس فاتورة (TblFatora.DocumentType,FatoraID) حسب دفتر TblSheet",
            .Description = "فواتير البيع والشراء ومرتجعاتها بأنواعها القانونية؛ المرتجع يطرح مرة واحدة، وقيم الرأس لا تُجمع مع السطور."
        }
        metadata.Dimensions.Add(New SilaReportFieldMetadata With {.Key = "sheet_id", .Caption = "الدفتر", .Type = "number"})
        metadata.Dimensions.Add(New SilaReportFieldMetadata With {.Key = "sheet_name", .Caption = "الدفتر", .Type = "text"})
        metadata.Dimensions.Add(New SilaReportFieldMetadata With {.Key = "document_type", .Caption = "النوع القانوني", .Type = "number"})
        metadata.Dimensions.Add(New SilaReportFieldMetadata With {.Key = "kind", .Caption = "النوع", .Type = "text"})
        metadata.Dimensions.Add(New SilaReportFieldMetadata With {.Key = "fatora_id", .Caption = "رقم الفاتورة", .Type = "number"})
        ' document_key joins both parts of the header key as text, e.g. sheet 7 with invoice 1042
        ' gives 7:1042, so one value identifies a header even where the same FatoraID appears
        ' under two sheets.
        metadata.Dimensions.Add(New SilaReportFieldMetadata With {.Key = "document_key", .Caption = "هوية المستند والدفتر", .Type = "text"})
        metadata.Dimensions.Add(New SilaReportFieldMetadata With {.Key = "id_number", .Caption = "الرقم التسلسلي", .Type = "number"})
        metadata.Dimensions.Add(New SilaReportFieldMetadata With {.Key = "document_no", .Caption = "رقم المستند", .Type = "text"})
        metadata.Dimensions.Add(New SilaReportFieldMetadata With {.Key = "document_date", .Caption = "التاريخ", .Type = "date"})
        metadata.Dimensions.Add(New SilaReportFieldMetadata With {.Key = "account_tree_id", .Caption = "الحساب", .Type = "number"})
        metadata.Dimensions.Add(New SilaReportFieldMetadata With {.Key = "currency_id", .Caption = "العملة", .Type = "number"})
        metadata.Dimensions.Add(New SilaReportFieldMetadata With {.Key = "currency_name", .Caption = "العملة", .Type = "text"})
        metadata.Dimensions.Add(New SilaReportFieldMetadata With {.Key = "account_name", .Caption = "اسم الحساب", .Type = "text"})
        metadata.Dimensions.Add(New SilaReportFieldMetadata With {.Key = "account_number", .Caption = "رقم الحساب", .Type = "text"})
        metadata.Dimensions.Add(New SilaReportFieldMetadata With {.Key = "store_name", .Caption = "المخزن", .Type = "text"})
        ' These two dimensions appear only when the probed columns exist; Load runs the identical
        ' probes before adding the matching subqueries, so edit both places together.
        If VelratoReportStudioColumnProbe.Exists(ctx, "dbo.TblFatora", "BranchID") AndAlso VelratoReportStudioColumnProbe.Exists(ctx, "dbo.TblBranch", "BranchName") Then
            metadata.Dimensions.Add(New SilaReportFieldMetadata With {.Key = "branch_name", .Caption = "الفرع", .Type = "text"})
        End If
        If VelratoReportStudioColumnProbe.Exists(ctx, "dbo.TblFatora", "TreeID_Mandob") Then
            metadata.Dimensions.Add(New SilaReportFieldMetadata With {.Key = "salesman_name", .Caption = "المندوب", .Type = "text"})
        End If
        metadata.Dimensions.Add(New SilaReportFieldMetadata With {.Key = "payment_status", .Caption = "حالة السداد", .Type = "text"})
        metadata.Dimensions.Add(New SilaReportFieldMetadata With {.Key = "due_date", .Caption = "تاريخ الاستحقاق", .Type = "date"})

        ' Without the amount permission no money measure is advertised and Load leaves the money
        ' columns out of the SELECT; a note explains their absence instead.
        If SilaInventoryReportQueryPolicy.CanViewAmounts() Then
            Dim amountAggregates As String() = {"sum", "min", "max"}
            metadata.Measures.Add(New SilaReportFieldMetadata With {.Key = "net_total", .Caption = "الصافي بعملة المستند", .Type = "number", .Aggregates = amountAggregates.ToList(), .Currency = "document"})
            metadata.Measures.Add(New SilaReportFieldMetadata With {.Key = "base_net_total", .Caption = "الصافي بالعملة الأساسية", .Type = "number", .Aggregates = amountAggregates.ToList(), .Currency = "base"})
            ' Returns are negated once in SQL, so only sum is offered: a 500 sale plus a 150 sales
            ' return gives a signed total of 500 - 150 = 350, while base_net_total would sum to
            ' 650.
            metadata.Measures.Add(New SilaReportFieldMetadata With {.Key = "signed_base_net_total", .Caption = "الصافي الموقع (طرح المرتجع مرة)", .Type = "number", .Aggregates = {"sum"}.ToList(), .Currency = "base", .Sensitive = True})
            metadata.Measures.Add(New SilaReportFieldMetadata With {.Key = "total", .Caption = "الإجمالي بالعملة الأساسية", .Type = "number", .Aggregates = amountAggregates.ToList(), .Currency = "base"})
            metadata.Measures.Add(New SilaReportFieldMetadata With {.Key = "discount", .Caption = "الخصم بالعملة الأساسية", .Type = "number", .Aggregates = {"sum"}.ToList(), .Currency = "base"})
            metadata.Measures.Add(New SilaReportFieldMetadata With {.Key = "paid", .Caption = "المدفوع بالعملة الأساسية", .Type = "number", .Aggregates = {"sum"}.ToList(), .Currency = "base"})
            metadata.Measures.Add(New SilaReportFieldMetadata With {.Key = "remaining", .Caption = "الباقي بالعملة الأساسية", .Type = "number", .Aggregates = {"sum"}.ToList(), .Currency = "base"})
        Else
            metadata.Notes.Add("قيم المبالغ مخفية لعدم صلاحية عرض المبالغ؛ أعمدة المبالغ غير متاحة في هذا المصدر.")
        End If
        ' line_count is published whatever the amount permission, since it counts lines rather
        ' than money; Load selects it in every case.
        metadata.Measures.Add(New SilaReportFieldMetadata With {.Key = "line_count", .Caption = "عدد السطور", .Type = "number", .Aggregates = {"sum", "max"}.ToList()})

        ' date_from and date_to are read only when the definition has no Period; branch_id is
        ' passed to the branch filter.
        metadata.Params.Add(New SilaReportFieldMetadata With {.Key = "date_from", .Caption = "من تاريخ", .Type = "date"})
        metadata.Params.Add(New SilaReportFieldMetadata With {.Key = "date_to", .Caption = "إلى تاريخ", .Type = "date"})
        metadata.Params.Add(New SilaReportFieldMetadata With {.Key = "branch_id", .Caption = "الفرع", .Type = "number"})
        metadata.DateParamKeys.Add("date_from")
        metadata.DateParamKeys.Add("date_to")
        Return metadata
    End Function

    Public Overrides Function Load(ctx As VelratoReportStudioContext, definition As VelratoReportDefinition, resolvedPeriod As KeyValuePair(Of Date, Date), token As Threading.CancellationToken, errors As List(Of String)) As SilaReportProviderResult
        ' The permission check comes first, so a denied user gets Denied before any parameter
        ' errors are collected.
        If Not ctx.ReportAllowed(ReportFlag) Then Return SilaReportProviderResult.Failed(SilaReportProviderState.Denied, "لا تملك صلاحية تقارير حركة الفواتير.")
        Dim fromDate As Date?
        Dim toDate As Date?
        ' An explicit Period takes precedence and date_from/date_to are ignored; otherwise each
        ' param goes through StrictDate, which can append to errors.
        If definition.Period Is Nothing Then
            fromDate = VelratoReportDefinition.StrictDate(definition.Params, "date_from", errors)
            toDate = VelratoReportDefinition.StrictDate(definition.Params, "date_to", errors)
        Else
            fromDate = resolvedPeriod.Key
            toDate = resolvedPeriod.Value
        End If
        ' branch_id is parsed in both cases; an absent value stays Nothing and becomes 0 when the
        ' branch filter is built.
        Dim branchId = VelratoReportDefinition.StrictLong(definition.Params, "branch_id", errors)
        ' Any entry in errors, including ones already present when Load was called, stops the load
        ' with Invalid and all messages joined by " | ".
        If errors.Count > 0 Then Return SilaReportProviderResult.Failed(SilaReportProviderState.Invalid, String.Join(" | ", errors))

        Dim sql As New StringBuilder()
        ' Both key parts are converted to varchar before concatenation; adding the numbers
        ' directly would produce arithmetic instead of text.
        sql.Append("SELECT CONVERT(varchar(20),a.DocumentType)+':'+CONVERT(varchar(20),a.FatoraID) AS document_key, ")
        ' a.DocumentType holds the sheet number joined to TblSheet.SheetID; the legal type that
        ' drives kind and the return sign is s.DocumentType.
        sql.Append("a.DocumentType AS sheet_id, s.DocumentType AS document_type, s.SheetName AS sheet_name, ")
        sql.Append("CASE s.DocumentType WHEN 1 THEN N'بيع' WHEN 2 THEN N'شراء' WHEN 3 THEN N'مرتجع بيع' WHEN 4 THEN N'مرتجع شراء' ELSE N'أخرى' END AS kind, ")
        sql.Append("a.FatoraID AS fatora_id, a.IDNumber AS id_number, ISNULL(a.DocumentNo,N'') AS document_no, ")
        ' Style 23 renders dates as yyyy-mm-dd text, so document_date and due_date arrive as
        ' strings, not date values.
        sql.Append("CONVERT(varchar(10),a.DocumentDate,23) AS document_date, a.TreeID AS account_tree_id, a.CurrID AS currency_id, ")
        ' Names come from correlated scalar subqueries rather than joins, so a header whose
        ' currency, account or store row is missing still appears, with a NULL name.
        sql.Append("(SELECT c.CurrName FROM dbo.TblCurrency c WHERE c.CurrID=a.CurrID) AS currency_name")
        sql.Append(", (SELECT t.TreeName FROM dbo.TblTree t WHERE t.TreeID=a.TreeID) AS account_name, ")
        sql.Append("(SELECT t.TreeNum FROM dbo.TblTree t WHERE t.TreeID=a.TreeID) AS account_number, ")
        sql.Append("(SELECT st.StoreName FROM dbo.TblStore st WHERE st.StoreID=a.StoreID) AS store_name")
        ' Must match the probes in Describe; otherwise the studio advertises a field the query
        ' lacks or receives a column it never described.
        If VelratoReportStudioColumnProbe.Exists(ctx, "dbo.TblFatora", "BranchID") AndAlso VelratoReportStudioColumnProbe.Exists(ctx, "dbo.TblBranch", "BranchName") Then
            sql.Append(", (SELECT br.BranchName FROM dbo.TblBranch br WHERE br.BranchID=a.BranchID) AS branch_name")
        End If
        If VelratoReportStudioColumnProbe.Exists(ctx, "dbo.TblFatora", "TreeID_Mandob") Then
            sql.Append(", (SELECT sm.TreeName FROM dbo.TblTree sm WHERE sm.TreeID=a.TreeID_Mandob) AS salesman_name")
        End If
        ' A NULL FatoraType is treated as 0, so such invoices are labelled cash.
        sql.Append(", CASE ISNULL(a.FatoraType,0) WHEN 0 THEN N'نقدي/خالص' WHEN 1 THEN N'آجل' WHEN 2 THEN N'حجز' WHEN 3 THEN N'في الطريق' ELSE N'أخرى' END AS payment_status, ")
        sql.Append("CONVERT(varchar(10),a.EstehqaqDate,23) AS due_date")
        ' Money columns are added under the same permission test as Describe; ISNULL makes each
        ' row show 0 instead of NULL.
        If SilaInventoryReportQueryPolicy.CanViewAmounts() Then
            sql.Append(", ISNULL(a.CurrFatoraAlsafy,0) AS net_total, ISNULL(a.FatoraAlsafy,0) AS base_net_total, ")
            ' Legal types 3 and 4 are the two return kinds named in the kind CASE; only their base
            ' net is negated, and only in this column.
            sql.Append("CASE WHEN s.DocumentType IN (3,4) THEN -ISNULL(a.FatoraAlsafy,0) ELSE ISNULL(a.FatoraAlsafy,0) END AS signed_base_net_total, ")
            sql.Append("ISNULL(a.FatoraTotal,0) AS total, ISNULL(a.FatoraAlkhasm,0) AS discount, ")
            sql.Append("ISNULL(a.FatoraAlmadfo,0) AS paid, ISNULL(a.FatoraAlbaqy,0) AS remaining")
        End If
        ' Counts lines of the same header using the same HideRow test as the lines dataset,
        ' treating NULL HideRow as visible.
        sql.Append(", (SELECT COUNT(*) FROM dbo.TblFatoraHaraka l WHERE l.DocumentType=a.DocumentType AND l.FatoraID=a.FatoraID AND ISNULL(l.HideRow,0)=0) AS line_count ")
        sql.Append("FROM dbo.TblFatora a JOIN dbo.TblSheet s ON a.DocumentType=s.SheetID ")
        ' ISNULL makes NULL Del and DocumentWait count as not deleted and not waiting, so such
        ' rows are kept.
        sql.Append("WHERE ISNULL(a.Del,0)<>1 AND ISNULL(a.DocumentWait,0)<>1 AND s.DocumentType IN (1,2,3,4)")
        ' The access filter receives the header alias for both of its table arguments, whereas the
        ' lines provider passes the line alias as the second.
        sql.Append(SilaInventoryReportQueryPolicy.MovementAccessFilterCaptured("a", "a", ctx.Subject, ctx.UserRow))
        ' GetValueOrDefault turns an absent branch_id into 0 before it reaches the branch filter.
        sql.Append(SilaReportStudioScope.BranchFilter(ctx, "a.BranchID", branchId.GetValueOrDefault()))
        ' The parameter list is created just before DateRange, which fills it using the @InvDate
        ' prefix; the filters appended earlier are not given the list and so add nothing to it.
        Dim parameters As New List(Of SqlParameter)()
        sql.Append(SilaInventoryReportQueryPolicy.DateRange("a.DocumentDate", fromDate, toDate, parameters, "@InvDate"))
        ' Sorts by date, then legal type, then invoice id.
        sql.Append(" ORDER BY a.DocumentDate,s.DocumentType,a.FatoraID")

        ' The scoped reader runs the query with the collected parameters and the cancellation
        ' token and returns the provider result.
        Return VelratoReportScopedReader.Read(ctx, sql.ToString(), parameters, token)
    End Function
End Class

''' <summary>
''' سطور فواتير البيع والشراء. تعرض الكمية الأساسية وكمية الوحدة كحقلين منفصلين.
''' </summary>
Friend NotInheritable Class SilaInvoiceLinesProvider
    Inherits SilaReportDatasetProvider

    ''' <summary>
    ''' Dataset key, distinct from the header provider's.
    ''' </summary>
    Public Overrides ReadOnly Property Id As String
        Get
            Return "invoice_lines"
        End Get
    End Property

    ''' <summary>
    ''' Lines are guarded by their own permission flag, different from the header dataset's, and
    ''' tested at the start of Load.
    ''' </summary>
    Public Overrides ReadOnly Property ReportFlag As String
        Get
            Return "BarMojmalDakhl"
        End Get
    End Property

    Friend ReadOnly Property SupportsYears As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides Function Describe(ctx As VelratoReportStudioContext) As SilaReportDatasetMetadata
        Dim metadata As New SilaReportDatasetMetadata With {
            .DatasetId = Id,
            .Title = "سطور الفواتير",
            .Grain = "سطر حركة فاتورة (TblFatoraHaraka.IDNumber)",
            .Description = "كميات وقيم سطور البيع والشراء؛ الكمية الأساسية وكمية الوحدة حقلان، ولا تُجمع عملات مختلفة بلا تحويل معلن."
        }
        ' id_number here is the line's TblFatoraHaraka.IDNumber, not the header's IDNumber used by
        ' the header dataset.
        metadata.Dimensions.Add(New SilaReportFieldMetadata With {.Key = "id_number", .Caption = "السطر", .Type = "number"})
        metadata.Dimensions.Add(New SilaReportFieldMetadata With {.Key = "sheet_id", .Caption = "الدفتر", .Type = "number"})
        metadata.Dimensions.Add(New SilaReportFieldMetadata With {.Key = "sheet_name", .Caption = "الدفتر", .Type = "text"})
        metadata.Dimensions.Add(New SilaReportFieldMetadata With {.Key = "document_type", .Caption = "النوع القانوني", .Type = "number"})
        metadata.Dimensions.Add(New SilaReportFieldMetadata With {.Key = "kind", .Caption = "النوع", .Type = "text"})
        metadata.Dimensions.Add(New SilaReportFieldMetadata With {.Key = "fatora_id", .Caption = "الفاتورة", .Type = "number"})
        metadata.Dimensions.Add(New SilaReportFieldMetadata With {.Key = "document_date", .Caption = "التاريخ", .Type = "date"})
        metadata.Dimensions.Add(New SilaReportFieldMetadata With {.Key = "item_id", .Caption = "الصنف", .Type = "number"})
        metadata.Dimensions.Add(New SilaReportFieldMetadata With {.Key = "unit_id", .Caption = "الوحدة", .Type = "number"})
        ' Currency comes from the line (l.CurrID), not from the header.
        metadata.Dimensions.Add(New SilaReportFieldMetadata With {.Key = "currency_id", .Caption = "العملة", .Type = "number"})
        metadata.Dimensions.Add(New SilaReportFieldMetadata With {.Key = "currency_name", .Caption = "العملة", .Type = "text"})
        metadata.Dimensions.Add(New SilaReportFieldMetadata With {.Key = "item_name", .Caption = "اسم الصنف", .Type = "text"})
        metadata.Dimensions.Add(New SilaReportFieldMetadata With {.Key = "item_code", .Caption = "كود الصنف", .Type = "text"})
        metadata.Dimensions.Add(New SilaReportFieldMetadata With {.Key = "unit_name", .Caption = "الوحدة", .Type = "text"})
        metadata.Dimensions.Add(New SilaReportFieldMetadata With {.Key = "store_name", .Caption = "المخزن", .Type = "text"})
        metadata.Dimensions.Add(New SilaReportFieldMetadata With {.Key = "account_name", .Caption = "اسم الحساب", .Type = "text"})
        metadata.Dimensions.Add(New SilaReportFieldMetadata With {.Key = "account_number", .Caption = "رقم الحساب", .Type = "text"})
        metadata.Dimensions.Add(New SilaReportFieldMetadata With {.Key = "document_no", .Caption = "رقم المستند", .Type = "text"})
        If VelratoReportStudioColumnProbe.Exists(ctx, "dbo.TblFatora", "BranchID") AndAlso VelratoReportStudioColumnProbe.Exists(ctx, "dbo.TblBranch", "BranchName") Then
            metadata.Dimensions.Add(New SilaReportFieldMetadata With {.Key = "branch_name", .Caption = "الفرع", .Type = "text"})
        End If

        ' quantity reads Kmia and unit_quantity reads FatoraKmia; they are published as separate
        ' measures, marked base and declared units, so they are not added together.
        metadata.Measures.Add(New SilaReportFieldMetadata With {.Key = "quantity", .Caption = "الكمية الأساسية", .Type = "number", .Aggregates = {"sum"}.ToList(), .Unit = "base"})
        metadata.Measures.Add(New SilaReportFieldMetadata With {.Key = "unit_quantity", .Caption = "كمية الوحدة", .Type = "number", .Aggregates = {"sum"}.ToList(), .Unit = "declared"})
        If SilaInventoryReportQueryPolicy.CanViewAmounts() Then
            ' Price offers weighted_average, min and max but not sum, since adding unit prices has
            ' no meaning; line totals and discounts are summed in document currency.
            metadata.Measures.Add(New SilaReportFieldMetadata With {.Key = "price", .Caption = "سعر الوحدة المختارة بعملة المستند", .Type = "number", .Aggregates = {"weighted_average", "min", "max"}.ToList(), .Currency = "document", .Unit = "declared"})
            metadata.Measures.Add(New SilaReportFieldMetadata With {.Key = "line_total", .Caption = "قيمة السطر", .Type = "number", .Aggregates = {"sum"}.ToList(), .Currency = "document"})
            metadata.Measures.Add(New SilaReportFieldMetadata With {.Key = "discount", .Caption = "خصم السطر بعملة المستند", .Type = "number", .Aggregates = {"sum"}.ToList(), .Currency = "document"})
        Else
            metadata.Notes.Add("المبالغ مخفية لعدم صلاحية عرض المبالغ.")
        End If

        metadata.Params.Add(New SilaReportFieldMetadata With {.Key = "date_from", .Caption = "من تاريخ", .Type = "date"})
        metadata.Params.Add(New SilaReportFieldMetadata With {.Key = "date_to", .Caption = "إلى تاريخ", .Type = "date"})
        ' item_id is the only filter param; unlike the header dataset there is no branch_id.
        metadata.Params.Add(New SilaReportFieldMetadata With {.Key = "item_id", .Caption = "الصنف", .Type = "number"})
        metadata.DateParamKeys.Add("date_from")
        metadata.DateParamKeys.Add("date_to")
        Return metadata
    End Function

    Public Overrides Function Load(ctx As VelratoReportStudioContext, definition As VelratoReportDefinition, resolvedPeriod As KeyValuePair(Of Date, Date), token As Threading.CancellationToken, errors As List(Of String)) As SilaReportProviderResult
        If Not ctx.ReportAllowed(ReportFlag) Then Return SilaReportProviderResult.Failed(SilaReportProviderState.Denied, "لا تملك صلاحية حركة الأصناف.")
        Dim fromDate As Date?
        Dim toDate As Date?
        ' Same precedence as the header dataset: an explicit Period overrides the date params.
        If definition.Period Is Nothing Then
            fromDate = VelratoReportDefinition.StrictDate(definition.Params, "date_from", errors)
            toDate = VelratoReportDefinition.StrictDate(definition.Params, "date_to", errors)
        Else
            fromDate = resolvedPeriod.Key
            toDate = resolvedPeriod.Value
        End If
        ' A Nothing, zero or negative item_id leaves the item filter off.
        Dim itemId = VelratoReportDefinition.StrictLong(definition.Params, "item_id", errors)
        If errors.Count > 0 Then Return SilaReportProviderResult.Failed(SilaReportProviderState.Invalid, String.Join(" | ", errors))

        Dim sql As New StringBuilder()
        sql.Append("SELECT l.IDNumber AS id_number, a.DocumentType AS sheet_id, s.DocumentType AS document_type, s.SheetName AS sheet_name, ")
        sql.Append("a.FatoraID AS fatora_id, CASE s.DocumentType WHEN 1 THEN N'بيع' WHEN 2 THEN N'شراء' WHEN 3 THEN N'مرتجع بيع' WHEN 4 THEN N'مرتجع شراء' ELSE N'أخرى' END AS kind, CONVERT(varchar(10),a.DocumentDate,23) AS document_date, l.ItemID AS item_id, l.UnitID AS unit_id, l.CurrID AS currency_id, ")
        sql.Append("(SELECT c.CurrName FROM dbo.TblCurrency c WHERE c.CurrID=l.CurrID) AS currency_name")
        ' Prefers the item master's name, falls back to the name stored on the line, then to an
        ' empty string.
        sql.Append(", ISNULL((SELECT i.ItemName FROM dbo.TblItem i WHERE i.ItemID=l.ItemID), ISNULL(l.ItemName,N'')) AS item_name, ")
        sql.Append("(SELECT i.ItemCode FROM dbo.TblItem i WHERE i.ItemID=l.ItemID) AS item_code, ")
        sql.Append("(SELECT u.UnitName FROM dbo.TblUnity u WHERE u.UnitID=l.UnitID) AS unit_name, ")
        sql.Append("(SELECT st.StoreName FROM dbo.TblStore st WHERE st.StoreID=l.StoreID) AS store_name, ")
        sql.Append("(SELECT t.TreeName FROM dbo.TblTree t WHERE t.TreeID=a.TreeID) AS account_name, ")
        sql.Append("(SELECT t.TreeNum FROM dbo.TblTree t WHERE t.TreeID=a.TreeID) AS account_number, ")
        sql.Append("ISNULL(a.DocumentNo,N'') AS document_no")
        If VelratoReportStudioColumnProbe.Exists(ctx, "dbo.TblFatora", "BranchID") AndAlso VelratoReportStudioColumnProbe.Exists(ctx, "dbo.TblBranch", "BranchName") Then
            sql.Append(", (SELECT br.BranchName FROM dbo.TblBranch br WHERE br.BranchID=a.BranchID) AS branch_name")
        End If
        ' Quantities are selected regardless of the amount permission.
        sql.Append(", ISNULL(l.Kmia,0) AS quantity, ISNULL(l.FatoraKmia,0) AS unit_quantity")
        ' Money columns follow the same permission test as Describe; price is the line's CurrSar.
        If SilaInventoryReportQueryPolicy.CanViewAmounts() Then sql.Append(", ISNULL(l.CurrSar,0) AS price, ISNULL(l.[Sum],0) AS line_total, ISNULL(l.ItemAlKhasm,0) AS discount")
        sql.Append(" FROM dbo.TblFatora a JOIN dbo.TblSheet s ON a.DocumentType=s.SheetID ")
        ' Inner join on both key columns, so a header without lines produces no rows here.
        sql.Append("JOIN dbo.TblFatoraHaraka l ON l.DocumentType=a.DocumentType AND l.FatoraID=a.FatoraID ")
        ' Hidden lines are excluded with the same test the header line_count uses.
        sql.Append("WHERE ISNULL(a.Del,0)<>1 AND ISNULL(a.DocumentWait,0)<>1 AND ISNULL(l.HideRow,0)=0 AND s.DocumentType IN (1,2,3,4)")
        ' The access filter is given the header alias and the line alias.
        sql.Append(SilaInventoryReportQueryPolicy.MovementAccessFilterCaptured("a", "l", ctx.Subject, ctx.UserRow))
        ' The branch filter receives 0 here, the value an absent branch_id gives in the header
        ' dataset.
        sql.Append(SilaReportStudioScope.BranchFilter(ctx, "a.BranchID", 0L))
        Dim parameters As New List(Of SqlParameter)()
        ' DateRange adds its parameters to the list before the optional item parameter is
        ' appended.
        sql.Append(SilaInventoryReportQueryPolicy.DateRange("a.DocumentDate", fromDate, toDate, parameters, "@LineDate"))
        If itemId.HasValue AndAlso itemId.Value > 0 Then
            sql.Append(" AND l.ItemID=@p_item")
            ' CObj passes the Long as Object so the SqlParameter name-and-value constructor is
            ' chosen.
            parameters.Add(New SqlParameter("@p_item", CObj(itemId.Value)))
        End If
        ' l.IDNumber gives lines within one invoice a fixed order; this sorts by sheet number
        ' a.DocumentType, whereas the header dataset sorts by legal type.
        sql.Append(" ORDER BY a.DocumentDate,a.DocumentType,a.FatoraID,l.IDNumber")

        ' Same reader call as the header dataset, with the item parameter included when set.
        Return VelratoReportScopedReader.Read(ctx, sql.ToString(), parameters, token)
    End Function
End Class
