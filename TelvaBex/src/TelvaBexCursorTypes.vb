''' <summary>
''' Reads one account balance for invoice printing and defines the request, result and report types
''' that carry scoped balance data. `ReadAsync` calls `Capture` to record the caller's company,
''' user, branch, session, scope identity, permission generation and branch SQL condition. It then
''' runs `ReadComplete` on a pool thread inside a serializable transaction, and afterwards keeps the
''' value only if `StillCurrent` finds every captured item unchanged. Every refusal, mismatch or
''' exception ends as Nothing, so callers cannot tell a denied read from a failed one. The remaining
''' classes mostly hold values. Their constructors normalise inputs, for example by nulling amounts
''' for incomplete states or by validating report selection ranges.
''' </summary>
Public NotInheritable Class SilaInvoicePrintAccountBalance
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Holds the context captured on the calling thread, so it can be compared with live values
    ''' before, during and after the pooled read.
    ''' </summary>
    Private NotInheritable Class ReadSnapshot
        Friend Source As String
        Friend Actor As Long
        Friend ScopeIdentity As String
        Friend SessionKey As String
        Friend Branch As Long
        Friend BranchCondition As String
        Friend Generation As String
        Friend BaseCurrency As Long
        Friend Predicate As SilaResourceScopePredicate
    End Class

    ''' <summary>
    ''' Returns Nothing when any precondition fails. That covers no shared connection, a shared
    ''' connection pointing at a different company than `source`, a negative user number, a base
    ''' currency other than the system currency, a restricted session, or a foreign currency without
    ''' the Currency scope.
    ''' </summary>
    Private Shared Function Capture(ByVal source As String, ByVal currency As Long, ByVal baseCurrency As Long) As ReadSnapshot
        If OBJ Is Nothing OrElse OBJ.SQLconn Is Nothing OrElse Not SameCompany(source, OBJ.SQLconn.ConnectionString) Then Return Nothing
        Dim actor = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
        If actor < 0 OrElse baseCurrency <> CLng(OBJ.ToDec(SysCurrID)) OrElse SilaDocumentClassification.IsRestrictedSession() Then Return Nothing
        If currency <> baseCurrency AndAlso Not VelratoModuleAccessService.ScopeAvailable("Currency") Then Return Nothing
        ' The generation is read before revalidation and before the predicate is built. Any
        ' permission change after this point then shows up as a generation mismatch in
        ' `StillCurrent` or `ReadComplete`.
        Dim generation = SilaPermissionEvaluator.GenerationForReader(source, actor)
        SilaPermissionEvaluator.RevalidateLive()
        Dim predicate = SilaPermissionEvaluator.ResourceScopePredicate("accounting.balances", "Access")
        ' `Invalidate` is called right before `DocumentCondition` both here and in `StillCurrent`,
        ' so the two conditions being compared are produced the same way.
        VelratoBranchScope.Invalidate()
        Dim snapshot = New ReadSnapshot() With {
            .Source = source,
            .Actor = actor,
            .Predicate = predicate,
            .Generation = generation,
            .ScopeIdentity = VelratoWorkspaceAuthorizationService.CurrentScopeIdentity(),
            .SessionKey = CurrentSessionKey(),
            .Branch = CLng(OBJ.ToDec(CurrentBranchID)),
            .BranchCondition = VelratoBranchScope.DocumentCondition("q.BranchID"),
            .BaseCurrency = baseCurrency}
        ' Re-checks the context just captured. If, for example, the branch changed between the
        ' first checks and building the snapshot, `Capture` returns Nothing.
        Return If(StillCurrent(snapshot, currency), snapshot, Nothing)
    End Function

    ''' <summary>
    ''' Returns False on the first difference between the snapshot and live state: company (ignoring
    ''' Application Name), user, branch, base currency, scope identity and session key (ordinal),
    ''' restricted session, currency scope, permission generation, then the branch SQL condition. A
    ''' null snapshot also gives False.
    ''' </summary>
    Private Shared Function StillCurrent(ByVal snapshot As ReadSnapshot, ByVal currency As Long) As Boolean
        If snapshot Is Nothing OrElse OBJ Is Nothing OrElse OBJ.SQLconn Is Nothing OrElse Not SameCompany(snapshot.Source, OBJ.SQLconn.ConnectionString) OrElse snapshot.Actor <> VelratoWorkspaceAuthorizationService.CurrentUserNumber() OrElse snapshot.Branch <> CLng(OBJ.ToDec(CurrentBranchID)) OrElse snapshot.BaseCurrency <> CLng(OBJ.ToDec(SysCurrID)) OrElse Not String.Equals(snapshot.ScopeIdentity, VelratoWorkspaceAuthorizationService.CurrentScopeIdentity(), StringComparison.Ordinal) OrElse Not String.Equals(snapshot.SessionKey, CurrentSessionKey(), StringComparison.Ordinal) OrElse SilaDocumentClassification.IsRestrictedSession() Then Return False
        If currency <> snapshot.BaseCurrency AndAlso Not VelratoModuleAccessService.ScopeAvailable("Currency") Then Return False
        If snapshot.Generation <> SilaPermissionEvaluator.GenerationForReader(snapshot.Source, snapshot.Actor) Then Return False
        VelratoBranchScope.Invalidate()
        Return String.Equals(snapshot.BranchCondition, VelratoBranchScope.DocumentCondition("q.BranchID"), StringComparison.Ordinal)
    End Function

    ''' <summary>
    ''' Opens its own connection from the captured source rather than the shared `OBJ` connection,
    ''' because `ReadAsync` runs it through `Task.Run`. Any early `Return` leaves the `Using` block
    ''' without `Commit`, so disposing the transaction rolls it back.
    ''' </summary>
    Private Shared Function ReadComplete(ByVal snapshot As ReadSnapshot, ByVal treeID As Long, ByVal currency As Long) As Decimal?
        Using connection As New SqlClient.SqlConnection(snapshot.Source)
            connection.Open()
            Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                ' The company lock is taken before the generation check, so the comparison and the
                ' balance read happen under the same lock.
                SilaPermissionPriorPolicyStore.LockCompanyForRead(connection, transaction)
                ' Catches permission changes made between `Capture` and acquiring the lock.
                If snapshot.Generation <> SilaPermissionEvaluator.GenerationForReader(snapshot.Source, snapshot.Actor) Then Return Nothing
                ' `COL_LENGTH` yields NULL, which arrives as `DBNull.Value`, when the column does
                ' not exist. The classification query references that column, so it only runs on
                ' databases that have it.
                Using preflight As New SqlClient.SqlCommand("SELECT COL_LENGTH(N'dbo.TblProgSetting',N'DocumentClassificationEnabled')", connection, transaction)
                    If preflight.ExecuteScalar() IsNot DBNull.Value Then
                        ' Counts enabled classification rows for group 0 (or a null group), but
                        ' only when this connection is a privacy or web session, detected by the
                        ' `APP_NAME` prefix or either `SESSION_CONTEXT` key. `HOLDLOCK` keeps the
                        ' matched rows locked until the transaction ends. Any nonzero count aborts
                        ' the read.
                        Using command As New SqlClient.SqlCommand("SELECT COUNT_BIG(*) FROM dbo.TblProgSetting WITH(HOLDLOCK) WHERE ISNULL(ProgGroupNo,0)=0 AND DocumentClassificationEnabled=1 AND " & "(LEFT(APP_NAME(),13)=N'SilaPrivacy1|' OR SESSION_CONTEXT(N'sila_privacy_session') IS NOT NULL OR SESSION_CONTEXT(N'sila_web_session') IS NOT NULL)", connection, transaction)
                            If Convert.ToInt64(command.ExecuteScalar()) <> 0 Then Return Nothing
                        End Using
                    End If
                End Using
                ' Uses the same connection and transaction, so the balance is read under the locks
                ' taken above. The commit happens only after the value is obtained.
                Dim value = SilaInventoryAtomicOperations.ReadAccountBalance(treeID, currency, snapshot.BaseCurrency, connection, transaction)
                transaction.Commit()
                Return value
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Yields an empty string when there is no session context. A snapshot taken without a context
    ''' therefore matches later only while there is still none.
    ''' </summary>
    Private Shared Function CurrentSessionKey() As String
        Dim context = VelratoSessionContext.Current
        Return If(context Is Nothing, String.Empty, context.CacheKey)
    End Function

    ''' <summary>
    ''' Compares connection strings as key/value sets, ignoring Application Name and key order. For
    ''' example, strings differing only in Application Name return True. A blank or null side
    ''' returns False.
    ''' </summary>
    Private Shared Function SameCompany(ByVal left As String, ByVal right As String) As Boolean
        If String.IsNullOrWhiteSpace(left) OrElse String.IsNullOrWhiteSpace(right) Then Return False
        Dim first = New SqlClient.SqlConnectionStringBuilder(left)
        Dim second = New SqlClient.SqlConnectionStringBuilder(right)
        first.Remove("Application Name")
        second.Remove("Application Name")
        Return first.EquivalentTo(second)
    End Function

    ''' <summary>
    ''' Any non-positive id returns Nothing before touching the database. `Capture` runs on the
    ''' caller's thread, `ReadComplete` on the thread pool, and `StillCurrent` after the `Await`.
    ''' Exceptions are logged under a fixed operation name and turned into Nothing.
    ''' </summary>
    Public Shared Async Function ReadAsync(connectionString As String, treeID As Long, currencyID As Long, baseCurrencyID As Long) As Task(Of Decimal?)
        If treeID <= 0 OrElse currencyID <= 0 OrElse baseCurrencyID <= 0 Then Return Nothing
        Try
            Dim snapshot = Capture(connectionString, currencyID, baseCurrencyID)
            If snapshot Is Nothing Then Return Nothing
            Dim result = Await Task.Run(Function() ReadComplete(snapshot, treeID, currencyID))
            ' Drops the result if the context changed while the query ran. For instance, a user
            ' switching branch mid-read gets Nothing rather than the old branch's balance.
            Return If(StillCurrent(snapshot, currencyID), result, Nothing)
        Catch ex As Exception
            VelratoFailureDiagnostics.Capture(ex, "Invoice.PrintAccountBalance", "", Nothing)
            Return Nothing
        End Try
    End Function
End Class
''' <summary>
''' Built once per account read. It takes its label, branch and currency from the request, or a
''' fixed fallback label and zeros when the request is Nothing.
''' </summary>
Public NotInheritable Class SilaScopedAccountBalanceResult
    Friend Sub New(ByVal requestValue As SilaScopedAccountBalanceRequest, ByVal stateValue As SilaScopedAccountBalanceState, ByVal amountValue As Decimal?)
        Request = requestValue
        State = stateValue
        ' The amount is kept only for the Complete state. For example, an Unavailable state with
        ' an amount of 5 stores Nothing.
        Amount = If(stateValue = SilaScopedAccountBalanceState.Complete, amountValue, New Decimal?())
        ScopeLabel = If(requestValue Is Nothing, "تعذر قراءة الرصيد الآن", requestValue.ScopeLabel)
        BranchID = If(requestValue Is Nothing, 0, requestValue.BranchID)
        CurrencyID = If(requestValue Is Nothing, 0, requestValue.CurrencyID)
        ' Stamps the creation time in UTC, not the time the query ran.
        ReadUtc = Date.UtcNow
    End Sub

    Friend ReadOnly Request As SilaScopedAccountBalanceRequest
    Public ReadOnly Property Amount As Decimal?
    Public ReadOnly Property State As SilaScopedAccountBalanceState
    Public ReadOnly Property ScopeLabel As String
    Public ReadOnly Property BranchID As Long
    Public ReadOnly Property CurrencyID As Long
    Public ReadOnly Property ReadUtc As Date
    ''' <summary>
    ''' Checks `HasValue` as well, because a Complete state can still carry a Nothing amount.
    ''' </summary>
    Public ReadOnly Property IsComplete As Boolean
        Get
            Return State = SilaScopedAccountBalanceState.Complete AndAlso Amount.HasValue
        End Get
    End Property
End Class
''' <summary>
''' Carries the immutable query parameters passed to the constructor. It also has `Friend` capture
''' fields that stay writable after construction. `CaptureState` starts as Unavailable until those
''' fields are filled.
''' </summary>
Public NotInheritable Class SilaScopedAccountBalanceRequest
    Friend Sub New(
            ByVal sourceValue As String, ByVal actorValue As Long, ByVal workBranchValue As Long,
            ByVal selectedValue As Long?, ByVal permissionValue As String, ByVal sessionValue As String,
            ByVal treeValue As Long, ByVal currencyValue As Long, ByVal baseValue As Long,
            ByVal fromValue As Date?, ByVal toValue As Date?, ByVal costValue As Long?, ByVal projectValue As Long?)
        Source = sourceValue
        Actor = actorValue
        WorkBranch = workBranchValue
        SelectedBranch = selectedValue
        PermissionIdentity = permissionValue
        SessionKey = sessionValue
        TreeID = treeValue
        CurrencyID = currencyValue
        BaseCurrencyID = baseValue
        FromInclusive = fromValue
        ToExclusive = toValue
        CostCenterID = costValue
        ProjectID = projectValue
    End Sub

    Friend ReadOnly Source As String
    Friend ReadOnly Actor As Long
    Friend ReadOnly WorkBranch As Long
    Friend ReadOnly SelectedBranch As Long?
    Friend ReadOnly PermissionIdentity As String
    Friend ReadOnly SessionKey As String
    Friend LocalCaptureValid As Boolean
    Friend ProgramSnapshot As DataTable
    Friend CurrencyAccess As Boolean
    Friend Generation As String
    Friend SourceBinding As String
    Friend WebSessionID As Guid
    Friend WebCapability As String
    Friend AccountRootID As Long
    Friend Predicate As SilaResourceScopePredicate
    Friend SeeAll As Boolean
    Friend Scope As SilaScopedAccountBalance.BranchSnapshot
    Friend CaptureState As SilaScopedAccountBalanceState = SilaScopedAccountBalanceState.Unavailable
    Public ReadOnly Property TreeID As Long
    Public ReadOnly Property CurrencyID As Long
    Public ReadOnly Property BaseCurrencyID As Long
    Public ReadOnly Property FromInclusive As Date?
    Public ReadOnly Property ToExclusive As Date?
    Public ReadOnly Property CostCenterID As Long?
    Public ReadOnly Property ProjectID As Long?
    ''' <summary>
    ''' Falls back to 0 while no branch scope has been captured.
    ''' </summary>
    Public ReadOnly Property BranchID As Long
        Get
            Return If(Scope Is Nothing, 0, Scope.SelectedID)
        End Get
    End Property
    ''' <summary>
    ''' Uses the fixed fallback label until a scope is captured.
    ''' </summary>
    Public ReadOnly Property ScopeLabel As String
        Get
            Return If(Scope Is Nothing, "تعذر قراءة الرصيد الآن", Scope.Label)
        End Get
    End Property
    ''' <summary>
    ''' Requires a Complete capture and a captured scope, and is False whenever that scope has
    ''' privacy enabled.
    ''' </summary>
    Public ReadOnly Property IsAvailable As Boolean
        Get
            Return CaptureState = SilaScopedAccountBalanceState.Complete AndAlso Scope IsNot Nothing AndAlso Not Scope.PrivacyEnabled
        End Get
    End Property
End Class
''' <summary>
''' Wraps the given dictionary without copying it, so later changes to that dictionary show through
''' `Rows`. Label, branch and currency come from the shared request.
''' </summary>
Public NotInheritable Class SilaScopedAccountBalanceBatchResult
    Friend Sub New(ByVal context As SilaScopedAccountBalanceRequest, ByVal values As Dictionary(Of Long, SilaScopedAccountBalanceResult))
        Request = context
        Rows = New ObjectModel.ReadOnlyDictionary(Of Long, SilaScopedAccountBalanceResult)(values)
    End Sub

    Friend ReadOnly Request As SilaScopedAccountBalanceRequest
    Public ReadOnly Property Rows As IReadOnlyDictionary(Of Long, SilaScopedAccountBalanceResult)
    Public ReadOnly Property ScopeLabel As String
        Get
            Return If(Request Is Nothing, "تعذر قراءة الرصيد الآن", Request.ScopeLabel)
        End Get
    End Property
    Public ReadOnly Property BranchID As Long
        Get
            Return If(Request Is Nothing, 0, Request.BranchID)
        End Get
    End Property
    Public ReadOnly Property CurrencyID As Long
        Get
            Return If(Request Is Nothing, 0, Request.CurrencyID)
        End Get
    End Property
End Class
Public NotInheritable Class SilaScopedAccountCurrencyLine
    Friend Sub New(ByVal currencyValue As Long, ByVal nameValue As String, ByVal amountValue As Decimal)
        CurrencyID = currencyValue
        CurrencyName = nameValue
        Amount = amountValue
    End Sub
    Public ReadOnly Property CurrencyID As Long
    Public ReadOnly Property CurrencyName As String
    Public ReadOnly Property Amount As Decimal
End Class
Public NotInheritable Class SilaScopedAccountCurrencyBatchResult
    ''' <summary>
    ''' Each account id maps to its list of per-currency lines. The dictionary is wrapped, not
    ''' copied.
    ''' </summary>
    Friend Sub New(ByVal context As SilaScopedAccountBalanceRequest, ByVal values As Dictionary(Of Long, IReadOnlyList(Of SilaScopedAccountCurrencyLine)))
        Request = context
        Rows = New ObjectModel.ReadOnlyDictionary(Of Long, IReadOnlyList(Of SilaScopedAccountCurrencyLine))(values)
    End Sub

    Friend ReadOnly Request As SilaScopedAccountBalanceRequest
    Public ReadOnly Property Rows As IReadOnlyDictionary(Of Long, IReadOnlyList(Of SilaScopedAccountCurrencyLine))
    Public ReadOnly Property ScopeLabel As String
        Get
            Return If(Request Is Nothing, "تعذر قراءة الرصيد الآن", Request.ScopeLabel)
        End Get
    End Property
End Class
Public NotInheritable Class SilaAccountRegisterBalances
    ''' <summary>
    ''' `CurrencyLines` stays Nothing when the caller omits `lines`. `Values` exposes the dictionary
    ''' exactly as passed.
    ''' </summary>
    Friend Sub New(ByVal context As SilaScopedAccountBalanceRequest, ByVal balances As Dictionary(Of Long, Object),
                   Optional ByVal lines As IReadOnlyDictionary(Of Long, IReadOnlyList(Of SilaScopedAccountCurrencyLine)) = Nothing)
        _Request = context : _Values = balances : _CurrencyLines = lines
    End Sub
    Public ReadOnly Property Request As SilaScopedAccountBalanceRequest
    Public ReadOnly Property Values As Dictionary(Of Long, Object)
    Public ReadOnly Property CurrencyLines As IReadOnlyDictionary(Of Long, IReadOnlyList(Of SilaScopedAccountCurrencyLine))
End Class
Public NotInheritable Class SilaAccountBalanceReportSelection
    Public Sub New(ByVal tree As Long, ByVal parent As Integer, ByVal level As Integer, ByVal individual As Boolean,
                   ByVal hidden As Boolean, ByVal groupText As String, ByVal currencyText As String, ByVal agingMode As Boolean,
                   ByVal cutoffDate As Date, ByVal todayDate As Date, ByVal kind As Integer, ByVal zero As Boolean)
        ' Tree 0 skips the level checks. A positive tree needs both levels in 1 to 10. Negative
        ' trees and kinds outside 0 to 2 throw.
        If tree < 0 OrElse (tree > 0 AndAlso (parent < 1 OrElse parent > 10 OrElse level < 1 OrElse level > 10)) _
                OrElse kind < 0 OrElse kind > 2 Then Throw New ArgumentException("Invalid report selection.")
        ' For grouped output the display level cannot be above the selected level. For example,
        ' parent 3 with level 2 throws unless `individual` is True.
        If tree > 0 AndAlso Not individual AndAlso level < parent Then Throw New ArgumentException("The display level must not precede the selected account level.")
        TreeID = tree : ParentLevel = parent : DisplayLevel = level : IndividualAccounts = individual : ShowHidden = hidden
        ' Null texts become empty strings, and both dates are truncated to midnight.
        TreeGroup = If(groupText, "") : CurrencyCaption = If(currencyText, "") : Aging = agingMode : Cutoff = cutoffDate.Date : Today = todayDate.Date : AccountKind = kind : ShowZero = zero
    End Sub

    Public ReadOnly TreeID As Long, ParentLevel As Integer, DisplayLevel As Integer, IndividualAccounts As Boolean, ShowHidden As Boolean
    Public ReadOnly TreeGroup As String, CurrencyCaption As String, Aging As Boolean, Cutoff As Date, Today As Date, AccountKind As Integer, ShowZero As Boolean
End Class
Public NotInheritable Class SilaAccountBalanceReportResult
    Friend Sub New(ByVal context As SilaScopedAccountBalanceRequest, ByVal table As DataTable, ByVal available As Boolean)
        Request = context : _Rows = table : _Ready = available
    End Sub
    Friend ReadOnly Request As SilaScopedAccountBalanceRequest
    Public ReadOnly Property Rows As DataTable
    Public ReadOnly Property Ready As Boolean
    Public ReadOnly Property ScopeLabel As String
        Get
            ' Uses its own fixed fallback label when no request is attached.
            Return If(Request Is Nothing, "الرصيد غير متاح", Request.ScopeLabel)
        End Get
    End Property
    Public ReadOnly Property AllComplete As Boolean
        Get
            ' `Ready` short-circuits before `Rows` is touched. A ready but empty table counts as
            ' all complete because `All` is True on no rows.
            Return Ready AndAlso Rows.AsEnumerable().All(Function(row) Not row.IsNull("TreeMelsavel"))
        End Get
    End Property
End Class
Public NotInheritable Class SilaAccountStatementCompleteTotals
    Public Property IsComplete As Boolean
    Public Property Amount As Decimal?
    Public Property Currencies As DataTable
End Class
Friend NotInheritable Class SilaAccountStatementReadSnapshot
    Friend Rows As DataTable
    Friend Totals As DataSet
End Class
