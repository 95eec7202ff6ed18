' Builds the read-only business tools that the agent can call: work orders, manufacturing, fixed
' assets, company settings, room occupancy and WhatsApp outbox counts. Create registers six tool
' descriptors, each pairing an Arabic description and JSON argument schema with permission names,
' an optional availability check and a handler. Each handler runs synchronously, reads its
' arguments from the JObject, runs parameterised lookups through SilaSqlExecutor under the
' caller's log context, and returns the rows as model-facing text through SilaAgentText. The work
' order, manufacturing and room handlers first ask SilaAgentFinancialReadBridge for a refusal and
' stop if one is returned; the other three handlers do not make that check.
Imports System.Data.SqlClient
Imports Newtonsoft.Json.Linq

Public NotInheritable Class SilaAgentBusinessTools
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns a new list on each call. Every handler is synchronous, so it is wrapped in
    ''' Task.FromResult to fit the asynchronous Handler signature. An IsAvailable check combines a
    ''' module scope with the existence of the tool's main table inside SafeBool; company_settings
    ''' sets no IsAvailable.
    ''' </summary>
    Public Shared Function Create() As List(Of SilaAgentTool)
        Dim tools As New List(Of SilaAgentTool)

        tools.Add(New SilaAgentTool With {
            .Name = "work_orders",
            .Description = "أوامر العمل (TblGarmetraAmal): الرقم والتاريخ والاسم والحساب وتواريخ البدء والانتهاء والإقفال والحالة، مفتوحة أو مقفلة. التكلفة لمن يملك صلاحيتها. أمثلة: work_orders{status:'open'}، work_orders{query:'صيانة'}.",
            .Schema = SilaAgentText.ObjectSchema({
                SilaAgentText.Prop("status", "string", "open المفتوحة (غير مقفلة)، closed المقفلة، all الكل.", {"open", "closed", "all"}),
                SilaAgentText.Prop("query", "string", "جزء من اسم أمر العمل أو رقمه (اختياري).", Nothing),
                SilaAgentText.Prop("top", "integer", "عدد الأوامر (افتراضي 30).", Nothing)
            }, New String() {}),
            .AnyPermission = {"BarGarmetraAmal", "BarGarmetraAmalHaraka"},
            .IsAvailable = Function(ctx) SilaAgentCoreTools.SafeBool(Function() VelratoModuleAccessService.ScopeAvailable("WorkOrders") AndAlso SilaAgentOperationsTools.TableExists("TblGarmetraAmal")),
            .Handler = Function(ctx, args) Task.FromResult(WorkOrders(ctx, args))
        })

        tools.Add(New SilaAgentTool With {
            .Name = "manufacturing_overview",
            .Description = "التصنيع: قوالب التصنيع (المنتج وعدد مكوناته) أو دفعات/فواتير التصنيع الأخيرة. أمثلة: manufacturing_overview{view:'templates'}، manufacturing_overview{view:'batches'}.",
            .Schema = SilaAgentText.ObjectSchema({
                SilaAgentText.Prop("view", "string", "templates قوالب التصنيع، batches فواتير التصنيع الأخيرة.", {"templates", "batches"}),
                SilaAgentText.Prop("top", "integer", "عدد الصفوف (افتراضي 30).", Nothing)
            }, {"view"}),
            .AnyPermission = {"BarTarkeba", "BarFatoraEntaj"},
            .IsAvailable = Function(ctx) SilaAgentCoreTools.SafeBool(Function() VelratoModuleAccessService.ScopeAvailable("WorkOrders") AndAlso SilaAgentOperationsTools.TableExists("TblTarkeba")),
            .Handler = Function(ctx, args) Task.FromResult(Manufacturing(ctx, args))
        })

        tools.Add(New SilaAgentTool With {
            .Name = "fixed_asset_card",
            .Description = "بطاقة أصل ثابت أو قائمة أصول بالبحث: الرمز والاسم والنوع والحالة وتاريخ الاقتناء والتكلفة ومجمع الإهلاك والقيمة الدفترية والعمر والعهدة. أمثلة: fixed_asset_card{query:'سيارة'}، fixed_asset_card{query:'FA-001'}.",
            .Schema = SilaAgentText.ObjectSchema({
                SilaAgentText.Prop("query", "string", "جزء من اسم الأصل أو رمزه؛ فارغ = أحدث الأصول.", Nothing)
            }, New String() {}),
            .AnyPermission = {"BarFixedAssetCard", "BarFixedAssetCenter", "BarFixedAssetReports"},
            .IsAvailable = Function(ctx) SilaAgentCoreTools.SafeBool(Function() VelratoModuleAccessService.ScopeAvailable("FixedAssets") AndAlso SilaAgentOperationsTools.TableExists("TblFixedAsset")),
            .Handler = Function(ctx, args) Task.FromResult(FixedAssetCard(ctx, SilaAgentText.Str(args, "query")))
        })

        tools.Add(New SilaAgentTool With {
            .Name = "company_settings",
            .Description = "إعدادات الشركة للقراءة: اسم النشاط وعنوانه، بداية السنة المالية، نوع النشاط، الأنظمة المفعلة (المشاريع، الفروع، الحساب التحليلي، مراكز التكلفة)، وأعداد الدفاتر والمستخدمين والمخازن والأصناف والحسابات. مثال: company_settings{}.",
            .Schema = SilaAgentText.ObjectSchema(Nothing, New String() {}),
            .AnyPermission = {"BarSetting", "BarInfo"},
            .Handler = Function(ctx, args) Task.FromResult(CompanySettings(ctx))
        })

        tools.Add(New SilaAgentTool With {
            .Name = "rooms_status",
            .Description = "الغرف (الفنادق والإيواء الفندقي): كل غرفة وسعرها وهل هي مشغولة الآن (فاتورة حجز دخلت ولم تغادر بعد) وتاريخ المغادرة المتوقع. مثال: rooms_status{}.",
            .Schema = SilaAgentText.ObjectSchema(Nothing, New String() {}),
            .AnyPermission = {"BarRoom", "BarRoomHaraka", "BarFatoraHajez"},
            .IsAvailable = Function(ctx) SilaAgentCoreTools.SafeBool(Function() VelratoModuleAccessService.ScopeAvailable("Rooms") AndAlso SilaAgentOperationsTools.TableExists("TblRoom")),
            .Handler = Function(ctx, args) Task.FromResult(RoomsStatus(ctx))
        })

        tools.Add(New SilaAgentTool With {
            .Name = "whatsapp_status",
            .Description = "حالة رسائل واتساب المرسلة من سيلا في آخر أيام: عددها حسب الحالة (أرسلت، تنتظر، فشلت) وأكثر أسباب الفشل. أعداد فقط بلا أرقام ولا نصوص. مثال: whatsapp_status{days:7}.",
            .Schema = SilaAgentText.ObjectSchema({
                SilaAgentText.Prop("days", "integer", "عدد الأيام الأخيرة (افتراضي 7).", Nothing)
            }, New String() {}),
            .AnyPermission = {"BarWhatsApp"},
            .IsAvailable = Function(ctx) SilaAgentCoreTools.SafeBool(Function() VelratoModuleAccessService.ScopeAvailable("WhatsApp") AndAlso SilaAgentOperationsTools.TableExists("TblWhatsAppOutbox")),
            .Handler = Function(ctx, args) Task.FromResult(WhatsAppStatus(ctx, args))
        })

        Return tools
    End Function

    ''' <summary>
    ''' Lists work orders filtered by open or closed state and by an optional name or number
    ''' fragment. The cost column appears only when the user may view cost and profit.
    ''' </summary>
    Private Shared Function WorkOrders(ctx As SilaAgentToolContext, args As JObject) As SilaAgentToolResult
        Dim refusal = SilaAgentFinancialReadBridge.RestrictedDocumentRefusal(ctx)
        If refusal IsNot Nothing Then Return refusal
        ' Clamps top to 1 through 100 with a default of 30. A request of 500 becomes Min(100, 500)
        ' = 100, a request of 0 becomes Max(1, 0) = 1, and a missing value gives 30.
        Dim top As Integer = CInt(Math.Max(1L, Math.Min(100L, SilaAgentText.Int(args, "top", 30L))))
        Dim statusValue As String = SilaAgentText.Str(args, "status").ToLowerInvariant()
        Dim query As String = SilaAgentText.Str(args, "query")
        Dim canCost As Boolean = SilaPermissionService.CanViewCostAndProfit(ctx.LogContext)
        Dim params As New List(Of SqlParameter) From {New SqlParameter("@top", SqlDbType.Int) With {.Value = top}}
        ' Holds extra conditions, each starting with " AND ", that are appended after the
        ' soft-delete filter. It stays empty for status "all" or for any value other than open and
        ' closed, so every non-deleted order is returned.
        Dim where As String = ""
        If statusValue = "open" Then
            where &= " AND a.GarmetraAmalDateClose IS NULL"
        End If
        If statusValue = "closed" Then
            where &= " AND a.GarmetraAmalDateClose IS NOT NULL"
        End If
        If query <> "" Then
            where &= " AND (a.GarmetraAmalName LIKE @q OR a.DocumentNo LIKE @q)"
            ' The fragment is sent as a parameter wrapped in % wildcards, and the same @q is
            ' matched against both the name and DocumentNo. A query of "12" therefore matches any
            ' order whose name or number contains 12.
            params.Add(New SqlParameter("@q", SqlDbType.NVarChar, 200) With {.Value = "%" & query & "%"})
        End If
        ' Only fixed literals and the where fragments built above are interpolated into the SQL;
        ' user text reaches it only through parameters. Results are ordered newest first, with the
        ' ID as a tie-breaker for orders on the same date.
        Dim dt = SilaSqlExecutor.ExecuteLookup(
$"SELECT TOP (@top) a.DocumentNo AS [الرقم], a.DocumentDate AS [التاريخ], a.GarmetraAmalName AS [أمر العمل], t.TreeName AS [الحساب],
 a.GarmetraAmalDateStart AS [البدء], a.GarmetraAmalDateFinish AS [الانتهاء], a.GarmetraAmalDateClose AS [الإقفال],
 CASE WHEN a.GarmetraAmalDateClose IS NULL THEN N'مفتوح' ELSE N'مقفل' END AS [الحالة]{If(canCost, ", a.GarmetraAmalCost AS [التكلفة]", "")}
FROM TblGarmetraAmal a LEFT JOIN TblTree t ON t.TreeID = a.TreeID
WHERE ISNULL(a.Del,0) <> 1{where} ORDER BY a.DocumentDate DESC, a.GarmetraAmalID DESC", params, ctx.LogContext)
        If dt.Rows.Count = 0 Then Return SilaAgentToolResult.Text("لا توجد أوامر عمل مطابقة.", 0)
        ' The returned count is the number of rows fetched, which is at most top.
        Return SilaAgentToolResult.Text("أوامر العمل:" & vbLf & SilaAgentText.TableForModel(dt, top, 4000), dt.Rows.Count)
    End Function

    ''' <summary>
    ''' Returns either recent manufacturing invoices (view "batches") or product templates with
    ''' their component counts (any other view).
    ''' </summary>
    Private Shared Function Manufacturing(ctx As SilaAgentToolContext, args As JObject) As SilaAgentToolResult
        Dim refusal = SilaAgentFinancialReadBridge.RestrictedDocumentRefusal(ctx)
        If refusal IsNot Nothing Then Return refusal
        Dim top As Integer = CInt(Math.Max(1L, Math.Min(100L, SilaAgentText.Int(args, "top", 30L))))
        Dim view As String = SilaAgentText.Str(args, "view").ToLowerInvariant()
        Dim params As New List(Of SqlParameter) From {New SqlParameter("@top", SqlDbType.Int) With {.Value = top}}
        If view = "batches" Then
            ' A non-empty sheet permission condition on s.SheetID is ANDed into the batch query,
            ' which limits invoices to sheets the current user may see. An empty condition adds
            ' nothing.
            Dim cond = SilaPermissionService.BuildCurrentSheetPermissionCondition("s.SheetID", ctx.LogContext, "")
            ' Invoices are linked to their sheet through f.DocumentType = s.SheetID, and only
            ' sheets whose own DocumentType is 14 are included. DocumentWait values other than
            ' zero are shown as pending and the rest as approved.
            Dim dt = SilaSqlExecutor.ExecuteLookup(
$"SELECT TOP (@top) f.DocumentNo AS [الرقم], f.DocumentDate AS [التاريخ], s.SheetName AS [الدفتر],
 CASE WHEN ISNULL(f.DocumentWait,0) <> 0 THEN N'معلّقة' ELSE N'معتمدة' END AS [الحالة], f.FatoraNote AS [ملاحظة]
FROM TblFatora f JOIN TblSheet s ON s.SheetID = f.DocumentType
WHERE s.DocumentType = 14 AND ISNULL(f.Del,0) <> 1{If(cond = "", "", " AND " & cond)} ORDER BY f.DocumentDate DESC, f.FatoraID DESC", params, ctx.LogContext)
            If dt.Rows.Count = 0 Then Return SilaAgentToolResult.Text("لا توجد فواتير تصنيع.", 0)
            Return SilaAgentToolResult.Text("فواتير التصنيع الأخيرة:" & vbLf & SilaAgentText.TableForModel(dt, top, 3500), dt.Rows.Count)
        End If
        ' Counts TblTarkeba rows per assembled item (MontajID) and groups them by name and code.
        ' This query applies no permission condition or soft-delete filter.
        Dim tList = SilaSqlExecutor.ExecuteLookup(
$"SELECT TOP (@top) i.ItemName AS [المنتج], i.ItemCode AS [كود المنتج], COUNT(*) AS [عدد المكونات]
FROM TblTarkeba k JOIN TblItem i ON i.ItemID = k.MontajID
GROUP BY i.ItemName, i.ItemCode ORDER BY i.ItemName", params, ctx.LogContext)
        If tList.Rows.Count = 0 Then Return SilaAgentToolResult.Text("لا توجد قوالب تصنيع.", 0)
        ' The header tells the model to use sila_report itemdetail for a product's components,
        ' because this view lists counts only.
        Return SilaAgentToolResult.Text("قوالب التصنيع (للمكونات استعمل sila_report itemdetail للمنتج):" & vbLf & SilaAgentText.TableForModel(tList, top, 3500), tList.Rows.Count)
    End Function

    ''' <summary>
    ''' Searches fixed assets by name or code and returns at most 20 rows, followed by totals of the
    ''' numeric columns. A null or blank query lists the 20 assets with the highest FixedAssetID.
    ''' </summary>
    Private Shared Function FixedAssetCard(ctx As SilaAgentToolContext, query As String) As SilaAgentToolResult
        Dim params As New List(Of SqlParameter)
        Dim where As String = ""
        ' Normalises null to empty so that the Trim calls below cannot fail.
        If (query Is Nothing) Then query = ""
        If query.Trim() <> "" Then
            where = " AND (a.AssetName LIKE @q OR a.AssetCode LIKE @q)"
            ' The trimmed text is wrapped in % wildcards. An input of "  FA-001 " is matched as
            ' %FA-001%.
            params.Add(New SqlParameter("@q", SqlDbType.NVarChar, 200) With {.Value = "%" & query.Trim() & "%"})
        End If
        Dim dt = SilaSqlExecutor.ExecuteLookup(
"SELECT TOP 20 a.AssetCode AS [الرمز], a.AssetName AS [الأصل], ty.TypeName AS [النوع], a.AssetStatus AS [الحالة], a.AcquisitionDate AS [الاقتناء],
 a.InServiceDate AS [بدء الاستخدام], a.UsefulLifeMonths AS [العمر بالأشهر], a.OriginalCost AS [التكلفة], a.AccumulatedDepreciation AS [مجمع الإهلاك],
 a.CurrentBookValue AS [القيمة الدفترية], a.CustodyName AS [العهدة], a.DisposedDate AS [تاريخ الاستبعاد]
FROM TblFixedAsset a LEFT JOIN TblFixedAssetType ty ON ty.FixedAssetTypeID = a.FixedAssetTypeID
WHERE ISNULL(a.Del,0) <> 1" & where & " ORDER BY a.FixedAssetID DESC", params, ctx.LogContext)
        If dt.Rows.Count = 0 Then Return SilaAgentToolResult.Text("لا توجد أصول مطابقة.", 0)
        ' Both the row cap passed to TableForModel and the TOP in the query are 20, so the
        ' rendered table and the totals cover the same rows.
        Return SilaAgentToolResult.Text("الأصول الثابتة:" & vbLf & SilaAgentText.TableForModel(dt, 20, 4000) & vbLf & SilaAgentText.NumericTotals(dt), dt.Rows.Count)
    End Function

    ''' <summary>
    ''' Builds a plain-text summary from several independent lookups. A section is skipped when its
    ''' query returns no row, and the result count is always 1.
    ''' </summary>
    Private Shared Function CompanySettings(ctx As SilaAgentToolContext) As SilaAgentToolResult
        Dim text As New System.Text.StringBuilder
        Dim info = SilaSqlExecutor.ExecuteLookup("SELECT TOP 1 Titel, SubTitel, Adress FROM TblInfo ORDER BY IDNumber", New List(Of SqlParameter), ctx.LogContext)
        If info.Rows.Count > 0 Then
            text.AppendLine("النشاط: " & SilaAgentText.FormatCell(info.Rows(0)("Titel")) & " — " & SilaAgentText.FormatCell(info.Rows(0)("SubTitel")))
            text.AppendLine("العنوان: " & SilaAgentText.FormatCell(info.Rows(0)("Adress")))
        End If
        Dim w As New List(Of String)
        ' TblProgSetting columns are included only when the schema inspector reports them. The
        ' SELECT list is built from these two fixed names, so a database that lacks either column
        ' still gets a valid query.
        If SilaRuntimeSchemaInspector.HasDatabaseColumn("TblProgSetting", "YearStartDate") Then w.Add("YearStartDate")
        If SilaRuntimeSchemaInspector.HasDatabaseColumn("TblProgSetting", "SystemType") Then w.Add("SystemType")
        ' When neither column exists, this section is skipped entirely.
        If w.Count > 0 Then
            Dim s = SilaSqlExecutor.ExecuteLookup("SELECT TOP 1 " & String.Join(", ", w) & " FROM TblProgSetting WHERE ISNULL(ProgGroupNo,0) = 0 ORDER BY IDNumber", New List(Of SqlParameter), ctx.LogContext)
            If s.Rows.Count > 0 Then
                ' Each value is read only when its column is present in the result, which mirrors
                ' how the SELECT list was built.
                If s.Columns.Contains("YearStartDate") Then text.AppendLine("بداية السنة المالية: " & SilaAgentText.FormatCell(s.Rows(0)("YearStartDate")))
                If s.Columns.Contains("SystemType") Then text.AppendLine("نوع النشاط: " & ActivityName(s.Rows(0)("SystemType")))
            End If
        End If
        ' Each module flag goes through OnOff, so a check that fails inside SafeBool is reported
        ' as disabled instead of breaking the whole summary.
        text.AppendLine("المشاريع: " & OnOff(Function() VelratoProjectSettings.IsEnabled()) & "، الفروع: " & OnOff(Function() VelratoBranchSettings.IsEnabled()) &
            "، الحساب التحليلي: " & OnOff(Function() SilaSubLedgerSettings.IsEnabled()) & "، مراكز التكلفة: " & OnOff(Function() SilaCostCenterSettings.IsEnabled()))
        ' One round trip returns all five counts as a single row. Sheets, items and accounts
        ' exclude soft-deleted rows; users and stores are counted without that filter.
        Dim c = SilaSqlExecutor.ExecuteLookup(
"SELECT (SELECT COUNT(*) FROM TblSheet WHERE ISNULL(Del,0) <> 1) AS Books, (SELECT COUNT(*) FROM TblUser) AS Users,
 (SELECT COUNT(*) FROM TblStore) AS Stores, (SELECT COUNT(*) FROM TblItem WHERE ISNULL(Del,0) <> 1) AS Items,
 (SELECT COUNT(*) FROM TblTree WHERE ISNULL(Del,0) <> 1) AS Accounts", New List(Of SqlParameter), ctx.LogContext)
        If c.Rows.Count > 0 Then
            Dim r = c.Rows(0)
            text.AppendLine("الدفاتر " & SilaAgentText.FormatCell(r("Books")) & "، المستخدمون " & SilaAgentText.FormatCell(r("Users")) & "، المخازن " & SilaAgentText.FormatCell(r("Stores")) &
                "، الأصناف " & SilaAgentText.FormatCell(r("Items")) & "، الحسابات " & SilaAgentText.FormatCell(r("Accounts")))
        End If
        Return SilaAgentToolResult.Text(text.ToString().Trim(), 1)
    End Function

    ''' <summary>
    ''' Turns a settings check into the enabled or disabled label, using whatever SafeBool returns
    ''' for the check.
    ''' </summary>
    Private Shared Function OnOff(check As Func(Of Boolean)) As String
        Return If(SilaAgentCoreTools.SafeBool(check), "مفعّل", "غير مفعّل")
    End Function

    ''' <summary>
    ''' Maps the stored SystemType to a label that keeps the raw number. Null, DBNull or a
    ''' non-integer value leaves n at 0, so the result is "رقم 0".
    ''' </summary>
    Private Shared Function ActivityName(value As Object) As String
        Dim n As Integer = 0
        If value IsNot Nothing AndAlso Not IsDBNull(value) Then Integer.TryParse(Convert.ToString(value, Globalization.CultureInfo.InvariantCulture), n)
        Select Case n
            ' 2 and 3 share one manufacturing label, but each keeps its own digit, giving "تصنيع
            ' (2)" or "تصنيع (3)".
            Case 2, 3 : Return "تصنيع (" & n.ToString(Globalization.CultureInfo.InvariantCulture) & ")"
            Case 6 : Return "مستشفى/مصحة (6)"
            Case 7 : Return "فندق/غرف (7)"
            Case Else : Return "رقم " & n.ToString(Globalization.CultureInfo.InvariantCulture)
        End Select
    End Function

    ''' <summary>
    ''' Lists every non-deleted room with its price and current occupancy, and reports how many
    ''' rooms are occupied in the header line.
    ''' </summary>
    Private Shared Function RoomsStatus(ctx As SilaAgentToolContext) As SilaAgentToolResult
        Dim refusal = SilaAgentFinancialReadBridge.RestrictedDocumentRefusal(ctx)
        If refusal IsNot Nothing Then Return refusal
        ' OUTER APPLY picks, for each room, the latest non-deleted invoice whose check-in is today
        ' or earlier and whose real check-out is still empty. A room with no such invoice gets a
        ' null o.RoomID and is shown as available, and its date columns stay null. Rooms are still
        ' listed when no invoice matches.
        Dim dt = SilaSqlExecutor.ExecuteLookup(
"SELECT r.RoomName AS [الغرفة], r.RoomSar AS [السعر],
 CASE WHEN o.RoomID IS NULL THEN N'متاحة' ELSE N'مشغولة' END AS [الحالة], o.CheckInDate AS [الدخول], o.CheckOutDate AS [المغادرة المتوقعة]
FROM TblRoom r
OUTER APPLY (SELECT TOP 1 f.RoomID, f.CheckInDate, f.CheckOutDate FROM TblFatora f
             WHERE f.RoomID = r.RoomID AND ISNULL(f.Del,0) <> 1 AND f.CheckInDate <= CAST(GETDATE() AS date) AND f.RealCheckOutDate IS NULL
             ORDER BY f.CheckInDate DESC) o
WHERE ISNULL(r.Del,0) <> 1 ORDER BY r.RoomName", New List(Of SqlParameter), ctx.LogContext)
        If dt.Rows.Count = 0 Then Return SilaAgentToolResult.Text("لا توجد غرف معرفة.", 0)
        Dim busy As Integer = 0
        ' Counts occupied rooms by comparing column index 2, the status column, with the exact
        ' label from the CASE expression. Reordering the SELECT or changing that label would break
        ' the count.
        For Each rr As DataRow In dt.Rows
            If Convert.ToString(rr(2)) = "مشغولة" Then busy += 1
        Next
        ' The header counts every room returned, while the table passed to the model is capped at
        ' 80 rows.
        Return SilaAgentToolResult.Text("الغرف: " & dt.Rows.Count.ToString(Globalization.CultureInfo.InvariantCulture) & "، المشغولة الآن " & busy.ToString(Globalization.CultureInfo.InvariantCulture) & ":" & vbLf & SilaAgentText.TableForModel(dt, 80, 3500), dt.Rows.Count)
    End Function

    ''' <summary>
    ''' Summarises WhatsApp outbox jobs created in the last days, with counts per status and the
    ''' five most frequent diagnostic codes. Only counts are returned, never message content.
    ''' </summary>
    Private Shared Function WhatsAppStatus(ctx As SilaAgentToolContext, args As JObject) As SilaAgentToolResult
        ' Clamps days to 1 through 90 with a default of 7. A request of 200 becomes 90, and a
        ' request of 0 becomes 1.
        Dim days As Integer = CInt(Math.Max(1L, Math.Min(90L, SilaAgentText.Int(args, "days", 7L))))
        Dim params As New List(Of SqlParameter) From {New SqlParameter("@days", SqlDbType.Int) With {.Value = days}}
        ' The window starts days × 24 hours before the current UTC time. A null JobStatus is
        ' grouped and shown as "?", and groups are sorted by count from largest to smallest.
        Dim dt = SilaSqlExecutor.ExecuteLookup(
"SELECT ISNULL(JobStatus, N'?') AS [الحالة], COUNT(*) AS [العدد] FROM TblWhatsAppOutbox
WHERE CreatedAtUtc >= DATEADD(day, -@days, SYSUTCDATETIME()) GROUP BY JobStatus ORDER BY COUNT(*) DESC", params, ctx.LogContext)
        ' Builds a fresh parameter list instead of reusing the first query's parameter objects.
        ' Every non-null DiagnosticCode in the window is counted, whatever the job's status.
        Dim dtErr = SilaSqlExecutor.ExecuteLookup(
"SELECT TOP 5 ISNULL(DiagnosticCode, N'?') AS [سبب الفشل], COUNT(*) AS [العدد] FROM TblWhatsAppOutbox
WHERE CreatedAtUtc >= DATEADD(day, -@days, SYSUTCDATETIME()) AND DiagnosticCode IS NOT NULL GROUP BY DiagnosticCode ORDER BY COUNT(*) DESC",
            New List(Of SqlParameter) From {New SqlParameter("@days", SqlDbType.Int) With {.Value = days}}, ctx.LogContext)
        ' When the window has no jobs, only the no-messages text is returned, even though the
        ' failure query has already run.
        If dt.Rows.Count = 0 Then Return SilaAgentToolResult.Text("لا توجد رسائل واتساب في آخر " & days.ToString(Globalization.CultureInfo.InvariantCulture) & " أيام.", 0)
        Dim out As String = "رسائل واتساب في آخر " & days.ToString(Globalization.CultureInfo.InvariantCulture) & " أيام:" & vbLf & SilaAgentText.TableForModel(dt, 20, 1500)
        If dtErr.Rows.Count > 0 Then out &= vbLf & "أكثر أسباب الفشل:" & vbLf & SilaAgentText.TableForModel(dtErr, 5, 1000)
        ' The reported count is the number of distinct status groups, not the number of messages.
        Return SilaAgentToolResult.Text(out, dt.Rows.Count)
    End Function
End Class
