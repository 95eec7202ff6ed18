' Builds report definitions and loads report data for the studio's native financial, fixed-asset
' and comparison reports, returning each as a ReportResult. LoadNativeFinancialCore checks the
' caller's arguments against the catalog entry's parameter list, resolves the period and the
' branch, cost-center and project scope, and reads the data inside one serializable transaction.
' It then renames the raw columns into the entry's output shape. The comparison entries are built
' by ComparisonEntry and filtered by permission in StudioComparisonEntries, and
' LoadStudioComparison looks keys up in that filtered list. StudioNativeCatalog gathers every
' permitted entry into one catalog for the desktop studio.
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Linq
Imports System.Threading
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaWebPrints

    ''' <summary>
    ''' When catalogMode is on, the trial balance also accepts "level" and "hide_zero", which its
    ''' parameter list does not declare. Authority is checked at entry and again after the read, so
    ''' a change of rights during the read is not missed.
    ''' </summary>
    Private Shared Function LoadNativeFinancialCore(context As VelratoReportStudioContext, key As String, args As JObject,
                                                    catalogMode As Boolean) As ReportResult
        SilaReportStudioService.DemandCurrentAuthority(context)
        If Not IsStudioNativeFinancialKey(key) Then Throw New ArgumentException("المصدر الأصيل غير صالح.")
        Dim entry As JObject = NativeFinancialEntry(key)
        args = If(args, New JObject())
        ' Only keys declared in the entry's params array are accepted. Any other argument name
        ' rejects the whole request, even when its value is empty.
        Dim allowed = [Enumerable].Select([Enumerable].OfType(Of JObject)(CType(entry("params"), JArray)), Function(p) CStr(p("key"))).ToList()
        If catalogMode AndAlso key = "trial_balance" Then allowed.AddRange({"level", "hide_zero"})
        If args.Properties().Any(Function(p) Not allowed.Contains(p.Name)) Then Throw New ArgumentException("مرشح غير معرّف للتقرير الأصيل.")
        For Each param As JObject In CType(entry("params"), JArray)
            ' A required parameter fails when it is absent, is a JSON null, or is only whitespace
            ' once converted to a string.
            If param.Value(Of Boolean)("required") AndAlso (args(CStr(param("key"))) Is Nothing OrElse args(CStr(param("key"))).Type = JTokenType.Null OrElse String.IsNullOrWhiteSpace(CStr(args(CStr(param("key")))))) Then Throw New ArgumentException("حدد الفترة المطلوبة للتقرير.")
        Next
        Dim fd As Date? = NativeReportDate(args, "from")
        Dim td As Date? = NativeReportDate(args, "to")
        ' A missing "to" means today, and a missing "from" collapses to that end date, giving a
        ' one-day period. Example: with only "to" given, both sf and eff become that day.
        Dim eff = If(td, Date.Today)
        Dim sf = If(fd, eff)
        ' The period is rejected when "from" falls after "to", or when the end is the last
        ' representable date.
        If sf > eff OrElse eff = Date.MaxValue.Date Then Throw New ArgumentException("فترة التقرير غير صالحة.")
        Dim raw As DataTable
        Dim scope As String
        Using SilaReportStudioService.EnterActor(context)
            ' The trial balance and the asset reports are checked against different report rights,
            ' and amount visibility is required for both.
            If Not VelratoWorkspaceAuthorizationService.CanCurrentUserViewAmounts() OrElse Not context.ReportAllowed(If(key = "trial_balance", "BarMezanAlmoraja", "BarFixedAssetReports")) Then Throw New UnauthorizedAccessException("لا توجد صلاحية التقرير أو المبالغ.")
            ' Only the trial balance honours branch_id. With no branch chosen, a user who cannot
            ' see all branches is narrowed to their work branch. Asset reports always pass 0 here.
            Dim branchId = If(key = "trial_balance", NativeReportId(args, "branch_id"), 0L)
            If key = "trial_balance" AndAlso branchId = 0 AndAlso Not context.SeeAllBranches Then branchId = context.WorkBranch
            Dim scopeRecord = SilaFinancialStatementsScopedRead.CaptureScope(context.Source, branchId)
            ' A denied scope, or any non-empty unavailable reason, stops the report, and the
            ' reason text becomes the exception message.
            If scopeRecord.Denied OrElse scopeRecord.UnavailableReason <> "" Then Throw New InvalidOperationException(scopeRecord.UnavailableReason)
            scope = scopeRecord.Label
            Dim costId = NativeReportId(args, "tree_cost_id")
            Dim fiscalProjectId = NativeReportId(args, "project_id")
            If key = "trial_balance" AndAlso SilaReportDimensions.UserLockedToCostCenter() Then
                ' For a user locked to a cost center, the locked value replaces whatever was
                ' requested. An explicit request for a different center is refused instead of
                ' being silently replaced.
                Dim fiscalLock As Long = Convert.ToInt64(context.UserRow("TreeCostID"), CultureInfo.InvariantCulture)
                If costId > 0 AndAlso costId <> fiscalLock Then Throw New UnauthorizedAccessException("مركز التكلفة مقيد ببطاقة المستخدم.")
                costId = fiscalLock
            ElseIf costId > 0 AndAlso Not SilaReportDimensions.CostCentersVisible() Then
                Throw New UnauthorizedAccessException("مراكز التكلفة غير متاحة.")
            End If
            If fiscalProjectId > 0 AndAlso Not SilaReportDimensions.ProjectsVisible() Then Throw New UnauthorizedAccessException("المشاريع غير متاحة.")
            ' A zero or negative id counts as "not chosen" and is passed as an empty Long? to the
            ' dimension check.
            If key = "trial_balance" Then SilaReportStudioDimensionValidation.Demand(context, If(costId <= 0, New Long?(), New Long?(costId)), If(fiscalProjectId <= 0, New Long?(), New Long?(fiscalProjectId)))
            ' Asset reports need the full company scope, so any branch restriction or cost-center
            ' lock refuses them.
            If key <> "trial_balance" AndAlso (Not scopeRecord.AllBranches OrElse SilaReportDimensions.UserLockedToCostCenter()) Then Throw New InvalidOperationException("لا يدعم مصدر الأصول الحالي تقريراً مالياً جزئياً للفروع أو مركز التكلفة؛ يلزم نطاق الشركة الكامل.")
            If key <> "trial_balance" AndAlso Not VelratoModuleAccessService.ScopeAvailable("FixedAssets") Then Throw New UnauthorizedAccessException("وحدة الأصول غير مرخصة.")
            Using connection As New SqlConnection(context.Source)
                connection.Open()
                ' A serializable transaction keeps the permission check and the data read on one
                ' consistent snapshot.
                Using snapshot = connection.BeginTransaction(IsolationLevel.Serializable)
                    SilaPermissionPriorPolicyStore.LockCompanyForRead(connection, snapshot)
                    ' The company is locked for reading and then compared with the generation and
                    ' source binding captured in the context. If permissions changed since the
                    ' context was built, nothing is read.
                    If SilaPermissionPriorPolicyStore.CurrentNativeGenerationWithin(connection, snapshot, context.Actor) <> context.Generation OrElse SilaPermissionPriorPolicyStore.ReadSourceBinding(connection, snapshot) <> context.SourceBinding Then Throw New UnauthorizedAccessException("تغيرت صلاحيات الشركة.")
                    If key = "trial_balance" Then
                        Dim treeId = NativeReportId(args, "tree_id"), level = 0
                        If treeId > 0 Then
                            Dim treeRows = VelratoStoreRepository.Table(connection, snapshot, "SELECT TreeLevel FROM dbo.TblTree WHERE TreeID=@id AND ISNULL(Del,0)<>1", "@id", treeId)
                            If treeRows.Rows.Count <> 1 Then Throw New ArgumentException("الحساب غير موجود.")
                            ' Rows are read at the level below the chosen account. Example: an
                            ' account with TreeLevel 2 gives level 3. The account must match
                            ' exactly one row that is not marked deleted.
                            level = Convert.ToInt32(treeRows.Rows(0)("TreeLevel"), CultureInfo.InvariantCulture) + 1
                        End If
                        If catalogMode Then
                            ' The last argument is True only when hide_zero is present and false.
                            ' An absent key or a true value passes False. The "level" argument is
                            ' read with NativeReportId and narrowed to Integer.
                            raw = SilaTrialBalanceDataService.LoadNativeCatalogWithin(connection, snapshot, sf, eff, treeId, level, costId, fiscalProjectId, scopeRecord, CInt(NativeReportId(args, "level")), Not (args("hide_zero") Is Nothing OrElse args.Value(Of Boolean)("hide_zero")))
                        Else
                            raw = SilaTrialBalanceDataService.LoadNativeWithin(connection, snapshot, sf, eff, treeId, level, costId, fiscalProjectId, scopeRecord)
                        End If
                        ' The scope label is extended after the read, so FinancialScope tells the
                        ' reader the trial balance covers the full ledger within the chosen scope.
                        scope = scope & " — كامل دفتر الأستاذ ضمن نطاق التقرير"
                    Else
                        ' COL_LENGTH tests for the classification column before the inner query
                        ' runs through sp_executesql. The outer batch therefore never names a
                        ' column that may not exist, and a schema without it yields 0.
                        Using protectedCommand As New SqlCommand("IF COL_LENGTH(N'dbo.TblProgSetting',N'DocumentClassificationEnabled') IS NULL SELECT 0 ELSE EXEC sys.sp_executesql N'SELECT ISNULL((SELECT TOP(1) CONVERT(int,ISNULL(DocumentClassificationEnabled,0)) FROM dbo.TblProgSetting WITH(HOLDLOCK) WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber),0)'", connection, snapshot)
                            Dim protectedFixedAssetPostingLower = Convert.ToInt32(protectedCommand.ExecuteScalar(), CultureInfo.InvariantCulture)
                            ' When document classification is enabled, only a top-secret clearance
                            ' may read asset data, because protected entries could leave the asset
                            ' matching incomplete.
                            If protectedFixedAssetPostingLower <> 0 AndAlso SilaDocumentClassification.CurrentClearance() <> SilaDocumentClassificationLevel.TopSecret Then Throw New InvalidOperationException("لا يمكن إثبات اكتمال مطابقة الأصول مع القيود المحمية بالسرية.")
                        End Using
                        raw = FendaTraedAssetReportService.ReadWithin(connection, snapshot, key, sf, eff, NativeReportId(args, "asset_id"))
                    End If
                    ' The read-only transaction is committed, which ends it and releases its locks
                    ' on the company and settings rows.
                    snapshot.Commit()
                End Using
            End Using
        End Using
        SilaReportStudioService.DemandCurrentAuthority(context)
        Dim data As New DataTable(key)
        ' Each column spec has the form "output|source". parts(0) names the column in the returned
        ' table and parts(1) names the raw column it is taken from. A missing source column fails
        ' instead of producing an empty column.
        For Each spec In NativeFinancialColumns(key)
            Dim parts = spec.Split("|"c)
            If Not raw.Columns.Contains(parts(1)) Then Throw New InvalidOperationException("حقل المصدر الأصيل غير موجود: " & parts(1))
            data.Columns.Add(parts(0), raw.Columns(parts(1)).DataType)
        Next
        For Each source As DataRow In raw.Rows
            ' Values are taken in the same spec order as the columns added above, so every row
            ' lines up with the renamed schema.
            data.Rows.Add(NativeFinancialColumns(key).Select(Function(spec) source(spec.Split("|"c)(1))).ToArray())
        Next
        Dim table As New DataTable()
        For Each c In {"ReportKey", "Title", "Orientation", "Columns", "Params", "DesktopForm", "Source"}
            table.Columns.Add(c, GetType(String))
        Next
        ' The entry table has a single row of seven string columns. Columns and Params hold the
        ' entry's JSON arrays as text, and Source is always "native".
        Dim entryRow = table.Rows.Add(key, CStr(entry("title")), "landscape", entry("columns").ToString(), entry("params").ToString(), CStr(entry("desktop_form")), "native")
        Dim result As New ReportResult() With {.Entry = entryRow, .Columns = [Enumerable].OfType(Of JObject)(CType(entry("columns"), JArray)).ToList(), .Shown = args.Properties().ToDictionary(Function(p) p.Name, Function(p) CObj(p.Value))}
        ' Data is a copy, so consumers can filter or sort it without changing Raw.
        ' NativeSourceRows keeps the unrenamed table. Results here are never truncated.
        result.Raw = data : result.NativeSourceRows = raw : result.Data = data.Copy() : result.Truncated = False : result.FinancialScope = scope
        Return result
    End Function

    ''' <summary>
    ''' Only these two keys are comparison reports. Every other key returns False.
    ''' </summary>
    Friend Shared Function IsStudioComparisonKey(key As String) As Boolean
        Return key = "inventory_cost_reconciliation" OrElse key = "sales_vs_selected_account"
    End Function

    ''' <summary>
    ''' Each entry appears only when the user holds all of its report, cost or amount rights and
    ''' module access. Authority is demanded before and after building the list.
    ''' </summary>
    Friend Shared Function StudioComparisonEntries(context As VelratoReportStudioContext) As JArray
        SilaReportStudioService.Demand(context)
        Dim result As New JArray()
        Using SilaReportStudioService.EnterActor(context)
            If context.ReportAllowed("BarMakhzonHaraka") AndAlso SilaInventoryReportQueryPolicy.CanViewCosts() AndAlso VelratoModuleAccessService.ScopeAvailable("Inventory") Then result.Add(ComparisonEntry("inventory_cost_reconciliation"))
            If context.ReportAllowed("BarFatoraHaraka") AndAlso context.ReportAllowed("BarQaidHaraka") AndAlso VelratoWorkspaceAuthorizationService.CanCurrentUserViewAmounts() Then result.Add(ComparisonEntry("sales_vs_selected_account"))
        End Using
        SilaReportStudioService.Demand(context)
        Return result
    End Function

    ''' <summary>
    ''' Any key other than the two comparison keys is rejected, so the two branches below cover
    ''' every accepted case.
    ''' </summary>
    Private Shared Function ComparisonEntry(key As String) As JObject
        Dim inventory = key = "inventory_cost_reconciliation"
        If Not inventory AndAlso key <> "sales_vs_selected_account" Then Throw New ArgumentException("مصدر تقرير غير معروف.")
        Dim columns As String()
        If inventory Then
            ' Comparison specs have the form "key|caption|type". Unlike the native specs, the
            ' caption fills both caption and label.
            columns = {"BookName|الدفتر|text", "FormName|نوع المستند|text", "DocumentNumber|رقم المستند|text", "DocumentDate|التاريخ|date", "StoreName|المخزن|text", "MovementAmount|تكلفة الحركة الموقعة|money", "LedgerAmount|طرف المخزون الموقّع|money", "Difference|الفرق|money", "State|الحالة|text", "Reason|سبب تعذر المطابقة|text"}
        Else
            columns = {"AccountLabel|الحساب المختار|text", "BasisLabel|عملة العرض|text", "ScopeLabel|نطاق البيانات|text", "PeriodLabel|الفترة|text", "InvoiceCount|عدد فواتير البيع والمرتجع|int", "InvoiceSignedTotal|قيمة فواتير البيع ناقص المرتجع|money", "LinkedLineCount|عدد أسطر الحساب المرتبطة بالفواتير|int", "LinkedTotal|حركة الحساب المرتبطة بالفواتير|money", "OtherLineCount|عدد أسطر الحساب الأخرى|int", "OtherTotal|حركة الحساب الأخرى|money", "SelectedLineCount|عدد أسطر الحساب في النطاق|int", "SelectedTotal|صافي حركة الحساب المختار|money", "ComparisonDifference|فرق المقارنة؛ ليس حكمًا بخطأ الترحيل|money", "NoLinkedMovementInvoiceCount|فواتير بلا حركة مرتبطة بالحساب المختار|int", "LinkOutsideJournalWindowInvoiceCount|فواتير قيدها خارج فترة حركة الحساب|int"}
        End If
        Dim outputColumns As New JArray()
        For Each spec In columns
            Dim parts = spec.Split("|"c)
            ' costOnly is set only for money columns of the inventory report. Totals are switched
            ' off for every comparison column.
            outputColumns.Add(New JObject() From {{"key", parts(0)}, {"caption", parts(1)}, {"label", parts(1)}, {"type", parts(2)}, {"total", False}, {"costOnly", inventory AndAlso parts(2) = "money"}})
        Next
        ' Both reports require a from and a to date. Inventory adds an optional item and store,
        ' while the sales comparison adds a required account and an optional currency. Both then
        ' end with optional cost center, project and branch.
        Dim params As New JArray() From {NativeFinancialParameter("from", "من تاريخ", "date", True), NativeFinancialParameter("to", "إلى تاريخ", "date", True)}
        If inventory Then
            params.Add(NativeFinancialParameter("item_id", "الصنف؛ اختيار جزء من قيد مشترك قد يمنع المطابقة", "item", False)) : params.Add(NativeFinancialParameter("store_id", "المخزن", "store", False))
        Else
            params.Add(NativeFinancialParameter("account_id", "الحساب الذي تريد مقارنته بالمبيعات", "account", True)) : params.Add(NativeFinancialParameter("currency_id", "العملة؛ دون تحديد تعرض القيم الأساسية المحفوظة", "currency", False))
        End If
        params.Add(NativeFinancialParameter("tree_cost_id", "مركز التكلفة", "cost", False)) : params.Add(NativeFinancialParameter("project_id", "المشروع", "project", False)) : params.Add(NativeFinancialParameter("branch_id", "الفرع", "branch", False))
        Dim note = If(inventory, "مطابقة تكلفة البيع والمرتجع المحفوظة مع أطراف القيد المثبتة تاريخيًا؛ ليست مطابقة رصيد المخزون الختامي. الصادر سالب والوارد موجب. المصدر الحالي بعملة الشركة الأساسية فقط؛ الروابط الناقصة والتصحيحات المقبولة والاختيارات الجزئية تظهر بسبب تعذر المطابقة دون أرقام بديلة. لا إجمالي للصفوف غير المتاحة.", "صف ملخص واحد للفترة من قراءة الفواتير وحركة الحساب المختار نفسها. الحساب اختيار المستخدم؛ لا يُفترض أنه حساب الإيراد التاريخي. فرق المقارنة لا يثبت خطأ ترحيل، وقد يختلف مجتمع الفواتير عن مجتمع حركة الحساب بحسب النطاق والتاريخ. جميع الإجماليات من المصدر الأصلي الكامل داخل القراءة نفسها؛ لا تجميع مخصص لهذه المقاييس.")
        Return New JObject() From {
            {"key", key}, {"title", If(inventory, "مطابقة تكلفة البيع مع القيد", "مقارنة المبيعات مع الحساب المختار — الملخص")}, {"group", "accounting"}, {"source", "native"}, {"desktop_form", "FrmSilaStudio"},
            {"orientation", "landscape"}, {"columns", outputColumns}, {"params", params}, {"notes", New JArray(CObj(note))},
            {"coverage", If(inventory, "persisted-role-cost-slice; unsupported groups remain unavailable", "captured-native-two-population-summary; comparison is not a posting-error verdict")}
        }
    End Function

    Friend Shared Function LoadStudioComparison(context As VelratoReportStudioContext, key As String, args As JObject,
                                                Optional cancellation As CancellationToken = Nothing) As ReportResult
        SilaReportStudioService.Demand(context)
        ' The key is looked up in the permission-filtered list, so an unknown key and a key the
        ' user may not run both give the same unauthorized error.
        Dim entry = [Enumerable].SingleOrDefault([Enumerable].OfType(Of JObject)(StudioComparisonEntries(context)), Function(item) CStr(item("key")) = key)
        If entry Is Nothing Then Throw New UnauthorizedAccessException("التقرير غير متاح لهذا المستخدم.")
        args = If(args, New JObject())
        Dim allowed = [Enumerable].Select([Enumerable].OfType(Of JObject)(CType(entry("params"), JArray)), Function(param) CStr(param("key"))).ToArray()
        If args.Properties().Any(Function(prop) Array.IndexOf(allowed, prop.Name) < 0) Then Throw New ArgumentException("اختيار غير معرّف لهذا التقرير.")
        Dim fromDate = NativeReportDate(args, "from"), toDate = NativeReportDate(args, "to")
        ' Unlike the native financial loader, both dates are required here and no default period
        ' is applied.
        If Not fromDate.HasValue OrElse Not toDate.HasValue Then Throw New ArgumentException("حدد تاريخ البداية والنهاية للتقرير.")
        ' Zero means not chosen for each of these ids. The branch is passed through as given, and
        ' its scope checks belong to the readers.
        Dim costId = NativeReportId(args, "tree_cost_id"), projectId = NativeReportId(args, "project_id"), branchId = NativeReportId(args, "branch_id")
        Dim raw As DataTable, scope As String
        If key = "inventory_cost_reconciliation" Then
            raw = VelratoNativeInventoryCostReconciliation.Read(context, fromDate.Value, toDate.Value, NativeReportId(args, "item_id"), NativeReportId(args, "store_id"), costId, projectId, branchId, cancellation)
            ' The inventory scope text joins the reader's ScopeLabel property with the entry's
            ' first note.
            scope = CStr(raw.ExtendedProperties("ScopeLabel")) & " — " & CStr(entry("notes")(0))
        Else
            Using comparison = SilaNativeSalesAccountComparison.Read(context, fromDate.Value, toDate.Value, NativeReportId(args, "account_id"), costId, projectId, branchId, NativeReportId(args, "currency_id"), cancellation)
                ' The summary table is copied before the Using block disposes the comparison
                ' DataSet. The three note properties are joined with spaces to form the scope
                ' text.
                raw = comparison.Tables("ComparisonSummary").Copy() : scope = CStr(comparison.ExtendedProperties("ComparisonNote")) & " " & CStr(comparison.ExtendedProperties("PopulationNote")) & " " & CStr(comparison.ExtendedProperties("CoverageNote"))
            End Using
        End If
        SilaReportStudioService.Demand(context)
        Dim table As New DataTable()
        For Each c In {"ReportKey", "Title", "Orientation", "Columns", "Params", "DesktopForm", "Source"}
            table.Columns.Add(c, GetType(String))
        Next
        Dim row = table.Rows.Add(key, CStr(entry("title")), "landscape", entry("columns").ToString(), entry("params").ToString(), "FrmSilaStudio", "native")
        Dim result As New ReportResult() With {.Entry = row, .Columns = [Enumerable].OfType(Of JObject)(CType(entry("columns"), JArray)).ToList(), .Shown = args.Properties().ToDictionary(Function(p) p.Name, Function(p) CObj(p.Value))}
        ' The context is kept on the result as NativeCatalogContext. Raw and Data are separate
        ' tables, with Data a copy.
        result.Raw = raw : result.Data = raw.Copy() : result.Truncated = False : result.FinancialScope = scope : result.NativeCatalogContext = context
        Return result
    End Function

    Friend Shared Function StudioNativeCatalog(context As VelratoReportStudioContext) As JArray
        SilaReportStudioService.Demand(context)
        ' The catalog is only available in a desktop context, and web contexts are refused.
        If context.IsWeb Then Throw New ArgumentException("يلزم سياق سطح المكتب الأصلي.")
        Dim result As New JArray()
        Using SilaReportStudioService.EnterActor(context)
            ' Without amount rights the empty array is returned at once. Financial, statement and
            ' comparison entries are then skipped as well, not only the balance entries.
            If Not VelratoWorkspaceAuthorizationService.CanCurrentUserViewAmounts() Then Return result
            If context.ReportAllowed("BarTreeMelsavel") Then result.Add(NativeBalanceEntry(False))
            If context.ReportAllowed("BarTreeMelsavel_Madenon") Then result.Add(NativeBalanceEntry(True))
        End Using
        ' Entries are appended in a fixed order: balance entries first, then native financial,
        ' statement and comparison entries, each filtered by its own provider.
        For Each entry As JObject In StudioNativeFinancialEntries(context)
            result.Add(entry)
        Next
        For Each entry As JObject In StudioNativeStatementEntries(context)
            result.Add(entry)
        Next
        For Each entry As JObject In StudioComparisonEntries(context)
            result.Add(entry)
        Next
        SilaReportStudioService.Demand(context)
        Return result
    End Function

End Class
