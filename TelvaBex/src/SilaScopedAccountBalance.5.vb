' Reads per-currency balances for a batch of accounts and formats them as display text.
' ReadCurrencies binds the caller's request on the worker thread and then calls
' ReadAccountsCurrencies. That method runs one serializable, locked batch query, rebuilds each
' account's currency lines, and, when chart parents are supplied, passes them to
' ProjectChartCurrencyLines so that parent accounts show one base-currency total. Every refusal or
' non-cancellation failure returns a batch result with an empty map rather than throwing, and the
' LocallyCurrent checks let callers test whether a result's request is still current.
Imports System.Data.SqlClient
Imports System.Threading

Partial Public NotInheritable Class SilaScopedAccountBalance
    ''' <summary>
    ''' Drops zero amounts and puts the base currency first, then the others by ascending id. For
    ''' example, base 1 at 0, currency 3 at 12.5 and currency 2 at -4 give "-4.000 name2   |
    ''' 12.500 name3". The n3 format under the invariant culture always shows three decimals with
    ''' comma grouping.
    ''' </summary>
    Friend Shared Function FormatCurrencyBalanceLines(ByVal lines As IReadOnlyList(Of SilaScopedAccountCurrencyLine), ByVal baseCurrencyId As Long) As String
        Dim orderedLines = lines.
            Where(Function(l) l.Amount <> 0D).
            OrderBy(Function(l) If(l.CurrencyID = baseCurrencyId, 0, 1)).
            ThenBy(Function(l) l.CurrencyID).
            ToList()
        ' When every amount is zero, or the list is empty, one zero line is shown in the base
        ' currency's name, falling back to SysCurrName if the base line is absent or unnamed.
        If orderedLines.Count = 0 Then
            Dim baseLine = lines.FirstOrDefault(Function(l) l.CurrencyID = baseCurrencyId)
            Dim baseName = If(baseLine IsNot Nothing AndAlso baseLine.CurrencyName <> "", baseLine.CurrencyName, Convert.ToString(SysCurrName))
            Return 0D.ToString("n3", Globalization.CultureInfo.InvariantCulture) & " " & baseName
        End If

        Return String.Join("   |   ",
            orderedLines.Select(Function(l) l.Amount.ToString("n3", Globalization.CultureInfo.InvariantCulture) & " " & l.CurrencyName))
    End Function

    ''' <summary>
    ''' True only when the result and its request both exist and LocalCurrent accepts that request.
    ''' </summary>
    Public Shared Function AreAccountsCurrenciesLocallyCurrent(ByVal result As SilaScopedAccountCurrencyBatchResult) As Boolean
        Return result IsNot Nothing AndAlso result.Request IsNot Nothing AndAlso LocalCurrent(result.Request)
    End Function

    Private Shared Function ReadCurrencies(ByVal request As SilaScopedAccountBalanceRequest, ByVal ids() As Long, ByVal chartParents As Dictionary(Of Long, Long),
                                           ByVal token As CancellationToken) As SilaScopedAccountCurrencyBatchResult
        ' Runs on the pool thread, so the request captured on the caller's thread is bound there
        ' before the read.
        BindAuthority(request)
        Return ReadAccountsCurrencies(request, ids, chartParents, token)
    End Function

    ''' <summary>
    ''' Any early exit returns the request with an empty map, so callers get no lines instead of an
    ''' exception.
    ''' </summary>
    Private Shared Function ReadAccountsCurrencies(ByVal request As SilaScopedAccountBalanceRequest, ByVal ids() As Long, ByVal chartParents As Dictionary(Of Long, Long),
                                                   ByVal token As CancellationToken) As SilaScopedAccountCurrencyBatchResult
        Dim result As New Dictionary(Of Long, IReadOnlyList(Of SilaScopedAccountCurrencyLine))
        If request Is Nothing OrElse request.CaptureState <> SilaScopedAccountBalanceState.Complete OrElse Not request.CurrencyAccess OrElse ids.Length = 0 Then
            Return New SilaScopedAccountCurrencyBatchResult(request, result)
        End If

        Try
            Using cn As New SqlConnection(request.Source)
                cn.Open()
                ' Returning inside this block without Commit disposes the transaction, which rolls
                ' back and releases the locks taken so far.
                Using tx = cn.BeginTransaction(IsolationLevel.Serializable)
                    SilaPermissionPriorPolicyStore.LockCompanyForRead(cn, tx)
                    ' The source binding and permission generation must still match the values
                    ' captured in the request. Otherwise the read is abandoned so it cannot run
                    ' under stale authority.
                    If SilaPermissionPriorPolicyStore.ReadSourceBinding(cn, tx) <> request.SourceBinding OrElse SilaPermissionEvaluator.GenerationForReader(request.Source, request.Actor) <> request.Generation Then Return New SilaScopedAccountCurrencyBatchResult(request, result)
                    request.Scope = ReadBranchSnapshot(cn, tx, request)
                    If request.Scope.PrivacyEnabled Then Return New SilaScopedAccountCurrencyBatchResult(request, result)

                    Using cmd As New SqlCommand() With {.Connection = cn, .Transaction = tx, .CommandTimeout = 30}
                        Using ds As New DataSet()
                            ' Ids travel as one XML parameter, and filteredTree shreds it into
                            ' rows. Duplicate ids stay as duplicate rows, and a repeated id later
                            ' makes a dictionary Add throw, which the general handler turns into
                            ' an empty result.
                            Dim idsXml = "<ids>" & String.Concat(ids.Select(Function(id) "<i>" & id.ToString(Globalization.CultureInfo.InvariantCulture) & "</i>")) & "</ids>"
                            cmd.Parameters.Add("@accountIDs", SqlDbType.Xml).Value = idsXml
                            Dim filteredTree = "SELECT node.value('.','bigint') AS TreeID FROM @accountIDs.nodes('/ids/i') AS requested(node)"
                            ' Widens the single-account filter from LedgerFilter to the whole
                            ' batch. This depends on that filter containing the exact text
                            ' q.TreeID=@tree.
                            Dim ledger = LedgerFilter(request, cmd).Replace("q.TreeID=@tree", "q.TreeID IN (" & filteredTree & ")")
                            Dim legacy = " FROM dbo.TblQaid q WITH(HOLDLOCK) LEFT JOIN dbo.TblQaidNo n WITH(HOLDLOCK) ON n.QaidID=q.QaidID WHERE " & ledger
                            Dim chartChildrenSql As String = ""
                            Dim chartBaseSql As String = ""
                            If chartParents IsNot Nothing Then
                                cmd.Parameters.Add("@chartBaseID", SqlDbType.BigInt).Value = request.BaseCurrencyID
                                chartChildrenSql = ", CASE WHEN EXISTS(SELECT 1 FROM dbo.TblTree ch WITH(HOLDLOCK) WHERE ch.TreeParentID=wanted.TreeID AND ISNULL(ch.Del,0)<>1) THEN 1 ELSE 0 END AS HasChildren, (SELECT c.CurrName FROM dbo.TblCurrency c WITH(HOLDLOCK) WHERE c.CurrID=@chartBaseID) AS BaseCurrencyName"
                                ' BookedBase sums ma-da in base currency, while CurrMelsavel sums
                                ' Currma-Currda in each line's own currency.
                                chartBaseSql = ", SUM(ISNULL(q.ma,0)-ISNULL(q.da,0)) AS BookedBase"
                            End If
                            ' Four result sets, in this order: legacy identity rows for coverage
                            ' checks, one state row per requested id, booked sums per account and
                            ' currency, and opening amounts.
                            cmd.CommandText =
                                "SELECT DISTINCT q.TreeID,n.SaveUser AS OwnerUser,n.DocumentType AS SheetID," &
                                "CASE WHEN q.DocumentType=n.DocumentType AND q.DocumentID=n.DocumentID AND ISNULL(n.Del,0)<>1 AND ISNULL(n.DocumentWait,1)<>1 THEN 1 ELSE 0 END AS IdentityMatches" & legacy & ";" &
                                "SELECT wanted.TreeID,CASE WHEN EXISTS(SELECT 1 FROM dbo.TblTree t WITH(HOLDLOCK) WHERE t.TreeID=wanted.TreeID AND ISNULL(t.Del,0)=0) THEN 1 ELSE 0 END AS AccountExists" & chartChildrenSql & " FROM (" & filteredTree & ") wanted;" &
                                "SELECT q.TreeID,q.CurrID,(SELECT c.CurrName FROM dbo.TblCurrency c WITH(HOLDLOCK) WHERE c.CurrID=q.CurrID) AS CurrName,SUM(ISNULL(q.Currma,0)-ISNULL(q.Currda,0)) AS CurrMelsavel" & chartBaseSql & legacy & " GROUP BY q.TreeID,q.CurrID ORDER BY q.TreeID,q.CurrID;" &
                                BatchLegacyOpeningAmountsSql(request, cmd, True)
                            token.ThrowIfCancellationRequested()
                            ' Cancellation while Fill runs aborts the command itself, and the
                            ' checks on either side stop work before and after the round trip.
                            Using token.Register(AddressOf cmd.Cancel)
                                Using da As New SqlDataAdapter(cmd) : da.Fill(ds) : End Using
                            End Using
                            token.ThrowIfCancellationRequested()
                            ' A missing result set or a state-row count that differs from the
                            ' number of ids means the batch cannot be matched to the request, so
                            ' nothing is returned.
                            If ds.Tables.Count <> 4 OrElse ds.Tables(1).Rows.Count <> ids.Length Then Return New SilaScopedAccountCurrencyBatchResult(request, result)
                            Dim byAccount As New Dictionary(Of Long, DataTable)()
                            For Each row As DataRow In ds.Tables(0).Rows
                                Dim id = Convert.ToInt64(row("TreeID"), Globalization.CultureInfo.InvariantCulture)
                                ' Each account gets its own cloned table of legacy rows for
                                ' ValidateCoverage. Accounts with no such rows skip the check.
                                If Not byAccount.ContainsKey(id) Then byAccount.Add(id, ds.Tables(0).Clone())
                                byAccount(id).ImportRow(row)
                            Next
                            Dim openingsByAccount = ds.Tables(3).Rows.Cast(Of DataRow)().ToLookup(Function(row) Convert.ToInt64(row("TreeID"), Globalization.CultureInfo.InvariantCulture))
                            Dim baseLinesByAccount = ds.Tables(2).Rows.Cast(Of DataRow)().ToLookup(Function(row) Convert.ToInt64(row("TreeID"), Globalization.CultureInfo.InvariantCulture))
                            Dim chartBase As New Dictionary(Of Long, Decimal)()
                            Dim chartLines As New Dictionary(Of Long, IReadOnlyList(Of SilaScopedAccountCurrencyLine))()
                            Try
                                For Each stateRow As DataRow In ds.Tables(1).Rows
                                    Dim id = Convert.ToInt64(stateRow("TreeID"), Globalization.CultureInfo.InvariantCulture)
                                    If Convert.ToInt32(stateRow("AccountExists"), Globalization.CultureInfo.InvariantCulture) <> 1 Then Continue For
                                    If byAccount.ContainsKey(id) AndAlso Not ValidateCoverage(request, byAccount(id)) Then Continue For
                                    Dim baseLines = baseLinesByAccount(id)
                                    Dim openings = openingsByAccount(id)
                                    ' The base total is recorded before the null-currency check,
                                    ' so an account whose own lines are dropped still keeps a
                                    ' total for chart projection.
                                    If chartParents IsNot Nothing Then chartBase.Add(id, baseLines.Sum(Function(row) CDec(row("BookedBase"))) + openings.Sum(Function(row) CDec(row("Amount"))))
                                    If baseLines.Any(Function(row) IsDBNull(row("CurrID"))) OrElse openings.Any(Function(row) IsDBNull(row("CurrID"))) Then Continue For
                                    Dim lines As New List(Of SilaScopedAccountCurrencyLine)()
                                    ' Currencies come from booked rows and openings together. For
                                    ' example, booked currency 2 at 100 plus openings of 20 and -5
                                    ' gives 115. A currency present only in openings takes its
                                    ' name from the first opening row and a booked amount of 0.
                                    For Each currencyId In baseLines.Select(Function(row) CLng(row("CurrID"))).Union(openings.Select(Function(row) CLng(row("CurrID")))).OrderBy(Function(value) value)
                                        Dim baseRow = baseLines.FirstOrDefault(Function(row) CLng(row("CurrID")) = currencyId)
                                        Dim openingRows = openings.Where(Function(row) CLng(row("CurrID")) = currencyId)
                                        Dim currencyName As String = If(baseRow Is Nothing, CStr(openingRows.First()("CurrName")), CStr(baseRow("CurrName")))
                                        Dim bookedAmount As Decimal = If(baseRow Is Nothing, 0D, CDec(baseRow("CurrMelsavel")))
                                        Dim amount = bookedAmount + openingRows.Sum(Function(row) CDec(row("CurrMelsavel")))
                                        lines.Add(New SilaScopedAccountCurrencyLine(currencyId, currencyName, amount))
                                    Next
                                    chartLines.Add(id, lines.ToArray())
                                Next
                            Finally
                                ' The cloned tables are disposed even if building lines throws.
                                For Each legacyRows In byAccount.Values : legacyRows.Dispose() : Next
                            End Try
                            tx.Commit()
                            ' Projection runs after Commit, so the roll-up and any later failure
                            ' happen outside the locked transaction.
                            If chartParents IsNot Nothing Then ProjectChartCurrencyLines(chartParents, request.BaseCurrencyID, ds.Tables(1), chartBase, chartLines, token)
                            Return New SilaScopedAccountCurrencyBatchResult(request, chartLines)
                        End Using
                    End Using
                End Using
            End Using
        Catch ex As OperationCanceledException
            ' Cancellation propagates unchanged instead of becoming an empty result.
            Throw
        Catch ex As UnauthorizedAccessException
            Return New SilaScopedAccountCurrencyBatchResult(request, result)
        Catch ex As Exception
            ' A failure caused by cmd.Cancel surfaces here as another exception type. When the
            ' token is cancelled it is rethrown as cancellation rather than logged.
            token.ThrowIfCancellationRequested()
            VelratoFailureDiagnostics.Capture(ex, "ScopedAccountBalance.BatchCurrencies", "", Nothing)
            Return New SilaScopedAccountCurrencyBatchResult(request, result)
        End Try
    End Function

    ''' <summary>
    ''' Uses the rolled-up totals to decide each requested account's final lines. An account with no
    ''' total loses its lines. An account with children is replaced by one base-currency line, or
    ''' loses its lines when the base currency has no name. A leaf keeps its per-currency lines.
    ''' </summary>
    Private Shared Sub ProjectChartCurrencyLines(ByVal parents As Dictionary(Of Long, Long), ByVal baseID As Long, ByVal accounts As DataTable, ByVal totals As Dictionary(Of Long, Decimal), ByVal lines As Dictionary(Of Long, IReadOnlyList(Of SilaScopedAccountCurrencyLine)), ByVal token As CancellationToken)
        RollUpChartFamilies(parents, totals, token)
        For Each account As DataRow In accounts.Rows
            token.ThrowIfCancellationRequested()
            Dim accountId As Long = CType(account("TreeID"), Long)
            Dim base As Decimal
            If Not totals.TryGetValue(accountId, base) Then
                lines.Remove(accountId)
            ElseIf CType(account("HasChildren"), Boolean) Then
                Dim baseName = Convert.ToString(account("BaseCurrencyName"), Globalization.CultureInfo.InvariantCulture)
                If String.IsNullOrWhiteSpace(baseName) Then
                    lines.Remove(accountId)
                Else
                    lines(accountId) = {New SilaScopedAccountCurrencyLine(baseID, baseName, base)}
                End If
            End If
        Next
    End Sub

    Public Shared Function AreAccountsLocallyCurrent(ByVal result As SilaScopedAccountBalanceBatchResult) As Boolean
        Return result IsNot Nothing AndAlso result.Request IsNot Nothing AndAlso LocalCurrent(result.Request)
    End Function

    Private Shared Function FailedAccounts(ByVal request As SilaScopedAccountBalanceRequest,
                                           ByVal ids As IEnumerable(Of Long),
                                           ByVal state As SilaScopedAccountBalanceState) As SilaScopedAccountBalanceBatchResult
        ' Gives every id the same failure state and no balance. Repeated ids make ToDictionary
        ' throw.
        Return New SilaScopedAccountBalanceBatchResult(request, ids.ToDictionary(Function(id) id, Function(id) New SilaScopedAccountBalanceResult(request, state, Nothing)))
    End Function
End Class
