' Reads account balances on a worker thread and shapes them for register and chart displays. Each
' read in ReadAccountsAsync and ReadOtherBalanceMarkersAsync captures a context through
' CaptureLocalContext, runs a synchronous local reader under Task.Run, then checks LocalCurrent,
' so a result computed against a context that is no longer current is replaced by an unavailable
' or empty answer. The register and chart-family reads pick between a per-currency path, whose
' rows are formatted against the base currency, and a base-currency path that keeps only complete
' amounts.
Imports System.Threading

Partial Public NotInheritable Class SilaScopedAccountBalance

    ''' <summary>
    ''' Rows map account ID to formatted currency lines on the multi path or to a plain amount
    ''' otherwise; the raw currency rows travel along only on the multi path and are Nothing on the
    ''' other.
    ''' </summary>
    Public Shared Async Function ReadRegisterBalancesAsync(
        connectionString As String,
        accountIDs As IEnumerable(Of Long),
        baseCurrencyID As Long,
        costCenterID As Long?,
        multi As Boolean,
        Optional cancellationToken As CancellationToken = Nothing) As Task(Of SilaAccountRegisterBalances)

        Dim rows As New Dictionary(Of Long, Object)
        If multi Then
            Dim currencies = Await ReadAccountCurrenciesAtCostAsync _
                (connectionString, accountIDs, baseCurrencyID, costCenterID, cancellationToken)
            For Each pair In currencies.Rows
                cancellationToken.ThrowIfCancellationRequested()
                rows.Add(pair.Key, FormatCurrencyBalanceLines(pair.Value, baseCurrencyID))
            Next
            Return New SilaAccountRegisterBalances(currencies.Request, rows, currencies.Rows)
        End If

        Dim balances = Await ReadAccountsAsync _
            (connectionString, accountIDs, baseCurrencyID, baseCurrencyID, Nothing, Nothing, Nothing, costCenterID,
             Nothing, cancellationToken)
        For Each pair In balances.Rows
            cancellationToken.ThrowIfCancellationRequested()
            ' Incomplete balances are skipped, so an account that could not be fully read gets no
            ' row rather than a partial amount.
            If pair.Value.IsComplete Then rows.Add(pair.Key, pair.Value.Amount.Value)
        Next
        Return New SilaAccountRegisterBalances(balances.Request, rows, Nothing)

    End Function

    ''' <summary>
    ''' Reads the accounts named by the keys of parents; on the base-currency path the amounts are
    ''' rolled up through that map before being returned.
    ''' </summary>
    Friend Shared Async Function ReadChartFamilyBalancesAsync(
        connectionString As String,
        parents As Dictionary(Of Long, Long),
        baseCurrencyID As Long,
        costCenterID As Long?,
        multi As Boolean,
        cancellationToken As CancellationToken) As Task(Of SilaAccountRegisterBalances)

        Dim rows As New Dictionary(Of Long, Object)
        If multi Then
            Dim currencies = Await ReadCurrencyBatchAsync _
                (connectionString, parents.Keys, baseCurrencyID, costCenterID, parents, cancellationToken)
            For Each pair In currencies.Rows
                cancellationToken.ThrowIfCancellationRequested()
                rows.Add(pair.Key, FormatCurrencyBalanceLines(pair.Value, baseCurrencyID))
            Next
            Return New SilaAccountRegisterBalances(currencies.Request, rows, currencies.Rows)
        End If

        Dim balances = Await ReadAccountsAsync _
            (connectionString, parents.Keys, baseCurrencyID, baseCurrencyID, Nothing, Nothing, Nothing, costCenterID,
             Nothing, cancellationToken)
        Dim decimals = balances.Rows.Where(Function(pair) pair.Value.IsComplete) _
            .ToDictionary(Function(pair) pair.Key, Function(pair) pair.Value.Amount.Value)
        ' RollUpChartFamilies receives the same dictionary that is copied into rows afterwards, so
        ' whatever it leaves there is what the caller sees; only complete amounts are in it when
        ' it is called.
        RollUpChartFamilies(parents, decimals, cancellationToken)
        For Each pair In decimals
            rows.Add(pair.Key, pair.Value)
        Next
        Return New SilaAccountRegisterBalances(balances.Request, rows, Nothing)

    End Function

    Public Shared Async Function ReadAccountsAsync(
        connectionString As String,
        accountIDs As IEnumerable(Of Long),
        currencyID As Long,
        baseCurrencyID As Long,
        Optional selectedBranchID As Long? = Nothing,
        Optional fromInclusive As Date? = Nothing,
        Optional toExclusive As Date? = Nothing,
        Optional costCenterID As Long? = Nothing,
        Optional projectID As Long? = Nothing,
        Optional cancellationToken As CancellationToken = Nothing) As Task(Of SilaScopedAccountBalanceBatchResult)

        ' A null list is treated as empty, and Distinct keeps first-occurrence order, so {7, 3, 7}
        ' becomes {7, 3}.
        Dim ids = If(accountIDs, Enumerable.Empty(Of Long)).Distinct.ToArray
        ' Validation runs after de-duplication, so {4, 0} throws instead of reading account 4.
        If ids.Any(Function(id) id <= 0) Then Throw New ArgumentException("Invalid account identity.", NameOf(accountIDs))
        Dim context = CaptureLocalContext _
            (connectionString, 0L, currencyID, baseCurrencyID, selectedBranchID, fromInclusive, toExclusive,
             costCenterID, projectID)
        ' Because the token is also given to Task.Run, a token cancelled before the work starts
        ' cancels the task and the Await throws.
        Dim result = Await Task.Run _
            (Function() ReadAccountsLocal(context, ids, cancellationToken), cancellationToken)
        cancellationToken.ThrowIfCancellationRequested()
        ' When the captured context is no longer current, the computed result is dropped and
        ' FailedAccounts is returned for the requested IDs with the Unavailable state.
        If Not LocalCurrent(context) Then Return FailedAccounts(context, ids, SilaScopedAccountBalanceState.Unavailable)
        Return result

    End Function

    Public Shared Async Function ReadOtherBalanceMarkersAsync(
        connectionString As String,
        accountIDs As IEnumerable(Of Long),
        shownCurrencyID As Long,
        baseCurrencyID As Long,
        showsAllCurrencies As Boolean,
        Optional selectedBranchID As Long? = Nothing,
        Optional costCenterID As Long? = Nothing,
        Optional projectID As Long? = Nothing,
        Optional cancellationToken As CancellationToken = Nothing) As Task(Of Dictionary(Of Long, String))

        ' Unlike ReadAccountsAsync, non-positive IDs are dropped without an error, and an empty
        ' list returns before any context is captured.
        Dim ids = If(accountIDs, Enumerable.Empty(Of Long)).Where(Function(id) id > 0).Distinct.ToArray
        If ids.Length = 0 Then Return New Dictionary(Of Long, String)
        ' Per-currency markers are used only when not all currencies are shown and IsSysMultiCurr
        ' is set and true; a Nothing flag counts as false.
        Dim multi = Not showsAllCurrencies AndAlso IsSysMultiCurr IsNot Nothing AndAlso CBool(IsSysMultiCurr)
        ' Both currency slots get baseCurrencyID and the date, cost center and project slots stay
        ' empty; the shown currency, cost center and project go straight to the local reader.
        Dim context = CaptureLocalContext _
            (connectionString, 0L, baseCurrencyID, baseCurrencyID, selectedBranchID, Nothing, Nothing, Nothing, Nothing)
        Dim result = Await Task.Run _
            (Function() ReadOtherBalanceMarkersLocal _
             (context, ids, shownCurrencyID, multi, costCenterID, projectID, cancellationToken), cancellationToken)
        cancellationToken.ThrowIfCancellationRequested()
        ' A missing or stale context yields an empty dictionary rather than the computed markers.
        If context Is Nothing OrElse Not LocalCurrent(context) Then Return New Dictionary(Of Long, String)
        Return result

    End Function

End Class
