' Builds two read-only review tables for a report studio, one from account balances and one from
' inventory movements. The account review validates a JSON parameter set, checks report and amount
' permissions inside an actor scope, and loads the native "account_balances" report. It then
' copies that result and appends a descriptive note to each row. The inventory review validates
' its arguments and narrows cost centre and store to the user's assigned scope. It then combines
' branch, access, item, privacy and argument filters into one parameterised query and sums
' quantities per item and store. Both methods call SilaReportStudioService.Demand before and after
' the read and check cancellation between steps.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Threading
Imports Newtonsoft.Json.Linq

''' <summary>
''' قراءة واجهة <c>BarTreeMelsavel</c> وإضافة رسائل مراجعة حيادية من القيم ضمن النطاق.
''' لا تغيّر المبالغ ولا تتخذ قرارًا محاسبيًا.
''' </summary>
Friend NotInheritable Class SilaNativeAccountReview
    ''' <summary>
    ''' The private constructor leaves only the shared Read method in use.
    ''' </summary>
    Private Sub New()
    End Sub

    Friend Shared Function Read(context As VelratoReportStudioContext, parameters As JObject, cancellation As CancellationToken) As DataTable
        SilaReportStudioService.Demand(context)
        Dim treeId As Long
        ' NumberStyles.None accepts only plain digits, so "42" passes while "+42", " 42", "-42"
        ' and "42.0" fail, as do a missing value and zero.
        If parameters Is Nothing OrElse Not Long.TryParse(CStr(parameters("tree_id")), NumberStyles.None, CultureInfo.InvariantCulture, treeId) OrElse treeId <= 0 Then
            Throw New ArgumentException("حدد الحساب المطلوب مراجعته.")
        End If
        Dim allowed As String() = {"tree_id", "from", "to", "curr_id", "tree_cost_id", "project_id", "branch_id", "hide_zero"}
        ' Names are compared ordinally and case-sensitively, so "Tree_ID" or any key outside these
        ' eight rejects the whole request.
        If parameters.Properties().Any(Function(p) Not allowed.Contains(p.Name, StringComparer.Ordinal)) Then
            Throw New ArgumentException("اختيار غير معرّف في تقرير الحسابات.")
        End If

        Dim source As SilaWebPrints.ReportResult
        ' The permission check and the native load both run inside the actor scope, and the scope
        ' is disposed before the result is inspected.
        Using SilaReportStudioService.EnterActor(context)
            If Not context.ReportAllowed("BarTreeMelsavel") OrElse Not VelratoWorkspaceAuthorizationService.CanCurrentUserViewAmounts() Then
                Throw New UnauthorizedAccessException("تقرير الحسابات غير متاح لهذا المستخدم.")
            End If
            cancellation.ThrowIfCancellationRequested()

            ' نستدعي جسد التقرير الأصلي عند السياق نفسه حتى تبقى الفلاتر،
            ' والتقريب، والرصيد الافتتاحي، ونقاط الإقفال داخل SQL Server.
            source = SilaWebPrints.LoadStudioNativeReport(context, "account_balances", parameters)
        End Using
        cancellation.ThrowIfCancellationRequested()

        SilaReportStudioService.Demand(context)
        ' A truncated result is refused rather than reviewed, so notes are never written over a
        ' partial set of balances.
        If source Is Nothing OrElse source.Raw Is Nothing OrElse source.Truncated Then
            Throw New InvalidOperationException("لم تكتمل بيانات الحساب؛ تعذر إصدار المراجعة.")
        End If

        Dim balances = source.Raw
        ' All required columns are checked before any row is touched, so a missing field fails
        ' with one clear message instead of partway through the loop.
        For Each column In {"TreeNum", "TreeName", "CurrName", "TreeMelsavel", "HarakaMa", "HarakaDa"}
            If Not balances.Columns.Contains(column) Then Throw New InvalidOperationException("أحد حقول تقرير الحساب الأصلي غير متاح.")
        Next

        ' The copy keeps source.Raw unchanged; only the copy gets the extra ReviewNote column.
        Dim review = balances.Copy()
        review.TableName = "NativeAccountReview"
        review.Columns.Add("ReviewNote", GetType(String))
        For Each row As DataRow In review.Rows
            cancellation.ThrowIfCancellationRequested()
            ' التعادل الإجمالي لا يمثل، بمفرده، توازن القيود المرجعية أو عدم وجود
            ' مركبات/أبعاد يجب مقارنتها. لذلك تبقى الملاحظة وصفية فقط.
            For Each column In {"TreeMelsavel", "HarakaMa", "HarakaDa"}
                ' The TypeOf test needs a boxed Decimal, so a Double or Integer value fails just
                ' like a null, and no value is replaced by zero.
                If row.IsNull(column) OrElse Not TypeOf row(column) Is Decimal Then Throw New InvalidOperationException("إحدى قيم الحساب غير مكتملة؛ لا يمكن استبدالها بصفر.")
            Next
            Dim balance = DirectCast(row("TreeMelsavel"), Decimal)
            Dim debit = DirectCast(row("HarakaMa"), Decimal)
            Dim credit = DirectCast(row("HarakaDa"), Decimal)
            ' The sign of TreeMelsavel picks the note: 150 is debit, -150 is credit, 0 is balanced.
            Dim note = If(balance > 0D, "رصيد مدين ضمن النطاق", If(balance < 0D, "رصيد دائن ضمن النطاق", "رصيد متعادل ضمن النطاق"))
            ' This part is added whatever the balance is; debit 500 and credit 500 append it even
            ' when TreeMelsavel is not zero.
            If debit = credit Then note &= "؛ إجمالي الحركة المدينة يساوي الدائنة"
            row("ReviewNote") = note
        Next
        ' A null FinancialScope is stored as an empty label.
        review.ExtendedProperties("ScopeLabel") = If(source.FinancialScope, "")
        ' Authorisation is demanded again after the work, so a context that lost access during the
        ' read returns nothing.
        SilaReportStudioService.Demand(context)
        Return review
    End Function
End Class

''' <summary>
''' قراءة تقرير حركة الجرد الأصلي ثم بناء ملخص تحليلي لا يعيد جمع كميات مختلفة الوحدات.
''' يبقى الرقم مجموعًا حسابيًا من واجهة الحركة، وليس تتبعًا مستقلًا لكمية المخزون.
''' </summary>
Friend NotInheritable Class SilaNativeInventoryReview
    Private Sub New()
    End Sub

    Friend Shared Function Read(context As VelratoReportStudioContext, fromDate As Date, toDate As Date, item As Long, store As Long, cost As Long, project As Long, branch As Long, cancellation As CancellationToken) As DataTable
        ' Dates are compared without time, and zero IDs mean "no filter" in the SQL below.
        ' Rejecting any toDate in year 9999 keeps the later DATEADD(day,1,@to) clear of the top of
        ' the SQL date range.
        If fromDate.Date > toDate.Date OrElse toDate.Year = 9999 OrElse item < 0 OrElse store < 0 OrElse cost < 0 OrElse project < 0 OrElse branch < 0 Then
            Throw New ArgumentException("فترة أو اختيار غير صالح.")
        End If

        Dim report As DataTable
        Using SilaReportStudioService.EnterActor(context)
            SilaReportStudioService.Demand(context)
            If Not context.ReportAllowed("BarMakhzonHaraka") OrElse Not VelratoModuleAccessService.ScopeAvailable("Inventory") Then
                Throw New UnauthorizedAccessException("تقرير حركة المخزون غير متاح لهذا المستخدم.")
            End If

            If context.UserRow IsNot Nothing Then
                ' بعض الدرجات تعتمد مركز تكلفة محدد. رفض غير تابع لها قبل بناء أي
                ' مرشح قيد المصدر يمنع فحص بيانات أقسام أو مراكز غير مسموح بها.
                Dim authorizedCost = InventoryScopeNumber(context.UserRow, "TreeCostID")
                ' A positive assigned cost centre replaces the argument. With assigned 7, a
                ' request for 0 becomes 7 and a request for 9 throws.
                If authorizedCost > 0 Then
                    If cost > 0 AndAlso cost <> authorizedCost Then Throw New UnauthorizedAccessException("مركز التكلفة خارج نطاق حركة المخزون للمستخدم.")
                    cost = authorizedCost
                End If
                ' ChangeStore=1 يمنح استثناء تحويل مخزنيًا؛ القيمة 0 أو الفارغة لا
                ' تمنحه. لذلك يُفرض المخزن المرتبط بالمستخدم بخلاف مساره العادي.
                Dim authorizedStore = InventoryScopeNumber(context.UserRow, "StoreID")
                ' The store is forced only when the user has an assigned store and ChangeStore
                ' reads as zero; a null ChangeStore also counts as zero.
                If authorizedStore > 0 AndAlso InventoryScopeNumber(context.UserRow, "ChangeStore") = 0 Then
                    If store > 0 AndAlso store <> authorizedStore Then Throw New UnauthorizedAccessException("المخزن خارج نطاق المستخدم.")
                    store = authorizedStore
                End If
            ElseIf context.Actor <> 0 Then
                ' With no user row, only an Actor of 0 continues, and it does so without the cost
                ' and store narrowing.
                Throw New UnauthorizedAccessException("تعذر تحديد نطاق المستخدم.")
            End If
            ' These checks see the cost after it may have been forced above, so an assigned cost
            ' centre still needs cost centres to be visible.
            If cost > 0 AndAlso Not SilaReportDimensions.CostCentersVisible() Then Throw New UnauthorizedAccessException("مراكز التكلفة غير متاحة.")
            If project > 0 AndAlso Not SilaReportDimensions.ProjectsVisible() Then Throw New UnauthorizedAccessException("المشاريع غير متاحة.")
            SilaReportStudioDimensionValidation.Demand(context, If(cost > 0, CType(cost, Long?), Nothing), If(project > 0, CType(project, Long?), Nothing))
            ' branch=0 يعني "عام" فقط عندما يملك المستخدم صلاحية الرؤية العامة.
            If branch = 0 AndAlso Not context.SeeAllBranches Then branch = context.WorkBranch

            Dim scope = SilaFinancialStatementsScopedRead.CaptureScope(context.Source, branch)
            If scope.Denied Then Throw New UnauthorizedAccessException(scope.UnavailableReason)
            ' Denial raises an access error, any other non-empty reason raises an operation error,
            ' and an empty reason lets the read go on.
            If scope.UnavailableReason <> "" Then Throw New InvalidOperationException(scope.UnavailableReason)
            Dim filterParameters As List(Of SqlParameter) = Nothing
            ' The parameters created by BuildFilter are appended after the fixed ones before any
            ' query runs.
            Dim scopeFilter = scope.BuildFilter("f.BranchID", "@inventoryBranch", filterParameters)
            scopeFilter &= SilaInventoryReportQueryPolicy.MovementAccessFilterCaptured("f", "h", context.Subject, context.UserRow)
            scopeFilter &= SilaItemMasterQueryHelper.StandardItemIdFilter(context.Source, "h.ItemID")
            ' Each filter is switched off by a zero value; item 0 with store 3 restricts only the
            ' store.
            scopeFilter &= " AND (@item=0 OR h.ItemID=@item) AND (@store=0 OR h.StoreID=@store) AND (@cost=0 OR h.TreeCostID=@cost) AND (@project=0 OR f.ProjectID=@project)"
            Dim parameters As New List(Of SqlParameter) From {New SqlParameter("@item", SqlDbType.BigInt) With {.Value = item}, New SqlParameter("@store", SqlDbType.BigInt) With {.Value = store}, New SqlParameter("@cost", SqlDbType.BigInt) With {.Value = cost}, New SqlParameter("@project", SqlDbType.BigInt) With {.Value = project}, New SqlParameter("@from", SqlDbType.Date) With {.Value = fromDate.Date}, New SqlParameter("@to", SqlDbType.Date) With {.Value = toDate.Date}}
            parameters.AddRange(filterParameters)
            Using financialRead = SilaCapturedFinancialRead.Begin(context)
                cancellation.ThrowIfCancellationRequested()
                Dim privacyLevel = SilaNativeJournalAnalysis.DemandPrivacySession(context)
                ' A negative privacy level skips both the policy check and the classification
                ' filter.
                If privacyLevel >= 0 Then
                    ' This requires enabled filter predicates (predicate_type 0) covering both
                    ' invoice tables, so the distinct target count must be exactly 2.
                    If Convert.ToInt32(SilaCapturedFinancialRead.Scalar(context.Source,
                       "SELECT COUNT(DISTINCT p.target_object_id) FROM sys.security_predicates p JOIN sys.security_policies s ON s.object_id=p.object_id WHERE s.is_enabled=1 AND p.predicate_type=0 AND p.target_object_id IN(OBJECT_ID(N'dbo.TblFatora'),OBJECT_ID(N'dbo.TblFatoraHaraka'))",
                       Array.Empty(Of SqlParameter)(), False), CultureInfo.InvariantCulture) <> 2 Then
                        Throw New InvalidOperationException("لم يكتمل إعداد حماية مستندات المخزون.")
                    End If
                    ' الكتمان مسؤولية سياسة قاعدة البيانات؛ هذا الترشيح طبقة إضافية تقلل
                    ' الصفوف المشمولة قبل التجميع ولا يجوز اعتباره بديلًا عنها.
                    scopeFilter &= " AND ISNULL(f.DocumentClassification,0)<=@privacyLevel"
                    parameters.Add(New SqlParameter("@privacyLevel", SqlDbType.Int) With {.Value = privacyLevel})
                End If
                ' The full parameter list is passed, though this query uses only @item; a missing
                ' or deleted item stops the read.
                If item > 0 AndAlso Convert.ToInt64(SilaCapturedFinancialRead.Scalar(context.Source, "SELECT COUNT_BIG(*) FROM dbo.TblItem WHERE ItemID=@item AND ISNULL(Del,0)<>1", parameters.ToArray(), False), CultureInfo.InvariantCulture) <> 1 Then Throw New InvalidOperationException("الصنف غير موجود.")
                If store > 0 AndAlso Convert.ToInt64(SilaCapturedFinancialRead.Scalar(context.Source, "SELECT COUNT_BIG(*) FROM dbo.TblStore WHERE StoreID=@store", parameters.ToArray(), False), CultureInfo.InvariantCulture) <> 1 Then Throw New InvalidOperationException("المخزن غير موجود.")
                Dim source = SilaCapturedFinancialRead.InventoryMovementSource(context)
                Dim joins = " FROM " & source & " h JOIN dbo.TblFatora f ON f.FatoraID=h.FatoraID AND f.DocumentType=h.DocumentType JOIN dbo.TblSheet s ON s.SheetID=h.DocumentType JOIN dbo.TblItem i ON i.ItemID=h.ItemID"
                ' DocumentDate below the day after @to includes every time on the last day, and
                ' scopeFilter carries all the earlier conditions.
                Dim filter = " WHERE f.DocumentWait<>1 AND f.Del<>1 AND s.StopFatoraHaraka<>1 AND s.DocumentType NOT IN(5,13,17,18) AND f.DocumentDate>=@from AND f.DocumentDate<DATEADD(day,1,@to)" & scopeFilter
                ' SUM skips NULLs, so one NULL quantity would quietly understate the totals; any
                ' such row in the filtered set aborts the read instead.
                If Convert.ToInt64(SilaCapturedFinancialRead.Scalar(context.Source, "SELECT COUNT_BIG(*)" & joins & filter & " AND (h.KmiaShra IS NULL OR h.KmiaPay IS NULL)", parameters.ToArray(), False), CultureInfo.InvariantCulture) <> 0 Then
                    Throw New InvalidOperationException("إحدى كميات الحركة الأصلية غير مكتملة؛ تعذر إصدار التحليل.")
                End If
                ' Rows with no store group under StoreID 0 with a placeholder name. The net figure
                ' is incoming minus outgoing per line, so 10 in and 4 out give 6.
                Dim summarySql = "SELECT h.ItemID,i.ItemCode,i.ItemName,ISNULL(h.StoreID,0) StoreID,ISNULL(st.StoreName,N'مخزن غير محدد') StoreName, COUNT_BIG(*) MovementLineCount,SUM(h.KmiaShra) IncomingBaseQuantity,SUM(h.KmiaPay) OutgoingBaseQuantity,SUM(h.KmiaShra-h.KmiaPay) NetPeriodBaseQuantity" & joins & " LEFT JOIN dbo.TblStore st ON st.StoreID=h.StoreID" & filter & " GROUP BY h.ItemID,i.ItemCode,i.ItemName,ISNULL(h.StoreID,0),st.StoreName ORDER BY i.ItemCode,h.ItemID,ISNULL(h.StoreID,0)"
                report = SilaCapturedFinancialRead.Table(context.Source, summarySql, parameters.ToArray(), False)
                For Each qtyColumn In {"IncomingBaseQuantity", "OutgoingBaseQuantity", "NetPeriodBaseQuantity"}
                    ' Each quantity column must come back as Decimal, or the read is refused.
                    If Not report.Columns.Contains(qtyColumn) OrElse report.Columns(qtyColumn).DataType IsNot GetType(Decimal) Then Throw New InvalidOperationException("نوع كميات المصدر لا يطابق تقرير المخزون الأصلي.")
                Next
                report.TableName = "NativeInventoryMovementReview"
                report.Columns.Add("QuantityBasis", GetType(String))
                For Each row As DataRow In report.Rows
                    cancellation.ThrowIfCancellationRequested()
                    ' Every row gets the same fixed basis label, because the sums are in each
                    ' item's base unit and are not converted between units.
                    row("QuantityBasis") = "الوحدة الأساسية للصنف"
                Next
                report.ExtendedProperties("ScopeLabel") = scope.Label
                ' The privacy level is read again at the end, and any change since the start
                ' discards the result.
                If SilaNativeJournalAnalysis.DemandPrivacySession(context) <> privacyLevel Then Throw New UnauthorizedAccessException("تغير نطاق قراءة المستندات؛ أعد فتح التقرير.")
                ' CompleteRead is reached only after every check has passed, and it is still
                ' inside the financial read scope.
                financialRead.CompleteRead()
            End Using
        End Using
        SilaReportStudioService.Demand(context)
        Return report
    End Function

    ''' <summary>
    ''' A missing column raises an access error rather than counting as zero, while a DBNull value
    ''' returns 0 and so leaves that restriction off.
    ''' </summary>
    Private Shared Function InventoryScopeNumber(row As DataRow, name As String) As Long
        If row Is Nothing OrElse Not row.Table.Columns.Contains(name) Then Throw New UnauthorizedAccessException("حقل نطاق المستخدم غير متاح: " & name)
        Return If(row.IsNull(name), 0L, Convert.ToInt64(row(name), CultureInfo.InvariantCulture))
    End Function
End Class
