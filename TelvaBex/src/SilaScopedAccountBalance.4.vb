' Builds the SQL and parameters for scoped account-balance reads, and checks whether a captured
' balance request still matches the current user, company and branch scope. Branch visibility
' comes from ReadBranchSnapshot, which turns the branch tables into an ID list, a label and a
' SHA-256 stamp. AppendBranchFilter and LedgerFilter turn that scope into WHERE fragments bound to
' SqlCommand parameters. The currency checks run in layers: LocalCurrent compares the request with
' the in-process context, LiveCurrent rechecks the permission generation and re-reads the stamp,
' and IsCurrentRequest runs the local check on both sides of the live one. ReadNewConnection and
' LiveCurrent each use their own Serializable transaction.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Security.Cryptography
Imports System.Text
Imports System.Text.RegularExpressions

Partial Public NotInheritable Class SilaScopedAccountBalance

    Private Shared Function LegacyOpeningGuardSql(request As SilaScopedAccountBalanceRequest,
                                                  command As SqlCommand,
                                                  allCurrencies As Boolean) As String
        command.Parameters.Add("@openingTree", SqlDbType.BigInt).Value = request.TreeID
        command.Parameters.Add("@openingCurr", SqlDbType.BigInt).Value = request.CurrencyID
        ' The bit is 1 when the requested currency is the base currency. The single-currency
        ' branch then sums every row's raw OpeningAmount instead of filtering by CurrID and
        ' converting.
        command.Parameters.Add("@openingBase", SqlDbType.Bit).Value = request.CurrencyID = request.BaseCurrencyID

        command.Parameters.Add("@openingBaseID", SqlDbType.BigInt).Value = request.BaseCurrencyID
        Dim predicate = LegacyOpeningPredicate(request, command) &
            " AND b.TreeID=@tree"
        ' Kept as a separate string because the two branches emit it at different points. With
        ' allCurrencies it runs first, while @legacyOpening is still 0. Otherwise it runs last,
        ' after the OUTPUT assignment.
        Dim amount = "SELECT CONVERT(bit,0) AS HasUnrepresentedOpening," &
            "CONVERT(bit,CASE WHEN EXISTS(SELECT 1 FROM dbo.TblTree t WITH(HOLDLOCK) " &
            "WHERE t.TreeID=@openingTree AND ISNULL(t.Del,0)=0) THEN 1 ELSE 0 END) AS AccountExists," &
            "@legacyOpening AS LegacyOpening;"
        ' The rollover query runs through sp_executesql only when all three tables and the
        ' OpeningModeCode column exist, so the batch still compiles on databases without them.
        ' Single quotes in the FROM clause and predicate are doubled because both are embedded
        ' inside an N'...' literal. Non-base rows are divided by CurrSarf and rounded to 3 places,
        ' and NULLIF turns a zero rate into NULL rather than a divide error. In the all-currencies
        ' form, rows with CurrID 0 or NULL are grouped under the base ID. The ELSE branch returns
        ' an empty set with the same columns, so readers always get the same result-set shape.
        Return If(allCurrencies,
                  "DECLARE @legacyOpening decimal(28,3)=0; " & amount &
                  "IF OBJECT_ID(N'dbo.TblFiscalYearRollover',N'U') IS NOT NULL AND " &
                  "OBJECT_ID(N'dbo.TblFiscalYearRolloverBalance',N'U') IS NOT NULL AND " &
                  "OBJECT_ID(N'dbo.TblFiscalYearDatabaseState',N'U') IS NOT NULL AND " &
                  "COL_LENGTH(N'dbo.TblFiscalYearRollover',N'OpeningModeCode') IS NOT NULL " &
                  "EXEC sys.sp_executesql N'SELECT x.CurrID," &
                  "(SELECT c.CurrName FROM dbo.TblCurrency c WITH(HOLDLOCK) WHERE c.CurrID=x.CurrID) AS CurrName,x.Amount " &
                  "FROM (SELECT CASE WHEN ISNULL(b.CurrID,0)=0 THEN @baseID ELSE b.CurrID END AS CurrID," &
                  "SUM(CASE WHEN ISNULL(b.CurrID,0)=0 THEN b.OpeningAmount ELSE ROUND(b.OpeningAmount/NULLIF(b.CurrSarf,0),3) END) AS Amount" &
                  LegacyOpeningFrom.Replace("'", "''") &
                  "WHERE " & predicate.Replace("'", "''") &
                  " GROUP BY CASE WHEN ISNULL(b.CurrID,0)=0 THEN @baseID ELSE b.CurrID END) x', " &
                  "N'@tree bigint,@baseID bigint,@inScope bit,@cost bigint,@from datetime2,@until datetime2',@tree=@openingTree,@baseID=@openingBaseID," &
                  "@inScope=@openingInScope,@cost=@openingCost,@from=@openingFrom,@until=@openingTo; " &
                  "ELSE SELECT CAST(NULL AS bigint) AS CurrID,CAST(NULL AS nvarchar(100)) AS CurrName," &
                  "CAST(NULL AS decimal(28,3)) AS Amount WHERE 1=0;",
                  "DECLARE @legacyOpening decimal(28,3)=0; " &
                  "IF OBJECT_ID(N'dbo.TblFiscalYearRollover',N'U') IS NOT NULL AND " &
                  "OBJECT_ID(N'dbo.TblFiscalYearRolloverBalance',N'U') IS NOT NULL AND " &
                  "OBJECT_ID(N'dbo.TblFiscalYearDatabaseState',N'U') IS NOT NULL AND " &
                  "COL_LENGTH(N'dbo.TblFiscalYearRollover',N'OpeningModeCode') IS NOT NULL " &
                  "EXEC sys.sp_executesql N'SELECT @amount=ISNULL(SUM(CASE WHEN @isBase=1 THEN b.OpeningAmount ELSE ROUND(b.OpeningAmount/NULLIF(b.CurrSarf,0),3) END),0)" &
                  LegacyOpeningFrom.Replace("'", "''") &
                  "WHERE " & predicate.Replace("'", "''") &
                  " AND (@isBase=1 OR b.CurrID=@curr)', " &
                  "N'@tree bigint,@curr bigint,@isBase bit,@inScope bit,@cost bigint,@from datetime2,@until datetime2,@amount decimal(28,3) OUTPUT',@tree=@openingTree,@curr=@openingCurr,@isBase=@openingBase," &
                  "@inScope=@openingInScope,@cost=@openingCost,@from=@openingFrom,@until=@openingTo,@amount=@legacyOpening OUTPUT; " &
                  amount)
    End Function

    ''' <summary>
    ''' Checks only that the request is available and that the owner table has the three expected
    ''' columns. Row contents are not inspected.
    ''' </summary>
    Public Shared Function ValidateCoverage(request As SilaScopedAccountBalanceRequest,
                                            owners As System.Data.DataTable) As Boolean
        If request Is Nothing OrElse Not request.IsAvailable OrElse owners Is Nothing Then Return False
        For Each column In {"OwnerUser", "SheetID", "IdentityMatches"}
            If Not owners.Columns.Contains(column) Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' The returned fragment starts with AND, so it is appended after an existing condition. " AND
    ''' 1=0 " makes the query return nothing, and "" means no branch restriction.
    ''' </summary>
    Public Shared Function AppendBranchFilter(request As SilaScopedAccountBalanceRequest,
                                              qualifiedColumn As String,
                                              parameterPrefix As String,
                                              command As SqlCommand) As String
        If request Is Nothing OrElse Not request.IsAvailable OrElse request.Scope Is Nothing Then Return " AND 1=0 "
        ' Both arguments are concatenated into SQL text, so they must look like identifiers.
        ' "q.BranchID" and "@scopeBranch" pass; anything with spaces, quotes or semicolons throws.
        If command Is Nothing OrElse Not Regex.IsMatch(If(qualifiedColumn, ""), "^[A-Za-z_][A-Za-z0-9_]*(\.[A-Za-z_][A-Za-z0-9_]*)?$") OrElse
           Not Regex.IsMatch(If(parameterPrefix, ""), "^@[A-Za-z_][A-Za-z0-9_]*$") Then
            Throw New ArgumentException("Invalid branch filter target.")
        End If
        If Not request.Scope.Enabled OrElse request.Scope.AllBranches Then Return ""

        Dim names As New Generic.List(Of String)
        ' Example: prefix "@scopeBranch" with IDs {3,7} adds @scopeBranch0=3, @scopeBranch1=7 and
        ' @scopeBranchMain, giving " AND ISNULL(q.BranchID,@scopeBranchMain) IN
        ' (@scopeBranch0,@scopeBranch1) ". Two calls on one command need different prefixes, or
        ' the parameter names repeat.
        For index = 0 To request.Scope.IDs.Count - 1
            Dim name = parameterPrefix & index.ToString(CultureInfo.InvariantCulture)
            command.Parameters.Add(name, SqlDbType.BigInt).Value = request.Scope.IDs(index)
            names.Add(name)
        Next
        ' An enabled, non-all scope with no IDs matches nothing rather than everything.
        If names.Count = 0 Then Return " AND 1=0 "
        Dim mainName = parameterPrefix & "Main"
        command.Parameters.Add(mainName, SqlDbType.BigInt).Value = request.Scope.MainID
        ' ISNULL counts rows with no branch as belonging to the main branch, so they are included
        ' only when the main branch is in scope.
        Return " AND ISNULL(" & qualifiedColumn & "," & mainName &
            ") IN (" & String.Join(",", names) & ") "
    End Function

    ''' <summary>
    ''' Builds the ledger WHERE clause over aliases q and n; the caller's query must define both
    ''' aliases. ISNULL(q.DocumentWait,1)&lt;&gt;1 drops rows whose DocumentWait is NULL.
    ''' ISNULL(q.Del,0)&lt;&gt;1 keeps rows whose Del is NULL.
    ''' </summary>
    Private Shared Function LedgerFilter(request As SilaScopedAccountBalanceRequest,
                                         command As SqlCommand) As String
        command.Parameters.Add("@tree", SqlDbType.BigInt).Value = request.TreeID
        Dim value = "q.TreeID=@tree AND q.QaidID<>0 AND ISNULL(q.DocumentWait,1)<>1 AND ISNULL(q.Del,0)<>1" &
            AppendBranchFilter(request, "q.BranchID", "@scopeBranch", command)
        ' When the requested currency is the base currency, no currency filter is applied, so
        ' lines in every currency are included.
        If request.CurrencyID <> request.BaseCurrencyID Then
            value &= " AND q.CurrID=@currency"
            command.Parameters.Add("@currency", SqlDbType.BigInt).Value = request.CurrencyID
        End If
        ' The two date bounds form a half-open range [from, to). Rows with a NULL DocumentDate
        ' pass both bounds.
        If request.FromInclusive.HasValue Then
            value &= " AND (n.DocumentDate>=@from OR n.DocumentDate IS NULL)"
            command.Parameters.Add("@from", SqlDbType.DateTime2).Value = request.FromInclusive.Value
        End If
        If request.ToExclusive.HasValue Then
            value &= " AND (n.DocumentDate<@to OR n.DocumentDate IS NULL)"
            command.Parameters.Add("@to", SqlDbType.DateTime2).Value = request.ToExclusive.Value
        End If
        ' NULL cost centers and projects compare as 0, so a filter value of 0 selects rows that
        ' have none.
        If request.CostCenterID.HasValue Then
            value &= " AND ISNULL(q.TreeCostID,0)=@cost"
            command.Parameters.Add("@cost", SqlDbType.BigInt).Value = request.CostCenterID.Value
        End If
        If request.ProjectID.HasValue Then
            value &= " AND ISNULL(q.ProjectID,0)=@project"
            command.Parameters.Add("@project", SqlDbType.BigInt).Value = request.ProjectID.Value
        End If
        Return value
    End Function

    ''' <summary>
    ''' A non-Complete capture state is passed through as the failure state. Failed turns any
    ''' Complete state into Unavailable, so this path never returns a Complete result.
    ''' </summary>
    Private Shared Function ReadNewConnection(request As SilaScopedAccountBalanceRequest) As SilaScopedAccountBalanceResult
        If request Is Nothing Then Return Failed(Nothing, SilaScopedAccountBalanceState.Unavailable)
        If request.CaptureState <> SilaScopedAccountBalanceState.Complete Then
            Return Failed(request, request.CaptureState)
        End If
        Try
            Using connection As New SqlConnection(request.Source)
                connection.Open()
                ' Read runs inside one Serializable transaction, so all of its statements see
                ' consistent data. If Read throws, disposing the uncommitted transaction rolls it
                ' back before the catch logs the error and returns Unavailable.
                Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                    Dim value = Read(connection, transaction, request)
                    transaction.Commit()
                    Return value
                End Using
            End Using
        Catch ex As Exception
            VelratoFailureDiagnostics.Capture(ex, "ScopedAccountBalance.Connection", "", Nothing)
            Return Failed(request, SilaScopedAccountBalanceState.Unavailable)
        End Try
    End Function

    Public Shared Function IsLocallyCurrent(result As SilaScopedAccountBalanceResult) As Boolean
        Return result IsNot Nothing AndAlso LocalCurrent(result.Request)
    End Function

    Public Shared Function IsCurrent(result As SilaScopedAccountBalanceResult) As Boolean
        ' Only complete results can count as current. A failed result is never current, even if
        ' its request still matches.
        Return result IsNot Nothing AndAlso result.IsComplete AndAlso IsCurrentRequest(result.Request)
    End Function

    ''' <summary>
    ''' The cheap local check runs first to avoid a database round trip. It runs again after
    ''' LiveCurrent, because the user, branch or session can change while the live query is running.
    ''' </summary>
    Public Shared Function IsCurrentRequest(request As SilaScopedAccountBalanceRequest) As Boolean
        Return LocalCurrent(request) AndAlso
            LiveCurrent(request, True) AndAlso LocalCurrent(request)
    End Function

    ''' <summary>
    ''' Web requests (non-empty WebSessionID) rely on the flag captured with the request. Desktop
    ''' requests are compared field by field with the live context. Any exception while reading that
    ''' context counts as not current.
    ''' </summary>
    Private Shared Function LocalCurrent(request As SilaScopedAccountBalanceRequest) As Boolean
        Try
            If request IsNot Nothing AndAlso request.WebSessionID <> Guid.Empty Then
                Return request.LocalCaptureValid
            End If
            Return request IsNot Nothing AndAlso OBJ IsNot Nothing AndAlso OBJ.SQLconn IsNot Nothing AndAlso
                SameCompany(request.Source, OBJ.SQLconn.ConnectionString) AndAlso
                request.Actor = VelratoWorkspaceAuthorizationService.CurrentUserNumber() AndAlso
                request.WorkBranch = CLng(OBJ.ToDec(CurrentBranchID, Nothing)) AndAlso
                request.BaseCurrencyID = CLng(OBJ.ToDec(SysCurrID, Nothing)) AndAlso
                request.PermissionIdentity = VelratoWorkspaceAuthorizationService.CurrentPermissionIdentity() AndAlso
                request.SessionKey = CurrentSessionKey()
        Catch
            Return False
        End Try
    End Function

    Private Shared Function LiveCurrent(request As SilaScopedAccountBalanceRequest,
                                        Optional rereadScope As Boolean = True) As Boolean
        ' Checks run from cheapest to most expensive: the web authority, then the permission
        ' generation, then an optional database re-read of the branch scope.
        If request Is Nothing OrElse Not request.IsAvailable Then Return False
        Try
            If request.WebSessionID <> Guid.Empty AndAlso
               Not WebAuthorityCurrent(request) Then
                Return False
            End If
            If request.Generation <> SilaPermissionEvaluator.GenerationForReader(request.Source, request.Actor) Then Return False
            If Not rereadScope Then Return True
            Using connection As New SqlConnection(request.Source)
                connection.Open()
                Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                    Dim live = ReadBranchSnapshot(connection, transaction, request)
                    ' Privacy mode still on after the web-session clearance check makes the
                    ' request stale. So does any difference in branch rows, assignments, SeeAll or
                    ' the selection, because all of them feed the stamp.
                    Dim current = Not live.PrivacyEnabled AndAlso live.Stamp = request.Scope.Stamp
                    transaction.Commit()
                    Return current
                End Using
            End Using
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Expects BranchSnapshotSql to return one settings row in table 0. When branches are enabled
    ''' it must also return branch rows in table 1 and the actor's assignments in table 2. Anything
    ''' else throws.
    ''' </summary>
    Private Shared Function ReadBranchSnapshot(connection As SqlConnection,
                                               transaction As SqlTransaction,
                                               request As SilaScopedAccountBalanceRequest) As BranchSnapshot
        Dim data As New System.Data.DataSet
        Using command As New SqlCommand(BranchSnapshotSql, connection, transaction),
              adapter As New SqlDataAdapter(command)
            command.Parameters.Add("@actor", SqlDbType.BigInt).Value = request.Actor
            adapter.Fill(data)
        End Using
        If data.Tables.Count = 0 OrElse data.Tables(0).Rows.Count <> 1 Then
            Throw New InvalidOperationException("تعذر قراءة نطاق الفروع.")
        End If
        Dim result As New BranchSnapshot With {
            .Enabled = Convert.ToBoolean(data.Tables(0).Rows(0)("Enabled")),
            .PrivacyEnabled = Convert.ToBoolean(data.Tables(0).Rows(0)("PrivacyEnabled"))
        }
        ' A web session that WebSessionFullyCleared accepts has privacy treated as off. This
        ' happens before the stamp material is written, so the stamp records the cleared value.
        If result.PrivacyEnabled AndAlso request.WebSessionID <> Guid.Empty AndAlso
           WebSessionFullyCleared(connection, transaction, request.WebSessionID, request.Actor) Then
            result.PrivacyEnabled = False
        End If
        Dim material As New StringBuilder
        material.Append(result.Enabled).Append("|").Append(result.PrivacyEnabled).Append("|")
        ' With branches disabled, the scope is company-wide: SelectedID 0, no ID list, and a stamp
        ' built only from the flags and request settings.
        If result.Enabled = False Then
            result.Label = "رصيد الشركة"
            result.SelectedID = 0
        Else
            If data.Tables.Count <> 3 OrElse request.WorkBranch <= 0 Then
                Throw New UnauthorizedAccessException("لم يحدد فرع عمل مصرح.")
            End If

            Dim names As New Generic.Dictionary(Of Long, String)
            Dim mains As New Generic.List(Of Long)
            For Each row As DataRow In data.Tables(1).Rows
                Dim id = Convert.ToInt64(row("BranchID"), CultureInfo.InvariantCulture)
                If Convert.ToBoolean(row("IsMainBranch")) Then mains.Add(id)
                Dim name = Convert.ToString(row("BranchName"), CultureInfo.InvariantCulture)
                ' The name length is written before the name, so a name containing ':' or '|'
                ' cannot make two different branch lists produce the same text. For example, id 5
                ' named "Cairo" starts "5:5:Cairo:". Hidden branches go into the stamp but are
                ' left out of names, so they can never be selected.
                material.Append(id).Append(":").Append(name.Length).Append(":").Append(name).Append(":").Append(row("IsMainBranch")).Append(":").Append(row("HideBranch")).Append("|")
                If Not Convert.ToBoolean(row("HideBranch")) Then names(id) = name
            Next
            ' Exactly one main branch is required, because unbranched rows and assignment id 0
            ' both resolve to it.
            If mains.Count <> 1 Then
                Throw New InvalidOperationException("تعذر تحديد الفرع الرئيسي للشركة.")
            End If
            result.MainID = mains(0)
            Dim assigned As New Generic.HashSet(Of Long)
            For Each row As DataRow In data.Tables(2).Rows
                Dim id = Convert.ToInt64(row("BranchID"), CultureInfo.InvariantCulture)
                material.Append("u:").Append(id).Append("|")
                ' Assignment id 0 stands for the main branch. Using a HashSet keeps duplicate
                ' assignments from counting twice.
                assigned.Add(If(id = 0, result.MainID, id))
            Next
            If request.SeeAll Then assigned = New Generic.HashSet(Of Long)(names.Keys)
            ' After this intersection, assigned holds only visible branches. That makes the later
            ' names(selected) and names(id) lookups safe.
            assigned.IntersectWith(names.Keys)
            If Not assigned.Contains(request.WorkBranch) Then
                Throw New UnauthorizedAccessException("تغيرت صلاحية فرع العمل.")
            End If
            ' With no explicit selection, the work branch is used. A value of 0 or less skips the
            ' selected-branch check and covers every assigned branch. AllBranches is set only for
            ' exactly 0 combined with SeeAll.
            Dim selected = If(request.SelectedBranch, request.WorkBranch)
            If selected > 0 AndAlso Not assigned.Contains(selected) Then
                Throw New UnauthorizedAccessException("لا تتوفر صلاحية الفرع المحدد.")
            End If
            result.SelectedID = selected
            result.SelectedName = If(selected > 0, names(selected), "")
            result.AllBranches = selected = 0 AndAlso request.SeeAll
            ' IDs are sorted so the same set always yields the same parameter order and label.
            result.IDs = If(selected > 0,
                New Generic.List(Of Long) From {selected},
                assigned.OrderBy(Function(id) id).ToList())
            If result.IDs.Count = 0 Then Throw New UnauthorizedAccessException("لا توجد فروع مصرح بها.")
            result.Label = If(selected > 0, "رصيد " & BranchCaption(names(selected)),
                If(result.AllBranches, "رصيد جميع الفروع",
                "رصيد الفروع المتاحة: " & String.Join("، ", result.IDs.Select(Function(id) BranchCaption(names(id))))))
        End If
        material.Append("all:").Append(request.SeeAll).Append("|selected:").Append(result.SelectedID)
        ' The stamp is the uppercase hex SHA-256 of the material without dashes. LiveCurrent
        ' compares it against the stamp stored in the request's scope.
        Using hash = SHA256.Create()
            result.Stamp = BitConverter.ToString(
                hash.ComputeHash(Encoding.UTF8.GetBytes(material.ToString()))).Replace("-", "")
        End Using
        Return result
    End Function

    Private Shared Function CurrentSessionKey() As String
        Dim session = VelratoSessionContext.Current
        Return If(session Is Nothing, String.Empty, session.CacheKey)
    End Function

    ''' <summary>
    ''' Two connection strings count as the same company when they are equivalent after removing
    ''' Application Name, regardless of key order. A blank string on either side never matches.
    ''' </summary>
    Private Shared Function SameCompany(left As String, right As String) As Boolean
        If String.IsNullOrWhiteSpace(left) OrElse String.IsNullOrWhiteSpace(right) Then Return False
        Dim leftBuilder As New SqlConnectionStringBuilder(left)
        Dim rightBuilder As New SqlConnectionStringBuilder(right)
        leftBuilder.Remove("Application Name")
        rightBuilder.Remove("Application Name")
        Return leftBuilder.EquivalentTo(rightBuilder)
    End Function

    Private Shared Function Failed(request As SilaScopedAccountBalanceRequest,
                                   state As SilaScopedAccountBalanceState) As SilaScopedAccountBalanceResult
        If state = SilaScopedAccountBalanceState.Complete Then
            state = SilaScopedAccountBalanceState.Unavailable
        End If
        Return New SilaScopedAccountBalanceResult(request, state, Nothing)
    End Function

    Public Shared Function PrintBranchName(result As SilaScopedAccountBalanceResult) As String
        Return PrintBranchName(If(result Is Nothing, Nothing, result.Request))
    End Function

    ''' <summary>
    ''' Returns a caption only for a specific selected branch. Disabled scope or the all-branches
    ''' selection (SelectedID 0) yields "".
    ''' </summary>
    Public Shared Function PrintBranchName(request As SilaScopedAccountBalanceRequest) As String
        If request Is Nothing OrElse request.Scope Is Nothing OrElse
           Not request.Scope.Enabled OrElse request.Scope.SelectedID <= 0 Then Return ""
        Return BranchCaption(request.Scope.SelectedName)
    End Function

    ''' <summary>
    ''' Adds the Arabic word for branch unless the trimmed name already is that word or starts with
    ''' it, with or without the definite article. This avoids a doubled prefix.
    ''' </summary>
    Private Shared Function BranchCaption(name As String) As String
        If String.IsNullOrWhiteSpace(name) Then Return ""
        Dim value = name.Trim()
        If value = "فرع" OrElse value.StartsWith("فرع ", StringComparison.Ordinal) OrElse
           value.StartsWith("الفرع ", StringComparison.Ordinal) Then Return value
        Return "فرع " & value
    End Function

    Public Shared Function PrintBranchName(batch As SilaScopedAccountBalanceBatchResult) As String
        Return PrintBranchName(If(batch Is Nothing, Nothing, batch.Request))
    End Function

    ''' <summary>
    ''' Same as the cost-center overload with no cost center.
    ''' </summary>
    Public Shared Function ReadAccountsCurrenciesAsync(connectionString As String,
                                                      accountIDs As IEnumerable(Of Long),
                                                      baseCurrencyID As Long,
                                                      Optional cancellationToken As Threading.CancellationToken = Nothing) As Threading.Tasks.Task(Of SilaScopedAccountCurrencyBatchResult)
        Return ReadAccountCurrenciesAtCostAsync(
            connectionString, accountIDs, baseCurrencyID, Nothing, cancellationToken)
    End Function

    Public Shared Function ReadAccountCurrenciesAtCostAsync(connectionString As String,
                                                            accountIDs As IEnumerable(Of Long),
                                                            baseCurrencyID As Long,
                                                            costCenterID As Long?,
                                                            Optional cancellationToken As Threading.CancellationToken = Nothing) As Threading.Tasks.Task(Of SilaScopedAccountCurrencyBatchResult)
        Return ReadCurrencyBatchAsync(connectionString, accountIDs, baseCurrencyID, costCenterID, Nothing, cancellationToken)
    End Function

    ''' <summary>
    ''' parents maps each child ID to its parent ID. Each node's count starts as its number of
    ''' children among the keys. Nodes enter the queue only after all their children are processed,
    ''' so a node's final value is its own value plus every descendant's. Example: A=2 and B=3 under
    ''' R=1 makes R=6. If B had no value, R's value is removed instead, and it stays removed. Nodes
    ''' with unprocessed children at the end, such as members of a cycle like A→B→A, lose their
    ''' values.
    ''' </summary>
    Private Shared Sub RollUpChartFamilies(parents As Generic.Dictionary(Of Long, Long),
                                           values As Generic.Dictionary(Of Long, Decimal),
                                           cancellationToken As Threading.CancellationToken)
        Dim rows = parents.Keys.ToDictionary(Function(id) id, Function(id) 0)
        For Each parent In parents.Values
            If rows.ContainsKey(parent) Then rows(parent) += 1
        Next
        Dim ready As New Generic.Queue(Of Long)(rows.Where(Function(pair) pair.Value = 0).Select(Function(pair) pair.Key))
        While ready.Count > 0
            cancellationToken.ThrowIfCancellationRequested()
            Dim id = ready.Dequeue()
            Dim parent = parents(id)
            ' Parent IDs that are not keys are roots outside the map, so the child's value is left
            ' unchanged and nothing is counted.
            If rows.ContainsKey(parent) Then
                Dim parentValue As Decimal
                If values.TryGetValue(parent, parentValue) Then
                    Dim childValue As Decimal
                    If values.TryGetValue(id, childValue) Then
                        values(parent) = parentValue + childValue
                    Else
                        values.Remove(parent)
                    End If
                End If
                rows(parent) -= 1
                If rows(parent) = 0 Then ready.Enqueue(parent)
            End If
        End While
        For Each item In rows
            If item.Value <> 0 Then values.Remove(item.Key)
        Next
    End Sub

    ''' <summary>
    ''' Only the in-process context is compared here. There is no database re-read and no permission
    ''' generation check.
    ''' </summary>
    Public Shared Function AreRegisterBalancesLocallyCurrent(result As SilaAccountRegisterBalances) As Boolean
        Return result IsNot Nothing AndAlso LocalCurrent(result.Request)
    End Function

End Class
