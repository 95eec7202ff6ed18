' Reads an account's balance under a captured permission and branch context, either as one amount
' (Read) or as a table of per-currency balances (ReadCurrencies). Capture runs on the caller's
' thread in two steps. CaptureLocalContext snapshots the ambient user, branch and program row and
' validates the arguments. BindAuthority then resolves permissions for that snapshot and marks the
' request Complete, and the public Capture* methods also run HydrateScope to fix the branch scope.
' Each read opens a serializable transaction, locks the company, and rechecks the source binding
' and permission generation stored at capture, returning nothing or a failed result if either
' changed.
Imports System.Data.SqlClient
Imports System.Globalization

Partial Public NotInheritable Class SilaScopedAccountBalance

    Public Shared Function ReadCurrentCurrenciesAsync(
        connectionString As String,
        treeID As Long,
        baseCurrencyID As Long) As Task(Of DataTable)
        ' Forwards to the at-cost variant with Nothing as the final argument, so the asynchronous
        ' path binds authority on the pool thread through ReadCurrentCurrenciesAtCost.
        Return ReadCurrentCurrenciesAtCostAsync(connectionString, treeID, baseCurrencyID, Nothing)
    End Function

    Public Shared Function ReadCurrentCurrencies(
        connectionString As String,
        treeID As Long,
        baseCurrencyID As Long) As DataTable
        ' The base currency is passed as both the requested and the base currency, so
        ' BindAuthority's rule that a foreign currency needs currency access does not deny the
        ' capture here. ReadCurrencies still checks CurrencyAccess itself.
        Return ReadCurrencies(CaptureContext(connectionString, treeID, baseCurrencyID, baseCurrencyID, Nothing, Nothing, Nothing, Nothing, Nothing))
    End Function

    Private Shared Function ReadCurrentCurrenciesAtCost(request As SilaScopedAccountBalanceRequest) As DataTable
        ' Runs on the pool thread, so the request captured on the caller's thread is bound there
        ' before the read.
        BindAuthority(request)
        Return ReadCurrencies(request)
    End Function

    Private Shared Function ReadCurrencies(request As SilaScopedAccountBalanceRequest) As DataTable
        ' Only a request that BindAuthority marked Complete and that names a real account (tree
        ' above zero) is read. CaptureLocalContext accepts a tree of 0, but this rejects it.
        If request Is Nothing OrElse request.CaptureState <> SilaScopedAccountBalanceState.Complete OrElse request.TreeID <= 0 Then Return Nothing

        Dim currencies As DataTable = Nothing
        Try
            If Not request.CurrencyAccess Then Return Nothing

            Using connection As New SqlConnection(request.Source)
                connection.Open()
                ' Serializable isolation together with the HOLDLOCK hints keeps the ledger,
                ' currency and tree rows read below stable until the commit, so the coverage check
                ' and the sums describe the same data.
                Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                    SilaPermissionPriorPolicyStore.LockCompanyForRead(connection, transaction)
                    ' If the company's source binding or the actor's permission generation changed
                    ' after BindAuthority stored them, the captured permissions may be outdated,
                    ' so nothing is returned.
                    If SilaPermissionPriorPolicyStore.ReadSourceBinding(connection, transaction) <> request.SourceBinding OrElse
                            SilaPermissionEvaluator.GenerationForReader(request.Source, request.Actor) <> request.Generation Then Return Nothing

                    ' Unlike Read, this overwrites the captured scope with a fresh snapshot
                    ' instead of comparing stamps.
                    request.Scope = ReadBranchSnapshot(connection, transaction, request)
                    If request.Scope.PrivacyEnabled Then Return Nothing

                    Using command = New SqlCommand With {.Connection = connection, .Transaction = transaction}
                        Using dataSet As New DataSet
                            ' LedgerFilter adds its parameters to this command and returns a WHERE
                            ' fragment. Both SELECTs reuse the same fragment and parameters, so
                            ' coverage and sums cover exactly the same ledger rows.
                            Dim filter As String = LedgerFilter(request, command)
                            ' The first result set lists each distinct owner and sheet pair.
                            ' IdentityMatches is 1 only when the journal header matches the line,
                            ' is not deleted, is not waiting, and the line's currency has a name.
                            ' The second sums Currma minus Currda per currency. The guard SQL
                            ' appends the remaining result sets.
                            command.CommandText = "SELECT DISTINCT n.SaveUser AS OwnerUser,n.DocumentType AS SheetID,CASE WHEN q.DocumentType=n.DocumentType AND q.DocumentID=n.DocumentID AND ISNULL(n.Del,0)<>1 AND ISNULL(n.DocumentWait,1)<>1 AND EXISTS(SELECT 1 FROM dbo.TblCurrency c WITH(HOLDLOCK) WHERE c.CurrID=q.CurrID AND c.CurrName IS NOT NULL) THEN 1 ELSE 0 END AS IdentityMatches FROM dbo.TblQaid q WITH(HOLDLOCK) LEFT JOIN dbo.TblQaidNo n WITH(HOLDLOCK) ON n.QaidID=q.QaidID WHERE " & filter & ";" &
                                "SELECT q.CurrID,(SELECT c.CurrName FROM dbo.TblCurrency c WITH(HOLDLOCK) WHERE c.CurrID=q.CurrID) AS CurrName,SUM(ISNULL(q.Currma,0)-ISNULL(q.Currda,0)) AS CurrMelsavel FROM dbo.TblQaid q WITH(HOLDLOCK) WHERE " & filter & " GROUP BY q.CurrID ORDER BY q.CurrID;" & LegacyOpeningGuardSql(request, command, True)

                            Using adapter As New SqlDataAdapter(command)
                                adapter.Fill(dataSet)
                            End Using
                            ' Four result sets are expected: coverage, per-currency sums, a single
                            ' guard row whose AccountExists must be true, and extra per-currency
                            ' amounts.
                            If dataSet.Tables.Count <> 4 OrElse dataSet.Tables(2).Rows.Count <> 1 OrElse Not Convert.ToBoolean(dataSet.Tables(2).Rows(0)("AccountExists"), CultureInfo.InvariantCulture) Then Return Nothing
                            ' ValidateCoverage decides from the coverage rows whether the actor
                            ' may see every ledger row the filter matched. If it refuses, the
                            ' whole table is withheld, not partly filtered.
                            If Not ValidateCoverage(request, dataSet.Tables(0)) Then Return Nothing

                            ' Copying detaches the sums from the data set disposed below, so the
                            ' returned table outlives it.
                            currencies = dataSet.Tables(1).Copy()
                            ' The fourth result set is merged into the sums. For example, a sum of
                            ' 100 for CurrID 2 plus an Amount of 25 for CurrID 2 gives 125. An
                            ' Amount of 10 for CurrID 5, which has no sum row, adds a new row
                            ' worth 10 under its CurrName.
                            For Each row As DataRow In dataSet.Tables(3).Rows
                                Dim currencyID As Long = Convert.ToInt64(row("CurrID"), CultureInfo.InvariantCulture)
                                Dim amount As Decimal = Convert.ToDecimal(row("Amount"), CultureInfo.InvariantCulture)
                                Dim currency As DataRow = currencies.Rows.Cast(Of DataRow)().FirstOrDefault(Function(item) Convert.ToInt64(item("CurrID"), CultureInfo.InvariantCulture) = currencyID)
                                If currency Is Nothing Then
                                    Dim name As String = Convert.ToString(row("CurrName"), CultureInfo.InvariantCulture)
                                    ' A currency that appears only in the extra amounts and has no
                                    ' name cannot be labelled, so the partly built table is
                                    ' disposed and the whole read fails.
                                    If String.IsNullOrWhiteSpace(name) Then
                                        currencies.Dispose()
                                        currencies = Nothing
                                        Return Nothing
                                    End If
                                    currency = currencies.NewRow()
                                    currency("CurrID") = currencyID
                                    currency("CurrName") = name
                                    currency("CurrMelsavel") = 0D
                                    currencies.Rows.Add(currency)
                                End If
                                currency("CurrMelsavel") = Convert.ToDecimal(currency("CurrMelsavel"), CultureInfo.InvariantCulture) + amount
                            Next
                            ' The returned columns are CurrName, CurrMelsavel and the formatted
                            ' text column added next. The currency IDs are not exposed.
                            currencies.Columns.Remove("CurrID")
                            currencies.Columns.Add("__LegacyCurrMelsavel", GetType(String))
                            For Each row As DataRow In currencies.Rows
                                ' The formatted copy uses three decimals and the current culture's
                                ' separators. For example, 1234.5 becomes "1,234.500" under an
                                ' English culture.
                                row("__LegacyCurrMelsavel") = Convert.ToDecimal(row("CurrMelsavel"), CultureInfo.InvariantCulture).ToString("n3",
                                CultureInfo.CurrentCulture)
                            Next
                            currencies.ExtendedProperties("ScopeLabel") = request.Scope.Label
                            currencies.ExtendedProperties("BranchID") = request.Scope.SelectedID
                            currencies.ExtendedProperties("ReadUtc") = DateTime.UtcNow
                        End Using
                    End Using
                    ' Committing releases the serializable locks. Everything returned was read
                    ' before this point.
                    transaction.Commit()
                End Using
            End Using
            ' IsCurrentRequest is checked after the transaction closes. A failed check discards
            ' the finished table rather than returning it.
            If Not IsCurrentRequest(request) Then
                currencies.Dispose()
                Return Nothing
            End If
            Return currencies
        Catch ex As Exception
            ' Any failure disposes a partly built table, logs the exception and returns Nothing.
            ' Callers therefore see Nothing for denial, staleness and errors alike.
            If currencies IsNot Nothing Then currencies.Dispose()
            VelratoFailureDiagnostics.Capture(ex, "ScopedAccountBalance.Currencies", "", Nothing)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Captures with no selected branch and then fixes the branch scope. The result's CaptureState
    ''' says whether it can be read.
    ''' </summary>
    Public Shared Function CaptureCurrentRequest(
        connectionString As String,
        treeID As Long,
        currencyID As Long,
        baseCurrencyID As Long,
        Optional fromInclusive As DateTime? = Nothing,
        Optional toExclusive As DateTime? = Nothing,
        Optional costCenterID As Long? = Nothing,
        Optional projectID As Long? = Nothing) As SilaScopedAccountBalanceRequest
        Dim request = CaptureContext(connectionString, treeID, currencyID, baseCurrencyID,
                                     Nothing, fromInclusive, toExclusive, costCenterID, projectID)
        HydrateScope(request)
        Return request
    End Function

    ''' <summary>
    ''' Same as CaptureCurrentRequest, but records the branch the caller selected.
    ''' CaptureLocalContext rejects a negative branch.
    ''' </summary>
    Public Shared Function CaptureForBranchRequest(
        connectionString As String,
        treeID As Long,
        currencyID As Long,
        baseCurrencyID As Long,
        selectedBranchID As Long,
        Optional fromInclusive As DateTime? = Nothing,
        Optional toExclusive As DateTime? = Nothing,
        Optional costCenterID As Long? = Nothing,
        Optional projectID As Long? = Nothing) As SilaScopedAccountBalanceRequest
        Dim request = CaptureContext(connectionString, treeID, currencyID, baseCurrencyID,
                                     selectedBranchID, fromInclusive, toExclusive, costCenterID,
                                     projectID)
        HydrateScope(request)
        Return request
    End Function

    ''' <summary>
    ''' Local capture must come first because BindAuthority works only on a request whose
    ''' LocalCaptureValid is set.
    ''' </summary>
    Private Shared Function CaptureContext(
        source As String,
        tree As Long,
        currency As Long,
        baseCurrency As Long,
        selected As Long?,
        fromValue As DateTime?,
        toValue As DateTime?,
        cost As Long?,
        project As Long?) As SilaScopedAccountBalanceRequest
        Dim request = CaptureLocalContext(source, tree, currency, baseCurrency, selected,
                                          fromValue, toValue, cost, project)
        BindAuthority(request)
        Return request
    End Function

    ''' <summary>
    ''' Reads ambient session state (OBJ, CurrentBranchID, ProgDr, SysCurrID) into a request. The
    ''' request is built before validation, so callers get a request object even when the arguments
    ''' are rejected.
    ''' </summary>
    Private Shared Function CaptureLocalContext(
        source As String,
        tree As Long,
        currency As Long,
        baseCurrency As Long,
        selected As Long?,
        fromValue As DateTime?,
        toValue As DateTime?,
        cost As Long?,
        project As Long?) As SilaScopedAccountBalanceRequest
        Dim request As SilaScopedAccountBalanceRequest = Nothing
        Try
            Dim actor As Long = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
            request = New SilaScopedAccountBalanceRequest(
                source,
                actor,
                CLng(OBJ.ToDec(CurrentBranchID, Nothing)),
                selected,
                VelratoWorkspaceAuthorizationService.CurrentPermissionIdentity(),
                CurrentSessionKey(),
                tree,
                currency,
                baseCurrency,
                fromValue,
                toValue,
                cost,
                project)
            ' Any failed rule returns the request without setting LocalCaptureValid or a program
            ' snapshot, and BindAuthority then leaves it unbound. Rules include: the company must
            ' be the one the session is connected to, the base currency must equal the system
            ' currency, and a date range must be non-empty. For example, equal from and to values
            ' are rejected.
            If actor < 0 OrElse OBJ Is Nothing OrElse OBJ.SQLconn Is Nothing OrElse
                    Not SameCompany(source, OBJ.SQLconn.ConnectionString) OrElse tree < 0 OrElse
                    currency <= 0 OrElse baseCurrency <= 0 OrElse baseCurrency <> CLng(OBJ.ToDec(SysCurrID, Nothing)) OrElse
                    (selected.HasValue AndAlso selected.Value < 0) OrElse (cost.HasValue AndAlso cost.Value < 0) OrElse
                    (project.HasValue AndAlso project.Value < 0) OrElse
                    (fromValue.HasValue AndAlso toValue.HasValue AndAlso fromValue.Value >= toValue.Value) OrElse
                    ProgDr Is Nothing OrElse ProgDr.Table Is Nothing Then
                Return request
            End If
            ' Cloning the schema and importing the row freezes the program row's values. Later
            ' permission evaluation therefore sees the state at capture, not whatever ProgDr holds
            ' then.
            request.ProgramSnapshot = ProgDr.Table.Clone()
            request.ProgramSnapshot.ImportRow(ProgDr)
            request.LocalCaptureValid = LocalCurrent(request)
        Catch ex As Exception
            ' Errors are logged and swallowed. The returned request, possibly Nothing if
            ' construction failed, then fails the checks that follow.
            VelratoFailureDiagnostics.Capture(ex, "ScopedAccountBalance.CaptureLocal", "", Nothing)
        End Try
        Return request
    End Function

    ''' <summary>
    ''' Leaves CaptureState untouched when local capture failed or no longer matches the session, so
    ''' such a request never becomes Complete.
    ''' </summary>
    Private Shared Sub BindAuthority(request As SilaScopedAccountBalanceRequest)
        If request Is Nothing OrElse Not request.LocalCaptureValid OrElse Not LocalCurrent(request) Then Return
        Try
            ' The generation is read before the snapshot and compared again at the end. A
            ' permission change during binding therefore leaves the state not Complete.
            request.Generation = SilaPermissionEvaluator.GenerationForReader(request.Source,
                                                                            request.Actor)
            Dim userDr = SilaPermissionDiagnostics.LoadLegacyRow(request.Actor, request.Source)
            Dim snapshot = SilaPermissionEvaluator.SnapshotForSource(request.Actor, request.Source,
                                                                     request.Generation)
            ' A snapshot that failed to load, came from an unavailable store or belongs to another
            ' user denies the request.
            If snapshot Is Nothing OrElse snapshot.LoadFailed OrElse snapshot.StoreUnavailable OrElse
                    snapshot.UserNo <> request.Actor Then
                request.CaptureState = SilaScopedAccountBalanceState.Denied
                Return
            End If
            Dim permissionSubject = SilaPermissionSubject.ForUser(request.Actor, userDr, snapshot)

            ' Inside an isolated user scope, the ambient context is set to the captured actor,
            ' program snapshot and work branch. Module-access and permission checks then evaluate
            ' the captured identity, and the scope ends before binding finishes.
            Using isolatedSession = SilaExecutionUserContext.BeginIsolatedScope()
                Dim user = SilaExecutionUserContext.Current
                user.User = request.Actor.ToString(CultureInfo.InvariantCulture)
                user.UserDr = userDr
                user.ProgDt = request.ProgramSnapshot
                user.ProgDr = request.ProgramSnapshot.Rows(0)
                user.CurrentBranchID = request.WorkBranch

                request.CurrencyAccess = VelratoModuleAccessService.ScopeAvailable("Currency")
                ' Only a foreign-currency request needs currency access to be captured. A
                ' base-currency request passes here even without it.
                If request.CurrencyID <> request.BaseCurrencyID AndAlso Not request.CurrencyAccess Then
                    request.CaptureState = SilaScopedAccountBalanceState.Denied
                    Return
                End If
                request.Predicate =
                    SilaPermissionEvaluator.ResourceScopePredicateFor(permissionSubject,
                                                                      "accounting.balances", "Access")
                ' Actor 0 always sees all branches. Others see all branches only when the legacy
                ' ShowAllBranches permission allows execution.
                request.SeeAll = request.Actor = 0 OrElse
                    SilaPermissionEvaluator.EvaluateLegacyPermissionFor(permissionSubject,
                                                                        "ShowAllBranches",
                                                                        False).ExecuteAllowed
            End Using

            ' The source binding is stored so that both reads can detect a company rebind between
            ' capture and read.
            request.SourceBinding = snapshot.NativeSourceBinding
            If request.Generation = SilaPermissionEvaluator.GenerationForReader(request.Source,
                                                                                request.Actor) AndAlso
                    LocalCurrent(request) Then request.CaptureState = SilaScopedAccountBalanceState.Complete
        Catch ex As Exception
            VelratoFailureDiagnostics.Capture(ex, "ScopedAccountBalance.Authority", "", Nothing)
            ' Unexpected errors make the request Unavailable, not Denied, so callers can tell a
            ' fault from a refusal.
            request.CaptureState = SilaScopedAccountBalanceState.Unavailable
        End Try
    End Sub

    Private Shared Sub HydrateScope(request As SilaScopedAccountBalanceRequest)
        ' Only Complete requests get a scope. A denied or failed capture keeps its state.
        If request Is Nothing OrElse request.CaptureState <> SilaScopedAccountBalanceState.Complete Then Return

        Try
            Using connection As New SqlConnection(request.Source)
                connection.Open()
                Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                    request.Scope = ReadBranchSnapshot(connection, transaction, request)
                    ' A company with privacy enabled makes the request Unavailable. Both reads
                    ' also refuse such a scope.
                    If request.Scope.PrivacyEnabled Then
                        request.CaptureState = SilaScopedAccountBalanceState.Unavailable
                    End If
                    transaction.Commit()
                End Using
            End Using
        Catch ex As UnauthorizedAccessException
            ' UnauthorizedAccessException is mapped to Denied, and any other failure to
            ' Unavailable.
            request.CaptureState = SilaScopedAccountBalanceState.Denied
        Catch ex As Exception
            VelratoFailureDiagnostics.Capture(ex, "ScopedAccountBalance.Scope", "", Nothing)
            request.CaptureState = SilaScopedAccountBalanceState.Unavailable
        End Try
    End Sub

    ''' <summary>
    ''' Reads inside a transaction the caller owns. The transaction must be serializable, must
    ''' belong to the given connection and company, and is not committed here. Every refusal returns
    ''' a result carrying the reason state.
    ''' </summary>
    Public Shared Function Read(
        connection As SqlConnection,
        transaction As SqlTransaction,
        request As SilaScopedAccountBalanceRequest) As SilaScopedAccountBalanceResult
        If request Is Nothing Then Return Failed(Nothing, SilaScopedAccountBalanceState.Unavailable)
        If request.CaptureState <> SilaScopedAccountBalanceState.Complete Then
            Return Failed(request, request.CaptureState)
        End If
        Try
            If request.TreeID <= 0 OrElse connection Is Nothing OrElse transaction Is Nothing OrElse
                    Not ReferenceEquals(transaction.Connection, connection) OrElse
                    transaction.IsolationLevel <> IsolationLevel.Serializable OrElse
                    Not SameCompany(connection.ConnectionString, request.Source) Then _
                Return Failed(request, SilaScopedAccountBalanceState.Unavailable)
            SilaPermissionPriorPolicyStore.LockCompanyForRead(connection, transaction)
            If SilaPermissionPriorPolicyStore.ReadSourceBinding(connection, transaction) <> request.SourceBinding OrElse
                    SilaPermissionEvaluator.GenerationForReader(request.Source, request.Actor) <> request.Generation Then _
                Return Failed(request, SilaScopedAccountBalanceState.Denied)
            Dim scope = ReadBranchSnapshot(connection, transaction, request)
            If scope.PrivacyEnabled Then Return Failed(request, SilaScopedAccountBalanceState.Unavailable)
            ' A request without a scope adopts the one just read. Otherwise the branch scope must
            ' carry the same stamp as at capture, or the read is refused as Unavailable.
            If request.Scope Is Nothing Then request.Scope = scope
            If scope.Stamp <> request.Scope.Stamp Then Return Failed(request, SilaScopedAccountBalanceState.Unavailable)

            Using command = New SqlCommand With {.Connection = connection, .Transaction = transaction}
                Using dataSet As New DataSet
                    Dim filter = LedgerFilter(request, command)
                    ' With any date bound, a line counts as matching only when its journal header
                    ' has a document date.
                    Dim currentColumnMatch = If(request.FromInclusive.HasValue OrElse request.ToExclusive.HasValue,
                        " AND n.DocumentDate IS NOT NULL", "")
                    ' A base-currency read sums ma minus da, and any other currency sums Currma
                    ' minus Currda. For example, ma 500 and da 200 give 300.
                    Dim amount = If(request.CurrencyID = request.BaseCurrencyID,
                                "ISNULL(q.ma,0)-ISNULL(q.da,0)",
                                "ISNULL(q.Currma,0)-ISNULL(q.Currda,0)")
                    ' ISNULL around SUM makes an account with no matching lines read as 0 rather
                    ' than NULL, so the single-row check below still holds.
                    command.CommandText = "SELECT DISTINCT n.SaveUser AS OwnerUser,n.DocumentType AS SheetID,CASE WHEN q.DocumentType=n.DocumentType AND q.DocumentID=n.DocumentID AND ISNULL(n.Del,0)<>1 AND ISNULL(n.DocumentWait,1)<>1" & currentColumnMatch & " THEN 1 ELSE 0 END AS IdentityMatches FROM dbo.TblQaid q WITH(HOLDLOCK) LEFT JOIN dbo.TblQaidNo n WITH(HOLDLOCK) ON n.QaidID=q.QaidID WHERE " & filter & ";" &
                        "SELECT ISNULL(SUM(" & amount & "),0) AS Amount FROM dbo.TblQaid q WITH(HOLDLOCK) LEFT JOIN dbo.TblQaidNo n WITH(HOLDLOCK) ON n.QaidID=q.QaidID WHERE " & filter & ";" &
                        LegacyOpeningGuardSql(request, command, False)

                    Using adapter As New SqlDataAdapter(command)
                        adapter.Fill(dataSet)
                    End Using
                    ' Three result sets are expected: coverage rows, one amount row and one guard
                    ' row.
                    If dataSet.Tables.Count <> 3 OrElse dataSet.Tables(1).Rows.Count <> 1 OrElse
                            dataSet.Tables(2).Rows.Count <> 1 Then _
                            Return Failed(request, SilaScopedAccountBalanceState.Unavailable)
                    If Not Convert.ToBoolean(dataSet.Tables(2).Rows(0)("AccountExists"),
                                 CultureInfo.InvariantCulture) Then _
                            Return Failed(request, SilaScopedAccountBalanceState.Unavailable)
                    ' A coverage refusal means the actor may not see some matched rows, so it
                    ' reports Denied rather than Unavailable.
                    If Not ValidateCoverage(request, dataSet.Tables(0)) Then _
                            Return Failed(request, SilaScopedAccountBalanceState.Denied)
                    Dim ledgerAmount = Convert.ToDecimal(
                        dataSet.Tables(1).Rows(0)("Amount"), CultureInfo.InvariantCulture)
                    Dim legacyOpeningAmount = Convert.ToDecimal(
                        dataSet.Tables(2).Rows(0)("LegacyOpening"), CultureInfo.InvariantCulture)
                    ' The balance is the ledger amount plus the guard's LegacyOpening amount. For
                    ' example, a ledger of 300 and an opening of 50 give 350.
                    Return New SilaScopedAccountBalanceResult(
                        request, SilaScopedAccountBalanceState.Complete, ledgerAmount + legacyOpeningAmount)
                End Using
            End Using
        Catch ex As UnauthorizedAccessException
            Return Failed(request, SilaScopedAccountBalanceState.Denied)
        Catch ex As Exception
            VelratoFailureDiagnostics.Capture(ex, "ScopedAccountBalance.Read", "", Nothing)
            Return Failed(request, SilaScopedAccountBalanceState.Unavailable)
        End Try
    End Function

    Friend Shared Function LegacyOpeningPredicate(
        request As SilaScopedAccountBalanceRequest,
        command As SqlCommand) As String
        Dim scope = request.Scope
        ' The opening counts as in scope when no branch scope applies, when all branches are
        ' visible, or when the main branch is among the visible IDs.
        Dim branchInScope = scope Is Nothing OrElse Not scope.Enabled OrElse scope.AllBranches OrElse
            scope.IDs.Contains(scope.MainID)
        ' Any specific project excludes the opening. For example, ProjectID 7 sets @openingInScope
        ' to 0, while no project or project 0 keeps it.
        Dim projectInScope = Not request.ProjectID.HasValue OrElse request.ProjectID.Value = 0
        command.Parameters.Add("@openingInScope", SqlDbType.Bit).Value = branchInScope AndAlso projectInScope
        ' A missing cost centre or date bound is sent as NULL, and the predicate treats NULL as no
        ' restriction.
        command.Parameters.Add("@openingCost", SqlDbType.BigInt).Value = If(request.CostCenterID.HasValue, CObj(request.CostCenterID.Value), DBNull.Value)
        command.Parameters.Add("@openingFrom", SqlDbType.DateTime2).Value = If(request.FromInclusive.HasValue, CObj(request.FromInclusive.Value), DBNull.Value)
        command.Parameters.Add("@openingTo", SqlDbType.DateTime2).Value = If(request.ToExclusive.HasValue, CObj(request.ToExclusive.Value), DBNull.Value)
        Return "d.StateID=1 AND d.StateCode=1 AND r.ModeCode IN(1,3) AND r.StatusCode=7 AND " &
               "r.OpeningModeCode=1 AND ISNULL(r.OpeningQaidID,0)=0 AND ISNULL(b.OpeningAmount,0)<>0 " &
               "AND @inScope=1 AND (@cost IS NULL OR ISNULL(b.TreeCostID,0)=@cost) " &
               "AND (@from IS NULL OR r.NewPeriodFromDate>=@from) " &
               "AND (@until IS NULL OR r.NewPeriodFromDate<@until)"
    End Function

    ''' <summary>
    ''' Builds SQL that reports whether the account has a nonzero opening balance still lacking an
    ''' opening journal, plus whether the account exists and is not deleted.
    ''' </summary>
    Friend Shared Function LegacyOpeningRefusalSql(
        request As SilaScopedAccountBalanceRequest,
        command As SqlCommand,
        allCurrencies As Boolean) As String
        command.Parameters.Add("@openingTree", SqlDbType.BigInt).Value = request.TreeID
        command.Parameters.Add("@openingCurr", SqlDbType.BigInt).Value = request.CurrencyID
        ' Base-currency requests, or callers asking for all currencies, check openings in every
        ' currency rather than only the requested one.
        command.Parameters.Add("@openingAllCurrencies", SqlDbType.Bit).Value = allCurrencies OrElse request.CurrencyID = request.BaseCurrencyID
        command.Parameters.Add("@openingTo", SqlDbType.DateTime2).Value = If(request.ToExclusive.HasValue, CObj(request.ToExclusive.Value), DBNull.Value)
        ' The rollover check runs through sp_executesql only after the tables and the
        ' OpeningModeCode column are found. The batch therefore compiles on databases without
        ' them, and @missingOpening stays 0 there.
        Return "DECLARE @missingOpening bit=0; " &
               "IF OBJECT_ID(N'dbo.TblFiscalYearRollover',N'U') IS NOT NULL " &
               "AND OBJECT_ID(N'dbo.TblFiscalYearRolloverBalance',N'U') IS NOT NULL " &
               "AND OBJECT_ID(N'dbo.TblFiscalYearDatabaseState',N'U') IS NOT NULL " &
               "AND COL_LENGTH(N'dbo.TblFiscalYearRollover',N'OpeningModeCode') IS NOT NULL " &
               "EXEC sys.sp_executesql N'SELECT @missing=CONVERT(bit,CASE WHEN EXISTS(SELECT 1 " &
               "FROM dbo.TblFiscalYearDatabaseState d WITH(HOLDLOCK) JOIN dbo.TblFiscalYearRollover r WITH(HOLDLOCK) " &
               "ON r.RolloverID=d.RolloverID JOIN dbo.TblFiscalYearRolloverBalance b WITH(HOLDLOCK) ON b.RolloverID=r.RolloverID " &
               "WHERE d.StateID=1 AND d.StateCode=1 AND r.ModeCode IN(1,3) AND r.StatusCode=7 " &
               "AND r.OpeningModeCode=1 AND ISNULL(r.OpeningQaidID,0)=0 AND b.TreeID=@tree " &
               "AND ISNULL(b.OpeningAmount,0)<>0 AND (@all=1 OR b.CurrID=@curr) " &
               "AND (@until IS NULL OR r.NewPeriodFromDate<@until)) THEN 1 ELSE 0 END)', " &
               "N'@tree bigint,@curr bigint,@all bit,@until datetime2,@missing bit OUTPUT'," &
               "@tree=@openingTree,@curr=@openingCurr,@all=@openingAllCurrencies,@until=@openingTo," &
               "@missing=@missingOpening OUTPUT; " &
               "SELECT @missingOpening AS HasUnrepresentedOpening," &
               "CONVERT(bit,CASE WHEN EXISTS(SELECT 1 FROM dbo.TblTree t WITH(HOLDLOCK) " &
               "WHERE t.TreeID=@openingTree AND ISNULL(t.Del,0)=0) THEN 1 ELSE 0 END) AS AccountExists;"
    End Function

End Class
