' Loads the account search grid. The search entry points normalize the current search text and
' turn it into a request signature, then hand off to RunFillGridRequestAsync. That runner cancels
' any load still in flight, increments a version counter and awaits FillGRidTree. FillGRidTree
' queries balance rows and optional party rows, interleaves them into one page, optionally appends
' that page to the rows already shown, and binds the result. The pieces share _fillGridCTS, the
' in-flight and last-applied signatures, _fillGridRequestVersion, the page offsets and
' _appendPage, and each await is followed by checks that drop results from a superseded request.
Imports System.Data.SqlClient
Imports System.Threading
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraBars.Alerter
Imports DevExpress.XtraTreeList
Imports Bunifu
Imports DevExpress.Data.Filtering
Imports Newtonsoft.Json
Imports System.Net.Http
Imports System.Runtime.InteropServices
Imports System.Web

Partial Public Class FrmSearchTree
    Inherits DevExpress.XtraEditors.XtraForm

#Region "Legacy Fill Grid Pipeline"
    Private Async Function RunFillGridRequestAsync(Optional normalizedSearchText As String = Nothing, Optional requestSignature As String = Nothing) As Task
        If IsFormUnavailable() OrElse Not SearchCompanyUnchanged() Then Exit Function
        Dim searchText = If(normalizedSearchText, NormalizeSearchText(GetCurrentSearchText))
        Dim phaseOneSignature = If(requestSignature, BuildFillGridSignature(searchText))

        ' A request with the same signature is already loading, so this duplicate is dropped
        ' instead of restarting it.
        If String.Equals(_fillGridRequestSignature, phaseOneSignature, StringComparison.Ordinal) Then Exit Function

        ' Cancelling the old token alone is not enough, because an older query may already have
        ' returned. The incremented version lets every later stage tell whether this request is
        ' still the newest.
        CancelFillGridRequest()
        _fillGridCTS = New CancellationTokenSource()
        _fillGridRequestSignature = phaseOneSignature
        Dim requestVersion = System.Threading.Interlocked.Increment(_fillGridRequestVersion)

        Dim ct As CancellationToken = _fillGridCTS.Token
        ' The grid stays disabled until the Finally block. Only the request whose version is still
        ' current re-enables it, so an older request that finishes late does not unlock the grid
        ' while a newer one is loading.
        GridControl1.Enabled = False

        Try
            Await FillGRidTree(ct, requestVersion, BuildFillGridSql(searchText), searchText)
            ' The last-applied signature and time are recorded only when this request stayed
            ' current. RefreshCurrentGridAsync uses them for its throttle, and SearchTreeAsync
            ' uses them to drop repeated auto-searches.
            If ct.IsCancellationRequested OrElse IsFormUnavailable() OrElse requestVersion <> _fillGridRequestVersion Then Exit Function
            _lastAppliedRequestSignature = phaseOneSignature
            _lastAppliedRequestUtc = DateTime.UtcNow
        Catch ex As OperationCanceledException
            ' Expected while a newer request replaces the visible grid.
        Catch ex As ObjectDisposedException
            ' The form can close while a slow lookup is finishing.
        Catch ex As SqlException When ct.IsCancellationRequested OrElse requestVersion <> _fillGridRequestVersion OrElse IsFormUnavailable()
            ' Ignore stale SQL failures after cancellation or form closure.
        Finally
            If requestVersion = _fillGridRequestVersion AndAlso Not IsFormUnavailable() Then
                GridControl1.Enabled = True
            End If
            ' The in-flight signature is cleared only if it is still this request's; a newer
            ' request will already have replaced it.
            If String.Equals(_fillGridRequestSignature, phaseOneSignature, StringComparison.Ordinal) Then
                _fillGridRequestSignature = String.Empty
            End If
        End Try
    End Function

    Private Async Function RefreshCurrentGridAsync(Optional markAutoSearchSkip As Boolean = False) As Task
        If IsFormUnavailable() Then Exit Function
        Await AwaitSubLedgerScopeAsync()
        If IsFormUnavailable() Then Exit Function

        Dim searchText = NormalizeSearchText(GetCurrentSearchText())
        Dim phaseOneSignature = BuildFillGridSignature(searchText)
        ' Skips a refresh of the same signature applied under 1000 ms ago. If a result was applied
        ' at t, a refresh at t+400 ms exits and one at t+1200 ms runs. Passing markAutoSearchSkip
        ' bypasses this throttle.
        If Not markAutoSearchSkip AndAlso String.Equals(phaseOneSignature, _lastAppliedRequestSignature, StringComparison.Ordinal) AndAlso (DateTime.UtcNow - _lastAppliedRequestUtc).TotalMilliseconds < 1000 Then Exit Function

        ' Records the signature through the same routine the manual path in SearchTreeAsync uses
        ' before its run.
        If markAutoSearchSkip Then MarkPendingAutoSearchSkip(phaseOneSignature)

        Await RunFillGridRequestAsync(searchText, phaseOneSignature)
    End Function

    Private Async Function SearchTreeAsync(Optional isAutoSearch As Boolean = False) As Task
        If Not FormLoadOk OrElse IsFormUnavailable() Then Exit Function
        Await AwaitSubLedgerScopeAsync()
        If IsFormUnavailable() Then Exit Function

        Dim searchText = NormalizeSearchText(GetCurrentSearchText())
        Dim requestSignature = BuildFillGridSignature(searchText)

        ' Auto-searches are dropped when a pending skip matches or when the grid already shows
        ' this signature. Manual searches always reach the runner.
        If isAutoSearch AndAlso ShouldSkipPendingAutoSearch(requestSignature) Then
            Exit Function
        End If

        If isAutoSearch AndAlso String.Equals(requestSignature, _lastAppliedRequestSignature, StringComparison.Ordinal) Then
            Exit Function
        End If

        If Not isAutoSearch Then
            MarkPendingAutoSearchSkip(requestSignature)
        End If
        Await RunFillGridRequestAsync(searchText, requestSignature)
    End Function
#End Region

    ''' <summary>
    ''' When called without a version, requestVersion is 0, which turns off the version check at the
    ''' staleness test below. Without a token, ct cannot be cancelled.
    ''' </summary>
    Public Async Function FillGRidTree(Optional ct As CancellationToken = Nothing, Optional requestVersion As Integer = Nothing, Optional finalSql As String = Nothing, Optional normalizedSearchText As String = Nothing) As Task
        Dim searchText = If(normalizedSearchText, NormalizeSearchText(GetCurrentSearchText()))
        Dim sqlText = If(finalSql, BuildFillGridSql(searchText))
        Dim sqlTextParty = If(PartyRowsActive(), BuildPartyRowsSql(searchText), "")
        ' Source, user, permission, offsets and the append flag are captured before any await.
        ' That lets the code detect a company, user or permission change that happens while the
        ' queries run.
        Dim resultsSource = VelratoReadOnlyDataLoader.CaptureCompanySource()
        Dim requestActor = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
        Dim requestPermission = VelratoWorkspaceAuthorizationService.CurrentPermissionIdentity()
        Dim accountOffset = _accountPageOffset
        Dim partyOffset = _partyPageOffset
        Dim appendRequested = _appendPage

        ct.ThrowIfCancellationRequested()
        Dim sh As DataTable = Nothing
        Dim shp As DataTable = Nothing
        ' With the memo switch on, both queries go in one batch and come back as two tables.
        ' Otherwise the queries run one after another.
        If sqlTextParty <> "" AndAlso VelratoStartupPerformanceSwitches.AccountSearchScopeMemo Then
            Dim resultSets = Await VelratoReadOnlyDataLoader.ExecuteCapturedDataSetBatchAsync({sqlText, sqlTextParty}, resultsSource, 30, ct)
            sh = resultSets.Tables(0)
            shp = resultSets.Tables(1)
        Else
            sh = Await VelratoReadOnlyDataLoader.ExecuteCapturedDataTableAsync(sqlText, resultsSource, 30, ct)
            If sqlTextParty <> "" Then
                shp = Await VelratoReadOnlyDataLoader.ExecuteCapturedDataTableAsync(sqlTextParty, resultsSource, 30, ct)
            End If
        End If
        ' The balance row count is taken before party rows are appended to sh. The paging loop
        ' treats rows at or after this index as party rows.
        Dim balanceRowCount = sh.Rows.Count
        If shp IsNot Nothing Then
            AppendPartyRows(sh, shp)
        End If

        ' A cancelled, superseded or closed-form request, or one whose company source changed,
        ' exits before anything touches the grid.
        If ct.IsCancellationRequested OrElse IsFormUnavailable() OrElse (requestVersion <> 0 AndAlso requestVersion <> _fillGridRequestVersion) OrElse
           Not String.Equals(resultsSource, VelratoReadOnlyDataLoader.CaptureCompanySource(), StringComparison.Ordinal) Then
            Exit Function
        End If

        Dim tableToShow As DataTable = sh.Clone()
        Dim sourceIndex = 0
        Dim partyIndex = 0
        ' Alternates one balance row and one party row until the page is full. With SearchPageSize
        ' 5, 3 balance and 4 party rows, the order is B0,P0,B1,P1,B2, so sourceIndex=3 and
        ' partyIndex=2. hasAnotherPage is then true because 3+2 < 7.
        While tableToShow.Rows.Count < SearchPageSize AndAlso (sourceIndex < balanceRowCount OrElse balanceRowCount + partyIndex < sh.Rows.Count)
            If sourceIndex < balanceRowCount Then
                tableToShow.ImportRow(sh.Rows(sourceIndex))
                sourceIndex += 1
            End If
            If tableToShow.Rows.Count < SearchPageSize AndAlso balanceRowCount + partyIndex < sh.Rows.Count Then
                tableToShow.ImportRow(sh.Rows(balanceRowCount + partyIndex))
                partyIndex += 1
            End If
        End While
        ' The next offsets advance by the rows consumed from each set, so the next page starts
        ' where this one stopped.
        _nextAccountPageOffset = accountOffset + sourceIndex
        _nextPartyPageOffset = partyOffset + partyIndex
        Dim hasAnotherPage = sourceIndex < balanceRowCount OrElse balanceRowCount + partyIndex < sh.Rows.Count

        Dim tableForDisplay As DataTable = tableToShow
        Dim existingGridTable = TryCast(GridControl1.DataSource, DataTable)
        ' In append mode, a copy of the current grid table gets only the page rows whose TreeID is
        ' not already present. This requires every row's TreeID to convert to Long.
        If appendRequested AndAlso existingGridTable IsNot Nothing Then
            tableForDisplay = existingGridTable.Copy()
            Dim existingTreeIds As New HashSet(Of Long)(tableForDisplay.Rows.Cast(Of DataRow)().Select(Function(r) CLng(r("TreeID"))))
            For Each pageRow As DataRow In tableToShow.Rows
                If existingTreeIds.Add(CLng(pageRow("TreeID"))) Then
                    tableForDisplay.ImportRow(pageRow)
                End If
            Next
        End If
        _appendPage = False
        BtnMoreResults.Visible = True
        BtnMoreResults.Enabled = hasAnotherPage
        LabelSearchStatus.Text = "النتائج المعروضة: " & tableForDisplay.Rows.Count.ToString("n0") & If(hasAnotherPage, " — توجد نتائج إضافية", "")
        ' If the user or permission changed during the queries, the table is not bound.
        If requestActor <> VelratoWorkspaceAuthorizationService.CurrentUserNumber() OrElse requestPermission <> VelratoWorkspaceAuthorizationService.CurrentPermissionIdentity() Then Exit Function
        ' Tags the table with the actor, permission and source it was loaded under, for code that
        ' later reads these properties.
        tableForDisplay.ExtendedProperties("BalanceRowActor") = requestActor
        tableForDisplay.ExtendedProperties("BalanceRowPermission") = requestPermission
        tableForDisplay.ExtendedProperties("BalanceRowSource") = resultsSource
        PrepareSearchBalanceColumns(tableForDisplay)
        ' The source signature combines the company source, the SQL text and the party offset, so
        ' each page and query yields a distinct signature.
        ApplyGridDataSource(tableForDisplay, SearchSourceSignature(resultsSource, $"{sqlText}|{partyOffset}"))
        UpdateTreeGroupExpansion(searchText, requestVersion)
        TryFocusSearchBox()
        ' Balances are refreshed on the table actually bound to the grid, which is read back from
        ' GridControl1 rather than taken from tableForDisplay.
        Await RefreshSearchAccountBalancesAsync(TryCast(GridControl1.DataSource, DataTable), ct)

    End Function

End Class
