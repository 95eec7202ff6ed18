' Reads ledger balances for a batch of accounts, and finds accounts that carry balances outside
' the shown branch, currency, project or cost centre. Each reader runs on a pool thread after
' BindAuthority. It opens its own connection from the captured request's Source and rechecks the
' source binding and permission generation. It then refreshes request.Scope from a branch
' snapshot, sends one multi-statement batch and maps the result sets back by account ID. Optional
' schema is probed with OBJECT_ID or COL_LENGTH and reached through sp_executesql, so the batch
' keeps the result-set count the caller expects even when those tables or columns are absent.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Threading

Partial Public NotInheritable Class SilaScopedAccountBalance
    ''' <summary>
    ''' FROM clause shared by the opening-balance queries, holding range locks on all three rollover
    ''' tables. It starts and ends with a space so it can be concatenated directly between a select
    ''' list and "WHERE".
    ''' </summary>
    Friend Const LegacyOpeningFrom As String = _
        " FROM dbo.TblFiscalYearDatabaseState d WITH(HOLDLOCK) " & _
        "JOIN dbo.TblFiscalYearRollover r WITH(HOLDLOCK) ON r.RolloverID=d.RolloverID " & _
        "JOIN dbo.TblFiscalYearRolloverBalance b WITH(HOLDLOCK) ON b.RolloverID=r.RolloverID "

    ''' <summary>
    ''' ReadAccountsAsync's worker on the pool thread: the request captured on the caller's thread is
    ''' bound there before the read, as ReadCurrentAsync does.
    ''' </summary>
    Private Shared Function ReadAccountsLocal(request As SilaScopedAccountBalanceRequest, ids As Long(), token As CancellationToken) As SilaScopedAccountBalanceBatchResult
        BindAuthority(request)
        Return ReadAccounts(request, ids, token)
    End Function

    ''' <summary>
    ''' Builds one result per requested account by combining three result sets. These are identity
    ''' rows for validating who may see each account's ledger lines, a ledger total per requested
    ''' ID, and legacy opening amounts. The whole batch fails together when the capture, binding,
    ''' generation or privacy checks fail or the result shape is wrong. Otherwise each account is
    ''' judged individually.
    ''' </summary>
    Private Shared Function ReadAccounts(request As SilaScopedAccountBalanceRequest, ids As Long(), token As CancellationToken) As SilaScopedAccountBalanceBatchResult
        ' A request that was not fully captured fails every ID with its own capture state. A
        ' missing request fails every ID as Unavailable.
        If request Is Nothing OrElse request.CaptureState <> SilaScopedAccountBalanceState.Complete Then
            Return FailedAccounts(request, ids, If(request Is Nothing, SilaScopedAccountBalanceState.Unavailable, request.CaptureState))
        End If

        Try
            Using connection As New SqlConnection(request.Source)
                connection.Open()
                ' Serializable isolation plus the HOLDLOCK hints keeps every row and range read
                ' here stable from the permission checks through the final reads until Commit.
                Using transaction = connection.BeginTransaction(System.Data.IsolationLevel.Serializable)
                    SilaPermissionPriorPolicyStore.LockCompanyForRead(connection, transaction)
                    ' A changed source binding or permission generation since capture denies the
                    ' whole batch before any ledger data is read.
                    If SilaPermissionPriorPolicyStore.ReadSourceBinding(connection, transaction) <> request.SourceBinding OrElse
                       SilaPermissionEvaluator.GenerationForReader(request.Source, request.Actor) <> request.Generation Then
                        Return FailedAccounts(request, ids, SilaScopedAccountBalanceState.Denied)
                    End If
                    ' Overwrites the request's Scope with a snapshot taken inside this
                    ' transaction. A privacy-enabled scope makes every account Unavailable.
                    request.Scope = ReadBranchSnapshot(connection, transaction, request)
                    If request.Scope.PrivacyEnabled Then Return FailedAccounts(request, ids, SilaScopedAccountBalanceState.Unavailable)
                    Using command As New SqlCommand With {.Connection = connection, .Transaction = transaction, .CommandTimeout = 30}
                        Using coverage As New DataSet
                            ' The IDs travel as a single xml parameter, formatted with invariant
                            ' culture. For example, {5, 12} becomes
                            ' "<ids><i>5</i><i>12</i></ids>". An empty array gives "<ids></ids>",
                            ' so the wanted set has no rows.
                            command.Parameters.Add("@accountIDs", SqlDbType.Xml).Value = "<ids>" & String.Concat(ids.Select(Function(i) "<i>" & i.ToString(Globalization.CultureInfo.InvariantCulture) & "</i>")) & "</ids>"
                            ' Shreds the xml back into one TreeID row per <i> element. Duplicate
                            ' IDs give duplicate rows, so the count check below still passes, but
                            ' rows.Add then throws on the repeat and the general handler returns
                            ' Unavailable for all.
                            Dim requestedIDs = "SELECT node.value('.','bigint') AS TreeID FROM @accountIDs.nodes('/ids/i') AS requested(node)"
                            ' Turns the single-account filter into a set filter. The replacement
                            ' only takes effect when LedgerFilter's text contains exactly
                            ' "q.TreeID=@tree".
                            Dim filter = LedgerFilter(request, command).Replace("q.TreeID=@tree", "q.TreeID IN (" & requestedIDs & ")")
                            ' When either date bound is set, a ledger line only counts as matching
                            ' its header if that header has a document date.
                            Dim ownerDateFilter = If(request.FromInclusive Is Nothing AndAlso request.ToExclusive Is Nothing, "", " AND n.DocumentDate IS NOT NULL")
                            Dim amountExpression = If(request.CurrencyID <> request.BaseCurrencyID, "ISNULL(q.Currma,0)-ISNULL(q.Currda,0)", "ISNULL(q.ma,0)-ISNULL(q.da,0)")
                            ' The LEFT JOIN keeps ledger lines that have no header row. Their n
                            ' columns are NULL, so IdentityMatches comes out 0 for them.
                            Dim ledgerFrom = " FROM dbo.TblQaid q WITH(HOLDLOCK) LEFT JOIN dbo.TblQaidNo n WITH(HOLDLOCK) ON n.QaidID=q.QaidID WHERE " & filter
                            ' Result set 0 is the distinct owner/sheet/match rows per account.
                            ' Result set 1 has exactly one row per requested ID, with existence
                            ' and summed amount, where no ledger lines gives 0. Result set 2 is
                            ' the opening amounts. BatchLegacyOpeningAmountsSql also adds its
                            ' parameters to this command while the text is built.
                            command.CommandText =
                                "SELECT DISTINCT q.TreeID,n.SaveUser AS OwnerUser,n.DocumentType AS SheetID," &
                                "CASE WHEN q.DocumentType=n.DocumentType AND q.DocumentID=n.DocumentID AND " &
                                "ISNULL(n.Del,0)<>1 AND ISNULL(n.DocumentWait,1)<>1" & ownerDateFilter &
                                " THEN 1 ELSE 0 END AS IdentityMatches" & ledgerFrom & ";" &
                                "SELECT wanted.TreeID," &
                                "CASE WHEN EXISTS(SELECT 1 FROM dbo.TblTree t WITH(HOLDLOCK) " &
                                "WHERE t.TreeID=wanted.TreeID AND ISNULL(t.Del,0)=0) THEN 1 ELSE 0 END AS AccountExists," &
                                "ISNULL(total.Amount,0) AS Amount " &
                                "FROM (" & requestedIDs & ") wanted " &
                                "LEFT JOIN (SELECT q.TreeID,SUM(" & amountExpression & ") Amount" & ledgerFrom & " GROUP BY q.TreeID) total ON total.TreeID=wanted.TreeID;" &
                                BatchLegacyOpeningAmountsSql(request, command, False)
                            ' The registration cancels the running command when the token fires.
                            ' The checks before and after the fill turn a cancellation into
                            ' OperationCanceledException.
                            token.ThrowIfCancellationRequested()
                            Using registration = token.Register(AddressOf command.Cancel)
                                Using adapter As New SqlDataAdapter(command) : adapter.Fill(coverage) : End Using
                            End Using
                            token.ThrowIfCancellationRequested()
                            ' Requires all three result sets and one total row per requested ID.
                            ' The opening query returns an empty typed set when its tables are
                            ' missing, so a fully succeeded batch still has three tables.
                            If coverage.Tables.Count <> 3 OrElse coverage.Tables(1).Rows.Count <> ids.Length Then Return FailedAccounts(request, ids, SilaScopedAccountBalanceState.Unavailable)
                            ' Splits identity rows into per-account tables, each cloned from the
                            ' source schema, so ValidateCoverage sees only that account's rows.
                            Dim identityByAccount As New Dictionary(Of Long, DataTable)
                            For Each row As DataRow In coverage.Tables(0).Rows
                                Dim accountID = Convert.ToInt64(row("TreeID"), Globalization.CultureInfo.InvariantCulture)
                                If Not identityByAccount.ContainsKey(accountID) Then identityByAccount.Add(accountID, coverage.Tables(0).Clone)
                                identityByAccount(accountID).ImportRow(row)
                            Next
                            ' Opening rows are grouped by TreeID in SQL, so each account appears
                            ' at most once. A NULL amount, which happens when every matching
                            ' CurrSarf is 0, makes Convert.ToDecimal throw, and the batch ends as
                            ' Unavailable.
                            Dim openingByAccount = coverage.Tables(2).Rows.Cast(Of DataRow)().ToDictionary(Function(row) Convert.ToInt64(row("TreeID"), Globalization.CultureInfo.InvariantCulture), Function(row) Convert.ToDecimal(row("Amount"), Globalization.CultureInfo.InvariantCulture))
                            Dim rows As New Dictionary(Of Long, SilaScopedAccountBalanceResult)
                            Try
                                For Each row As DataRow In coverage.Tables(1).Rows
                                    Dim treeID = Convert.ToInt64(row("TreeID"), Globalization.CultureInfo.InvariantCulture)
                                    ' A missing or deleted account is Unavailable. An account with
                                    ' identity rows that fail validation is Denied. An account
                                    ' with no ledger lines skips validation and gets Complete with
                                    ' 0 plus any opening amount.
                                    If Convert.ToInt32(row("AccountExists"), Globalization.CultureInfo.InvariantCulture) <> 1 Then
                                        rows.Add(treeID, Failed(request, SilaScopedAccountBalanceState.Unavailable))
                                    ElseIf identityByAccount.ContainsKey(treeID) AndAlso Not ValidateCoverage(request, identityByAccount(treeID)) Then
                                        rows.Add(treeID, Failed(request, SilaScopedAccountBalanceState.Denied))
                                    Else
                                        Dim openingAmount As Decimal = 0D
                                        openingByAccount.TryGetValue(treeID, openingAmount)
                                        ' The balance is the ledger sum plus the opening amount.
                                        ' For example, a ledger total of 150.000 with an opening
                                        ' of 20.000 gives 170.000.
                                        rows.Add(treeID, New SilaScopedAccountBalanceResult(request, SilaScopedAccountBalanceState.Complete, Convert.ToDecimal(row("Amount"), Globalization.CultureInfo.InvariantCulture) + openingAmount))
                                    End If
                                Next
                            Finally
                                ' Disposes the per-account clones even when building results
                                ' throws.
                                For Each table In identityByAccount.Values : table.Dispose() : Next
                            End Try
                            ' Commits only after every result is built. The early returns leave
                            ' through the Using blocks without committing, which rolls back and
                            ' releases the locks.
                            transaction.Commit()
                            Return New SilaScopedAccountBalanceBatchResult(request, rows)
                        End Using
                    End Using
                End Using
            End Using
        Catch ex As OperationCanceledException
            ' Cancellation is rethrown unchanged so callers can tell it apart from a failed read.
            Throw
        Catch ex As UnauthorizedAccessException
            Return FailedAccounts(request, ids, SilaScopedAccountBalanceState.Denied)
        Catch ex As Exception
            ' A SqlException raised by command.Cancel is reported as cancellation when the token
            ' has fired, and is not logged as a failure.
            token.ThrowIfCancellationRequested()
            VelratoFailureDiagnostics.Capture(ex, "ScopedAccountBalance.Batch", "", Nothing)
            Return FailedAccounts(request, ids, SilaScopedAccountBalanceState.Unavailable)
        End Try
    End Function

    ''' <summary>
    ''' ReadOtherBalanceMarkersAsync's worker on the pool thread: the captured request is bound there
    ''' before the read.
    ''' </summary>
    Private Shared Function ReadOtherBalanceMarkersLocal(request As SilaScopedAccountBalanceRequest, ids As Long(), shownCurrencyID As Long, includeCurrency As Boolean, costCenterID As Long?, projectID As Long?, token As CancellationToken) As Dictionary(Of Long, String)
        BindAuthority(request)
        Return ReadOtherBalanceMarkers(request, ids, shownCurrencyID, includeCurrency, costCenterID, projectID, token)
    End Function

    ''' <summary>
    ''' Returns a label string per account that still has a nonzero balance outside the current
    ''' view. The view means outside the branch scope, in another currency, in another project or in
    ''' another cost centre. Any check failure, denial or error yields an empty dictionary, which
    ''' callers cannot tell apart from "no markers". This method uses ReadCommitted and takes no
    ''' company lock.
    ''' </summary>
    Private Shared Function ReadOtherBalanceMarkers(request As SilaScopedAccountBalanceRequest, ids As Long(), shownCurrencyID As Long, includeCurrency As Boolean, costCenterID As Long?, projectID As Long?, token As CancellationToken) As Dictionary(Of Long, String)
        Dim result As New Dictionary(Of Long, String)
        ' An incomplete or missing request simply produces no markers, instead of failure states.
        If request Is Nothing OrElse request.CaptureState <> SilaScopedAccountBalanceState.Complete Then Return result
        Try
            Using connection As New SqlConnection(request.Source)
                connection.Open()
                Using transaction = connection.BeginTransaction(System.Data.IsolationLevel.ReadCommitted)
                    If SilaPermissionPriorPolicyStore.ReadSourceBinding(connection, transaction) <> request.SourceBinding OrElse
                       SilaPermissionEvaluator.GenerationForReader(request.Source, request.Actor) <> request.Generation Then
                        Return result
                    End If
                    request.Scope = ReadBranchSnapshot(connection, transaction, request)
                    If request.Scope Is Nothing OrElse request.Scope.PrivacyEnabled Then Return result
                    Dim projectMode = False
                    Dim costMode = True
                    ' Project marking defaults off and cost-centre marking defaults on. Each
                    ' setting is read from the first settings row in ProgGroupNo 0 only when its
                    ' columns exist. The read goes through sp_executesql so the batch still
                    ' compiles when a column is absent. Projects also require the ProjectID column
                    ' on the ledger.
                    Using setting As New SqlCommand("DECLARE @p int=0,@c int=1;IF COL_LENGTH(N'dbo.TblProgSetting',N'UseProjects') IS NOT NULL AND COL_LENGTH(N'dbo.TblQaid',N'ProjectID') IS NOT NULL EXEC sys.sp_executesql N'SELECT TOP(1) @v=CONVERT(int,ISNULL(UseProjects,0)) FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber',N'@v int OUTPUT',@v=@p OUTPUT;" &
                                                      "IF COL_LENGTH(N'dbo.TblProgSetting',N'UseCostCenters') IS NOT NULL EXEC sys.sp_executesql N'SELECT TOP(1) @v=CONVERT(int,ISNULL(UseCostCenters,1)) FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber',N'@v int OUTPUT',@v=@c OUTPUT;" &
                                                      "SELECT @p,@c;", connection, transaction) With {.CommandTimeout = 30}
                        Using reader = setting.ExecuteReader()
                            ' The final SELECT always yields one row carrying either the stored
                            ' settings or the defaults.
                            If reader.Read() Then
                                projectMode = Convert.ToInt32(reader(0), Globalization.CultureInfo.InvariantCulture) <> 0
                                costMode = Convert.ToInt32(reader(1), Globalization.CultureInfo.InvariantCulture) <> 0
                            End If
                        End Using
                    End Using
                    Using command As New SqlCommand With {.Connection = connection, .Transaction = transaction, .CommandTimeout = 30}
                        Using coverage As New DataSet
                            command.Parameters.Add("@accountIDs", SqlDbType.Xml).Value = "<ids>" & String.Concat(ids.Select(Function(i) "<i>" & i.ToString(Globalization.CultureInfo.InvariantCulture) & "</i>")) & "</ids>"
                            Dim requestedIDs = "SELECT node.value('.','bigint') AS TreeID FROM @accountIDs.nodes('/ids/i') AS requested(node)"
                            ' Limits to the requested accounts and to posted lines: a nonzero
                            ' QaidID, not waiting and not deleted.
                            Dim sourceFilter = "q.TreeID IN (" & requestedIDs & ") AND q.QaidID<>0 AND ISNULL(q.DocumentWait,1)<>1 AND ISNULL(q.Del,0)<>1"
                            ' Adds its scope parameters to the command. Those parameters are later
                            ' forwarded into the dynamic project query.
                            Dim branchFilter = AppendBranchFilter(request, "q.BranchID", "@scopeBranch", command)
                            Dim amountExpression = "ISNULL(q.ma,0)-ISNULL(q.da,0)"
                            Dim sources As New List(Of String), labels As New List(Of String)
                            Dim branchClause = branchFilter.Trim()
                            ' Runs only for a scope limited to some branches whose filter is a
                            ' usable "AND ..." clause. Substring(4) strips the "AND " so the
                            ' clause becomes a CASE condition, and only out-of-scope amounts are
                            ' summed. For example, out-of-scope lines of 30 and -30 give 0 and no
                            ' marker, while 50 gives a marker.
                            If request.Scope.Enabled AndAlso Not request.Scope.AllBranches AndAlso
                               branchClause.StartsWith("AND ", StringComparison.Ordinal) AndAlso branchClause.IndexOf("1=0", StringComparison.Ordinal) < 0 Then
                                sources.Add("SELECT q.TreeID FROM dbo.TblQaid q WHERE " & sourceFilter & " GROUP BY q.TreeID HAVING SUM(CASE WHEN " & branchClause.Substring(4) & " THEN 0 ELSE " & amountExpression & " END)<>0") : labels.Add("فرع")
                            End If
                            If includeCurrency Then
                                command.Parameters.Add("@markCurrency", SqlDbType.BigInt).Value = shownCurrencyID
                                ' Groups per account and currency so opposite balances in
                                ' different currencies cannot cancel out. A NULL CurrID counts as
                                ' 0, which differs from any positive shown currency.
                                sources.Add("SELECT DISTINCT x.TreeID FROM (SELECT q.TreeID FROM dbo.TblQaid q WHERE " & sourceFilter & branchFilter & " AND ISNULL(q.CurrID,0)<>@markCurrency GROUP BY q.TreeID,q.CurrID HAVING SUM(ISNULL(q.Currma,0)-ISNULL(q.Currda,0))<>0) x") : labels.Add("عملة")
                            End If
                            If projectMode Then
                                Dim projectBalanceFilter = ""
                                ' A project ID above 0 excludes the shown project. Otherwise any
                                ' nonzero project with a balance marks the account.
                                If projectID.HasValue AndAlso projectID.Value > 0 Then
                                    projectBalanceFilter = " AND q.ProjectID<>@markProject"
                                    command.Parameters.Add("@markProject", SqlDbType.BigInt).Value = projectID.Value
                                End If
                                ' The query is wrapped in sp_executesql behind a COL_LENGTH guard
                                ' so it compiles without ProjectID, with single quotes doubled
                                ' inside the string. The ELSE branch returns an empty typed set,
                                ' keeping one table per source. Parameters added after this point,
                                ' such as @markCost, are not forwarded, and the inner query does
                                ' not use them.
                                sources.Add("IF COL_LENGTH(N'dbo.TblQaid',N'ProjectID') IS NOT NULL EXEC sys.sp_executesql N'" &
                                    "SELECT DISTINCT x.TreeID FROM (SELECT q.TreeID FROM dbo.TblQaid q WHERE q.ProjectID IS NOT NULL AND q.ProjectID<>0 AND " & (
                                    sourceFilter & branchFilter & projectBalanceFilter & " GROUP BY q.TreeID,q.ProjectID HAVING SUM(" & amountExpression & ")<>0) x").Replace("'", "''") & "',N'@accountIDs xml" & ScopeParameterList(command, "@accountIDs") & "',@accountIDs=@accountIDs" & ScopeParameterArguments(command, "@accountIDs") & " ELSE SELECT CAST(NULL AS bigint) AS TreeID WHERE 1=0") : labels.Add("مشروع")
                            End If
                            If costMode Then
                                Dim costCenterBalanceFilter = ""
                                ' A cost-centre ID above 0 excludes the shown centre. Lines with
                                ' no cost centre, where a NULL counts as 0, are never counted.
                                If costCenterID.HasValue AndAlso costCenterID.Value > 0 Then
                                    costCenterBalanceFilter = " AND q.TreeCostID<>@markCost"
                                    command.Parameters.Add("@markCost", SqlDbType.BigInt).Value = costCenterID.Value
                                End If
                                sources.Add("SELECT DISTINCT x.TreeID FROM (SELECT q.TreeID FROM dbo.TblQaid q WHERE " & sourceFilter & branchFilter & " AND ISNULL(q.TreeCostID,0)<>0" & costCenterBalanceFilter & " GROUP BY q.TreeID,q.TreeCostID HAVING SUM(" & amountExpression & ")<>0) x") : labels.Add("مركز")
                            End If
                            ' With every source switched off there is nothing to query, so no
                            ' markers are returned.
                            If sources.Count = 0 Then Return result
                            ' Each source yields exactly one result set in list order, so
                            ' Tables(i) pairs with labels(i).
                            command.CommandText = String.Join(";", sources) & ";"
                            token.ThrowIfCancellationRequested()
                            Using registration = token.Register(AddressOf command.Cancel)
                                Using adapter As New SqlDataAdapter(command) : adapter.Fill(coverage) : End Using
                            End Using
                            token.ThrowIfCancellationRequested()
                            ' A missing result set would misalign tables and labels, so no markers
                            ' are returned instead.
                            If coverage.Tables.Count <> sources.Count Then Return result
                            Dim labelsByAccount As New Dictionary(Of Long, List(Of String))
                            For i = 0 To sources.Count - 1
                                For Each row As DataRow In coverage.Tables(i).Rows
                                    If row.IsNull(0) Then Continue For
                                    Dim accountID = Convert.ToInt64(row(0), Globalization.CultureInfo.InvariantCulture)
                                    If Not labelsByAccount.ContainsKey(accountID) Then labelsByAccount.Add(accountID, New List(Of String)())
                                    ' Each label appears at most once per account, in source
                                    ' order. For example, an account found in both the currency
                                    ' and cost-centre sets gets those two labels joined by " · ".
                                    If Not labelsByAccount(accountID).Contains(labels(i)) Then labelsByAccount(accountID).Add(labels(i))
                                Next
                            Next
                            For Each item In labelsByAccount
                                result(item.Key) = String.Join(" · ", item.Value)
                            Next
                            transaction.Commit()
                            Return result
                        End Using
                    End Using
                End Using
            End Using
        Catch ex As OperationCanceledException
            Throw
        Catch ex As Exception
            token.ThrowIfCancellationRequested()
            VelratoFailureDiagnostics.Capture(ex, "ScopedAccountBalance.OtherMarkers", "", Nothing)
            Return New Dictionary(Of Long, String)()
        End Try
    End Function

    Private Shared Function ScopeParameterList(command As SqlCommand, extra As String) As String
        Dim values = command.Parameters.Cast(Of SqlParameter)().Where(Function(p) p.ParameterName <> extra).Select(Function(p) p.ParameterName & " bigint")
        Dim joined = String.Join(",", values)
        Return If(joined.Length <> 0, "," & joined, "")
    End Function

    Private Shared Function ScopeParameterArguments(command As SqlCommand, extra As String) As String
        Dim values = command.Parameters.Cast(Of SqlParameter)().Where(Function(p) p.ParameterName <> extra).Select(Function(p) p.ParameterName & "=" & p.ParameterName)
        Dim joined = String.Join(",", values)
        Return If(joined.Length <> 0, "," & joined, "")
    End Function

    Private Shared Function BatchLegacyOpeningAmountsSql(request As SilaScopedAccountBalanceRequest, command As SqlCommand, perCurrency As Boolean) As String
        command.Parameters.Add("@openingCurr", SqlDbType.BigInt).Value = request.CurrencyID
        command.Parameters.Add("@openingBase", SqlDbType.Bit).Value = request.CurrencyID = request.BaseCurrencyID
        command.Parameters.Add("@openingBaseID", SqlDbType.BigInt).Value = request.BaseCurrencyID
        ' Restricts the opening rows to the requested accounts through the inner @ids, which is
        ' bound to @accountIDs. Quotes are doubled because the text is embedded in a string
        ' literal.
        Dim filter = (LegacyOpeningPredicate(request, command) & " AND b.TreeID IN(SELECT node.value('.','bigint') FROM @ids.nodes('/ids/i') AS requested(node))").Replace("'", "''")
        Dim [from] = LegacyOpeningFrom.Replace("'", "''")
        ' The per-currency form groups by account and currency, treating a CurrID of NULL or 0 as
        ' the base currency. Foreign rows are converted as OpeningAmount divided by CurrSarf,
        ' rounded to 3 places. For example, 300 with CurrSarf 3.75 gives 80.000. BaseAmount keeps
        ' the unconverted sum.
        If perCurrency Then
            Return "IF OBJECT_ID(N'dbo.TblFiscalYearRollover',N'U') IS NOT NULL AND OBJECT_ID(N'dbo.TblFiscalYearRolloverBalance',N'U') IS NOT NULL AND OBJECT_ID(N'dbo.TblFiscalYearDatabaseState',N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblFiscalYearRollover',N'OpeningModeCode') IS NOT NULL EXEC sys.sp_executesql N'SELECT x.TreeID,x.CurrID,(SELECT c.CurrName FROM dbo.TblCurrency c WITH(HOLDLOCK) WHERE c.CurrID=x.CurrID) AS CurrName,x.Amount,x.BaseAmount FROM " &
                   "(SELECT b.TreeID,CASE WHEN ISNULL(b.CurrID,0)=0 THEN @baseID ELSE b.CurrID END AS CurrID,SUM(CASE WHEN ISNULL(b.CurrID,0)=0 THEN b.OpeningAmount ELSE ROUND(b.OpeningAmount/NULLIF(b.CurrSarf,0),3) END) AS Amount,SUM(b.OpeningAmount) AS BaseAmount" & [from] &
                   "WHERE " & filter & " GROUP BY b.TreeID,CASE WHEN ISNULL(b.CurrID,0)=0 THEN @baseID ELSE b.CurrID END) x', " &
                   "N'@ids xml,@baseID bigint,@inScope bit,@cost bigint,@from datetime2,@until datetime2',@ids=@accountIDs,@baseID=@openingBaseID,@inScope=@openingInScope,@cost=@openingCost,@from=@openingFrom,@until=@openingTo; " &
                   "ELSE SELECT CAST(NULL AS bigint) AS TreeID,CAST(NULL AS bigint) AS CurrID,CAST(NULL AS nvarchar(100)) AS CurrName,CAST(NULL AS decimal(28,3)) AS Amount,CAST(NULL AS decimal(28,3)) AS BaseAmount WHERE 1=0;"
        End If
        ' In base currency the raw OpeningAmount is summed. Otherwise only rows in the requested
        ' currency count, each divided by CurrSarf. For example, 375 at 3.75 gives 100.000. A
        ' CurrSarf of 0 becomes NULL through NULLIF and is ignored by SUM.
        Return "IF OBJECT_ID(N'dbo.TblFiscalYearRollover',N'U') IS NOT NULL AND OBJECT_ID(N'dbo.TblFiscalYearRolloverBalance',N'U') IS NOT NULL AND OBJECT_ID(N'dbo.TblFiscalYearDatabaseState',N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblFiscalYearRollover',N'OpeningModeCode') IS NOT NULL EXEC sys.sp_executesql N'SELECT b.TreeID,SUM(CASE WHEN @isBase=1 THEN b.OpeningAmount ELSE ROUND(b.OpeningAmount/NULLIF(b.CurrSarf,0),3) END) AS Amount" & [from] &
               "WHERE " & filter & " AND (@isBase=1 OR b.CurrID=@curr) GROUP BY b.TreeID', " &
               "N'@ids xml,@curr bigint,@isBase bit,@inScope bit,@cost bigint,@from datetime2,@until datetime2',@ids=@accountIDs,@curr=@openingCurr,@isBase=@openingBase,@inScope=@openingInScope,@cost=@openingCost,@from=@openingFrom,@until=@openingTo; " &
               "ELSE SELECT CAST(NULL AS bigint) AS TreeID,CAST(NULL AS decimal(28,3)) AS Amount WHERE 1=0;"
    End Function
End Class
