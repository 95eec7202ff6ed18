' Exposes three agent tools, `analyze`, `reorder_suggestion` and `chart`, which turn database
' figures into tables, a text summary and optional PDF/Excel files with a chart. `AnalyzeTool` and
' `ReorderTool` check licence and permission through `AccessDenial`. They then build a SQL query
' (from a fixed template via `SqlFor`, or inline for reorders), run it read-committed with a short
' lock timeout, and cap the rows. `Chart` builds its table from model-supplied numbers and accepts
' them only if they match data an earlier delivery registered in the current
' `SilaAgentCommitments`. Every path ends in `Deliver`, which writes files, registers the table,
' adds dashboard cards and composes the text returned to the model.
Imports Newtonsoft.Json.Linq

''' <summary>
''' قوالب التحليلات الإدارية الجاهزة لسيلاAI. أرقام من قاعدة البيانات
''' بنطاق صلاحيات المستخدم، تُجمع في جدول خام ثم تُسلَّم نصًا أو ملفات برسم بياني.
''' </summary>
Public NotInheritable Class SilaAiAnalytics

    ''' <summary>
    ''' One ready-made analysis. `Kind` is the value the model passes, `Area` picks the licence
    ''' scope and permission key in `AccessDenial`, `DefaultPeriod` feeds period resolution, and
    ''' `Chart` names result-column indexes for the chart.
    ''' </summary>
    Private NotInheritable Class Template
        Public Property Kind As String = ""
        Public Property Title As String = ""
        ''' <summary>
        ''' Anything other than "sales" is checked against the Inventory licence scope; "profit"
        ''' additionally requires cost-and-profit visibility.
        ''' </summary>
        Public Property Area As String = "sales"   ' sales | inventory | profit
        Public Property DefaultPeriod As String = "this_year"
        Public Property Chart As SilaAiChartSpec
    End Class

    ''' <summary>
    ''' `ValueColumns` are zero-based positions in the SELECT of the matching `SqlFor` branch. For
    ''' sales_trend, {3, 4} are net sales and net purchases, after month, sales and returns. For
    ''' margin_items, 5 is profit, and for stock_turnover, 3 is the sold-to-balance ratio.
    ''' Reordering columns in `SqlFor` without updating these indexes charts the wrong figures.
    ''' </summary>
    Private Shared ReadOnly Templates As New List(Of Template) From {
        New Template With {.Kind = "sales_trend", .Title = "اتجاه المبيعات والمشتريات شهريًا",
            .DefaultPeriod = "last_12_months",
            .Chart = New SilaAiChartSpec With {.Kind = "line", .LabelColumn = 0, .ValueColumns = New List(Of Integer) From {3, 4}, .MaxPoints = 24}},
        New Template With {.Kind = "abc_items", .Title = "تحليل ABC للأصناف (باريتو)",
            .Chart = New SilaAiChartSpec With {.Kind = "column", .LabelColumn = 0, .ValueColumns = New List(Of Integer) From {2}, .MaxPoints = 15}},
        New Template With {.Kind = "abc_customers", .Title = "تحليل ABC للعملاء (باريتو)",
            .Chart = New SilaAiChartSpec With {.Kind = "column", .LabelColumn = 0, .ValueColumns = New List(Of Integer) From {2}, .MaxPoints = 15}},
        New Template With {.Kind = "margin_items", .Title = "ربحية الأصناف (المبيعات والتكلفة والهامش)",
            .Area = "profit",
            .Chart = New SilaAiChartSpec With {.Kind = "bar", .LabelColumn = 0, .ValueColumns = New List(Of Integer) From {5}, .MaxPoints = 15}},
        New Template With {.Kind = "dead_stock", .Title = "الأصناف الراكدة (رصيد بلا بيع)",
            .Area = "inventory",
            .Chart = New SilaAiChartSpec With {.Kind = "bar", .LabelColumn = 0, .ValueColumns = New List(Of Integer) From {1}, .MaxPoints = 15}},
        New Template With {.Kind = "stock_turnover", .Title = "المباع إلى الرصيد الحالي وأيام التغطية",
            .Area = "inventory",
            .Chart = New SilaAiChartSpec With {.Kind = "bar", .LabelColumn = 0, .ValueColumns = New List(Of Integer) From {3}, .MaxPoints = 15}},
        New Template With {.Kind = "weekday_sales", .Title = "المبيعات حسب أيام الأسبوع",
            .Chart = New SilaAiChartSpec With {.Kind = "column", .LabelColumn = 0, .ValueColumns = New List(Of Integer) From {2}, .MaxPoints = 7}}
    }

    ''' <summary>
    ''' Private constructor with no body; every member is Shared, so the class is only used through
    ''' its static methods.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Builds the tool definition for `analyze`. Period properties come from
    ''' `SilaAgentText.PeriodProps`, with `kind` inserted first and `days`/`format` appended, and
    ''' only `kind` is required.
    ''' </summary>
    Public Shared Function AnalyzeTool() As SilaAgentTool
        Dim props As New List(Of JProperty)(SilaAgentText.PeriodProps())
        ' The allowed values for `kind` are taken from `Templates`, so adding a template
        ' automatically extends the schema enum that the model sees.
        props.Insert(0, SilaAgentText.Prop("kind", "string",
            "sales_trend اتجاه شهري للمبيعات والمشتريات؛ abc_items وabc_customers تصنيف ABC/باريتو؛ margin_items ربحية الأصناف (لمن يرى التكلفة)؛ dead_stock " &
            "أصناف برصيد بلا بيع منذ days يومًا؛ stock_turnover دوران المخزون وأيام التغطية؛ weekday_sales المبيعات حسب اليوم.",
            Templates.Select(Function(t) t.Kind).ToArray()))
        ' Only dead_stock and stock_turnover read the balance, but `days` is read for every kind
        ' in `Analyze`; dead_stock uses it as the no-sale threshold.
        props.Add(SilaAgentText.Prop("days", "integer", "dead_stock: أيام بلا بيع (افتراضيًا 90).", Nothing))
        ' Any value outside pdf/xlsx/both, including an empty string, makes `Deliver` skip file
        ' creation and return text only.
        props.Add(SilaAgentText.Prop("format", "string",
            "text = الأرقام فقط (الافتراضي)؛ pdf أو xlsx أو both = ملفات بهوية الشركة مع رسم بياني.",
            {"text", "pdf", "xlsx", "both"}))
        Return New SilaAgentTool With {
            .Name = "analyze",
            .Description = "تحليلات احترافية جاهزة بنطاق صلاحيات المستخدم: اتجاه شهري، ABC/باريتو للأصناف والعملاء، ربحية الأصناف، الراكد، دوران المخزون، المبيعات حسب اليوم. " &
                "ترجع الأرقام مع ملاحظة تحليلية؛ وبـ format=pdf/xlsx/both ملفات برسم بياني. استنتج للمستخدم ما يفعله (مثل: 20٪ من الأصناف تصنع 80٪ من المبيعات).",
            .Schema = SilaAgentText.ObjectSchema(props, "kind"),
            .Handler = Function(ctx, args) Task.FromResult(Analyze(ctx, args))
        }
    End Function

    ''' <summary>
    ''' Builds the `reorder_suggestion` tool. All of its properties are optional, and the handler
    ''' runs synchronously inside `Task.FromResult`.
    ''' </summary>
    Public Shared Function ReorderTool() As SilaAgentTool
        Return New SilaAgentTool With {
            .Name = "reorder_suggestion",
            .Description = "اقتراح ما يجب طلبه من الموردين: الأصناف التي ستنفد خلال أيام التغطية حسب سرعة بيعها، أو التي تحت «أقل رصيد»، بالكمية المقترحة وآخر مورد " &
                "وآخر سعر شراء. إن طلب المستخدم تجهيز الطلبية فاستدعِ draft_documents بنوع purchase_order لكل مورد بالأصناف والكميات (يحررها بالكلام قبل الحفظ).",
            .Schema = SilaAgentText.ObjectSchema({
                SilaAgentText.Prop("days", "integer", "أيام البيع التي يُحسب منها المعدل (افتراضيًا 30).", Nothing),
                SilaAgentText.Prop("cover_days", "integer", "تكفي الطلبية كم يومًا (افتراضيًا 30).", Nothing),
                SilaAgentText.Prop("store_id", "integer", "مخزن واحد (اختياري؛ فارغ = كل المخازن).", Nothing),
                SilaAgentText.Prop("supplier_id", "integer", "أصناف مورد واحد فقط بآخر شراء منه (اختياري).", Nothing),
                SilaAgentText.Prop("format", "string", "text (الافتراضي) أو pdf أو xlsx أو both.", {"text", "pdf", "xlsx", "both"})}),
            .Handler = Function(ctx, args) Task.FromResult(Reorder(ctx, args))
        }
    End Function

    ''' <summary>اقتراح طلبيات الموردين — منطق البحث الصريح.</summary>
    Private Shared Function Reorder(ctx As SilaAgentToolContext, args As JObject) As SilaAgentToolResult
        ' Reorders are gated as an inventory analysis: Inventory licence scope plus the inventory
        ' reports permission.
        Dim denial = AccessDenial(ctx, "inventory")
        If denial <> "" Then Return SilaAgentToolResult.Fail(denial)
        ' Clamps the sales window to 7–365 days. For example, days=3 becomes 7 and days=1000
        ' becomes 365, so the daily rate is never taken from a window shorter than a week.
        Dim sellDays = CInt(Math.Max(7, Math.Min(365, SilaAgentText.Int(args, "days", 30))))
        ' Cover days are clamped to 1–365. In orderplan, the demand part of the suggestion is
        ' daily × cover − balance. Example: 60 sold over 30 days gives 2/day; with cover 30 that
        ' is 60 − balance 20 = 40. With a low level of 50, the minimum part is 50 − 20 = 30. The
        ' CASE keeps the larger value (40), and CEILING rounds it up to a whole quantity.
        Dim coverDays = CInt(Math.Max(1, Math.Min(365, SilaAgentText.Int(args, "cover_days", 30))))
        ' Zero means "no filter". The store and supplier conditions are only added to the SQL when
        ' the id is positive, though both parameters are always bound.
        Dim storeID = SilaAgentText.Int(args, "store_id", 0)
        Dim supplierID = SilaAgentText.Int(args, "supplier_id", 0)
        ' When false, the unit cost and estimated order value columns are left out of the SELECT
        ' entirely, not blanked.
        Dim withCost = SilaPermissionService.CanViewCostAndProfit(ctx.LogContext)
        Dim itemScope = SilaPermissionService.BuildCurrentSheetPermissionCondition("s.SheetID", ctx.LogContext, "")
        Dim invoiceScope = SilaPermissionService.BuildCurrentInvoiceOwnerCondition("f.SaveUser", "f.FatoraType", ctx.LogContext)
        ' Scope for the sold CTE. It covers document types 1 and 3, which the query nets as sale
        ' minus return, and gets "h" because that CTE joins line rows under that alias.
        Dim saleScope = SilaAiFinancialReadPolicy.DocumentScope(ctx, "f", {1, 3}, False, "h")
        ' The bal CTE is the current stock per item from the financial read policy, limited to
        ' `storeID` when it is positive. The balance is therefore "now", while sales cover the
        ' last `sellDays` days.
        Dim stockScope = SilaAiFinancialReadPolicy.StockByItemSql(SilaAiFinancialReadPolicy.StockScope(ctx, "si.StoreID", storeID))
        ' Scope for the lastbuy CTE over document type 2. Lastbuy takes each item's newest
        ' purchase line, with ties broken by date, type, document id and line id through
        ' ROW_NUMBER. It derives a unit cost as `Sum` × `CurrSarf` (1 when null or zero) ÷ `Kmia`,
        ' and only counts lines with `Kmia` > 0.
        Dim purchaseScope = SilaAiFinancialReadPolicy.DocumentScope(ctx, "f", {2}, False, "h")
        ' مبيعات الفترة صافية (بيع ناقص مرتجع)؛ الرصيد الآن؛ آخر شراء مع سعر الوحدة.
        ' الكمية المقترحة تغطي أيام التغطية من سرعة البيع، وإلا تكمل حتى حد الرصيد الأدنى.
        Dim sql = "WITH sold AS (SELECT h.ItemID, SUM(CASE WHEN s.DocumentType=1 THEN 1 ELSE -1 END*ISNULL(h.Kmia,0)) Qty " &
            "FROM dbo.TblFatora f JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType " &
            "JOIN dbo.TblFatoraHaraka h ON h.FatoraID=f.FatoraID AND h.DocumentType=f.DocumentType " &
            "WHERE s.DocumentType IN (1,3) AND ISNULL(f.Del,0)<>1 AND ISNULL(f.DocumentWait,1)<>1 AND ISNULL(h.HideRow,0)<>1 " &
            "AND f.DocumentDate>=DATEADD(day,1-@days,@today) AND f.DocumentDate<DATEADD(day,1,@today)" & saleScope &
            If(storeID > 0, " AND h.StoreID=@store", "") & " GROUP BY h.ItemID), bal AS (" & stockScope & "), " &
            "lastbuy AS (SELECT x.ItemID, x.TreeID, x.UnitCost FROM (SELECT h.ItemID, f.TreeID, " &
            "ISNULL(h.[Sum],0)*ISNULL(NULLIF(f.CurrSarf,0),1)/NULLIF(h.Kmia,0) UnitCost, " &
            "ROW_NUMBER() OVER (PARTITION BY h.ItemID ORDER BY f.DocumentDate DESC, f.DocumentType DESC, f.FatoraID DESC, h.IDNumber DESC) rn " &
            "FROM dbo.TblFatora f JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType " &
            "JOIN dbo.TblFatoraHaraka h ON h.FatoraID=f.FatoraID AND h.DocumentType=f.DocumentType " &
            "WHERE s.DocumentType=2 AND ISNULL(f.Del,0)<>1 AND ISNULL(f.DocumentWait,1)<>1 AND ISNULL(h.HideRow,0)<>1 " &
            "AND ISNULL(h.Kmia,0)>0 AND f.DocumentDate<DATEADD(day,1,@today)" & purchaseScope &
            If(storeID > 0, " AND h.StoreID=@store", "") & ") x WHERE x.rn=1), " &
            "orderplan AS (SELECT i.ItemID, i.ItemName, ISNULL(bal.Qty,0) Balance, " &
            "ISNULL(sold.Qty,0)/@days Daily, ISNULL(i.ItemMelsavelLow,0) LowLevel, " &
            "CEILING(CASE WHEN ISNULL(sold.Qty,0)/@days*@cover-ISNULL(bal.Qty,0) > ISNULL(i.ItemMelsavelLow,0)-ISNULL(bal.Qty,0) " &
            "THEN ISNULL(sold.Qty,0)/@days*@cover-ISNULL(bal.Qty,0) ELSE ISNULL(i.ItemMelsavelLow,0)-ISNULL(bal.Qty,0) END) Suggested, lb.TreeID SupplierID, lb.UnitCost " &
            "FROM dbo.TblItem i LEFT JOIN sold ON sold.ItemID=i.ItemID LEFT JOIN bal ON bal.ItemID=i.ItemID " &
            "LEFT JOIN lastbuy lb ON lb.ItemID=i.ItemID " &
            "WHERE ISNULL(i.Del,0)=0 AND ISNULL(i.ItemType,N'') NOT IN (N'1',N'4') " &
            "AND (ISNULL(sold.Qty,0)>0 OR ISNULL(i.ItemMelsavelLow,0)>0)" & If(supplierID > 0, " AND lb.TreeID=@supplier", "") & ") " &
            "SELECT TOP (201) p.ItemName AS [الصنف], CAST(p.Balance AS decimal(18,4)) AS [الرصيد], " &
            "CAST(p.Daily AS decimal(18,4)) AS [معدل البيع اليومي], " &
            "CAST(CASE WHEN p.Daily>0 THEN p.Balance/p.Daily END AS decimal(9,0)) AS [أيام التغطية], " &
            "CAST(p.Suggested AS decimal(18,4)) AS [الكمية المقترحة], ISNULL(t.TreeName,N'—') AS [آخر مورد]" &
            If(withCost, ", CAST(p.UnitCost AS decimal(18,4)) AS [آخر سعر شراء للوحدة], CAST(p.UnitCost*p.Suggested AS decimal(18,4)) AS [قيمة الطلب التقديرية]", "") &
            ", p.ItemID AS [رقم الصنف], ISNULL(p.SupplierID,0) AS [رقم المورد] " &
            "FROM orderplan p LEFT JOIN dbo.TblTree t ON t.TreeID=p.SupplierID WHERE p.Suggested>0 ORDER BY ISNULL(t.TreeName,N'ي'), p.Suggested DESC"
        ' The result columns are: item, balance, daily rate, coverage days (null when nothing
        ' sold), suggested quantity and last supplier, optionally cost columns, then item id and
        ' supplier id. Rows with no previous supplier get supplier id 0. When `supplier_id` is
        ' given, items without a matching last purchase drop out, because `lb.TreeID` is null for
        ' them.
        Dim table As New DataTable
        Dim subtitle As String
        Dim supplierCount As Integer
        Dim insight As String
        Try
            Using conn As New SqlClient.SqlConnection(ctx.ConnectionString)
                conn.Open()
                ' READ COMMITTED plus `LOCK_TIMEOUT 3000` makes a blocked read fail after about
                ' three seconds instead of waiting. That failure is reported through the Catch
                ' below, and the command as a whole is limited to 45 seconds.
                Dim command As New SqlClient.SqlCommand("SET TRANSACTION ISOLATION LEVEL READ COMMITTED; SET LOCK_TIMEOUT 3000; " & sql,
                                                        conn) With {.CommandTimeout = 45}
                Using command
                    command.Parameters.Add("@today", SqlDbType.Date).Value = Date.Today
                    ' `@days` and `@cover` are bound as Decimal so that `sold.Qty/@days` in the
                    ' SQL divides as decimal. For example, 5 sold over 30 days gives about
                    ' 0.1667/day, not 0.
                    command.Parameters.Add("@days", SqlDbType.Decimal).Value = CDec(sellDays)
                    command.Parameters.Add("@cover", SqlDbType.Decimal).Value = CDec(coverDays)
                    command.Parameters.Add("@store", SqlDbType.BigInt).Value = storeID
                    command.Parameters.Add("@supplier", SqlDbType.BigInt).Value = supplierID
                    Using adapter As New SqlClient.SqlDataAdapter(command)
                        adapter.Fill(table)
                    End Using
                End Using
            End Using
        Catch ex As Exception
            ' Failures are logged with the message cut to 300 characters, while the model receives
            ' at most 200 characters of it.
            SilaAiRuntimeLogger.WriteRuntimeEvent("SILAAI_REORDER_FAILED", "",
                New Dictionary(Of String, Object) From {{"message", SilaAgentText.Truncate(ex.Message, 300)}})
            Return SilaAgentToolResult.Fail("تعذر حساب الاقتراح: " & SilaAgentText.Truncate(ex.Message, 200))
        End Try
        subtitle = "حسب بيع آخر " & sellDays.ToString(Globalization.CultureInfo.InvariantCulture) & " يومًا، لتغطية " & coverDays.ToString(Globalization.CultureInfo.InvariantCulture) & " يومًا"
        ' The query asks for TOP (201), so a 201st row only signals that more items qualify. It is
        ' dropped, and the subtitle warns that counts cover the shown 200 only.
        If table.Rows.Count > 200 Then
            table.Rows.RemoveAt(200)
            subtitle &= " — أول 200 نتيجة فقط؛ الأعداد تخص المعروض ولا تمثل جميع الأصناف."
        End If
        If table.Rows.Count = 0 Then
            Return SilaAgentToolResult.Text("NO_ROWS: لا أصناف تحتاج طلبًا (" & subtitle & ").", 0)
        End If
        ' Counts distinct supplier ids among the returned rows. All rows without a previous
        ' supplier share id 0 and count as one supplier.
        supplierCount = table.Rows.Cast(Of DataRow)().Select(Function(r) r("رقم المورد")).Distinct().Count()
        insight = "ANALYSIS: " & table.Rows.Count.ToString(Globalization.CultureInfo.InvariantCulture) & " صنفًا تحتاج طلبًا من " &
            supplierCount.ToString(Globalization.CultureInfo.InvariantCulture) & " مورد. لتجهيز الطلبية: draft_documents نوع purchase_order لكل «رقم المورد» " &
            "(0 = بلا مورد سابق: اسأل المستخدم) بالأصناف «رقم الصنف» والكميات المقترحة."
        ' The chart plots column 4, the suggested quantity, for at most the first 15 rows, which
        ' are ordered by supplier name and then by largest suggestion.
        Return Deliver(ctx, table, "اقتراح طلبيات الشراء", subtitle,
            SilaAgentText.Str(args, "format").ToLowerInvariant(),
            New SilaAiChartSpec With {.Kind = "bar", .LabelColumn = 0, .ValueColumns = New List(Of Integer) From {4}, .MaxPoints = 15},
            insight, "silaai_reorder")
    End Function

    ''' <summary>
    ''' Builds the `chart` tool. The JSON schema is assembled from a base object and then mutated to
    ''' add the `labels` and `series` arrays. Their `maxItems` of 24 and 3 match the limits enforced
    ''' again in `Chart`.
    ''' </summary>
    Public Shared Function ChartTool() As SilaAgentTool
        Dim seriesSchema As New JObject(
            New JProperty("type", "object"),
            New JProperty("properties", New JObject(
                New JProperty("name", New JObject(New JProperty("type", "string"))),
                New JProperty("values", New JObject(
                    New JProperty("type", "array"),
                    New JProperty("items", New JObject(New JProperty("type", "number"))))))),
            New JProperty("required", New JArray("name", "values")))
        Dim schema = SilaAgentText.ObjectSchema({
            SilaAgentText.Prop("title", "string", "عنوان الرسم.", Nothing),
            SilaAgentText.Prop("kind", "string", "نوع الرسم.", {"column", "bar", "line", "pie"}),
            SilaAgentText.Prop("source", "string", "من أين الأرقام (اسم الأداة أو التقرير الذي أعادها في هذه المحادثة).", Nothing)},
            "title", "kind", "source")
        ' The `properties` and `required` nodes produced by `ObjectSchema` are cast and extended
        ' in place. This relies on that helper returning a JObject property map and a JArray of
        ' required names.
        CType(schema("properties"), JObject).Add("labels",
            New JObject(New JProperty("type", "array"),
                New JProperty("items", New JObject(New JProperty("type", "string"))),
                New JProperty("maxItems", 24)))
        CType(schema("properties"), JObject).Add("series",
            New JObject(New JProperty("type", "array"), New JProperty("items", seriesSchema), New JProperty("maxItems", 3)))
        CType(schema("required"), JArray).Add("labels")
        CType(schema("required"), JArray).Add("series")
        Return New SilaAgentTool With {
            .Name = "chart",
            .Description = "رسم بياني (PDF وExcel) من أرقام **أعادتها أداة في هذه المحادثة** فقط (لا أرقام من عندك): العناوين وحتى 3 سلاسل. " &
                "لتحليلات سيلا الجاهزة استعمل analyze بـ format، وللتقارير build_report.",
            .Schema = schema,
            .Handler = Function(ctx, args) Task.FromResult(Chart(ctx, args))
        }
    End Function

    ''' <summary>
    ''' Runs one template: resolve the kind, check access, resolve the dates, build the SQL,
    ''' execute, cap the rows, build the insight, then deliver.
    ''' </summary>
    Private Shared Function Analyze(ctx As SilaAgentToolContext, args As JObject) As SilaAgentToolResult
        ' Kind matching is case-insensitive because the argument is lowered and every template
        ' kind is lowercase. An unknown or missing kind fails with the list of valid kinds.
        Dim selected = Templates.FirstOrDefault(Function(t) t.Kind = SilaAgentText.Str(args, "kind").ToLowerInvariant())
        If selected Is Nothing Then Return SilaAgentToolResult.Fail("kind غير معروف. المتاح: " & String.Join("، ", Templates.Select(Function(t) t.Kind)))
        Dim denial = AccessDenial(ctx, selected.Area)
        If denial <> "" Then Return SilaAgentToolResult.Fail(denial)
        Dim dateFrom As Date
        Dim dateTo As Date
        ' For sales_trend with no explicit period or start, the range is the current month plus
        ' the previous 11: from the first day of the month eleven months back up to today. That
        ' gives 12 monthly rows, the last one partial.
        If selected.DefaultPeriod = "last_12_months" AndAlso SilaAgentText.Str(args, "period") = "" AndAlso SilaAgentText.Str(args, "from") = "" Then
            dateTo = Date.Today
            dateFrom = New Date(dateTo.Year, dateTo.Month, 1).AddMonths(-11)
        Else
            SilaAgentText.PeriodDates(SilaAgentText.ResolvePeriod(args, selected.DefaultPeriod), dateFrom, dateTo, True)
        End If
        ' `days` is clamped to 7–3650, a wider upper bound than reorders use. For example, 0
        ' becomes 7 and 5000 becomes 3650.
        Dim sellDays = CInt(Math.Max(7, Math.Min(3650, SilaAgentText.Int(args, "days", 90))))

        Dim canViewCost = SilaPermissionService.CanViewCostAndProfit(ctx.LogContext)
        Dim itemScope = SilaPermissionService.BuildCurrentSheetPermissionCondition("s.SheetID", ctx.LogContext, "")
        Dim invoiceScope = SilaPermissionService.BuildCurrentInvoiceOwnerCondition("f.SaveUser", "f.FatoraType", ctx.LogContext)
        ' Every kind scopes over document types 1–4. The line alias "h" is passed only for the
        ' kinds whose SQL joins `TblFatoraHaraka` as h, while sales_trend, abc_customers and
        ' weekday_sales work at document level and pass an empty alias.
        Dim saleScope = SilaAiFinancialReadPolicy.DocumentScope(ctx, "f", {1, 2, 3, 4}, False,
            If(selected.Kind = "abc_items" OrElse selected.Kind = "margin_items" OrElse selected.Kind = "stock_turnover" OrElse selected.Kind = "dead_stock", "h", ""))
        ' Only the two kinds that read the current balance get stock SQL. Its store scope is 0, so
        ' it is not narrowed to a single store.
        Dim stockSql = If(selected.Kind = "dead_stock" OrElse selected.Kind = "stock_turnover",
            SilaAiFinancialReadPolicy.StockByItemSql(SilaAiFinancialReadPolicy.StockScope(ctx, "si.StoreID", 0)), "")

        ' The balance is always today's, so pairing it with a period that ends earlier would mix
        ' dates. Such requests are answered as unverified instead of being run.
        If stockSql <> "" AndAlso dateTo.Date <> Date.Today Then
            Return SilaAiFinancialReadPolicy.Unverified("هذا التحليل يستخدم الرصيد الحالي؛ اختر فترة تنتهي اليوم أو اطلب تقرير رصيد تاريخي.")
        End If
        Dim sql = SqlFor(selected.Kind, saleScope, canViewCost, stockSql)
        Dim table As New DataTable
        Try
            Using conn As New SqlClient.SqlConnection(ctx.ConnectionString)
                conn.Open()
                Dim command As New SqlClient.SqlCommand("SET TRANSACTION ISOLATION LEVEL READ COMMITTED; SET LOCK_TIMEOUT 3000; " & sql,
                                                        conn) With {.CommandTimeout = 45}
                Using command
                    ' Both bounds are bound as dates, and the queries use `DocumentDate <
                    ' DATEADD(day,1,@to)`. This includes the whole end day even when
                    ' `DocumentDate` carries a time.
                    command.Parameters.Add("@from", SqlDbType.Date).Value = dateFrom.Date
                    command.Parameters.Add("@to", SqlDbType.Date).Value = dateTo.Date
                    ' Bound as Int because the dead_stock SQL uses it inside DATEADD. The other
                    ' templates bind it too, though only dead_stock references it.
                    command.Parameters.Add("@days", SqlDbType.Int).Value = sellDays
                    Using adapter As New SqlClient.SqlDataAdapter(command)
                        adapter.Fill(table)
                    End Using
                End Using
            End Using
        Catch ex As Exception
            SilaAiRuntimeLogger.WriteRuntimeEvent("SILAAI_ANALYZE_FAILED", "",
                New Dictionary(Of String, Object) From {{"kind", selected.Kind}, {"message", SilaAgentText.Truncate(ex.Message, 300)}})
            Return SilaAgentToolResult.Fail("تعذر التحليل: " & SilaAgentText.Truncate(ex.Message, 200))
        End Try

        ' Dead_stock reports "no sale for N days up to the end date"; every other kind shows the
        ' from–to range.
        Dim subtitle = If(selected.Kind = "dead_stock",
            "بلا بيع منذ " & sellDays.ToString(Globalization.CultureInfo.InvariantCulture) & " يومًا حتى " & dateTo.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture),
            dateFrom.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture) & " إلى " & dateTo.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture))
        ' قائمة ABC: 500 صف. البقية: 300.
        Dim maxRows = If(selected.Kind = "abc_items" OrElse selected.Kind = "abc_customers", 500, 300)
        ' The template queries with TOP ask for one row beyond the cap (501 or 301). A surplus row
        ' only proves the result was cut, so it is removed and the subtitle warns that totals are
        ' partial.
        Dim truncated = table.Rows.Count > maxRows
        If truncated Then
            table.Rows.RemoveAt(maxRows)
            subtitle &= " — أول " & maxRows.ToString(Globalization.CultureInfo.InvariantCulture) & " نتيجة؛ لا يمثل الجدول الإجمالي الكامل."
        End If
        ' Added for dead_stock and stock_turnover to state that the balance is current and sales
        ' follow the user's visibility, so the ratio is not a period-average turnover.
        If stockSql <> "" Then
            subtitle &= " — الرصيد الحالي للمخازن المسموحة، والمبيعات المرئية بصلاحيات المستخدم؛ ليست نسبة دوران على متوسط مخزون الفترة."
        End If
        If table.Rows.Count = 0 Then
            Return SilaAgentToolResult.Text("NO_ROWS: لا بيانات لـ«" & selected.Title & "» (" & subtitle & ") بصلاحيات المستخدم.", 0)
        End If
        ' A cut table skips `BuildInsight`, because shares and first-versus-last comparisons over
        ' a partial list would look like whole-population facts.
        Dim visibleRowsInsight = If(truncated, "ANALYSIS: النتيجة مقتطعة؛ لم يُستنتج إجمالي أو توزيع كامل منها.", BuildInsight(selected.Kind, table))
        Return Deliver(ctx, table, selected.Title, subtitle, SilaAgentText.Str(args, "format").ToLowerInvariant(),
                       selected.Chart, visibleRowsInsight, "silaai_analyze")
    End Function

    ''' <summary>منع أداة التحليل حسب نوع البيانات وصلاحيته الحقيقية.</summary>
    Private Shared Function AccessDenial(ctx As SilaAgentToolContext, area As String) As String
        ' "sales" maps to the Invoices licence scope, and inventory and profit both map to
        ' Inventory.
        Dim scope = If(area = "sales", "Invoices", "Inventory")
        Try
            ' If the licence lookup throws, the tool is denied with a message rather than
            ' continuing.
            If Not VelratoModuleAccessService.ScopeAvailable(scope) Then Return "ترخيص الشركة لا يشمل هذا التحليل."
        Catch
            Return "تعذر التحقق من الترخيص."
        End Try
        ' Permission key by area: sales → sales.reports, profit → inventory.profitreport, anything
        ' else → inventory.section.reports.
        Dim baseKey = If(area = "sales", "sales.reports", If(area = "profit", "inventory.profitreport", "inventory.section.reports"))
        If Not Allowed(ctx, baseKey) Then
            Return "لا تملك صلاحية " & If(area = "sales", "«تقارير المبيعات»",
                                         If(area = "profit", "«تقرير أرباح الفواتير»", "«تقارير المخزون»")) & " لهذا التحليل."
        End If
        ' Profit analysis needs both the profit report permission and cost visibility; either one
        ' alone is denied.
        If area = "profit" AndAlso Not SilaPermissionService.CanViewCostAndProfit(ctx.LogContext) Then
            Return "تحليل الربحية يحتاج صلاحية رؤية التكلفة والأرباح."
        End If
        Return ""
    End Function

    Private Shared Function Allowed(ctx As SilaAgentToolContext, baseKey As String) As Boolean
        ' Tries "<key>.access" first, then the bare key. The first key found in the permission
        ' catalog decides, through the session's permission check.
        For Each key In {baseKey & ".access", baseKey}
            If SilaPermissionCatalog.Find(key) IsNot Nothing Then Return SilaAiAccess.Can(ctx.Session, key)
        Next
        ' If neither key exists in the catalog, only sessions with `GroupNo` 1 are allowed.
        Return ctx.Session.GroupNo = 1
    End Function

    ''' <summary>SQL قالب التحليل (نمطان: مستندات، وبنود بتوزيع الخصم/العمولة وصلاحيات الأصناف).</summary>
    Private Shared Function SqlFor(kind As String, scope As String, canViewCost As Boolean, Optional stockSql As String = "") As String
        ' Returns the SQL for one template kind. `scope` is appended to each WHERE clause, and
        ' `stockSql` is only used by dead_stock and stock_turnover, so callers must supply it for
        ' those two.
        Select Case kind
            Case "sales_trend"
                ' Monthly rows keyed by `CONVERT(char(7), …, 126)`, a yyyy-MM string, so ORDER BY
                ' 1 sorts them chronologically. Type 1 is sales, 3 is returns, and 2 minus 4 gives
                ' net purchases; the invoice count includes type 1 only.
                Return "SELECT CONVERT(char(7),f.DocumentDate,126) AS [الشهر], " &
                    "CAST(SUM(CASE WHEN s.DocumentType=1 THEN ISNULL(f.FatoraAlsafy,0) ELSE 0 END) AS decimal(18,4)) AS [المبيعات], " &
                    "CAST(SUM(CASE WHEN s.DocumentType=3 THEN ISNULL(f.FatoraAlsafy,0) ELSE 0 END) AS decimal(18,4)) AS [المردود], " &
                    "CAST(SUM(CASE WHEN s.DocumentType=1 THEN ISNULL(f.FatoraAlsafy,0) WHEN s.DocumentType=3 THEN -ISNULL(f.FatoraAlsafy,0) ELSE 0 END) AS decimal(18,4)) AS [صافي المبيعات], " &
                    "CAST(SUM(CASE WHEN s.DocumentType=2 THEN ISNULL(f.FatoraAlsafy,0) WHEN s.DocumentType=4 THEN -ISNULL(f.FatoraAlsafy,0) ELSE 0 END) AS decimal(18,4)) AS [صافي المشتريات], " &
                    "SUM(CASE WHEN s.DocumentType=1 THEN 1 ELSE 0 END) AS [عدد الفواتير] " &
                    "FROM dbo.TblFatora f JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType " &
                    "WHERE s.DocumentType IN (1,2,3,4) AND ISNULL(f.Del,0)<>1 AND ISNULL(f.DocumentWait,1)<>1 AND f.DocumentDate>=@from AND f.DocumentDate<DATEADD(day,1,@to)" & scope &
                    " GROUP BY CONVERT(char(7),f.DocumentDate,126) ORDER BY 1"
            Case "abc_items", "abc_customers"
                ' نمطان: بنود الأصناف، أو مستندات العملاء ⇐ نجمع المبلغ حسب الصنف أو العميل في الطلب نفسه.
                Dim source = If(kind = "abc_items",
                    "SELECT h.ItemID K, MAX(ISNULL(i.ItemName,h.ItemName)) Name, SUM(salesLine.SalesBase-salesLine.DiscountBase) Amount, SUM(CASE WHEN s.DocumentType=1 THEN 1 ELSE -1 END*ISNULL(h.Kmia,0)) Qty " &
                      "FROM dbo.TblFatora f JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType " &
                      "JOIN dbo.TblFatoraHaraka h ON h.FatoraID=f.FatoraID AND h.DocumentType=f.DocumentType " &
                      "LEFT JOIN dbo.TblItem i ON i.ItemID=h.ItemID" & VelratoInvoiceProfitCalculationService.BuildSalesLineAllocationApply("f", "h", "salesLine") &
                      " WHERE s.DocumentType IN (1,3) AND ISNULL(h.HideRow,0)<>1 AND ISNULL(f.Del,0)<>1 AND ISNULL(f.DocumentWait,1)<>1 AND f.DocumentDate>=@from AND f.DocumentDate<DATEADD(day,1,@to)" & scope &
                      " GROUP BY h.ItemID",
                    "SELECT f.TreeID K, MAX(ISNULL(t.TreeName,N'')) Name, SUM(CASE WHEN s.DocumentType=1 THEN 1 ELSE -1 END*ISNULL(f.FatoraAlsafy,0)) Amount, " &
                    "SUM(CASE WHEN s.DocumentType=1 THEN 1 ELSE 0 END) Qty " &
                    "FROM dbo.TblFatora f JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType LEFT JOIN dbo.TblTree t ON t.TreeID=f.TreeID " &
                    "WHERE s.DocumentType IN (1,3) AND ISNULL(f.Del,0)<>1 AND ISNULL(f.DocumentWait,1)<>1 AND f.DocumentDate>=@from AND f.DocumentDate<DATEADD(day,1,@to)" & scope &
                    " GROUP BY f.TreeID")
                ' Pareto step: Cum is a running total by descending amount, with K as a tiebreaker
                ' so equal amounts get distinct running totals. Only positive amounts take part.
                ' The class compares the total before the row (Cum − Amount). Example with 50, 30,
                ' 15, 5: the prior totals 0 and 50 are under 80 → A, 80 is under 95 → B, 95 → C.
                ' The row that crosses 80% is therefore still A.
                Return "WITH x AS (" & source & "), y AS (SELECT *, SUM(Amount) OVER (ORDER BY Amount DESC, K ROWS UNBOUNDED PRECEDING) Cum, " &
                    "SUM(Amount) OVER () Total FROM x WHERE Amount>0) SELECT TOP (501) Name AS [" & If(kind = "abc_items", "الصنف", "العميل") & "], " &
                    "CAST(Qty AS decimal(18,4)) AS [" & If(kind = "abc_items", "الكمية", "عدد الفواتير") & "], " &
                    "CAST(Amount AS decimal(18,4)) AS [صافي المبيعات], CAST(100.0*Amount/NULLIF(Total,0) AS decimal(9,2)) AS [النسبة ٪], " &
                    "CAST(100.0*Cum/NULLIF(Total,0) AS decimal(9,2)) AS [النسبة التراكمية ٪], " &
                    "CASE WHEN Cum-Amount<0.8*Total THEN N'A' WHEN Cum-Amount<0.95*Total THEN N'B' ELSE N'C' END AS [الفئة] " &
                    "FROM y ORDER BY Amount DESC"
            Case "margin_items"
                ' Amount, cost, commission and profit per item come from the line allocation apply
                ' named `profitLine`. Items whose net amount is exactly zero are dropped, which
                ' also keeps the margin percentage from dividing by zero, and the rest are sorted
                ' by profit.
                Return "WITH x AS (SELECT h.ItemID K, MAX(ISNULL(i.ItemName,h.ItemName)) Name, SUM(CASE WHEN s.DocumentType=1 THEN 1 ELSE -1 END*ISNULL(h.Kmia,0)) Qty, " &
                    "SUM(profitLine.SalesBase-profitLine.DiscountBase) Amount, SUM(profitLine.CostBase) Cost, SUM(profitLine.CommissionBase) Commission, SUM(profitLine.MarginBase) Profit " &
                    "FROM dbo.TblFatora f JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType " &
                    "JOIN dbo.TblFatoraHaraka h ON h.FatoraID=f.FatoraID AND h.DocumentType=f.DocumentType " &
                    "LEFT JOIN dbo.TblItem i ON i.ItemID=h.ItemID" & VelratoInvoiceProfitCalculationService.BuildLineAllocationApply("f", "h", "profitLine") &
                    " WHERE s.DocumentType IN (1,3) AND ISNULL(h.HideRow,0)<>1 AND ISNULL(f.Del,0)<>1 AND ISNULL(f.DocumentWait,1)<>1 AND f.DocumentDate>=@from AND f.DocumentDate<DATEADD(day,1,@to)" & scope &
                    " GROUP BY h.ItemID) SELECT TOP (301) Name AS [الصنف], Qty AS [الكمية], Amount AS [صافي المبيعات], Cost AS [التكلفة], Commission AS [العمولات], Profit AS [الربح], " &
                    "CAST(100.0*Profit/NULLIF(Amount,0) AS decimal(9,2)) AS [هامش الربح ٪] FROM x WHERE Amount<>0 ORDER BY Profit DESC"
            Case "dead_stock"
                ' Items with positive current stock whose latest sale up to @to is older than
                ' `@days` days, or that never sold. Never-sold items show a text placeholder and a
                ' null day count. Sorting is by stock value at `ItemCost` when cost is visible,
                ' otherwise by quantity.
                Return "SELECT TOP (301) i.ItemName AS [الصنف], CAST(b.Qty AS decimal(18,4)) AS [الرصيد]," &
                    If(canViewCost, " CAST(b.Qty*ISNULL(i.ItemCost,0) AS decimal(18,4)) AS [قيمة الرصيد بالتكلفة],", "") &
                    " ISNULL(CONVERT(char(10),ls.LastSale,126),N'لم يُبع') AS [آخر بيع], DATEDIFF(day,ls.LastSale,@to) AS [أيام بلا بيع] " &
                    "FROM dbo.TblItem i JOIN (" & stockSql & ") b ON b.ItemID=i.ItemID AND b.Qty>0 OUTER APPLY " &
                    "(SELECT MAX(f.DocumentDate) LastSale FROM dbo.TblFatoraHaraka h JOIN dbo.TblFatora f ON f.FatoraID=h.FatoraID AND f.DocumentType=h.DocumentType " &
                    "JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType " &
                    "WHERE h.ItemID=i.ItemID AND s.DocumentType=1 AND ISNULL(f.Del,0)<>1 AND ISNULL(f.DocumentWait,1)<>1 AND ISNULL(h.HideRow,0)<>1 " &
                    "AND f.DocumentDate<DATEADD(day,1,@to)" & scope & ") ls " &
                    "WHERE ISNULL(i.Del,0)=0 AND ISNULL(i.ItemType,N'') NOT IN (N'1',N'4') AND (ls.LastSale IS NULL OR ls.LastSale<DATEADD(day,-@days,@to)) " &
                    "ORDER BY " & If(canViewCost, "b.Qty*ISNULL(i.ItemCost,0)", "b.Qty") & " DESC"
            Case "stock_turnover"
                ' Sold quantity is netted sales minus returns in the period. The ratio is sold ÷
                ' current balance, and coverage is balance ÷ (sold ÷ inclusive day count).
                ' Example: 60 sold over a 30-day period gives 2/day; a balance of 100 gives 50
                ' days and a ratio of 0.6. A zero balance makes the ratio null through NULLIF.
                Return "WITH sold AS (SELECT h.ItemID, SUM(CASE WHEN s.DocumentType=1 THEN 1 ELSE -1 END*ISNULL(h.Kmia,0)) Qty " &
                    "FROM dbo.TblFatora f JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType " &
                    "JOIN dbo.TblFatoraHaraka h ON h.FatoraID=f.FatoraID AND h.DocumentType=f.DocumentType " &
                    "WHERE s.DocumentType IN (1,3) AND ISNULL(h.HideRow,0)<>1 AND ISNULL(f.Del,0)<>1 AND ISNULL(f.DocumentWait,1)<>1 " &
                    "AND f.DocumentDate>=@from AND f.DocumentDate<DATEADD(day,1,@to)" & scope & " GROUP BY h.ItemID), " &
                    "bal AS (" & stockSql & ") SELECT TOP (301) i.ItemName AS [الصنف], CAST(sold.Qty AS decimal(18,4)) AS [المباع في الفترة], " &
                    "CAST(ISNULL(bal.Qty,0) AS decimal(18,4)) AS [الرصيد الحالي], CAST(sold.Qty/NULLIF(ISNULL(bal.Qty,0),0) AS decimal(18,4)) AS [المباع إلى الرصيد الحالي], " &
                    "CAST(ISNULL(bal.Qty,0)/NULLIF(sold.Qty/NULLIF(DATEDIFF(day,@from,@to)+1,0),0) AS decimal(9,0)) AS [أيام التغطية] " &
                    "FROM sold JOIN dbo.TblItem i ON i.ItemID=sold.ItemID LEFT JOIN bal ON bal.ItemID=sold.ItemID " &
                    "WHERE sold.Qty>0 AND ISNULL(i.Del,0)<>1 AND ISNULL(i.ItemType,N'') NOT IN (N'1',N'4') " &
                    "ORDER BY sold.Qty/NULLIF(ISNULL(bal.Qty,0),0) DESC"
            Case "weekday_sales"
                ' The day number counts from the base date in the query modulo 7, where 0 maps to
                ' Monday, matching that base day's weekday. The ORDER BY moves 5 (Saturday) to 0
                ' and 6 (Sunday) to 1, and shifts the others up by 2, so the week starts on
                ' Saturday. Returns subtract from the net.
                Return "SELECT CASE (DATEDIFF(day,'19000101',f.DocumentDate)%7) WHEN 0 THEN N'الإثنين' WHEN 1 THEN N'الثلاثاء' WHEN 2 THEN N'الأربعاء' " &
                    "WHEN 3 THEN N'الخميس' WHEN 4 THEN N'الجمعة' WHEN 5 THEN N'السبت' ELSE N'الأحد' END AS [اليوم], " &
                    "SUM(CASE WHEN s.DocumentType=1 THEN 1 ELSE 0 END) AS [عدد الفواتير], " &
                    "CAST(SUM(CASE WHEN s.DocumentType=1 THEN ISNULL(f.FatoraAlsafy,0) ELSE -ISNULL(f.FatoraAlsafy,0) END) AS decimal(18,4)) AS [صافي المبيعات] " &
                    "FROM dbo.TblFatora f JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType " &
                    "WHERE s.DocumentType IN (1,3) AND ISNULL(f.Del,0)<>1 AND ISNULL(f.DocumentWait,1)<>1 AND f.DocumentDate>=@from AND f.DocumentDate<DATEADD(day,1,@to)" & scope &
                    " GROUP BY DATEDIFF(day,'19000101',f.DocumentDate)%7 ORDER BY CASE DATEDIFF(day,'19000101',f.DocumentDate)%7 WHEN 5 THEN 0 WHEN 6 THEN 1 ELSE DATEDIFF(day,'19000101',f.DocumentDate)%7+2 END"
            Case Else
                ' Unreachable from `Analyze`, since the kind has already been matched against
                ' `Templates`; a template added without a branch here would throw.
                Throw New InvalidOperationException("kind")
        End Select
    End Function

    ''' <summary>ملاحظة تحليلية من الأرقام لتساعد الوسيط على الاستنتاج.</summary>
    Private Shared Function BuildInsight(kind As String, table As DataTable) As String
        ' Only the ABC kinds and sales_trend produce a note. Other kinds, and any conversion error
        ' swallowed by the Catch, return an empty insight.
        Try
            Select Case kind
                Case "abc_items", "abc_customers"
                    ' Works on the returned rows only. Since the query keeps positive amounts and
                    ' the caller skips this when the table was cut, the shares describe all
                    ' positive-net rows.
                    Dim aCount = table.Rows.Cast(Of DataRow)().Count(Function(r) Convert.ToString(r("الفئة"), Globalization.CultureInfo.InvariantCulture) = "A")
                    Dim totalAmount = table.AsEnumerable().Sum(Function(r) Convert.ToDecimal(r("صافي المبيعات"), Globalization.CultureInfo.InvariantCulture))
                    Dim aAmount = table.AsEnumerable().Where(Function(r) Convert.ToString(r("الفئة"), Globalization.CultureInfo.InvariantCulture) = "A").Sum(Function(r) Convert.ToDecimal(r("صافي المبيعات"), Globalization.CultureInfo.InvariantCulture))
                    ' The A share is rounded to one decimal, and a zero total gives 0 instead of
                    ' dividing. Example: if A rows sum to 800 out of 1000, the note reports 80.
                    Dim aShare = If(totalAmount = 0, 0D, Math.Round(100D * aAmount / totalAmount, 1))
                    Return "ANALYSIS: الفئة A = " & aCount.ToString(Globalization.CultureInfo.InvariantCulture) & " من " & table.Rows.Count.ToString(Globalization.CultureInfo.InvariantCulture) &
                        " وتحقق " & aShare.ToString(Globalization.CultureInfo.InvariantCulture) & "٪ من صافي المبيعات الموجب في التقرير."
                Case "sales_trend"
                    ' A trend needs at least a first and a last month; a single month gives no
                    ' note.
                    If table.Rows.Count < 2 Then Return ""
                    Dim firstValue = Convert.ToDecimal(table.Rows(0)("صافي المبيعات"), Globalization.CultureInfo.InvariantCulture)
                    Dim lastValue = Convert.ToDecimal(table.Rows(table.Rows.Count - 1)("صافي المبيعات"), Globalization.CultureInfo.InvariantCulture)
                    ' The best month is the highest net sales. On ties, `OrderByDescending` keeps
                    ' the earlier row because it is a stable sort.
                    Dim best = table.Rows.Cast(Of DataRow)().OrderByDescending(Function(r) Convert.ToDecimal(r("صافي المبيعات"), Globalization.CultureInfo.InvariantCulture)).First()
                    Return "ANALYSIS: أعلى شهر " & Convert.ToString(best("الشهر"), Globalization.CultureInfo.InvariantCulture) &
                        "؛ أول شهر " & firstValue.ToString("#,##0.############################", Globalization.CultureInfo.InvariantCulture) &
                        " وآخر شهر " & lastValue.ToString("#,##0.############################", Globalization.CultureInfo.InvariantCulture) &
                        " (الشهر الأخير قد يكون جزئيًا)."
            End Select
        Catch
        End Try
        Return ""
    End Function

    Private Shared Function Chart(ctx As SilaAgentToolContext, args As JObject) As SilaAgentToolResult
        ' `TryCast` turns a missing or non-array argument into Nothing, which the next check
        ' rejects.
        Dim labels = TryCast(args.Item("labels"), JArray)
        Dim series = TryCast(args.Item("series"), JArray)
        ' At least two labels are needed, matching the minimum of two points the chart card in
        ' `Deliver` requires.
        If labels Is Nothing OrElse labels.Count < 2 OrElse series Is Nothing OrElse series.Count = 0 Then
            Return SilaAgentToolResult.Fail("labels (عنصران على الأقل) وseries مطلوبة.")
        End If
        If labels.Count > 24 OrElse series.Count > 3 Then Return SilaAgentToolResult.Fail("حتى 24 عنوانًا و3 سلاسل.")
        Dim table As New DataTable
        table.Columns.Add("البيان", GetType(String))
        ' Tracks used column names so that a DataTable column-name collision cannot throw;
        ' "البيان" is pre-seeded because it is the label column.
        Dim names As New HashSet(Of String)(StringComparer.Ordinal) From {"البيان"}
        For Each item In series.OfType(Of JObject)()
            Dim values = TryCast(item("values"), JArray)
            If values Is Nothing OrElse values.Count <> labels.Count Then
                Return SilaAgentToolResult.Fail("كل سلسلة تحتاج قيمة لكل عنوان (" & labels.Count.ToString(Globalization.CultureInfo.InvariantCulture) & ").")
            End If
            ' Names are trimmed and cut to 40 characters. A missing name becomes the default
            ' "القيمة".
            Dim name = SilaAgentText.Truncate(If(item.Value(Of String)("name"), "القيمة").Trim(), 40)
            ' An empty or repeated name is replaced with "سلسلة" plus the current count of used
            ' names. Example: with names {البيان, X}, a second X becomes "سلسلة 2", and that
            ' replacement is recorded too.
            If name = "" OrElse Not names.Add(name) Then name = "سلسلة " & names.Count.ToString(Globalization.CultureInfo.InvariantCulture) : names.Add(name)
            table.Columns.Add(name, GetType(Decimal))
        Next
        For i = 0 To labels.Count - 1
            Dim row = table.NewRow()
            row(0) = SilaAgentText.Truncate(labels(i).ToString(), 60)
            For s = 0 To series.Count - 1
                ' Column `s + 1` holds series `s`, because column 0 is the label. Every value
                ' array was already checked to have one entry per label.
                row(s + 1) = Convert.ToDecimal(CType(series(s)("values"), JArray)(i), Globalization.CultureInfo.InvariantCulture)
            Next
            table.Rows.Add(row)
        Next
        Dim kind = SilaAgentText.Str(args, "kind").ToLowerInvariant()
        ' An empty kind falls back to a column chart, and value columns 1…n cover every series.
        Dim spec As New SilaAiChartSpec With {
            .Kind = If(kind = "", "column", kind),
            .LabelColumn = 0,
            .ValueColumns = Enumerable.Range(1, series.Count).ToList(),
            .MaxPoints = 24
        }
        Dim title = SilaAgentText.Truncate(SilaAgentText.Str(args, "title").Trim(), 120)
        ' The table must match report data registered during this turn by an earlier `Deliver`.
        ' Without that, the chart is refused as unverified, so the model cannot chart figures it
        ' made up.
        Dim commitments = SilaAgentCommitments.Current
        If commitments Is Nothing OrElse Not commitments.MatchesReportData(table) Then
            Return SilaAiFinancialReadPolicy.Unverified("أرقام الرسم لا تملك مصدرًا موثقًا في نتائج هذه الدورة. أعد التقرير مع طلب الرسم مباشرة.")
        End If
        ' Charts always request both PDF and Excel, and the insight is empty.
        Return Deliver(ctx, table, If(title = "", "رسم بياني", title),
                       "المصدر: " & SilaAgentText.Truncate(SilaAgentText.Str(args, "source"), 120), "both", spec, "", "silaai_chart")
    End Function

    ''' <summary>نشر نتيجة تقرير خام بالتسليم المشترك نفسه.</summary>
    Friend Shared Function DeliverTable(ctx As SilaAgentToolContext, table As DataTable, title As String,
                                        subtitle As String, format As String, spec As SilaAiChartSpec,
                                        insight As String, classification As String) As SilaAgentToolResult
        ' Lets other report code in the assembly reuse the same file, card and summary handling
        ' without exposing `Deliver` itself.
        Return Deliver(ctx, table, title, subtitle, format, spec, insight, classification)
    End Function

    ''' <summary>التسليم المشترك: ملفات PDF/Excel أو جدول مصغر + الأرقام + ملاحظة النموذج.</summary>
    Private Shared Function Deliver(ctx As SilaAgentToolContext, table As DataTable, title As String,
                                    subtitle As String, format As String, spec As SilaAiChartSpec,
                                    insight As String, classification As String) As SilaAgentToolResult
        ' Stays empty for text format, so the attachment checks below see zero files.
        Dim attachments As New List(Of SilaTelegramDocumentAttachment)
        If format = "pdf" OrElse format = "xlsx" OrElse format = "both" Then
            Try
                ' PDF is written unless the format is xlsx, and Excel unless it is pdf, so "both"
                ' writes both. The third argument is true when the table has more than six
                ' columns. A file error fails the whole result before anything is registered.
                attachments = SilaAiReportFiles.Write(table, title, subtitle, table.Columns.Count > 6, format <> "xlsx", format <> "pdf", spec)
            Catch ex As Exception
                Return SilaAgentToolResult.Fail("تعذر إنشاء الملف: " & SilaAgentText.Truncate(ex.Message, 200))
            End Try
        End If
        ' Up to four column totals are used both on the report card and in the text summary.
        Dim totals = SilaAiReportFiles.Totals(table).Take(4).ToList()
        Dim commitments = SilaAgentCommitments.Current
        ' مخطط التحليلات لا يصبح رقمًا معتمدًا؛ الرسوم تُبنى عند طلب المستخدم من أداة chart أو build_report.
        If commitments IsNot Nothing AndAlso classification <> "silaai_chart" Then commitments.RegisterReportData(table)
        ' A report card is added even for chart deliveries, though only non-chart tables are
        ' registered as verifiable data. A chart's own table therefore cannot vouch for a later
        ' chart.
        If commitments IsNot Nothing Then commitments.AddReportCard(title, subtitle, table.Rows.Count, totals)
        ' الرسم ضمن البطاقة المحفوظة للداشبورد — لا ملف رسمي ولا مقترح تحليل خاص.
        If commitments IsNot Nothing AndAlso spec IsNot Nothing AndAlso table.Rows.Count >= 2 Then
            Try
                ' Uses the first `MaxPoints` rows, forced into 2–24. With MaxPoints 15 and 40
                ' rows, 15 are plotted.
                Dim points = table.Rows.Cast(Of DataRow)().Take(Math.Min(24, Math.Max(2, spec.MaxPoints))).ToList()
                ' Any null in a plotted column aborts the dashboard chart through the Catch below,
                ' instead of drawing zeros. The rest of the delivery continues.
                If spec.ValueColumns.Any(Function(c) points.Any(Function(r) IsDBNull(r(c)))) Then
                    Throw New InvalidOperationException("لا تُحوّل القيم غير المتاحة إلى أصفار في الرسم.")
                End If
                Dim categories = points.Select(Function(r) Convert.ToString(r(spec.LabelColumn), Globalization.CultureInfo.InvariantCulture)).ToList()
                Dim itemSeries = spec.ValueColumns.Take(3).Select(Function(c) New KeyValuePair(Of String, IList(Of Decimal))(
                    table.Columns(c).ColumnName, points.Select(Function(r) If(IsDBNull(r(c)), 0D, Convert.ToDecimal(r(c), Globalization.CultureInfo.InvariantCulture))).ToList())).ToList()
                Dim firstSeries = If(itemSeries.Count > 0, itemSeries(0).Key, "")
                ' The value format is guessed from the first series name. A name containing count,
                ' quantity, days or percent words, or in a ready analysis a stock balance word (not a
                ' balance value), shows as a plain number, and anything else as money.
                Dim valueFormat = If(firstSeries.Contains("عدد") OrElse firstSeries.Contains("كمية") OrElse firstSeries.Contains("الكمية") OrElse firstSeries.Contains("أيام") OrElse firstSeries.Contains("نسبة") OrElse
                    (classification = "silaai_analyze" AndAlso firstSeries.Contains("الرصيد") AndAlso Not firstSeries.Contains("قيمة")), "number", "money")
                ' At most three value columns become series, each keyed by its column name.
                commitments.AddChartCard(title, subtitle, spec.Kind, valueFormat, categories, itemSeries)
            Catch
            End Try
        End If

        ' The first line gives title, subtitle and row count. It is followed by the insight, a
        ' file notice telling the model not to repeat the table, the totals, and a compact table
        ' from `TableForModel` with arguments 30 and 3500.
        Dim summary As New System.Text.StringBuilder
        summary.AppendLine("«" & title & "» — " & subtitle & ": " & table.Rows.Count.ToString(Globalization.CultureInfo.InvariantCulture) & " صف.")
        If insight <> "" Then summary.AppendLine(insight)
        If attachments.Count > 0 Then summary.AppendLine("REPORT_FILES: أُرفق للمستخدم " & String.Join(" و",
            attachments.Select(Function(f) If(f.DocumentFileName.EndsWith(".xlsx", StringComparison.OrdinalIgnoreCase), "Excel", "PDF"))) & " برسم بياني. لا تعِد الجدول كاملًا.")
        For Each item In totals : summary.AppendLine("إجمالي «" & item.Key & "»: " & item.Value.ToString("#,##0.############################", Globalization.CultureInfo.InvariantCulture)) : Next
        summary.Append(SilaAgentText.TableForModel(table, 30, 3500))
        Dim result As New SilaAgentToolResult With {.Succeeded = True, .TextForModel = summary.ToString(), .RowCount = table.Rows.Count}
        If attachments.Count > 0 Then
            ' The document batch is attached for the user only when files were written. Text-only
            ' results reach the user only through the model's reply.
            result.UserFacing = SilaProcessResult.CreateDocumentBatch("«" & title & "»", attachments, "", table.Rows.Count, classification)
        End If
        Return result
    End Function

End Class
