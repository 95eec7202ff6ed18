' Lists the leaf accounts beneath a parent account that have no posted journal movement inside a
' date range, optionally narrowed by cost centre, project, currency and branch scope. Read checks
' the arguments and the caller's permissions, then builds one shared SQL parameter list and a
' branch filter that every query reuses. The queries run inside a captured financial read. Before
' listing anything, Read refuses to answer if classified documents or incomplete journal rows
' could hide movement. It re-checks the privacy session and the permissions after the read before
' returning the table.
Imports System.Data.SqlClient
Imports System.Threading

Friend NotInheritable Class SilaNativeInactiveAccounts
    Private Sub New()
    End Sub

    Friend Shared Function Read(context As VelratoReportStudioContext, parent As Long, fromDate As Date,
                                toDate As Date, cost As Long?, project As Long, branch As Long,
                                currency As Long, cancellation As CancellationToken) As DataTable
        ' A year of 9999 is rejected so that DATEADD(day,1,@to) in the queries stays within SQL
        ' Server's date range; a null cost passes, because If(cost, 0) treats it as 0.
        If parent <= 0 OrElse fromDate.Date > toDate.Date OrElse toDate.Year = 9999 _
           OrElse If(cost, 0) < 0 OrElse project < 0 OrElse branch < 0 OrElse currency < 0 Then Throw New ArgumentException("حدد الحساب الأب وفترة صحيحة.")

        Dim result As DataTable
        Using SilaReportStudioService.EnterActor(context)
            SilaReportStudioService.Demand(context)
            If Not context.ReportAllowed("BarTreeMelsavel") OrElse Not VelratoWorkspaceAuthorizationService.CanCurrentUserViewAmounts() Then
                Throw New UnauthorizedAccessException("تقرير الحسابات غير متاح لهذا المستخدم.")
            End If
            ' From here, cost holds whatever ResolveCost returns, and every later check and the
            ' @cost parameter use that value.
            cost = SilaReportStudioDimensionValidation.ResolveCost(context, cost)
            If project > 0 AndAlso Not SilaReportDimensions.ProjectsVisible() Then
                Throw New UnauthorizedAccessException("المشاريع غير متاحة.")
            End If
            If currency > 0 AndAlso Not context.CurrencyAccess Then Throw New UnauthorizedAccessException("اختيار العملة غير متاح.")
            SilaReportStudioDimensionValidation.Demand(context, cost, If(project > 0, project, CType(Nothing, Long?)))
            ' A branch of 0 means all branches only for users who may see all branches; other
            ' users are narrowed to their work branch before the scope is captured.
            If branch = 0 AndAlso Not context.SeeAllBranches Then branch = context.WorkBranch
            Dim scope = SilaFinancialStatementsScopedRead.CaptureScope(context.Source, branch)
            If scope.Denied Then Throw New UnauthorizedAccessException(scope.UnavailableReason)
            If scope.UnavailableReason <> "" Then Throw New InvalidOperationException(scope.UnavailableReason)
            Dim branchParameters As List(Of SqlParameter) = Nothing
            ' BuildFilter fills branchParameters with the parameters its fragment references, and
            ' these are appended to the shared list below.
            Dim branchFilter = scope.BuildFilter("q.BranchID", "@inactiveBranch", branchParameters)
            ' A value of 0 turns each dimension test off. For example, a null cost becomes
            ' @cost=0, so q.TreeCostID is not filtered.
            branchFilter &= " AND (@cost=0 OR q.TreeCostID=@cost) AND (@project=0 OR q.ProjectID=@project) AND (@currency=0 OR q.CurrID=@currency)"
            Dim parameters As New List(Of SqlParameter) From {
                New SqlParameter("@parent", SqlDbType.BigInt) With {.Value = parent},
                New SqlParameter("@cost", SqlDbType.BigInt) With {.Value = If(cost, 0)},
                New SqlParameter("@project", SqlDbType.BigInt) With {.Value = project},
                New SqlParameter("@currency", SqlDbType.BigInt) With {.Value = currency},
                New SqlParameter("@from", SqlDbType.Date) With {.Value = fromDate.Date},
                New SqlParameter("@to", SqlDbType.Date) With {.Value = toDate.Date}}
            parameters.AddRange(branchParameters)
            ' Users without the ShowHideTree permission get hidden accounts removed from the
            ' parent lookup and from the final rows, but the descendant walk still passes through
            ' them.
            Dim hiddenFilter = If(context.ReportAllowed("ShowHideTree"), "", " AND ISNULL(t.HideTree,0)=0")
            Using capturedRead = SilaCapturedFinancialRead.Begin(context)
                cancellation.ThrowIfCancellationRequested()
                Dim privacySession = SilaNativeJournalAnalysis.DemandPrivacySession(context)
                ' A negative session skips the classification check. Otherwise, a classified
                ' maximum level above the session level, or an unknown one, means some documents
                ' are unreadable, so the absence of movement cannot be proven.
                If privacySession >= 0 Then
                    Dim maxLevel = SilaCapturedFinancialRead.Scalar(context.Source, "SELECT dbo.fnSilaClassifiedMaxLevel()", New SqlParameter() {}, False)
                    If maxLevel Is Nothing OrElse maxLevel Is DBNull.Value OrElse
                       Convert.ToInt32(maxLevel, Globalization.CultureInfo.InvariantCulture) > privacySession Then
                        Throw New InvalidOperationException("لا يمكن إثبات غياب الحركة مع وجود مستندات غير متاحة للعرض.")
                    End If
                End If
                Dim parentTable = SilaCapturedFinancialRead.Table(context.Source, "SELECT t.TreeNum,t.TreeName FROM dbo.TblTree t WHERE t.TreeID=@parent AND ISNULL(t.Del,0)<>1" & hiddenFilter, parameters.ToArray(), False)
                ' The parent must resolve to exactly one live, visible row, and that row later
                ' supplies the ParentName property.
                If parentTable.Rows.Count <> 1 Then Throw New InvalidOperationException("الحساب الأب غير متاح.")
                If cost.HasValue AndAlso Convert.ToInt64(SilaCapturedFinancialRead.Scalar(context.Source, "SELECT COUNT_BIG(*) FROM dbo.TblTreeCost WHERE TreeCostID=@cost AND ISNULL(Del,0)<>1", parameters.ToArray(), False), Globalization.CultureInfo.InvariantCulture) <> 1 Then Throw New InvalidOperationException("مركز التكلفة غير موجود.")
                If project > 0 AndAlso Convert.ToInt64(SilaCapturedFinancialRead.Scalar(context.Source, "SELECT COUNT_BIG(*) FROM dbo.TblProject WHERE ProjectID=@project AND ISNULL(Del,0)<>1", parameters.ToArray(), False), Globalization.CultureInfo.InvariantCulture) <> 1 Then Throw New InvalidOperationException("المشروع غير موجود.")
                ' This label is kept when no currency is chosen; otherwise it is replaced by the
                ' stored currency name.
                Dim currencyName = "جميع العملات"
                If currency > 0 Then
                    Dim currencyTable = SilaCapturedFinancialRead.Table(context.Source, "SELECT CurrName FROM dbo.TblCurrency WHERE CurrID=@currency AND ISNULL(Del,0)<>1", parameters.ToArray(), False)
                    If currencyTable.Rows.Count <> 1 Then Throw New InvalidOperationException("العملة غير موجودة.")
                    currencyName = Convert.ToString(currencyTable.Rows(0)(0), Globalization.CultureInfo.InvariantCulture)
                End If
                ' Counts journal rows on leaf accounts up to the end date that are neither pending
                ' nor deleted but whose header is missing, deleted, pending, or has a null,
                ' non-positive or mismatched document type or id. The leaves are non-deleted
                ' descendants of @parent that have no non-deleted children, and MAXRECURSION 100
                ' makes a hierarchy deeper than 100 levels fail instead of recursing further.
                Dim activeLeaves = Convert.ToInt64(SilaCapturedFinancialRead.Scalar(context.Source,
                    ";WITH descendants AS (SELECT TreeID,TreeParentID FROM dbo.TblTree WHERE TreeParentID=@parent AND ISNULL(Del,0)<>1 UNION ALL SELECT t.TreeID,t.TreeParentID FROM dbo.TblTree t JOIN descendants d ON t.TreeParentID=d.TreeID WHERE ISNULL(t.Del,0)<>1), leaves AS (SELECT DISTINCT d.TreeID FROM descendants d WHERE NOT EXISTS(SELECT 1 FROM dbo.TblTree ch WHERE ch.TreeParentID=d.TreeID AND ISNULL(ch.Del,0)<>1)) SELECT COUNT_BIG(*) FROM dbo.TblQaid q JOIN leaves l ON l.TreeID=q.TreeID LEFT JOIN dbo.TblQaidNo n ON n.QaidID=q.QaidID WHERE ISNULL(q.DocumentWait,0)<>1 AND ISNULL(q.Del,0)<>1" & branchFilter &
                    " AND (n.DocumentDate IS NULL OR n.DocumentDate<DATEADD(day,1,@to)) AND (q.DocumentWait IS NULL OR q.Del IS NULL OR n.QaidID IS NULL OR n.DocumentDate IS NULL OR ISNULL(n.Del,0)=1 OR ISNULL(n.DocumentWait,1)=1 OR n.DocumentType IS NULL OR n.DocumentType<=0 OR n.DocumentID IS NULL OR n.DocumentID<=0 OR q.DocumentType IS NULL OR q.DocumentID IS NULL OR q.DocumentType<>n.DocumentType OR q.DocumentID<>n.DocumentID) OPTION(MAXRECURSION 100)",
                    parameters.ToArray(), False), Globalization.CultureInfo.InvariantCulture)
                ' Any such row could be movement that the main query's join would not count, so
                ' the report stops rather than list a possibly active account as inactive.
                If activeLeaves <> 0 Then
                    Throw New InvalidOperationException("توجد حركة غير مكتملة؛ لا يمكن تصنيف الحسابات كحسابات بلا حركة.")
                End If
                ' The OUTER APPLY splits each leaf's movements at @from: the latest earlier date
                ' becomes LastMovementBeforePeriod, and movements from @from through the end of
                ' @to are counted. A leaf with no movements yields NULL, which ISNULL turns into
                ' 0, so it is kept. The output column PeriodMovementCount is the constant 0,
                ' because only zero-count leaves are returned.
                Dim sql = ";WITH descendants AS (SELECT TreeID,TreeParentID FROM dbo.TblTree WHERE TreeParentID=@parent AND ISNULL(Del,0)<>1 UNION ALL SELECT t.TreeID,t.TreeParentID FROM dbo.TblTree t JOIN descendants d ON t.TreeParentID=d.TreeID WHERE ISNULL(t.Del,0)<>1), leaves AS (SELECT DISTINCT d.TreeID FROM descendants d WHERE NOT EXISTS(SELECT 1 FROM dbo.TblTree ch WHERE ch.TreeParentID=d.TreeID AND ISNULL(ch.Del,0)<>1)) SELECT t.TreeID,t.TreeNum,t.TreeName,ISNULL(p.TreeName,N'') ParentName,activity.LastMovementBeforePeriod,CONVERT(bigint,0) PeriodMovementCount FROM leaves l JOIN dbo.TblTree t ON t.TreeID=l.TreeID LEFT JOIN dbo.TblTree p ON p.TreeID=t.TreeParentID OUTER APPLY (SELECT MAX(CASE WHEN n.DocumentDate<@from THEN n.DocumentDate END) LastMovementBeforePeriod, SUM(CASE WHEN n.DocumentDate>=@from THEN CONVERT(bigint,1) ELSE CONVERT(bigint,0) END) PeriodMovementCount FROM dbo.TblQaid q JOIN dbo.TblQaidNo n ON n.QaidID=q.QaidID WHERE q.TreeID=t.TreeID AND q.DocumentWait<>1 AND q.Del<>1 AND n.DocumentDate<DATEADD(day,1,@to)" & branchFilter & ") activity WHERE ISNULL(t.Del,0)<>1" & hiddenFilter & " AND ISNULL(activity.PeriodMovementCount,0)=0 ORDER BY t.TreeNum,t.TreeName,t.TreeID OPTION(MAXRECURSION 100)"
                result = SilaCapturedFinancialRead.Table(context.Source, sql, parameters.ToArray(), False)
                result.TableName = "NativeInactiveAccounts"
                ' The scope label, currency name and parent name travel with the table as extended
                ' properties for the consumer.
                result.ExtendedProperties("ScopeLabel") = scope.Label
                result.ExtendedProperties("CurrencyName") = currencyName
                result.ExtendedProperties("ParentName") = Convert.ToString(parentTable.Rows(0)("TreeNum"), Globalization.CultureInfo.InvariantCulture) & " - " & Convert.ToString(parentTable.Rows(0)("TreeName"), Globalization.CultureInfo.InvariantCulture)
                cancellation.ThrowIfCancellationRequested()
                ' If the privacy session changed during the read, the rows may reflect a different
                ' document visibility than the one checked above, so the result is discarded.
                If SilaNativeJournalAnalysis.DemandPrivacySession(context) <> privacySession Then Throw New UnauthorizedAccessException("تغير نطاق قراءة المستندات؛ أعد فتح التقرير.")
                ' CompleteRead is reached only after every check has passed.
                capturedRead.CompleteRead()
            End Using
        End Using
        ' Permissions are demanded again after the actor and read scopes are disposed, so a right
        ' revoked during the read stops the result from being returned.
        SilaReportStudioService.Demand(context)
        Return result
    End Function

End Class
