' Builds SQL predicate fragments that narrow financial, journal and stock report queries to the
' rows the current user may read. Each scope method resolves a session, loads a permission
' snapshot and the legacy security row, and wraps them in a permission subject. It then appends
' clauses for document type and saving user, allowed branches, cost center, store and reader
' clearance. Any unresolved piece of permission state throws InvalidOperationException instead of
' returning a broader filter. The CurrentDocumentScope and CurrentStockScope variants fetch the
' live session and delegate, and StockByItemSql embeds a StockScope result.
Imports System.Globalization

Friend NotInheritable Class SilaAiFinancialReadPolicy
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Here header and line are SQL table aliases that are concatenated straight into the text.
    ''' Clauses added after the base filter each start with " AND ".
    ''' </summary>
    Friend Shared Function DocumentScope(ctx As SilaAgentToolContext, header As String, kinds() As Integer, Optional receipt As Boolean = False, Optional line As String = "") As String
        If ctx Is Nothing OrElse ctx.Session Is Nothing OrElse ctx.Session.UserNo < 0 Then Throw New InvalidOperationException("تعذر التحقق من هوية قارئ التقرير.")
        Dim session = ctx.Session
        Dim snapshot = SilaPermissionEvaluator.SnapshotForSource(session.UserNo, ctx.ConnectionString, SilaPermissionEvaluator.GenerationForReader(ctx.ConnectionString, session.UserNo))
        ' The snapshot must belong to the same user as the session; a failed or mismatched load
        ' stops the report rather than applying another user's permissions.
        If snapshot Is Nothing OrElse snapshot.LoadFailed OrElse snapshot.StoreUnavailable OrElse snapshot.UserNo <> session.UserNo Then Throw New InvalidOperationException("تعذر تثبيت صلاحيات مصدر التقرير.")
        Dim legacy = SilaPermissionDiagnostics.LoadLegacyRow(session.UserNo, ctx.ConnectionString)
        ' User 0 may have no legacy row; every other user needs one, because the cost and store
        ' values are read from it later.
        If legacy Is Nothing AndAlso session.UserNo <> 0 Then Throw New InvalidOperationException("تعذر تثبيت نطاق المستخدم.")
        Dim subject = SilaPermissionSubject.ForUser(session.UserNo, legacy, snapshot)
        Dim query = SilaInventoryReportQueryPolicy.DocumentReportFilter(header & ".DocumentType", header & ".SaveUser", kinds, receipt, subject)
        If BranchesEnabled(ctx.ConnectionString) Then
            If Not VelratoBranchService.SchemaReady(ctx.ConnectionString) Then Throw New InvalidOperationException("مخطط الفروع غير متاح؛ لم تُحسب أرقام التقرير.")
            Dim branches = VelratoAgentDimensionTools.AllowedBranches(ctx)
            ' Nothing means no branch restriction applies. An empty list throws, because "IN ()"
            ' would be invalid SQL.
            If branches IsNot Nothing Then
                If branches.Count = 0 Then Throw New InvalidOperationException("لا يوجد نطاق فروع مسموح للتقرير.")
                Dim main = SilaBranchSession.MainBranchId(ctx.ConnectionString)
                ' Rows with a null BranchID count as the main branch. For example, main 1 with
                ' allowed {1,3} gives " AND COALESCE(h.BranchID,1) IN (1,3)".
                query += " AND COALESCE(" & header & ".BranchID," & main.ToString(CultureInfo.InvariantCulture) & ") IN (" & String.Join(",", branches.Select(Function(id) id.ToString(CultureInfo.InvariantCulture))) & ")"
            End If
        End If
        ' Cost and store columns live on the line alias when one is given, otherwise on the
        ' header.
        Dim owner = If(line = "", header, line)
        Dim cost = EffectiveDocumentCost(ctx, subject)
        ' User 0 skips the lookup, which also avoids SecurityNumber throwing on a missing legacy
        ' row.
        Dim store = If(subject.UserNo = 0, 0L, SecurityNumber(legacy, "StoreID"))
        If Not SilaPermissionEvaluator.EvaluateLegacyPermissionFor(subject, "ChangeTreeCost", False).ExecuteAllowed AndAlso cost > 0L Then
            ' Receipts carry two cost columns and both must equal the cost. For example, cost 7
            ' gives " AND h.TreeCostID_ma=7 AND h.TreeCostID_da=7".
            query += If(receipt, " AND " & header & ".TreeCostID_ma=" & cost.ToString(CultureInfo.InvariantCulture) & " AND " & header & ".TreeCostID_da=" & cost.ToString(CultureInfo.InvariantCulture), " AND " & owner & ".TreeCostID=" & cost.ToString(CultureInfo.InvariantCulture))
        End If
        ' Receipts never get a store clause. Holding ChangeStore, or having store 0, also leaves
        ' stores unrestricted.
        If Not receipt AndAlso Not SilaPermissionEvaluator.EvaluateLegacyPermissionFor(subject, "ChangeStore", False).ExecuteAllowed AndAlso store > 0L Then
            query += " AND " & owner & ".StoreID=" & store.ToString(CultureInfo.InvariantCulture)
        End If
        query += SilaDocumentReaderClearance.ListCondition(ctx.ConnectionString, session.UserNo, header)
        Return query
    End Function

    ''' <summary>
    ''' Always builds a non-receipt scope, using the session found by the permission service.
    ''' </summary>
    Friend Shared Function CurrentDocumentScope(log As SilaAiLogContext, header As String, kinds() As Integer, Optional line As String = "") As String
        Dim session As SilaTelegramAuthSession = Nothing
        If Not SilaPermissionService.TryGetCurrentSession(session, log) Then Throw New InvalidOperationException("تعذر التحقق من جلسة التقرير.")
        Return DocumentScope(New SilaAgentToolContext() With {.Session = session, .LogContext = log}, header, kinds, False, line)
    End Function

    ''' <summary>
    ''' The fixed FINANCIAL_UNVERIFIED prefix gives callers a stable code to recognise, whatever
    ''' message follows.
    ''' </summary>
    Friend Shared Function Unverified(message As String) As SilaAgentToolResult
        Return SilaAgentToolResult.Fail("FINANCIAL_UNVERIFIED: " & message & " لم تُحسب قيمة بديلة أو تقديرية. استخدم تقرير سيلا المعتمد لهذا النطاق.")
    End Function

    ''' <summary>
    ''' Unlike DocumentScope, this version applies document type and branch to the line alias. It
    ''' also reads the cost straight from the legacy TreeCostID and does no branch-schema check. The
    ''' hideSecret flag can drop the clearance clause.
    ''' </summary>
    Friend Shared Function CurrentJournalScope(header As String, line As String, Optional hideSecret As Boolean = True) As String
        Dim session As SilaTelegramAuthSession = Nothing
        If Not SilaPermissionService.TryGetCurrentSession(session, Nothing) OrElse session.UserNo < 0 Then Throw New InvalidOperationException("جلسة الحركة اليومية غير متاحة.")
        Dim ctx As New SilaAgentToolContext() With {.Session = session}
        Dim legacy = SilaPermissionDiagnostics.LoadLegacyRow(session.UserNo, ctx.ConnectionString)
        Dim snapshot = SilaPermissionEvaluator.SnapshotForSource(session.UserNo, ctx.ConnectionString, SilaPermissionEvaluator.GenerationForReader(ctx.ConnectionString, session.UserNo))
        If (legacy Is Nothing AndAlso session.UserNo <> 0) OrElse snapshot Is Nothing OrElse snapshot.LoadFailed OrElse snapshot.StoreUnavailable OrElse snapshot.UserNo <> session.UserNo Then Throw New InvalidOperationException("تعذر تثبيت نطاق الحركة اليومية.")
        Dim subject = SilaPermissionSubject.ForUser(session.UserNo, legacy, snapshot)
        ' Row filtering is keyed to the "accounting.journalreport" resource rather than a list of
        ' document kinds.
        Dim query = SilaInventoryReportQueryPolicy.ResourceRowsPredicate("accounting.journalreport", line & ".DocumentType", header & ".SaveUser", subject)
        If BranchesEnabled(ctx.ConnectionString) Then
            Dim branches = VelratoAgentDimensionTools.AllowedBranches(ctx)
            If branches IsNot Nothing Then
                If branches.Count = 0 Then Throw New InvalidOperationException("لا توجد فروع مسموحة للحركة اليومية.")
                Dim main = SilaBranchSession.MainBranchId(ctx.ConnectionString)
                query += " AND COALESCE(" & line & ".BranchID," & main.ToString(CultureInfo.InvariantCulture) & ") IN (" & String.Join(",", branches.Select(Function(id) id.ToString(CultureInfo.InvariantCulture))) & ")"
            End If
        End If
        ' A zero or null TreeCostID leaves cost centers unrestricted.
        Dim cost = If(subject.UserNo = 0, 0L, SecurityNumber(legacy, "TreeCostID"))
        If cost > 0L AndAlso Not SilaPermissionEvaluator.EvaluateLegacyPermissionFor(subject, "ChangeTreeCost", False).ExecuteAllowed Then
            query += " AND " & line & ".TreeCostID=" & cost.ToString(CultureInfo.InvariantCulture)
        End If
        If hideSecret Then query += SilaDocumentReaderClearance.ListCondition(ctx.ConnectionString, session.UserNo, header)
        Return query
    End Function

    ''' <summary>
    ''' The storeExpression argument is a SQL column expression inserted verbatim into the result.
    ''' </summary>
    Friend Shared Function StockScope(ctx As SilaAgentToolContext, storeExpression As String, Optional selectedStore As Long = 0) As String
        If ctx Is Nothing OrElse ctx.Session Is Nothing OrElse ctx.Session.UserNo < 0 Then Throw New InvalidOperationException("جلسة المخزون غير متاحة.")
        Dim legacy = SilaPermissionDiagnostics.LoadLegacyRow(ctx.Session.UserNo, ctx.ConnectionString)
        ' Non-zero users need both StoreID and ChangeStore columns, so a legacy row from an older
        ' schema fails closed.
        If ctx.Session.UserNo <> 0 AndAlso (legacy Is Nothing OrElse Not legacy.Table.Columns.Contains("StoreID") OrElse Not legacy.Table.Columns.Contains("ChangeStore")) Then Throw New InvalidOperationException("تعذر تحديد نطاق المخزن.")
        Dim snapshot = SilaPermissionEvaluator.SnapshotForSource(ctx.Session.UserNo, ctx.ConnectionString, SilaPermissionEvaluator.GenerationForReader(ctx.ConnectionString, ctx.Session.UserNo))
        If snapshot Is Nothing OrElse snapshot.LoadFailed OrElse snapshot.StoreUnavailable OrElse snapshot.UserNo <> ctx.Session.UserNo Then Throw New InvalidOperationException("تعذر تثبيت صلاحيات المخزون.")
        Dim subject = SilaPermissionSubject.ForUser(ctx.Session.UserNo, legacy, snapshot)
        Dim scoped = If(subject.UserNo = 0, 0L, SecurityNumber(legacy, "StoreID"))
        ' ChangeStore permission lifts the assigned store, so the caller's selection decides.
        If SilaPermissionEvaluator.EvaluateLegacyPermissionFor(subject, "ChangeStore", False).ExecuteAllowed Then scoped = 0
        ' AndAlso binds tighter than OrElse. With assigned store 4, a request for 5 throws, 4
        ' passes, and 0 resolves to 4.
        If selectedStore < 0 OrElse selectedStore > 0 AndAlso scoped > 0 AndAlso selectedStore <> scoped Then Throw New InvalidOperationException("المخزن المطلوب خارج نطاق المستخدم.")
        Dim store = If(scoped > 0, scoped, selectedStore)
        ' A positive store that exists in TblStore is always required. An equality clause is added
        ' only when a specific store was resolved.
        Return " AND " & storeExpression & ">0 AND EXISTS(SELECT 1 FROM dbo.TblStore nativeStockStore WHERE nativeStockStore.StoreID=" & storeExpression & ")" &
        If(store > 0, " AND " & storeExpression & "=" & store.ToString(CultureInfo.InvariantCulture), "")
    End Function

    Friend Shared Function CurrentStockScope(log As SilaAiLogContext, storeExpression As String, Optional selectedStore As Long = 0) As String
        Dim session As SilaTelegramAuthSession = Nothing
        If Not SilaPermissionService.TryGetCurrentSession(session, log) Then Throw New InvalidOperationException("تعذر التحقق من جلسة المخزون.")
        Return StockScope(New SilaAgentToolContext() With {.Session = session, .LogContext = log}, storeExpression, selectedStore)
    End Function

    ''' <summary>
    ''' Opens a fresh connection on every call and reads the branch feature flag through it.
    ''' </summary>
    Friend Shared Function BranchesEnabled(source As String) As Boolean
        Using db As New SqlClient.SqlConnection(source)
            db.Open()
            Return SilaBranchSession.ReadFeatureEnabled(db, Nothing)
        End Using
    End Function

    ''' <summary>
    ''' Without a web session, the legacy TreeCostID is used, and user 0 gets 0. With one, the cost
    ''' is derived from the session's current branch.
    ''' </summary>
    Private Shared Function EffectiveDocumentCost(ctx As SilaAgentToolContext, subject As SilaPermissionSubject) As Long
        Dim sessionId = VelratoAiEngine.TurnWebSession
        If sessionId = Guid.Empty Then Return If(subject.UserNo = 0, 0L, SecurityNumber(subject.LegacyRow, "TreeCostID"))
        ' Pooling is off so the read-only session-context key set below stays on this physical
        ' connection and ends with it.
        Dim b As New SqlClient.SqlConnectionStringBuilder(ctx.ConnectionString) With {.Pooling = False}
        Using db As New SqlClient.SqlConnection(b.ConnectionString)
            db.Open()
            VelratoStoreRepository.Exec(db, Nothing, "EXEC sys.sp_set_session_context @key=N'sila_web_session',@value=@s,@read_only=1", "@s", sessionId.ToString())
            Using tx = db.BeginTransaction(IsolationLevel.Serializable)
                ' Exactly one context row must match both user and session; zero or several rows
                ' throw UnauthorizedAccessException.
                Dim dimensions = VelratoStoreRepository.Table(db, tx, "SELECT d.CurrentBranchID FROM sila_web.v1_ctx() c CROSS APPLY sila_web.v1_core_dimension_context(c.SessionID) d WHERE c.UserNo=@u AND c.SessionID=@s", "@u", subject.UserNo, "@s", sessionId)
                If dimensions.Rows.Count <> 1 Then Throw New UnauthorizedAccessException("جلسة مصدر التقرير غير متاحة.")
                ' The current branch id from that row selects the effective card cost inside the
                ' same serializable transaction.
                Dim cost = SilaFinancialCostScope.EffectiveCardCost(db, tx, subject, Convert.ToInt64(dimensions.Rows(0)(0), CultureInfo.InvariantCulture))
                tx.Commit()
                Return cost
            End Using
        End Using
    End Function

    ''' <summary>
    ''' A missing column always throws, and DBNull means 0 (no restriction).
    ''' </summary>
    Private Shared Function SecurityNumber(row As DataRow, name As String) As Long
        If row Is Nothing OrElse Not row.Table.Columns.Contains(name) Then Throw New InvalidOperationException("تعذر تحديد نطاق صلاحية التقرير.")
        Dim value = row(name)
        If IsDBNull(value) Then Return 0L
        Dim number As Decimal
        ' Accepts only non-negative whole numbers that fit in Int64. For example, "12" and "12.0"
        ' give 12, while "12.5", "-3", booleans and dates throw.
        If value Is Nothing OrElse TypeOf value Is Boolean OrElse TypeOf value Is Date OrElse Not Decimal.TryParse(Convert.ToString(value, CultureInfo.InvariantCulture), NumberStyles.AllowLeadingSign Or NumberStyles.AllowDecimalPoint, CultureInfo.InvariantCulture, number) OrElse number < 0D OrElse number > Int64.MaxValue OrElse Math.Truncate(number) <> number Then Throw New InvalidOperationException("قيمة نطاق صلاحية التقرير غير صالحة.")
        Return CLng(number)
    End Function

    ''' <summary>
    ''' The "1=1" lets a scope string beginning with " AND" attach directly. Null quantities count
    ''' as 0 in each item's sum.
    ''' </summary>
    Friend Shared Function StockByItemSql(scope As String) As String
        Return "SELECT si.ItemID,ISNULL(SUM(ISNULL(si.StoreMelsavel,0)),0) Qty " &
        "FROM dbo.TblStoreItem si WHERE 1=1" & scope & " GROUP BY si.ItemID"
    End Function
End Class
