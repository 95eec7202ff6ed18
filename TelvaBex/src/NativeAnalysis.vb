' Builds read-only financial analyses for the report studio: a per-journal review of entry lines
' within a date range and dimension filters, a profit summary for each cost center, and the
' financial statements period list and package. Each public method enters the actor scope, checks
' report rights and amount visibility, and applies branch and dimension restrictions. Its queries
' then run inside a captured financial read, which is marked complete only after every check
' passes. Authority is checked again after the actor scope closes. The journal review also
' compares the document-privacy level it read before the query with the level read after it.
Imports System.Data.SqlClient
Imports System.Globalization

''' <summary>
''' نطاق قراءة مثبت معًا في لقطة واحدة من الحركة المالية وشجرة الدليل.
''' </summary>
Friend NotInheritable Class SilaNativeJournalAnalysis

    ''' <summary>
    ''' Private constructor; the class is used only through its shared members.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns one row per journal that has matching lines in the period, with summed amounts, line
    ''' counts, note presence and a balance verdict. A zero for account, cost, project, branch or
    ''' currency means no filter on that dimension.
    ''' </summary>
    Friend Shared Function Read(context As VelratoReportStudioContext, fromDate As Date, toDate As Date, account As Long, cost As Long, project As Long, branch As Long, currency As Long, cancellation As Threading.CancellationToken) As DataTable
        ' Year 9999 is rejected because the queries add one day to @to, and DATEADD would overflow
        ' past 9999-12-31.
        If fromDate.Date > toDate.Date OrElse toDate.Year = 9999 OrElse account < 0 OrElse cost < 0 OrElse project < 0 OrElse branch < 0 OrElse currency < 0 Then
            Throw New ArgumentException("فترة أو اختيار غير صالح.")
        End If
        Dim table As DataTable
        Using SilaReportStudioService.EnterActor(context)
            SilaReportStudioService.Demand(context)
            If Not context.ReportAllowed("BarQaidHaraka") OrElse Not VelratoWorkspaceAuthorizationService.CanCurrentUserViewAmounts() Then
                Throw New UnauthorizedAccessException("تقرير حركة القيود غير متاح لهذا المستخدم.")
            End If
            ' A user locked to a cost center may pass zero or their own center; either way the
            ' filter becomes the user's center, so they cannot see other centers or all of them.
            If SilaReportDimensions.UserLockedToCostCenter() Then
                Dim userCost = Convert.ToInt64(context.UserRow("TreeCostID"), CultureInfo.InvariantCulture)
                If cost <> 0 AndAlso cost <> userCost Then Throw New UnauthorizedAccessException("اختر مركز التكلفة المحدد للمستخدم.")
                cost = userCost
            ElseIf cost > 0 AndAlso Not SilaReportDimensions.CostCentersVisible() Then
                Throw New UnauthorizedAccessException("مراكز التكلفة غير متاحة.")
            End If
            If project > 0 AndAlso Not SilaReportDimensions.ProjectsVisible() Then Throw New UnauthorizedAccessException("المشاريع غير متاحة.")
            If currency > 0 AndAlso Not context.CurrencyAccess Then Throw New UnauthorizedAccessException("اختيار العملة غير متاح.")
            ' Zero or negative ids are passed as Nothing so that only dimensions actually chosen
            ' are validated.
            SilaReportStudioDimensionValidation.Demand(context, If(cost <= 0, CType(Nothing, Long?), cost), If(project <= 0, CType(Nothing, Long?), project))

            ' Branch zero means all branches. It is replaced by the work branch for users who may
            ' not see every branch.
            If branch = 0 AndAlso Not context.SeeAllBranches Then branch = context.WorkBranch
            ' Denied scopes raise an access error, while any other unavailable reason raises an
            ' operation error, so callers can tell the two apart.
            Dim scope = SilaFinancialStatementsScopedRead.CaptureScope(context.Source, branch)
            If scope.Denied Then Throw New UnauthorizedAccessException(scope.UnavailableReason)
            If scope.UnavailableReason <> "" Then Throw New InvalidOperationException(scope.UnavailableReason)
            Dim scopeParameters As List(Of SqlParameter) = Nothing
            ' BuildFilter returns the branch predicate text and fills scopeParameters with the
            ' parameters that predicate uses; both must go into every query that embeds the
            ' predicate.
            Dim predicate = scope.BuildFilter("q.BranchID", "@journalBranch", scopeParameters)
            ' Each "@x=0 OR" pair makes a zero value disable that filter inside the same SQL text.
            predicate &= " AND (@account=0 OR q.TreeID=@account) AND (@cost=0 OR q.TreeCostID=@cost) AND (@project=0 OR q.ProjectID=@project) AND (@currency=0 OR q.CurrID=@currency)"

            Dim parameters As New List(Of SqlParameter) From {
                New SqlParameter("@account", SqlDbType.BigInt) With {.Value = account},
                New SqlParameter("@cost", SqlDbType.BigInt) With {.Value = cost},
                New SqlParameter("@project", SqlDbType.BigInt) With {.Value = project},
                New SqlParameter("@currency", SqlDbType.BigInt) With {.Value = currency},
                New SqlParameter("@from", SqlDbType.Date) With {.Value = fromDate.Date},
                New SqlParameter("@to", SqlDbType.Date) With {.Value = toDate.Date}}
            parameters.AddRange(scopeParameters)
            Using reportRead = SilaCapturedFinancialRead.Begin(context)
                cancellation.ThrowIfCancellationRequested()
                ' Returns -1 when document classification is not in force. Otherwise it returns
                ' the session's maximum level, which limits which journal headers are counted or
                ' listed.
                Dim privacyLevel = DemandPrivacySession(context)
                Dim privacyPredicate As String = "" : Dim privacyJoin As String = ""
                If privacyLevel >= 0 Then
                    ' The privacy join clause is added only to the left-joined completeness count
                    ' below, where it drops lines whose header row is absent. The listing query
                    ' already uses an inner join.
                    privacyPredicate = " AND ISNULL(n.DocumentClassification,0)<=@privacyLevel" : privacyJoin = " AND n.QaidID IS NOT NULL"
                    parameters.Add(New SqlParameter("@privacyLevel", SqlDbType.Int) With {.Value = privacyLevel})
                End If
                ' The full parameter list is passed even though only @account is used. The count
                ' must be exactly 1, so a deleted account, an unknown account, or a hidden account
                ' for users without the ShowHideTree right all fail.
                If account > 0 AndAlso Convert.ToInt64(SilaCapturedFinancialRead.Scalar(context.Source, "SELECT COUNT_BIG(*) FROM dbo.TblTree WHERE TreeID=@account AND ISNULL(Del,0)<>1" & If(context.ReportAllowed("ShowHideTree"), "", " AND ISNULL(HideTree,0)=0"), parameters.ToArray(), False), CultureInfo.InvariantCulture) <> 1 Then Throw New InvalidOperationException("الحساب المختار غير موجود.")
                If cost > 0 AndAlso Convert.ToInt64(SilaCapturedFinancialRead.Scalar(context.Source, "SELECT COUNT_BIG(*) FROM dbo.TblTreeCost WHERE TreeCostID=@cost AND ISNULL(Del,0)<>1" & If(context.ReportAllowed("ShowHideTreeCost"), "", " AND ISNULL(HideTreeCost,0)=0"), parameters.ToArray(), False), CultureInfo.InvariantCulture) <> 1 Then Throw New InvalidOperationException("مركز التكلفة المختار غير متاح.")
                If project > 0 AndAlso Convert.ToInt64(SilaCapturedFinancialRead.Scalar(context.Source, "SELECT COUNT_BIG(*) FROM dbo.TblProject WHERE ProjectID=@project AND ISNULL(Del,0)<>1", parameters.ToArray(), False), CultureInfo.InvariantCulture) <> 1 Then Throw New InvalidOperationException("المشروع المختار غير متاح.")

                ' With currency zero the report uses the currency of the first general setting row
                ' by IDNumber. Otherwise it uses the chosen currency, which must exist and not be
                ' deleted.
                Dim currencyTable = SilaCapturedFinancialRead.Table(context.Source, "SELECT CurrID,CurrName FROM dbo.TblCurrency WHERE CurrID=CASE WHEN @currency=0 THEN (SELECT TOP(1) CurrID FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber) ELSE @currency END AND ISNULL(Del,0)<>1", parameters.ToArray(), False)
                If currencyTable.Rows.Count <> 1 Then Throw New InvalidOperationException("عملة التقرير غير متاحة.")

                ' Counts in-scope lines that have no header, an undated or deleted header, a
                ' pending header (a null DocumentWait counts as pending), a missing or
                ' non-positive document type or id, or a type or id that differs from the line's.
                ' Undated headers pass the date clause so they are still caught.
                Dim incompleteDocuments = Convert.ToInt64(SilaCapturedFinancialRead.Scalar(context.Source, "SELECT COUNT_BIG(*) FROM dbo.TblQaid q LEFT JOIN dbo.TblQaidNo n ON n.QaidID=q.QaidID WHERE q.DocumentWait<>1 AND q.Del<>1" & predicate & privacyPredicate & privacyJoin &
                                                                                   " AND (n.DocumentDate IS NULL OR (n.DocumentDate>=@from AND n.DocumentDate<DATEADD(day,1,@to))) AND (n.QaidID IS NULL OR n.DocumentDate IS NULL OR ISNULL(n.Del,0)=1 OR ISNULL(n.DocumentWait,1)=1" &
                                                                                   " OR n.DocumentType IS NULL OR n.DocumentType<=0 OR n.DocumentID IS NULL OR n.DocumentID<=0 OR q.DocumentType IS NULL OR q.DocumentID IS NULL OR q.DocumentType<>n.DocumentType OR q.DocumentID<>n.DocumentID)",
                                                                                   parameters.ToArray(), False), CultureInfo.InvariantCulture)
                ' A single incomplete line anywhere in the filtered scope aborts the whole report
                ' instead of returning partial totals.
                If incompleteDocuments <> 0 Then Throw New InvalidOperationException("توجد حركة قيد غير مكتملة؛ يلزم مراجعتها قبل إصدار التحليل.")

                ' Base currency reads q.ma and q.da; a chosen currency reads q.Currma and
                ' q.Currda. The first column feeds SelectedDebit and the second feeds
                ' SelectedCredit.
                Dim amountColumn = If(currency = 0, "q.ma", "q.Currma")
                Dim debitColumn = If(currency = 0, "q.da", "q.Currda")
                ' The CTE sums only the lines that pass the filters, grouped by journal.
                ' TotalLineCount recounts every non-pending, non-deleted line of that journal
                ' without filters. For example, a 4-line journal filtered by an account that
                ' matches 2 lines gives 2 against 4, so it is treated as partial.
                Dim sql As String = ";WITH selected AS (SELECT q.QaidID,COUNT_BIG(*) SelectedLineCount," &
                    "SUM(" & amountColumn & ") SelectedDebit,SUM(" & debitColumn & ") SelectedCredit," &
                    " SUM(CASE WHEN " & amountColumn & " IS NULL OR " & debitColumn & " IS NULL THEN CONVERT(bigint,1) ELSE CONVERT(bigint,0) END) MissingAmounts" &
                    " FROM dbo.TblQaid q JOIN dbo.TblQaidNo n ON n.QaidID=q.QaidID" &
                    " WHERE q.DocumentWait<>1 AND q.Del<>1 AND n.DocumentDate>=@from AND n.DocumentDate<DATEADD(day,1,@to)" & predicate & privacyPredicate & " GROUP BY q.QaidID)" &
                    " SELECT s.QaidID,n.DocumentNo,n.DocumentDate,ISNULL(n.QaidNote,N'') JournalNote,s.SelectedLineCount,s.SelectedDebit,s.SelectedCredit,s.MissingAmounts," &
                    " (SELECT COUNT_BIG(*) FROM dbo.TblQaid allq WHERE allq.QaidID=s.QaidID AND allq.DocumentWait<>1 AND allq.Del<>1) TotalLineCount" &
                    " FROM selected s JOIN dbo.TblQaidNo n ON n.QaidID=s.QaidID ORDER BY n.DocumentDate,s.QaidID"
                table = SilaCapturedFinancialRead.Table(context.Source, sql, parameters.ToArray(), False)
                table.TableName = "NativeJournalReview"
                table.Columns.Add("CurrencyName", GetType(String)) : table.Columns.Add("CompleteJournal", GetType(Boolean)) : table.Columns.Add("JournalDifference", GetType(Decimal)) : table.Columns.Add("BalanceStatus", GetType(String)) : table.Columns.Add("MissingNote", GetType(Boolean))
                For Each row As DataRow In table.Rows
                    cancellation.ThrowIfCancellationRequested()
                    ' Any line with a null amount, or an entirely null sum, stops the report
                    ' rather than treating missing values as zero.
                    If Convert.ToInt64(row("MissingAmounts"), CultureInfo.InvariantCulture) <> 0 OrElse row.IsNull("SelectedDebit") OrElse row.IsNull("SelectedCredit") Then Throw New InvalidOperationException("إحدى الحركات لا تحتوي قيمة مالية مكتملة.")
                    Dim complete = Convert.ToInt64(row("SelectedLineCount"), CultureInfo.InvariantCulture) = Convert.ToInt64(row("TotalLineCount"), CultureInfo.InvariantCulture)
                    row("CurrencyName") = currencyTable.Rows(0)("CurrName") : row("CompleteJournal") = complete : row("MissingNote") = String.IsNullOrWhiteSpace(Convert.ToString(row("JournalNote"), CultureInfo.InvariantCulture))
                    ' A verdict is given only for whole journals in base currency. A difference of
                    ' 0.0005 counts as balanced, while 0.002 exceeds the 0.001 tolerance and is
                    ' marked unbalanced.
                    If complete AndAlso currency = 0 Then
                        Dim difference = Convert.ToDecimal(row("SelectedDebit"), CultureInfo.InvariantCulture) - Convert.ToDecimal(row("SelectedCredit"), CultureInfo.InvariantCulture)
                        row("JournalDifference") = difference : row("BalanceStatus") = If(Math.Abs(difference) > 0.001D, "غير متوازن", "متوازن ضمن دقة فحص القيود")
                    Else
                        ' Partial journals and chosen-currency rows get a null difference and a
                        ' text explaining why no verdict is given.
                        row("JournalDifference") = DBNull.Value : row("BalanceStatus") = If(currency > 0, "حركة العملة المحددة؛ لا يُحكم منها على توازن القيد الأساسي", "جزء من القيد؛ لا يُحكم منه على توازن القيد كاملًا")
                    End If
                Next
                ' These helper columns were needed only to compute the derived columns, so they
                ' are removed before the table is returned.
                table.Columns.Remove("MissingAmounts") : table.Columns.Remove("TotalLineCount")
                ' The privacy level is read again after the query. If it changed while the report
                ' ran, the result is discarded because it may mix two visibility levels.
                If DemandPrivacySession(context) <> privacyLevel Then Throw New UnauthorizedAccessException("تغير نطاق قراءة المستندات؛ أعد فتح التقرير.")
                ' The read is marked complete only after every validation has passed. An exception
                ' before this point leaves it incomplete.
                reportRead.CompleteRead()
                table.ExtendedProperties("ScopeLabel") = scope.Label
            End Using
        End Using
        ' Authority is checked again after leaving the actor scope, so a right revoked during the
        ' read still fails the call.
        SilaReportStudioService.Demand(context)
        Return table
    End Function

    ''' <summary>
    ''' Returns -1 when classification is off or no privacy session marker is present. Otherwise it
    ''' requires exactly one enabled filter predicate on dbo.TblQaidNo and a live session row for
    ''' the actor, and returns that row's level.
    ''' </summary>
    Friend Shared Function DemandPrivacySession(context As VelratoReportStudioContext) As Integer
        ' The column check runs first and the inner query goes through sp_executesql, so the batch
        ' still compiles on databases without DocumentClassificationEnabled. HOLDLOCK keeps the
        ' setting row stable for the rest of the transaction.
        If Convert.ToInt32(SilaCapturedFinancialRead.Scalar(context.Source, "IF COL_LENGTH(N'dbo.TblProgSetting',N'DocumentClassificationEnabled') IS NULL SELECT 0 ELSE EXEC sys.sp_executesql N'SELECT CASE WHEN EXISTS(SELECT 1 FROM dbo.TblProgSetting WITH(HOLDLOCK) " & "WHERE ISNULL(ProgGroupNo,0)=0 AND DocumentClassificationEnabled=1) AND (LEFT(APP_NAME(),13)=N''SilaPrivacy1|'' OR SESSION_CONTEXT(N''sila_privacy_session'') IS NOT NULL OR SESSION_CONTEXT(N''sila_web_session'') IS NOT NULL) THEN 1 ELSE 0 END'", New SqlParameter(-1) {}, False), CultureInfo.InvariantCulture) = 0 Then Return -1
        ' COUNT(DISTINCT target) must be exactly 1: with no enabled filter predicate on the header
        ' table, classification is on but unenforced, so the read is refused.
        If Convert.ToInt32(SilaCapturedFinancialRead.Scalar(context.Source, "SELECT COUNT(DISTINCT p.target_object_id) FROM sys.security_predicates p JOIN sys.security_policies s ON s.object_id=p.object_id " & "WHERE s.is_enabled=1 AND p.predicate_type=0 AND p.target_object_id=OBJECT_ID(N'dbo.TblQaidNo')", New SqlParameter(-1) {}, False), CultureInfo.InvariantCulture) <> 1 Then Throw New InvalidOperationException("لم يكتمل إعداد حماية المستندات.")
        ' The session id comes from the privacy session context, then the web session context,
        ' then the last 36 characters of the application name. The row must belong to the actor,
        ' be valid and undeleted, and not be expired.
        Dim value = SilaCapturedFinancialRead.Scalar(context.Source, "SELECT CONVERT(int,MaxLevel) FROM dbo.TblDocumentClassificationSession WITH(HOLDLOCK) WHERE SessionID=COALESCE(" & "TRY_CONVERT(uniqueidentifier,SESSION_CONTEXT(N'sila_privacy_session')),TRY_CONVERT(uniqueidentifier,SESSION_CONTEXT(N'sila_web_session')),TRY_CONVERT(uniqueidentifier,RIGHT(APP_NAME(),36))) " & "AND (LEFT(APP_NAME(),LEN(N'SilaPrivacy1|'))=N'SilaPrivacy1|' OR SESSION_CONTEXT(N'sila_privacy_session') IS NOT NULL OR SESSION_CONTEXT(N'sila_web_session') IS NOT NULL) " & "AND UserNo=@actor AND PermissionGeneration<>N'INVALID' AND Del=0 AND ExpiresUtc>SYSUTCDATETIME()",
                                               New SqlParameter() {New SqlParameter("@actor", SqlDbType.BigInt) With {.Value = context.Actor}}, False)
        ' No matching row means the privacy session has ended, which is reported as an access
        ' error.
        If value Is Nothing OrElse value Is DBNull.Value Then Throw New UnauthorizedAccessException("انتهت صلاحية قراءة المستندات؛ أعد فتح التقرير.")
        Return Convert.ToInt32(value, CultureInfo.InvariantCulture)
    End Function
End Class

''' <summary>
''' يحول القوائم المالية إلى قراءة واحدة وإلى جداول لتقارير الذكاء الاصطناعي.
''' </summary>
Friend NotInheritable Class SilaNativeAccountingAnalysis

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns base-currency gross income and net profit for each selected cost center, or for
    ''' every visible center when the selection is empty or Nothing.
    ''' </summary>
    Friend Shared Function CostCenters(context As VelratoReportStudioContext, fromDate As Date, toDate As Date, selectedCenters As IEnumerable(Of Long), project As Long, branch As Long, cancellation As Threading.CancellationToken,
                                        logContext As SilaAiLogContext) As DataTable
        ' Duplicates are removed so that the row-count check below compares distinct ids. For
        ' example, {5,7,5} becomes {5,7}.
        Dim selected = If(selectedCenters, Enumerable.Empty(Of Long)()).Distinct().ToList()
        If selected.Any(Function(id) id <= 0) Then Throw New ArgumentException("اختر مركز تكلفة محددًا.")
        Dim table As New DataTable("NativeCostCenterProfit")
        table.Columns.Add("TreeCostID", GetType(Long)) : table.Columns.Add("TreeCostName", GetType(String)) : table.Columns.Add("CurrencyID", GetType(Long)) : table.Columns.Add("CurrencyName", GetType(String))
        table.Columns.Add("GrossIncome", GetType(Decimal)) : table.Columns.Add("NetProfit", GetType(Decimal)) : table.Columns.Add("ReportScope", GetType(String))
        Using SilaReportStudioService.EnterActor(context)
            SilaReportStudioService.Demand(context)
            If Not context.ReportAllowed("BarFinalReport") OrElse Not VelratoWorkspaceAuthorizationService.CanCurrentUserViewAmounts() Then Throw New UnauthorizedAccessException("هذا التقرير غير متاح لهذا المستخدم.")
            Dim userCostId As Long = 0
            ' A locked user's list becomes their own center even when the selection was empty, so
            ' they never get the all-centers listing.
            If SilaReportDimensions.UserLockedToCostCenter() Then
                userCostId = Convert.ToInt64(context.UserRow("TreeCostID"), CultureInfo.InvariantCulture)
                If selected.Any(Function(id) id <> userCostId) Then Throw New UnauthorizedAccessException("يمكن عرض مركز التكلفة المحدد للمستخدم فقط.")
                selected = New List(Of Long) From {userCostId}
            ElseIf Not SilaReportDimensions.CostCentersVisible() Then
                Throw New InvalidOperationException("مراكز التكلفة غير مفعلة.")
            End If
            Using reportRead = SilaCapturedFinancialRead.Begin(context)
                cancellation.ThrowIfCancellationRequested()
                Dim costParameters As New List(Of SqlParameter)
                Dim costSql = "SELECT TreeCostID,TreeCostName FROM dbo.TblTreeCost WHERE ISNULL(Del,0)<>1"
                If Not context.ReportAllowed("ShowHideTreeCost") Then costSql &= " AND ISNULL(HideTreeCost,0)=0"
                ' Each id gets its own parameter (@cost0, @cost1, …) instead of being concatenated
                ' into the IN list.
                If selected.Count > 0 Then
                    Dim idParameters As New List(Of String)
                    For itemIndex = 0 To selected.Count - 1
                        Dim parameterName = "@cost" & itemIndex.ToString(CultureInfo.InvariantCulture)
                        idParameters.Add(parameterName) : costParameters.Add(New SqlParameter(parameterName, SqlDbType.BigInt) With {.Value = selected(itemIndex)})
                    Next
                    costSql &= " AND TreeCostID IN (" & String.Join(",", idParameters) & ")"
                End If
                costSql &= " ORDER BY TreeCostName,TreeCostID"
                Dim costTable = SilaCapturedFinancialRead.Table(context.Source, costSql, costParameters.ToArray(), False)
                ' Every selected id must return a row. With {5,7} where 7 is hidden or deleted, 1
                ' row against 2 ids raises an error rather than silently dropping a center.
                If selected.Count > 0 AndAlso costTable.Rows.Count <> selected.Count Then Throw New InvalidOperationException("أحد مراكز التكلفة المختارة غير متاح؛ أعد اختياره.")
                ' All centers are reported in the base currency from the first general setting
                ' row, which must resolve to exactly one non-deleted currency.
                Dim currencyTable = SilaCapturedFinancialRead.Table(context.Source, "SELECT p.CurrID,c.CurrName FROM (SELECT TOP(1) CurrID FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber) p " &
                                                                   "JOIN dbo.TblCurrency c ON c.CurrID=p.CurrID WHERE ISNULL(c.Del,0)<>1", New SqlParameter(-1) {}, False)
                If currencyTable.Rows.Count <> 1 Then Throw New InvalidOperationException("عملة الشركة الأساسية غير محددة.")
                Dim currencyId = Convert.ToInt64(currencyTable.Rows(0)("CurrID"), CultureInfo.InvariantCulture), currencyName = Convert.ToString(currencyTable.Rows(0)("CurrName"), CultureInfo.InvariantCulture)
                For Each row As DataRow In costTable.Rows
                    cancellation.ThrowIfCancellationRequested()
                    Dim costId = Convert.ToInt64(row("TreeCostID"), CultureInfo.InvariantCulture)
                    ' Each center is read by a separate profit-and-loss run inside the same
                    ' captured read and log context, one call per row.
                    Dim result = SilaFinalReportService.ReadCapturedWithinRun(context, "final_profit_loss", fromDate, toDate, costId, project, branch, logContext)
                    ' NetProfit is stored as the negated NetIncome of the result, and each row
                    ' keeps that run's scope label.
                    table.Rows.Add(costId, Convert.ToString(row("TreeCostName"), CultureInfo.InvariantCulture), currencyId, currencyName, result.GrossIncome, -result.NetIncome, result.ScopeLabel)
                Next
                reportRead.CompleteRead()
            End Using
        End Using
        SilaReportStudioService.Demand(context)
        Return table
    End Function

End Class

''' <summary>
''' قراءة واحدة للقوائم المالية وحساباتها داخل نطاق فعلي واحد.
''' </summary>
Friend NotInheritable Class SilaNativeFinancialStatementsRead

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Checks current authority, the statements report right, the FinancialSheets module scope and
    ''' amount visibility. Any missing one denies access.
    ''' </summary>
    Private Shared Sub DemandAccess(context As VelratoReportStudioContext)
        SilaReportStudioService.DemandCurrentAuthority(context)
        If Not context.ReportAllowed("BarFinancialStatements") OrElse Not VelratoModuleAccessService.ScopeAvailable("FinancialSheets") OrElse Not VelratoWorkspaceAuthorizationService.CanCurrentUserViewAmounts() Then
            Throw New UnauthorizedAccessException("لا توجد صلاحية أو ترخيص القوائم المالية والمبالغ.")
        End If
    End Sub

    ''' <summary>
    ''' Loads the statements period list read-only inside a captured read, with authority checked
    ''' before and after.
    ''' </summary>
    Friend Shared Function Periods(context As VelratoReportStudioContext) As DataTable
        Dim table As DataTable
        Using SilaReportStudioService.EnterActor(context)
            DemandAccess(context)
            Using reportRead = SilaCapturedFinancialRead.Begin(context)
                table = VelratoFinancialStatementsSchemaService.LoadPeriodsReadOnly(context.Source)
                reportRead.CompleteRead()
            End Using
        End Using
        SilaReportStudioService.DemandCurrentAuthority(context)
        Return table
    End Function

    ''' <summary>
    ''' Returns the statement request for the period together with a completed scoped draft read.
    ''' Branch zero means all branches, or the work branch for restricted users.
    ''' </summary>
    Friend Shared Function Package(context As VelratoReportStudioContext, periodID As Long, Optional selectedBranch As Long = 0) As Tuple(Of SilaFinancialStatementRequest, SilaFinancialScopedReadResult)
        If periodID <= 0 OrElse selectedBranch < 0 Then Throw New ArgumentException("الفترة أو الفرع غير صالح.")
        Dim request As SilaFinancialStatementRequest
        Dim result As SilaFinancialScopedReadResult
        Using SilaReportStudioService.EnterActor(context)
            DemandAccess(context)
            Dim costReader = context
            Dim ignoredCost As Long? = Nothing
            ' A value resolved from an empty cost means the user is restricted to a cost center.
            ' Such users are refused because these statements cover the whole company.
            ignoredCost = SilaReportStudioDimensionValidation.ResolveCost(costReader, ignoredCost)
            If ignoredCost.HasValue Then Throw New InvalidOperationException("القوائم الأصلية لا تدعم قائمة مكتملة لمركز تكلفة منفرد؛ لا يمكن إظهار أرقام الشركة كأنها مركز المستخدم.")
            If selectedBranch = 0 AndAlso Not context.SeeAllBranches Then selectedBranch = context.WorkBranch
            Dim scope = SilaFinancialStatementsScopedRead.CaptureScope(context.Source, selectedBranch)
            If scope.Denied Then Throw New UnauthorizedAccessException(scope.UnavailableReason)
            If scope.UnavailableReason <> "" Then Throw New InvalidOperationException(scope.UnavailableReason)
            Using reportRead = SilaCapturedFinancialRead.Begin(context)
                request = SilaFinancialStatementsService.GetRequestForPeriod(periodID, context.Source)
                If request Is Nothing Then Throw New ArgumentException("الفترة المالية غير موجودة أو محذوفة.")
                ' الحوار يفتح مباشرة على قاعدة الجلسة الأصلية المقيدة بالفترة، وليس على معرفها الافتراضي من الإعدادات العامة.
                request.ConnectionString = context.Source
                ' Both connection strings point to the session source, so the mapping and the
                ' figures come from the same database.
                request.MappingConnectionString = context.Source
                ' The draft is read read-only within the captured branch scope, with the last two
                ' arguments passed as 0 and False.
                result = SilaFinancialStatementsScopedRead.ReadDraftReadOnly(request, scope, 0L, False)
                ' The package is accepted only when the read returned a result in the Complete
                ' state that holds a package. Otherwise the result's own message is raised, or a
                ' fixed one when there is no result.
                If result Is Nothing OrElse result.State <> SilaFinancialReadState.Complete OrElse result.Package Is Nothing Then Throw New InvalidOperationException(If(result Is Nothing, "لم تكتمل قراءة القوائم المالية.", result.Message))
                reportRead.CompleteRead()
            End Using
        End Using
        SilaReportStudioService.DemandCurrentAuthority(context)
        Return Tuple.Create(request, result)
    End Function

End Class
