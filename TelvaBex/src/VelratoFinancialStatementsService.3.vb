' Produces the equity movement and cash flow sections of a financial statement package from
' journal lines. BuildEquityPeriod starts from opening equity per component, adds classified
' in-period movements plus the given profit and OCI, then reconciles the result against an
' expected closing. LoadTaggedTransferValues collects the profit and OCI transfer lines that
' BuildEquityPeriod skips, split into current and comparative periods by document date.
' BuildCashFlows calls BuildCash once per period, merges both line sets by line code, and records
' diagnostics when a build cannot print or its closing cash disagrees with the position statement.
Imports System.Data
Imports System.Data.SqlClient

Partial Public NotInheritable Class SilaFinancialStatementsService
    ''' <summary>
    ''' Opening balances are negated when added, so the sign flips from the figures' convention to
    ''' the equity one, for example an opening of -800 becomes 800. Movements use the da column
    ''' minus the ma column.
    ''' </summary>
    Private Shared Function BuildEquityPeriod(connectionString As String, fromDate As Date, toDate As Date, comparative As Boolean, accounts As Dictionary(Of Long, AccountInfo), mappings As Dictionary(Of Long, MapInfo), resolvedCache As Dictionary(Of Long, ResolvedMap), figures As Dictionary(Of Long, AccountFigures), profit As Decimal, oci As Decimal, expectedClosing As EquityValues, scope As SilaFinancialBranchReadScope, priorUnclosedProfit As Decimal) As EquityPeriodResult
        Dim result As New EquityPeriodResult()
        ' Prior unclosed profit counts only as opening retained equity, and it reaches the closing
        ' through the sum below.
        result.Opening.Retained += priorUnclosedProfit
        Dim equityTreeIDs As New List(Of Long)
        For Each item In figures
            Dim resolved = ResolveMap(item.Key, accounts, mappings, resolvedCache)
            ' Accounts that resolve to no equity component are left out of both the opening and
            ' the movement query.
            If resolved.EquityComponentCode <> "" Then
                equityTreeIDs.Add(item.Key)
                Dim openingAmount = If(comparative, item.Value.ComparativeOpening, item.Value.Opening)
                result.Opening.Add(resolved.EquityComponentCode, -openingAmount)
            End If
        Next

        ' With no equity accounts the query is skipped, which also avoids building an empty IN ()
        ' list.
        If equityTreeIDs.Count > 0 Then
            ' The movement map table is optional; without it MovementCode comes back empty and
            ' every line is classified by DefaultEquityMovement.
            Dim movementJoin = If(TableExists(connectionString, "TblFinancialStatementEquityMovementMap"), "LEFT JOIN dbo.TblFinancialStatementEquityMovementMap m ON q.IDNumber=m.JournalLineID AND ISNULL(m.Del,0)<>1 ", "")
            Dim movementCode = If(movementJoin = "", "CAST(N'' AS nvarchar(50)) MovementCode ", "ISNULL(m.MovementCode,N'') MovementCode ")
            Dim movementParameters As List(Of SqlParameter) = Nothing
            ' The returned filter text is appended to the WHERE clause, and its parameters, if
            ' any, are merged with the date parameters below.
            Dim movementBranchFilter = BuildBranchFilterText(scope, "q.BranchID", "@fsEquity", movementParameters)
            ' Journals flagged IsQaidFirst or IsQaidLast are excluded because the opening already
            ' comes from the figures, so only in-period movements are read here.
            Dim sql = "SELECT q.IDNumber,q.QaidID,q.TreeID,ISNULL(q.ma,0) ma,ISNULL(q.da,0) da," & movementCode &
                      "FROM dbo.TblQaid q INNER JOIN dbo.TblQaidNo n ON q.QaidID=n.QaidID " & movementJoin &
                      "WHERE q.TreeID IN (" & NumericList(equityTreeIDs) & ") AND n.DocumentDate BETWEEN @FromDate AND @ToDate AND ISNULL(n.IsQaidFirst,0)<>1 AND ISNULL(n.IsQaidLast,0)<>1 " & ActiveJournalFilter("q", "n") & movementBranchFilter
            Dim rows = ExecuteAccountingTable(connectionString, sql, CombineParameters({
                New SqlParameter("@FromDate", SqlDbType.Date) With {.Value = fromDate.Date},
                New SqlParameter("@ToDate", SqlDbType.Date) With {.Value = toDate.Date}
            }, movementParameters))
            For Each row As DataRow In rows.Rows
                Dim resolved = ResolveMap(SafeLong(row("TreeID")), accounts, mappings, resolvedCache)
                ' For example da 0 and ma 500 give -500.
                Dim amount = SafeDecimal(row("da")) - SafeDecimal(row("ma"))
                Dim movement = SafeText(row("MovementCode")).ToUpperInvariant()
                ' Transfer lines are skipped because profit and OCI enter through the profit and
                ' oci arguments, and counting them here as well would double them.
                If movement = "PROFIT_TRANSFER" OrElse movement = "OCI_TRANSFER" Then Continue For
                ' Untagged lines get a movement chosen from their component and the sign of the
                ' amount.
                If movement = "" Then movement = DefaultEquityMovement(resolved.EquityComponentCode, amount)
                ' Any code other than the ones listed falls into OtherMovements.
                If movement = "CONTRIBUTION" Then
                    result.Contributions.Add(resolved.EquityComponentCode, amount)
                ElseIf movement = "DISTRIBUTION" OrElse movement = "WITHDRAWAL" OrElse movement = "CAPITAL_REDUCTION" Then
                    result.Distributions.Add(resolved.EquityComponentCode, amount)
                ElseIf movement = "INTERNAL_TRANSFER" Then
                    result.Transfers.Add(resolved.EquityComponentCode, amount)
                Else
                    result.OtherMovements.Add(resolved.EquityComponentCode, amount)
                End If
            Next
        End If

        result.Profit.Retained = profit
        result.Oci.Other = oci
        ' This computed closing is used only to measure the reconciliation, since it is replaced
        ' on the next line but one.
        result.Closing = AddEquityValues({result.Opening, result.Contributions, result.Distributions, result.Transfers, result.OtherMovements, result.Profit, result.Oci})
        ' For example, an expected retained of 1000 and a computed 950 give a retained
        ' reconciliation of 50.
        result.Reconciliation = SubtractEquityValues(expectedClosing, result.Closing)
        ' The reported closing always equals the expected closing, so the rows add up to it only
        ' once the reconciliation row is counted.
        result.Closing = expectedClosing
        Return result
    End Function

    Private Shared Function LoadTaggedTransferValues(connectionString As String, request As SilaFinancialStatementRequest, accounts As Dictionary(Of Long, AccountInfo), mappings As Dictionary(Of Long, MapInfo), resolvedCache As Dictionary(Of Long, ResolvedMap), scope As SilaFinancialBranchReadScope) As Dictionary(Of String, EquityValues)
        ' Both keys exist even when nothing is found, so callers can index CURRENT and COMPARATIVE
        ' without checking first.
        Dim result = New Dictionary(Of String, EquityValues)(StringComparer.OrdinalIgnoreCase) From {{"CURRENT", New EquityValues()}, {"COMPARATIVE", New EquityValues()}}
        If Not TableExists(connectionString, "TblFinancialStatementEquityMovementMap") Then Return result

        Dim transferParameters As List(Of SqlParameter) = Nothing
        Dim transferBranchFilter = BuildBranchFilterText(scope, "q.BranchID", "@fsTransfers", transferParameters)
        ' The SQL has no date filter; each row's period is decided in code below.
        Dim sql = "SELECT q.TreeID,ISNULL(q.ma,0) ma,ISNULL(q.da,0) da,n.DocumentDate,m.MovementCode " &
                  "FROM dbo.TblFinancialStatementEquityMovementMap m " &
                  "INNER JOIN dbo.TblQaid q ON m.JournalLineID=q.IDNumber " &
                  "INNER JOIN dbo.TblQaidNo n ON q.QaidID=n.QaidID " &
                  "WHERE ISNULL(m.Del,0)<>1 AND m.MovementCode IN ('PROFIT_TRANSFER','OCI_TRANSFER') " & ActiveJournalFilter("q", "n") & transferBranchFilter
        ' Parameters are passed only when the branch filter produced some.
        Dim rows = ExecuteAccountingTable(connectionString, sql, If(transferParameters Is Nothing, Nothing, transferParameters.ToArray()))
        For Each row As DataRow In rows.Rows
            Dim resolved = ResolveMap(SafeLong(row("TreeID")), accounts, mappings, resolvedCache)
            If resolved.EquityComponentCode = "" Then Continue For
            Dim amount = SafeDecimal(row("da")) - SafeDecimal(row("ma"))
            Dim period As String = Nothing
            Dim documentDate = SafeDate(row("DocumentDate"))
            ' The current range is tested first, so a date lying in both ranges counts only as
            ' CURRENT, and a comparative range needs both of its dates set.
            If documentDate >= request.FromDate.Date AndAlso documentDate <= request.ToDate.Date Then
                period = "CURRENT"
            ElseIf request.ComparativeFromDate.HasValue AndAlso request.ComparativeToDate.HasValue AndAlso documentDate >= request.ComparativeFromDate.Value.Date AndAlso documentDate <= request.ComparativeToDate.Value.Date Then
                period = "COMPARATIVE"
            End If
            If period Is Nothing Then Continue For
            ' PROFIT_TRANSFER goes to Retained and every other row, which the query limits to
            ' OCI_TRANSFER, goes to Other.
            If SafeText(row("MovementCode")).Equals("PROFIT_TRANSFER", StringComparison.OrdinalIgnoreCase) Then
                result(period).Retained += amount
            Else
                result(period).Other += amount
            End If
        Next
        Return result
    End Function

    Private Shared Sub BuildCashFlows(result As SilaFinancialStatementPackageResult, request As SilaFinancialStatementRequest, sourceConnection As String, mappingConnection As String, position As PositionTotals, allowSchemaSetup As Boolean, scope As SilaFinancialBranchReadScope)
        Dim cash = BuildCash(sourceConnection, mappingConnection, request.FromDate, request.ToDate, allowSchemaSetup, scope)
        ' The default build has CanPrint True and no lines, so when there is no comparative period
        ' it yields zero amounts and no error.
        Dim comparativeCash As New CashBuild() With {.CanPrint = True}
        If request.ComparativeFromDate.HasValue AndAlso request.ComparativeToDate.HasValue Then
            comparativeCash = BuildCash(sourceConnection, mappingConnection, request.ComparativeFromDate.Value, request.ComparativeToDate.Value, allowSchemaSetup, scope)
        End If

        ' Amounts are summed per line code, so several rows sharing a code collapse into one
        ' statement line.
        Dim currentByLine = cash.Lines.AsEnumerable().GroupBy(Function(row) SafeText(row("LineCode"))).ToDictionary(Function(group) group.Key, Function(group) group.Sum(Function(row) SafeDecimal(row("CurrentAmount"))), StringComparer.OrdinalIgnoreCase)
        ' The comparative build stores its amounts in its own CurrentAmount column, which is why
        ' that column is read here too.
        Dim comparativeByLine = comparativeCash.Lines.AsEnumerable().GroupBy(Function(row) SafeText(row("LineCode"))).ToDictionary(Function(group) group.Key, Function(group) group.Sum(Function(row) SafeDecimal(row("CurrentAmount"))), StringComparer.OrdinalIgnoreCase)
        Dim statementLines = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Dim statementRowKinds = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Dim statementOrder = New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
        Dim statementKeys = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        ' The current build is read first, so its label, row kind, sort order and line key (the
        ' details are found by it) win. Lines found only in the comparative build still appear.
        For Each table In {cash.Lines, comparativeCash.Lines}
            For Each row As DataRow In table.Rows
                Dim lineCode = SafeText(row("LineCode"))
                If Not statementLines.ContainsKey(lineCode) Then statementLines(lineCode) = SafeText(row("StatementLine"))
                If Not statementRowKinds.ContainsKey(lineCode) Then statementRowKinds(lineCode) = SafeText(row("RowKind"))
                If Not statementOrder.ContainsKey(lineCode) Then statementOrder(lineCode) = SafeInteger(row("SortOrder"))
                If Not statementKeys.ContainsKey(lineCode) Then statementKeys(lineCode) = SafeText(row("LineKey"))
            Next
        Next
        ' Lines are emitted in the sort order of whichever build first supplied the code, and a
        ' line missing from one build shows zero for that side.
        For Each lineCode In statementLines.Keys.OrderBy(Function(code) statementOrder(code))
            ' Both amounts are scaled by the request's display scale, and an empty line key falls
            ' back to the line code.
            result.CashFlows.Rows.Add(If(statementRowKinds.ContainsKey(lineCode), statementRowKinds(lineCode), "Detail"), lineCode, statementLines(lineCode), "", Scale(If(currentByLine.ContainsKey(lineCode), currentByLine(lineCode), Decimal.Zero), request.DisplayScale), Scale(If(comparativeByLine.ContainsKey(lineCode), comparativeByLine(lineCode), Decimal.Zero), request.DisplayScale), If(statementOrder.ContainsKey(lineCode), statementOrder(lineCode), 9999), If(statementKeys(lineCode) <> "", statementKeys(lineCode), lineCode), 0)
        Next
        ' The Arabic default message is used only when the build returned a blank message.
        If Not cash.CanPrint Then AddDiagnostic(result, "Error", "CASH_FLOW", "CASHFLOW", If(String.IsNullOrWhiteSpace(cash.Message), "قائمة التدفقات النقدية غير مكتملة أو غير مطابقة.", cash.Message), 0L, "", Decimal.Zero, 0L, 0L)
        ' Only ComparativeToDate is tested here; if no comparative build ran, the default CanPrint
        ' True keeps this from firing.
        If request.ComparativeToDate.HasValue AndAlso Not comparativeCash.CanPrint Then AddDiagnostic(result, "Error", "COMPARATIVE_CASH_FLOW", "CASHFLOW", If(String.IsNullOrWhiteSpace(comparativeCash.Message), "قائمة التدفقات النقدية المقارنة غير مكتملة أو غير مطابقة.", comparativeCash.Message), 0L, "", Decimal.Zero, 0L, 0L)

        ' For example, a position cash of 1000.00 against a closing cash of 999.99 gives 0.01,
        ' which is above the 0.0005 tolerance and is logged as the difference.
        Dim difference = RoundMoney(position.CurrentByCode("CASH_EQUIVALENTS") - cash.ClosingCash)
        If Math.Abs(difference) > 0.0005D Then AddDiagnostic(result, "Error", "CASH_POSITION_RECONCILIATION", "CASHFLOW", "رصيد النقد في التدفقات لا يطابق بند النقد في المركز المالي.", 0L, "", difference, 0L, 0L)
        If request.ComparativeToDate.HasValue Then
            Dim comparativeDifference = RoundMoney(position.ComparativeByCode("CASH_EQUIVALENTS") - comparativeCash.ClosingCash)
            If Math.Abs(comparativeDifference) > 0.0005D Then AddDiagnostic(result, "Error", "COMPARATIVE_CASH_POSITION_RECONCILIATION", "CASHFLOW", "رصيد النقد المقارن لا يطابق المركز المالي المقارن.", 0L, "", comparativeDifference, 0L, 0L)
        End If
    End Sub

    Private Shared Function BuildCash(sourceConnection As String, mappingConnection As String, fromDate As Date, toDate As Date, allowSchemaSetup As Boolean, scope As SilaFinancialBranchReadScope) As CashBuild
        ' Only when both connections point at the same database can VelratoCashFlowService build
        ' the statement, and only that path supports a branch scope.
        If SameDatabase(sourceConnection, mappingConnection) Then
            Dim external As VelratoCashFlowBuildResult
            ' A branch scope is passed only through the scoped overload.
            If scope IsNot Nothing AndAlso scope.IsBranchScoped Then
                external = VelratoCashFlowService.Build(fromDate, toDate, sourceConnection, scope)
            ElseIf allowSchemaSetup Then
                ' If the check against the current connection throws, the source is treated as a
                ' different database.
                Dim isCurrentDatabase As Boolean = False
                Try
                    isCurrentDatabase = SameDatabase(sourceConnection, CurrentConnectionString())
                Catch
                    isCurrentDatabase = False
                End Try
                ' When the source is the current database, the parameterless overload is used.
                If isCurrentDatabase Then
                    external = VelratoCashFlowService.Build(fromDate, toDate)
                Else
                    external = VelratoCashFlowService.Build(fromDate, toDate, sourceConnection)
                End If
            Else
                external = VelratoCashFlowService.Build(fromDate, toDate, sourceConnection)
            End If
            Dim externalResult As New CashBuild() With {.OpeningCash = external.OpeningCash, .ClosingCash = external.ClosingCash, .CanPrint = external.CanPrint, .Message = external.ValidationMessage}
            For Each row As DataRow In external.Lines.Rows
                ' A negative activity code marks a summary row; each of the fixed captions below
                ' maps to a stable code, and each has two accepted wordings.
                Dim kind = SafeInteger(row("ActivityCode"))
                Dim statementLine = SafeText(row("CashFlowStatement"))
                Dim lineCode As String
                If kind < 0 Then
                    Select Case statementLine
                        Case "صافي الزيادة (النقص) في النقد وما في حكمه", "صافي التغير في النقدية"
                            lineCode = "CASH_CHANGE"
                        Case "رصيد النقد وما في حكمه أول الفترة", "النقدية أول الفترة"
                            lineCode = "CASH_OPENING"
                        Case "رصيد النقد وما في حكمه آخر الفترة", "النقدية آخر الفترة"
                            lineCode = "CASH_CLOSING"
                        Case "فرق مطابقة قائمة التدفقات"
                            lineCode = "CASH_RECONCILIATION"
                        Case Else
                            ' Unrecognised summary captions are keyed by their sort order, for
                            ' example SUMMARY_40.
                            lineCode = "SUMMARY_" & SafeInteger(row("SortOrder")).ToString()
                    End Select
                Else
                    ' Activity rows are keyed by activity and caption, for example kind 2 with
                    ' caption X gives 2|X, so equal captions under different activities stay
                    ' separate.
                    lineCode = kind.ToString() & "|" & statementLine
                End If
                ' The net amount fills the current column and the comparative column stays zero,
                ' because BuildCashFlows runs a separate build for the comparative period.
                externalResult.Lines.Rows.Add(SafeText(row("RowKind")), lineCode, statementLine, "", SafeDecimal(row("CashFlowNet")), Decimal.Zero, SafeInteger(row("SortOrder")), SafeText(row("LineKey")), SafeLong(row("MapTreeID")))
            Next
            Return externalResult
        End If
        ' A branch-scoped request against a separate mapping database returns a non-printable
        ' build, which BuildCashFlows reports as an error diagnostic.
        If scope IsNot Nothing AndAlso scope.IsBranchScoped Then Return New CashBuild() With {.CanPrint = False, .Message = "لا يمكن عرض قائمة التدفقات النقدية لفرع واحد من قاعدة تصنيف خارجية. اعرض القوائم للشركة كلها."}
        ' When the two connections point at different databases and no branch scope is set, the
        ' statement comes from BuildExternalCash.
        Return BuildExternalCash(sourceConnection, mappingConnection, fromDate, toDate)
    End Function

End Class
