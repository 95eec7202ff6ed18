' Builds a scoped account balance report for a web session and reads per-account currency data for
' local callers. The web path first rejects malformed input. It then pins the session id into the
' SQL session context and resolves, inside one serializable transaction, the user, branch, base
' currency, capability, permissions, cost center, project and currency into a
' SilaScopedAccountBalanceRequest. After commit, WebAuthorityCurrent repeats the authority checks
' on a fresh connection, the report is read, and LiveCurrent must still hold afterwards. The async
' local readers capture context before running on the thread pool and drop or empty their results
' when LocalCurrent no longer holds.
Imports System.Globalization

Partial Public NotInheritable Class SilaScopedAccountBalance

    Friend Shared Function ReadWebAccountReportScoped(ByVal source As String, ByVal sessionID As Guid, ByVal actor As Long,
                                                      ByVal selection As SilaAccountBalanceReportSelection,
                                                      ByVal capability As String, ByVal rootID As Long,
                                                      ByVal fromInclusive As DateTime?, ByVal toExclusive As DateTime?,
                                                      ByVal selectedBranch As Long?, ByVal selectedCurrency As Long,
                                                      ByVal selectedCost As Long?, ByVal selectedProject As Long?) As SilaAccountBalanceReportResult
        ' Declared outside the Try so the Catch can pass FailedAccountReport whatever request
        ' exists; it stays Nothing until every capture check has passed.
        Dim request As SilaScopedAccountBalanceRequest = Nothing
        Try
            ' Fails closed before touching the database: an empty session, a non-positive actor, a
            ' negative root or id, an unknown capability key, a zero root for customer debts, or
            ' an empty or inverted range (from equal to to also fails) all return a failed report.
            ' Zero is allowed for branch, cost, project and currency and means "not chosen".
            If sessionID = Guid.Empty OrElse actor <= 0 OrElse rootID < 0 OrElse
               (rootID = 0 AndAlso capability = "accounting.customerdebts") OrElse selection Is Nothing OrElse
               ((capability <> "accounting.balances" AndAlso capability <> "accounting.customerdebts") OrElse
                selectedCurrency < 0 OrElse (selectedBranch IsNot Nothing AndAlso selectedBranch.Value < 0) OrElse
                (selectedCost IsNot Nothing AndAlso selectedCost.Value < 0) OrElse
                (selectedProject IsNot Nothing AndAlso selectedProject.Value < 0) OrElse
                (fromInclusive IsNot Nothing AndAlso toExclusive IsNot Nothing AndAlso fromInclusive.Value >= toExclusive.Value)) Then
                Return FailedAccountReport(Nothing)
            End If

            ' Pooling is off so each report runs on its own physical session, and the read-only
            ' session key set below belongs to this call alone.
            Dim builder As New SqlClient.SqlConnectionStringBuilder(source) With {.Pooling = False}
            Dim reported As SilaAccountBalanceReportResult
            Using connection As New SqlClient.SqlConnection(builder.ConnectionString)
                connection.Open()
                ' Set before any query so the sila_web functions read afterwards see this web
                ' session; read_only=1 stops later statements on this connection from changing the
                ' key.
                VelratoStoreRepository.Exec(connection, Nothing, "EXEC sys.sp_set_session_context @key=N'sila_web_session',@value=@s,@read_only=1",
                                         "@s", sessionID.ToString())
                ' Serializable keeps the authority, cost center, project and currency rows read
                ' below stable until the commit.
                Using transaction As SqlClient.SqlTransaction = connection.BeginTransaction(IsolationLevel.Serializable)
                    ' Yields a row only when the session user is the actor, the branch selection
                    ' resolves to a non-negative effective branch and the capability is allowed.
                    ' The base currency comes from the first settings row with ProgGroupNo null or
                    ' zero by IDNumber. A missing branch is sent as DBNull.
                    Dim context = VelratoStoreRepository.Table(connection, transaction,
                                                            "SELECT c.UserNo,d.CurrentBranchID,s.EffectiveBranchID,p.CurrID " &
                                                            "FROM sila_web.v1_ctx() c CROSS APPLY sila_web.v1_core_dimension_context(c.SessionID) d " &
                                                            "CROSS APPLY sila_web.v1_fn_financial_branch_selection(@branch) s " &
                                                            "CROSS APPLY(SELECT TOP(1) CurrID FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 " &
                                                            "ORDER BY IDNumber) p WHERE c.UserNo=@u AND s.EffectiveBranchID>=0 " &
                                                            "AND EXISTS(SELECT 1 FROM sila_web.v1_user_capabilities k WHERE k.CapabilityKey=@k " &
                                                            "AND k.Allowed=1)",
                                                            "@u", actor, "@k", capability, "@branch",
                                                            If(selectedBranch Is Nothing, DBNull.Value, CType(selectedBranch.Value, Object)))
                    ' No row means the session, user or capability was refused; more than one
                    ' would be ambiguous, so both fail.
                    If context.Rows.Count <> 1 Then
                        Return FailedAccountReport(Nothing)
                    End If
                    Dim authority = context.Rows(0)
                    ' A positive branch must resolve to itself, for example asking for 7 and
                    ' resolving to 3 fails; zero or no branch accepts whatever effective branch
                    ' was resolved.
                    If selectedBranch IsNot Nothing AndAlso selectedBranch.Value > 0 AndAlso
                       Convert.ToInt64(authority("EffectiveBranchID"), CultureInfo.InvariantCulture) <> selectedBranch.Value Then
                        Return FailedAccountReport(Nothing)
                    End If
                    Dim baseCurrencyID = Convert.ToInt64(authority("CurrID"), CultureInfo.InvariantCulture)
                    If baseCurrencyID <= 0 Then
                        Return FailedAccountReport(Nothing)
                    End If

                    ' This generation is stored on the request, and WebAuthorityCurrent rejects
                    ' the request if the reader's generation has changed since.
                    Dim generation = SilaPermissionEvaluator.GenerationForReader(source, actor)
                    Dim userRow = SilaPermissionDiagnostics.LoadLegacyRow(actor, source)
                    Dim snapshot = SilaPermissionEvaluator.SnapshotForSource(actor, source, generation)
                    If userRow Is Nothing OrElse snapshot Is Nothing OrElse snapshot.LoadFailed OrElse
                       snapshot.StoreUnavailable OrElse snapshot.UserNo <> actor Then
                        Return FailedAccountReport(Nothing)
                    End If
                    ' These columns are read by the permission checks below; a user row without
                    ' them fails rather than being treated as unrestricted.
                    For Each required In {"TreeCostID", "ChangeTreeCost", "ShowHideTree"}
                        If Not userRow.Table.Columns.Contains(required) Then
                            Return FailedAccountReport(Nothing)
                        End If
                    Next
                    Dim subject = SilaPermissionSubject.ForUser(actor, userRow, snapshot)
                    ' Asking for hidden accounts needs the ShowHideTree permission.
                    If selection.ShowHidden AndAlso
                       Not SilaPermissionEvaluator.EvaluateLegacyPermissionFor(subject, "ShowHideTree", False).ExecuteAllowed Then
                        Return FailedAccountReport(Nothing)
                    End If
                    ' Zero becomes Nothing, which means no cost or project filter. Negative values
                    ' were already rejected above.
                    Dim selectedCostID = If(selectedCost Is Nothing OrElse selectedCost.Value <= 0, DirectCast(Nothing, Long?), selectedCost)
                    Dim selectedProjectID = If(selectedProject Is Nothing OrElse selectedProject.Value <= 0, DirectCast(Nothing, Long?), selectedProject)

                    ' The card cost is resolved from the current branch, not the effective branch
                    ' used for the report.
                    Dim cardCostID = SilaFinancialCostScope.EffectiveCardCost(
                        connection, transaction, subject,
                        Convert.ToInt64(authority("CurrentBranchID"), CultureInfo.InvariantCulture))
                    Dim canChangeCard = SilaPermissionEvaluator.EvaluateLegacyPermissionFor(subject, "ChangeTreeCost", False).ExecuteAllowed
                    ' Without ChangeTreeCost an explicit cost must equal the card cost. With card
                    ' cost 5, passing 0 fails because 0 <> 5. With card cost 0, passing 0 passes
                    ' and leaves no filter.
                    If Not canChangeCard AndAlso selectedCost IsNot Nothing AndAlso selectedCost.Value <> cardCostID Then
                        Return FailedAccountReport(Nothing)
                    End If
                    If cardCostID > 0 AndAlso Not canChangeCard Then
                        ' A legitimate card has no empty cost mode to choose from.
                        If selectedCost IsNot Nothing AndAlso selectedCost.Value <> cardCostID Then
                            Return FailedAccountReport(Nothing)
                        End If
                        ' Forces the filter to the card cost even when the caller passed no cost,
                        ' so a user who may not change it cannot see other cost centers.
                        selectedCostID = cardCostID
                    End If
                    ' The cost center must exist and not be deleted. A hidden one is accepted only
                    ' with ShowHideTreeCost.
                    If selectedCostID IsNot Nothing Then
                        Dim canSeeHiddenCostCenter = SilaPermissionEvaluator.EvaluateLegacyPermissionFor(subject, "ShowHideTreeCost", False).ExecuteAllowed
                        If Convert.ToInt32(VelratoStoreRepository.Scalar(
                            connection, transaction,
                            "SELECT COUNT(*) FROM dbo.TblTreeCost WHERE TreeCostID=@cost AND ISNULL(Del,0)=0 " &
                            "AND (@hidden=1 OR ISNULL(HideTreeCost,0)=0)",
                            "@cost", selectedCostID.Value, "@hidden", canSeeHiddenCostCenter), CultureInfo.InvariantCulture) <> 1 Then
                            Return FailedAccountReport(Nothing)
                        End If
                    End If
                    ' The project must exist and not be deleted; an unchosen project skips this
                    ' check.
                    If selectedProjectID IsNot Nothing AndAlso
                       Convert.ToInt32(VelratoStoreRepository.Scalar(
                           connection, transaction,
                           "SELECT COUNT(*) FROM dbo.TblProject WHERE ProjectID=@project AND ISNULL(Del,0)=0",
                           "@project", selectedProjectID.Value), CultureInfo.InvariantCulture) <> 1 Then
                        Return FailedAccountReport(Nothing)
                    End If

                    ' Zero means the base currency. With base 1, passing 0 gives 1, and the
                    ' Currency module check below is skipped.
                    Dim selectedCurrencyID = If(selectedCurrency = 0, baseCurrencyID, selectedCurrency)
                    If selectedCurrencyID <> baseCurrencyID Then
                        ' The full settings row is loaded because the isolated execution context
                        ' below is filled from it before the module check.
                        Dim settings = VelratoStoreRepository.Table(
                            connection, transaction,
                            "SELECT TOP(1) * FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 " &
                            "ORDER BY IDNumber")
                        If settings.Rows.Count <> 1 Then
                            Return FailedAccountReport(Nothing)
                        End If
                        ' Current is filled only inside this isolated scope, so the Currency
                        ' module check runs as the actor. Returning from inside the Using still
                        ' disposes the scope.
                        Using isolated = SilaExecutionUserContext.BeginIsolatedScope()
                            With SilaExecutionUserContext.Current
                                .User = actor.ToString(CultureInfo.InvariantCulture)
                                .UserDr = userRow
                                .ProgDt = settings
                                .ProgDr = settings.Rows(0)
                                .CurrentBranchID = Convert.ToInt64(authority("CurrentBranchID"), CultureInfo.InvariantCulture)
                            End With
                            If Not VelratoModuleAccessService.ScopeAvailable("Currency") Then
                                Return FailedAccountReport(Nothing)
                            End If
                        End Using
                    End If
                    ' The resolved currency must exist and not be deleted; its name is carried
                    ' into the rebuilt selection.
                    Dim currencyTable = VelratoStoreRepository.Table(
                        connection, transaction,
                        "SELECT CurrName FROM dbo.TblCurrency WHERE CurrID=@currency AND ISNULL(Del,0)=0",
                        "@currency", selectedCurrencyID)
                    If currencyTable.Rows.Count <> 1 Then
                        Return FailedAccountReport(Nothing)
                    End If
                    ' Rebuilt with the resolved currency name in place of the caller's; every
                    ' other field is copied unchanged.
                    selection = New SilaAccountBalanceReportSelection(selection.TreeID, selection.ParentLevel,
                                                                      selection.DisplayLevel,
                                                                      selection.IndividualAccounts,
                                                                      selection.ShowHidden, selection.TreeGroup,
                                                                      Convert.ToString(currencyTable.Rows(0)("CurrName"),
                                                                                       CultureInfo.InvariantCulture),
                                                                      selection.Aging, selection.Cutoff, selection.Today,
                                                                      selection.AccountKind, selection.ShowZero)
                    ' Aging reports drop the date range and pass no bounds. The current branch and
                    ' effective branch are both recorded so the later recheck can compare against
                    ' them.
                    request = New SilaScopedAccountBalanceRequest(
                        source, actor, Convert.ToInt64(authority("CurrentBranchID"), CultureInfo.InvariantCulture),
                        Convert.ToInt64(authority("EffectiveBranchID"), CultureInfo.InvariantCulture), generation,
                        sessionID.ToString(), 0, selectedCurrencyID, baseCurrencyID,
                        If(selection.Aging, New DateTime?(), fromInclusive),
                        If(selection.Aging, New DateTime?(), toExclusive),
                        selectedCostID, selectedProjectID)
                    request.WebSessionID = sessionID
                    request.WebCapability = capability
                    request.AccountRootID = rootID
                    ' Marks the request as needing currency access only when a non-base currency
                    ' was chosen.
                    request.CurrencyAccess = selectedCurrencyID <> baseCurrencyID
                    request.Generation = generation
                    request.SourceBinding = snapshot.NativeSourceBinding
                    ' The resource predicate and the ShowAllBranches result are captured now from
                    ' the same subject, within the same transaction as the other checks.
                    request.Predicate = SilaPermissionEvaluator.ResourceScopePredicateFor(subject, capability, "Access")
                    request.SeeAll = SilaPermissionEvaluator.EvaluateLegacyPermissionFor(subject, "ShowAllBranches",
                                                                                         False).ExecuteAllowed
                    request.LocalCaptureValid = True
                    request.CaptureState = SilaScopedAccountBalanceState.Complete
                    ' Committed before the recheck and report read, which open their own
                    ' connections.
                    transaction.Commit()
                End Using
            End Using
            ' Authority is confirmed again after the capture transaction. The report is discarded
            ' if LiveCurrent fails after the read, so authority lost during the read still yields
            ' a failed result.
            If Not WebAuthorityCurrent(request) Then Return FailedAccountReport(request)
            reported = ReadAccountReport(request, selection)
            If Not reported.Ready OrElse Not LiveCurrent(request, True) Then
                Return FailedAccountReport(request)
            End If
            Return reported
        Catch ex As Exception
            ' Any exception is recorded and turned into a failed report instead of escaping to the
            ' caller.
            VelratoFailureDiagnostics.Capture(ex, "ScopedAccountBalance.WebReport", "", Nothing)
            Return FailedAccountReport(request)
        End Try
    End Function

    ''' <summary>
    ''' True when at least one matching classification session is not deleted, not marked INVALID,
    ''' unexpired by UTC time and has MaxLevel of at least 2.
    ''' </summary>
    Private Shared Function WebSessionFullyCleared(ByVal connection As SqlClient.SqlConnection,
                                                  ByVal transaction As SqlClient.SqlTransaction,
                                                  ByVal sessionID As Guid, ByVal actor As Long) As Boolean
        Return Convert.ToInt32(VelratoStoreRepository.Scalar(
            connection, transaction,
            "SELECT COUNT(*) FROM dbo.TblDocumentClassificationSession WHERE SessionID=@s AND UserNo=@u AND Del=0 " &
            "AND PermissionGeneration<>N'INVALID' AND ExpiresUtc>SYSUTCDATETIME() AND MaxLevel>=2",
            "@s", sessionID, "@u", actor), CultureInfo.InvariantCulture) > 0
    End Function

    ''' <summary>
    ''' Repeats the capture checks on a new unpooled connection bound to the same web session. Any
    ''' mismatch, including a changed permission generation, or any exception returns False.
    ''' </summary>
    Private Shared Function WebAuthorityCurrent(ByVal request As SilaScopedAccountBalanceRequest) As Boolean
        If request Is Nothing OrElse request.WebSessionID = Guid.Empty OrElse request.Actor <= 0 Then Return False
        Try
            Dim builder As New SqlClient.SqlConnectionStringBuilder(request.Source) With {.Pooling = False}
            Using connection As New SqlClient.SqlConnection(builder.ConnectionString)
                connection.Open()
                VelratoStoreRepository.Exec(connection, Nothing, "EXEC sys.sp_set_session_context @key=N'sila_web_session',@value=@s,@read_only=1",
                                         "@s", request.WebSessionID.ToString())
                Dim userRow = SilaPermissionDiagnostics.LoadLegacyRow(request.Actor, request.Source)
                Dim generation = SilaPermissionEvaluator.GenerationForReader(request.Source, request.Actor)
                Dim snapshot = SilaPermissionEvaluator.SnapshotForSource(request.Actor, request.Source, generation)
                If userRow Is Nothing OrElse snapshot Is Nothing OrElse snapshot.LoadFailed OrElse
                   snapshot.StoreUnavailable OrElse snapshot.UserNo <> request.Actor OrElse
                   generation <> request.Generation Then Return False
                Dim subject = SilaPermissionSubject.ForUser(request.Actor, userRow, snapshot)
                ' Only TreeCostID is required here, since ShowHideTree is not rechecked.
                If Not userRow.Table.Columns.Contains("TreeCostID") Then Return False
                Dim cardCostID As Long
                ' A short serializable transaction is used only for the card cost; the other
                ' recheck queries run without a transaction.
                Using cardTransaction = connection.BeginTransaction(IsolationLevel.Serializable)
                    cardCostID = SilaFinancialCostScope.EffectiveCardCost(
                        connection, cardTransaction, subject, request.WorkBranch)
                    cardTransaction.Commit()
                End Using
                ' Keeps the card-cost lock: a positive card cost without ChangeTreeCost requires
                ' the stored cost to equal it. No stored cost counts as a mismatch.
                If cardCostID > 0 AndAlso
                   Not SilaPermissionEvaluator.EvaluateLegacyPermissionFor(
                       subject, "ChangeTreeCost", False).ExecuteAllowed AndAlso
                   (request.CostCenterID Is Nothing OrElse request.CostCenterID.Value <> cardCostID) Then Return False
                ' A stored cost center must still exist, not be deleted and be visible under the
                ' current ShowHideTreeCost permission.
                If request.CostCenterID IsNot Nothing AndAlso request.CostCenterID.Value > 0 Then
                    Dim canSeeHiddenCostCenter = SilaPermissionEvaluator.EvaluateLegacyPermissionFor(subject, "ShowHideTreeCost",
                                                                                                     False).ExecuteAllowed
                    If Convert.ToInt32(VelratoStoreRepository.Scalar(
                           connection, Nothing,
                           "SELECT COUNT(*) FROM dbo.TblTreeCost WHERE TreeCostID=@cost AND ISNULL(Del,0)=0 " &
                           "AND (@hidden=1 OR ISNULL(HideTreeCost,0)=0)",
                           "@cost", request.CostCenterID.Value, "@hidden", canSeeHiddenCostCenter),
                           CultureInfo.InvariantCulture) <> 1 Then Return False
                End If
                ' A non-base currency needs the Currency module to still be available under the
                ' actor's isolated context.
                If request.CurrencyID <> request.BaseCurrencyID Then
                    Dim settings = VelratoStoreRepository.Table(
                        connection, Nothing,
                        "SELECT TOP(1) * FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 " &
                        "ORDER BY IDNumber")
                    If settings.Rows.Count <> 1 Then Return False
                    Using isolated = SilaExecutionUserContext.BeginIsolatedScope()
                        With SilaExecutionUserContext.Current
                            .User = request.Actor.ToString(CultureInfo.InvariantCulture)
                            .UserDr = userRow
                            .ProgDt = settings
                            .ProgDr = settings.Rows(0)
                            .CurrentBranchID = request.WorkBranch
                        End With
                        If Not VelratoModuleAccessService.ScopeAvailable("Currency") Then Return False
                    End Using
                End If
                ' Exactly one row is required. The session user must be the actor, and the
                ' effective branch must still equal the captured one. The capability must still be
                ' allowed, and the captured base currency must still be in a settings row. For
                ' customer debts, the root must also equal the first TblTreeStatic customer tree.
                Return Convert.ToInt32(VelratoStoreRepository.Scalar(
                    connection, Nothing,
                    "SELECT COUNT(*) FROM sila_web.v1_ctx() c " &
                    "CROSS APPLY sila_web.v1_fn_financial_branch_selection(@b) s " &
                    "WHERE c.UserNo=@u AND s.EffectiveBranchID=@b " &
                    "AND EXISTS(SELECT 1 FROM sila_web.v1_user_capabilities k WHERE k.CapabilityKey=@k " &
                    "AND k.Allowed=1) " &
                    "AND EXISTS(SELECT 1 FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 " &
                    "AND CurrID=@currency) " &
                    "AND (@k<>N'accounting.customerdebts' OR @root=(SELECT TOP(1) TreeID_Customer " &
                    "FROM dbo.TblTreeStatic ORDER BY IDNumber))",
                    "@u", request.Actor,
                    "@b", CType(request.SelectedBranch.Value, Object),
                    "@k", request.WebCapability,
                    "@currency", request.BaseCurrencyID,
                    "@root", request.AccountRootID),
                    CultureInfo.InvariantCulture) = 1
            End Using
        Catch
            ' Connection, query and conversion failures all count as no longer current.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Plain holder of branch-selection state with no behavior; IDs starts as an empty list.
    ''' </summary>
    Friend NotInheritable Class BranchSnapshot
        Friend Enabled As Boolean, PrivacyEnabled As Boolean, MainID, SelectedID As Long, SelectedName As String, AllBranches As Boolean
        Friend IDs As New List(Of Long)
        Friend Label, Stamp As String
    End Class

    ''' <summary>
    ''' The context is captured on the calling thread before the work moves to the pool. A result
    ''' read after that context stops being current is disposed, and Nothing is returned. The base
    ''' currency is passed as both the selected and base currency.
    ''' </summary>
    Public Shared Async Function ReadCurrentCurrenciesAtCostAsync(
                ByVal connectionString As String, ByVal treeID As Long,
                ByVal baseCurrencyID As Long,
                ByVal costCenterID As Long?) As Task(Of DataTable)
        Dim request = CaptureLocalContext(
            connectionString, treeID, baseCurrencyID,
            baseCurrencyID, Nothing, Nothing, Nothing, costCenterID, Nothing)
        Dim result As DataTable = Await Task.Run(
            Function() As DataTable
                Return ReadCurrentCurrenciesAtCost(request)
            End Function)
        If Not LocalCurrent(request) Then
            If result IsNot Nothing Then result.Dispose()
            Return Nothing
        End If
        Return result
    End Function

    ''' <summary>
    ''' A null id sequence is treated as empty, and a non-positive id throws before any context is
    ''' captured. A stale context yields an empty dictionary result rather than Nothing.
    ''' </summary>
    Private Shared Async Function ReadCurrencyBatchAsync(
                ByVal connectionString As String, ByVal accountIDs As IEnumerable(Of Long),
                ByVal baseCurrencyID As Long,
                ByVal costCenterID As Long?,
                ByVal chartParents As Dictionary(Of Long, Long),
                ByVal cancellationToken As Threading.CancellationToken) As Task(Of SilaScopedAccountCurrencyBatchResult)
        ' Duplicates are removed so each account is read once, for example {4, 4, 9} becomes {4,
        ' 9}.
        Dim identities = If(accountIDs, Enumerable.Empty(Of Long)()).Distinct().ToArray()
        If identities.Any(Function(id) id <= 0) Then Throw New ArgumentException(
            "Invalid account identity.", NameOf(accountIDs))
        Dim request = CaptureLocalContext(
            connectionString, 0, baseCurrencyID,
            baseCurrencyID, Nothing, Nothing, Nothing, costCenterID, Nothing)
        Dim result As SilaScopedAccountCurrencyBatchResult = Await Task.Run(
            Function() As SilaScopedAccountCurrencyBatchResult
                Return ReadCurrencies(request, identities, chartParents, cancellationToken)
            End Function, cancellationToken)
        ' Checked again after the await so a cancellation that arrives while the read finishes
        ' throws instead of returning data.
        cancellationToken.ThrowIfCancellationRequested()
        If Not LocalCurrent(request) Then
            Return New SilaScopedAccountCurrencyBatchResult(
                request, New Dictionary(Of Long, IReadOnlyList(Of SilaScopedAccountCurrencyLine)))
        End If
        Return result
    End Function
End Class
