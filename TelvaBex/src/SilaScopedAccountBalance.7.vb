' Builds the scoped account-balance report. ReadNativeAccountReport captures a request, binds
' authority and delegates to ReadAccountReport, which opens a serializable transaction and calls
' ReadAccountReportCaptured. That method checks the connection, source binding and permission
' generation, then loads the display accounts with their leaf IDs. It then runs one batch that
' returns per-entry identity rows, per-account sums and the accounts found by the opening guard
' query. Leaves that fail coverage or appear in that guard mark their display row unavailable, and
' the rest are summed into a table whose schema AccountReportTable shares with failed results.
Imports System.Data.SqlClient

Partial Public NotInheritable Class SilaScopedAccountBalance

    Private Shared Function BatchLegacyOpeningGuardSql(request As SilaScopedAccountBalanceRequest,
                                                       command As SqlCommand) As String
        command.Parameters.Add("@openingCurr", SqlDbType.BigInt).Value = request.CurrencyID
        ' True when the report currency is the base currency, which lifts the currency filter so
        ' openings in every currency are returned.
        command.Parameters.Add("@openingAllCurrencies", SqlDbType.Bit).Value = request.CurrencyID = request.BaseCurrencyID
        ' With no upper bound the parameter is NULL, and the date test in the dynamic SQL passes
        ' for every rollover.
        command.Parameters.Add("@openingTo", SqlDbType.DateTime2).Value =
            If(request.ToExclusive.HasValue, CObj(request.ToExclusive.Value), DBNull.Value)
        ' Inner quotes are doubled because the query runs through sp_executesql, and the outer
        ' parameters are mapped onto the inner @ids, @curr, @all and @until names.
        Return "IF OBJECT_ID(N'dbo.TblFiscalYearRollover',N'U') IS NOT NULL AND " &
               "OBJECT_ID(N'dbo.TblFiscalYearRolloverBalance',N'U') IS NOT NULL AND " &
               "OBJECT_ID(N'dbo.TblFiscalYearDatabaseState',N'U') IS NOT NULL AND " &
               "COL_LENGTH(N'dbo.TblFiscalYearRollover',N'OpeningModeCode') IS NOT NULL " &
               "EXEC sys.sp_executesql " &
               "N'SELECT DISTINCT b.TreeID " &
               "FROM dbo.TblFiscalYearDatabaseState d WITH(HOLDLOCK) " &
               "JOIN dbo.TblFiscalYearRollover r WITH(HOLDLOCK) ON r.RolloverID=d.RolloverID " &
               "JOIN dbo.TblFiscalYearRolloverBalance b WITH(HOLDLOCK) ON b.RolloverID=r.RolloverID " &
               "WHERE d.StateID=1 AND d.StateCode=1 AND r.ModeCode IN(1,3) AND r.StatusCode=7 " &
               "AND r.OpeningModeCode=1 AND ISNULL(r.OpeningQaidID,0)=0 " &
               "AND b.TreeID IN(SELECT node.value(''.'',''bigint'') FROM @ids.nodes(''/ids/i'') AS requested(node)) " &
               "AND ISNULL(b.OpeningAmount,0)<>0 AND (@all=1 OR b.CurrID=@curr) " &
               "AND (@until IS NULL OR r.NewPeriodFromDate<@until)', " &
               "N'@ids xml,@curr bigint,@all bit,@until datetime2',@ids=@accountIDs,@curr=@openingCurr," &
               "@all=@openingAllCurrencies,@until=@openingTo; " &
               "ELSE SELECT CAST(NULL AS bigint) AS TreeID WHERE 1=0;"
    End Function

    Public Shared Function PrintBranchName(report As SilaAccountBalanceReportResult) As String
        ' A Nothing report is passed on as a Nothing request to the request overload.
        Return PrintBranchName(If(report Is Nothing, Nothing, report.Request))
    End Function

    Friend Shared Function ReadNativeAccountReport(source As String,
                                                   selection As SilaAccountBalanceReportSelection,
                                                   currency As Long,
                                                   baseCurrency As Long,
                                                   selectedBranch As Long,
                                                   fromInclusive As DateTime?,
                                                   toExclusive As DateTime?,
                                                   cost As Long?,
                                                   project As Long?) As SilaAccountBalanceReportResult
        If selection Is Nothing Then
            Throw New ArgumentNullException(NameOf(selection))
        End If
        ' Actor is 0 here. For aging reports both date bounds are dropped, so the ledger is read
        ' without period limits and aging works only from the selection's cutoff and today dates.
        Dim request = CaptureLocalContext(source,
                                          0L,
                                          currency,
                                          baseCurrency,
                                          selectedBranch,
                                          If(selection.Aging, CType(Nothing, DateTime?), fromInclusive),
                                          If(selection.Aging, CType(Nothing, DateTime?), toExclusive),
                                          cost,
                                          project)
        BindAuthority(request)
        ' The report is read first and currency is checked afterwards, so a change during the read
        ' still turns the result into a failed one.
        Dim result = ReadAccountReport(request, selection)
        ' LiveCurrent is consulted only for a ready result, while LocalCurrent is checked in every
        ' case. Either one failing replaces the data with an empty failed report.
        If result.Ready AndAlso Not LiveCurrent(request, True) Then Return FailedAccountReport(request)
        If Not LocalCurrent(request) Then
            Return FailedAccountReport(request)
        End If
        Return result
    End Function

    Public Shared Function IsAccountReportLocallyCurrent(result As SilaAccountBalanceReportResult) As Boolean
        ' Checks only the local state of the request; unlike IsAccountReportCurrent, it does not
        ' require the result to be ready.
        Return result IsNot Nothing AndAlso LocalCurrent(result.Request)
    End Function

    Public Shared Function IsAccountReportCurrent(result As SilaAccountBalanceReportResult) As Boolean
        Return result IsNot Nothing AndAlso result.Ready AndAlso IsCurrentRequest(result.Request)
    End Function

    ''' <summary>
    ''' Defines the column schema for both real and failed reports, so callers always see the same
    ''' columns. A failed report is this schema with no rows.
    ''' </summary>
    Private Shared Function AccountReportTable() As DataTable
        Dim table As New DataTable("ScopedAccountBalances")
        table.Columns.Add("TreeID", GetType(Long))
        For Each name In {"TreeNum", "TreeName", "TreeParentName", "CurrName", "MobileNo", "TreeNote",
                          "BalanceStatus", "TreeGroup", "DirectParentName", "CatalogParentName", "CustomerGroupName"}
            table.Columns.Add(name, GetType(String))
        Next
        For Each name In {"TreeMelsavel", "HarakaMa", "HarakaDa", "MelsavelMa", "MelsavelDa", "CreditLimit"}
            table.Columns.Add(name, GetType(Decimal))
        Next
        For Each name In {"DirectParentID", "ParentTreeID", "CustomerGroupID", "DueDays"}
            table.Columns.Add(name, GetType(Long))
        Next
        table.Columns.Add("LastMovementDate", GetType(DateTime))
        Return table
    End Function

    Private Shared Function FailedAccountReport(request As SilaScopedAccountBalanceRequest) As SilaAccountBalanceReportResult
        Return New SilaAccountBalanceReportResult(request, AccountReportTable(), False)
    End Function

    Private Shared Function ReadAccountReport(request As SilaScopedAccountBalanceRequest,
                                              selection As SilaAccountBalanceReportSelection) As SilaAccountBalanceReportResult
        ' A Nothing request is let through to FailedAccountReport, so the failed result then
        ' carries a Nothing request.
        If request Is Nothing OrElse request.CaptureState <> SilaScopedAccountBalanceState.Complete Then Return FailedAccountReport(request)
        Try
            Using connection As New SqlConnection(request.Source)
                connection.Open()
                ' Serializable isolation is required by ReadAccountReportCaptured, which rejects
                ' any other level. The transaction commits only when the result is ready.
                ' Otherwise it is disposed without a commit, which rolls the read back and
                ' releases its range locks.
                Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                    Dim result = ReadAccountReportCaptured(connection, transaction, request, selection)
                    If result.Ready Then transaction.Commit()
                    Return result
                End Using
            End Using
        Catch ex As Exception
            ' Any exception from opening, querying or building the report is recorded and turned
            ' into a failed report instead of propagating.
            VelratoFailureDiagnostics.Capture(ex, "ScopedAccountBalance.AccountReport", "", Nothing)
            Return FailedAccountReport(request)
        End Try
    End Function

    Friend Shared Function ReadAccountReportCaptured(connection As SqlConnection,
                                                     transaction As SqlTransaction,
                                                     request As SilaScopedAccountBalanceRequest,
                                                     selection As SilaAccountBalanceReportSelection) As SilaAccountBalanceReportResult
        ' The caller's transaction must belong to this connection and be serializable, because the
        ' HOLDLOCK reads below depend on it to keep range locks until commit.
        If request Is Nothing OrElse selection Is Nothing OrElse
           request.CaptureState <> SilaScopedAccountBalanceState.Complete OrElse
           connection Is Nothing OrElse transaction Is Nothing OrElse
           Not Object.ReferenceEquals(transaction.Connection, connection) OrElse
           transaction.IsolationLevel <> IsolationLevel.Serializable Then
            Return FailedAccountReport(request)
        End If
        Dim builder As New SqlConnectionStringBuilder(request.Source)
        ' Rejects a connection that points to a different server or database than the request
        ' source, compared without regard to case.
        If Not String.Equals(connection.DataSource, builder.DataSource, StringComparison.OrdinalIgnoreCase) OrElse
           Not String.Equals(connection.Database, builder.InitialCatalog, StringComparison.OrdinalIgnoreCase) Then
            Return FailedAccountReport(request)
        End If
        ' Takes the company read lock first, so the source binding and permission generation are
        ' compared under that lock. A mismatch with the values captured in the request fails the
        ' report.
        SilaPermissionPriorPolicyStore.LockCompanyForRead(connection, transaction)
        If SilaPermissionPriorPolicyStore.ReadSourceBinding(connection, transaction) <> request.SourceBinding OrElse
           SilaPermissionEvaluator.GenerationForReader(request.Source, request.Actor) <> request.Generation Then
            Return FailedAccountReport(request)
        End If
        ' The branch snapshot read here replaces the request scope, and the report is refused when
        ' privacy is enabled.
        request.Scope = ReadBranchSnapshot(connection, transaction, request)
        If request.Scope.PrivacyEnabled Then Return FailedAccountReport(request)
        Using table As New DataTable()
            Using reportSet As New DataSet()
                Using command As New SqlCommand With {.Connection = connection, .Transaction = transaction, .CommandTimeout = 60}
                    ' With a parent account selected and individual accounts off, rows group on
                    ' the display-level column; for example, DisplayLevel 3 gives TreeID_3.
                    ' Otherwise each account stands for itself.
                    Dim allColumn = If(selection.TreeID <> 0 AndAlso Not selection.IndividualAccounts,
                                      "TreeID_" & selection.DisplayLevel.ToString(Globalization.CultureInfo.InvariantCulture),
                                      "TreeID")
                    Dim parentColumn = "TreeID_" & selection.ParentLevel.ToString(Globalization.CultureInfo.InvariantCulture)
                    Dim accountColumn = "v.TreeID"
                    Dim accountJoin = ""
                    If allColumn <> "TreeID" Then
                        accountColumn = "posted.LeafID"
                        ' Expands each view row into one leaf per level column from DisplayLevel
                        ' through 10. For example, DisplayLevel 3 gives Range(3, 8), so TreeID_3
                        ' to TreeID_10. Zero IDs among them are dropped by the WHERE clause.
                        accountJoin = " CROSS APPLY (VALUES " &
                                      String.Join(",", Enumerable.Range(selection.DisplayLevel, 11 - selection.DisplayLevel) _
                                                    .Select(Function(level) "(v.TreeID_" & level.ToString(Globalization.CultureInfo.InvariantCulture) & ")")) &
                                      ") posted(LeafID)"
                    End If
                    ' When the request has an account root, a recursive CTE collects the root and
                    ' its non-deleted descendants. The final filter keeps only view rows whose
                    ' TreeID is in that set, with recursion capped at 100.
                    Dim openingRoot = If(request.AccountRootID > 0,
                                        "WITH selectedAccounts AS(" &
                                        "SELECT TreeID FROM dbo.TblTree " &
                                        "WHERE TreeID=@reportRoot AND ISNULL(Del,0)<>1 " &
                                        "UNION ALL " &
                                        "SELECT t.TreeID FROM dbo.TblTree t " &
                                        "JOIN selectedAccounts p ON t.TreeParentID=p.TreeID " &
                                        "WHERE ISNULL(t.Del,0)<>1) ", "")
                    ' Reads one row per display account and leaf with its descriptive fields. The
                    ' customer group is the highest-numbered non-deleted group linked to the
                    ' account, and accounts below level 2 are their own catalog parent.
                    command.CommandText = openingRoot &
                                          "SELECT DISTINCT " & accountColumn & " AS LeafID,v." & allColumn & " AS AccountID," &
                                          "w.TreeNum,w.TreeName,ISNULL(v.TreeName_3,v.TreeName) AS TreeParentName," &
                                          "w.MobileNo,w.TreeNote,w.TreeGroup,ISNULL(w.TreeParentID,0) DirectParentID," &
                                          "pt.TreeName DirectParentName,CASE WHEN w.TreeLevel<2 THEN w.TreeID ELSE ISNULL(v.TreeID_3,w.TreeID) END ParentTreeID," &
                                          "CASE WHEN w.TreeLevel<2 THEN w.TreeName ELSE ISNULL(v.TreeName_3,w.TreeName) END CatalogParentName," &
                                          "cg.CustomerGroupID,cg.CustomerGroupName,ISNULL(cg.CustomerMaxMelsavel,0) CreditLimit," &
                                          "ISNULL(cg.CustomerEstehqaqDay,0) DueDays " &
                                          "FROM dbo.ViewTree v " &
                                          "JOIN dbo.TblTree w WITH(HOLDLOCK) ON w.TreeID=v." & allColumn & accountJoin &
                                          " LEFT JOIN dbo.TblTree pt WITH(HOLDLOCK) ON pt.TreeID=w.TreeParentID " &
                                          "OUTER APPLY(" &
                                          "SELECT TOP(1) g.CustomerGroupID,g.CustomerGroupName,g.CustomerMaxMelsavel,g.CustomerEstehqaqDay " &
                                          "FROM dbo.TblCustomerGroupTree gt WITH(HOLDLOCK) " &
                                          "JOIN dbo.TblCustomerGroup g WITH(HOLDLOCK) ON g.CustomerGroupID=gt.CustomerGroupID " &
                                          "WHERE gt.TreeID=w.TreeID AND ISNULL(g.Del,0)<>1 ORDER BY gt.CustomerGroupID DESC) cg " &
                                          "WHERE ISNULL(w.Del,0)<>1 AND v." & allColumn & ">0 AND " & accountColumn & ">0" &
                                          If(selection.TreeID > 0, " AND v." & parentColumn & "=@parent", "") &
                                          If(selection.ShowHidden, "", " AND ISNULL(w.HideTree,0)=0") &
                                          If(selection.TreeGroup = "", "", " AND w.TreeGroup=@group") &
                                          If(request.AccountRootID > 0,
                                             " AND v.TreeID IN(SELECT TreeID FROM selectedAccounts) OPTION(MAXRECURSION 100)",
                                             "")
                    If request.AccountRootID > 0 Then
                        command.Parameters.Add("@reportRoot", SqlDbType.BigInt).Value = request.AccountRootID
                    End If
                    ' @parent and @group are bound even when the text does not use them; they are
                    ' cleared before the ledger batch is built.
                    command.Parameters.Add("@parent", SqlDbType.BigInt).Value = selection.TreeID
                    command.Parameters.Add("@group", SqlDbType.NVarChar, 255).Value = selection.TreeGroup
                    Using adapter As New SqlDataAdapter(command)
                        adapter.Fill(table)
                    End Using
                    command.Parameters.Clear()
                    ' Distinct leaf IDs are sent as one XML parameter and shredded in SQL. For
                    ' example, leaves 12 and 40 become <ids><i>12</i><i>40</i></ids>. With no
                    ' leaves the list is empty and no ledger rows match.
                    Dim accountIDs = table.AsEnumerable().Select(Function(row) Convert.ToInt64(row("LeafID"), Globalization.CultureInfo.InvariantCulture)).Distinct().ToArray()
                    command.Parameters.Add("@accountIDs", SqlDbType.Xml).Value =
                        "<ids>" & String.Concat(accountIDs.Select(Function(id) "<i>" & id.ToString(Globalization.CultureInfo.InvariantCulture) & "</i>")) & "</ids>"
                    Dim requestedIDs = "SELECT node.value('.','bigint') AS TreeID FROM @accountIDs.nodes('/ids/i') AS requested(node)"
                    ' The ledger filter's single-account predicate is rewritten to match any
                    ' requested leaf, so one batch covers every leaf.
                    Dim ledger = LedgerFilter(request, command).Replace("q.TreeID=@tree", "q.TreeID IN (" & requestedIDs & ")")
                    ' With aging or any date bound, an entry counts as a matching identity only
                    ' when its header has a document date.
                    Dim dateFilter = If(selection.Aging OrElse request.FromInclusive IsNot Nothing OrElse
                                        request.ToExclusive IsNot Nothing,
                                        " AND n.DocumentDate IS NOT NULL", "")
                    Dim fromClause = " FROM dbo.TblQaid q WITH(HOLDLOCK) " &
                                      "LEFT JOIN dbo.TblQaidNo n WITH(HOLDLOCK) ON n.QaidID=q.QaidID " &
                                      "WHERE " & ledger
                    ' Base-currency reports sum the ma/da columns, and any other currency sums
                    ' Currma/Currda.
                    Dim debit = If(request.CurrencyID = request.BaseCurrencyID, "ISNULL(q.ma,0)", "ISNULL(q.Currma,0)")
                    Dim credit = If(request.CurrencyID = request.BaseCurrencyID, "ISNULL(q.da,0)", "ISNULL(q.Currda,0)")
                    ' Amount sums every entry, while the debit and credit columns leave out
                    ' entries whose header has IsQaidLast set to 1.
                    Dim actual = "ISNULL(n.IsQaidLast,0)<>1"
                    ' Both dates are moved one day forward and compared with <, so for a date-only
                    ' value the whole cutoff or today day counts. For example, cutoff day D admits
                    ' documents before D+1.
                    command.Parameters.Add("@cutoff", SqlDbType.DateTime2).Value = selection.Cutoff.AddDays(1)
                    command.Parameters.Add("@today", SqlDbType.DateTime2).Value = selection.Today.AddDays(1)
                    ' The batch returns three result sets in order: distinct identity rows per
                    ' entry, the per-account sums and the opening guard accounts. These are read
                    ' below as tables 0, 1 and 2.
                    command.CommandText = "SELECT DISTINCT q.TreeID,n.SaveUser AS OwnerUser,n.DocumentType AS SheetID," &
                                          "CASE WHEN q.DocumentType=n.DocumentType AND q.DocumentID=n.DocumentID AND " &
                                          "ISNULL(n.Del,0)<>1 AND ISNULL(n.DocumentWait,1)<>1" & dateFilter &
                                          " THEN 1 ELSE 0 END AS IdentityMatches" & fromClause &
                                          ";SELECT q.TreeID,MAX(n.DocumentDate) LastMovementDate," &
                                          "SUM(" & debit & "-" & credit & ") Amount," &
                                          "SUM(CASE WHEN " & actual & " THEN " & debit & " ELSE 0 END) Debit," &
                                          "SUM(CASE WHEN " & actual & " THEN " & credit & " ELSE 0 END) Credit," &
                                          "SUM(CASE WHEN " & actual & " AND n.DocumentDate<@cutoff THEN " & debit & " ELSE 0 END) DebitCutoff," &
                                          "SUM(CASE WHEN " & actual & " AND n.DocumentDate<@cutoff THEN " & credit & " ELSE 0 END) CreditCutoff," &
                                          "SUM(CASE WHEN " & actual & " AND n.DocumentDate<@today THEN " & debit & " ELSE 0 END) DebitToday," &
                                          "SUM(CASE WHEN " & actual & " AND n.DocumentDate<@today THEN " & credit & " ELSE 0 END) CreditToday" &
                                          fromClause & " GROUP BY q.TreeID;" &
                                          BatchLegacyOpeningGuardSql(request, command)
                    Using adapter As New SqlDataAdapter(command)
                        adapter.Fill(reportSet)
                    End Using
                    ' Any result-set count other than three fails the report.
                    If reportSet.Tables.Count <> 3 Then Return FailedAccountReport(request)
                    ' Starts the blocked set from the opening guard accounts. Accounts whose
                    ' identity rows fail ValidateCoverage are added next.
                    Dim openingAccounts As HashSet(Of Long) = New HashSet(Of Long)(
                        reportSet.Tables(2).AsEnumerable() _
                            .Select(Function(row) Convert.ToInt64(row("TreeID"),
                                                                  Globalization.CultureInfo.InvariantCulture)))
                    For Each account As IGrouping(Of Long, DataRow) In reportSet.Tables(0).AsEnumerable() _
                            .GroupBy(Function(row) Convert.ToInt64(row("TreeID"),
                                                                  Globalization.CultureInfo.InvariantCulture))
                        Using rows = account.CopyToDataTable()
                            If Not ValidateCoverage(request, rows) Then openingAccounts.Add(account.Key)
                        End Using
                    Next
                    ' Sums are grouped by TreeID in SQL, so each key appears once. A leaf with no
                    ' ledger rows has no entry here.
                    Dim identities As Dictionary(Of Long, DataRow) = reportSet.Tables(1).AsEnumerable().
                        ToDictionary(Function(row) Convert.ToInt64(row("TreeID"), Globalization.CultureInfo.InvariantCulture))
                    Dim report = AccountReportTable()
                    For Each account As IGrouping(Of Long, DataRow) In table.AsEnumerable() _
                            .GroupBy(Function(row) Convert.ToInt64(row("AccountID"),
                                                                  Globalization.CultureInfo.InvariantCulture))
                        Dim row = report.NewRow()
                        ' Descriptive fields come from the first row of the group, since every row
                        ' in it shares the same display account.
                        Dim source = account.First()
                        row("TreeID") = account.Key
                        row("CurrName") = selection.CurrencyCaption
                        For Each name In {"TreeNum", "TreeName", "TreeParentName", "MobileNo", "TreeNote", "TreeGroup",
                                          "DirectParentID", "DirectParentName", "ParentTreeID", "CatalogParentName",
                                          "CustomerGroupID", "CustomerGroupName", "CreditLimit", "DueDays"}
                            row(name) = source(name)
                        Next
                        Dim leaves = account.Select(Function(item) Convert.ToInt64(item("LeafID"),
                                                                                   Globalization.CultureInfo.InvariantCulture)).Distinct().ToArray()
                        ' If any leaf is blocked or has no sums, the row keeps only descriptive
                        ' fields and the status text. It is added before the zero and sign
                        ' filters, so it is always shown.
                        If leaves.Any(Function(id) openingAccounts.Contains(id) OrElse Not identities.ContainsKey(id)) Then
                            row("BalanceStatus") = "الرصيد غير متاح"
                            report.Rows.Add(row)
                            Continue For
                        End If
                        Dim values As New Dictionary(Of String, Decimal)
                        For Each name In {"Amount", "Debit", "Credit", "DebitCutoff", "CreditCutoff", "DebitToday", "CreditToday"}
                            ' Each leaf value is rounded to two places away from zero before
                            ' summing. For example, 10.005 and 2.005 give 10.01+2.01=12.02, where
                            ' rounding the total 12.01 once would give 12.01.
                            values(name) = leaves.Where(Function(id) Not openingAccounts.Contains(id)) _
                                                 .Sum(Function(id) System.Math.Round(Convert.ToDecimal(identities(id)(name), Globalization.CultureInfo.InvariantCulture), 2, MidpointRounding.AwayFromZero))
                        Next
                        Dim movements = leaves.Where(Function(id) Not openingAccounts.Contains(id)).Select(Function(id) CDate(identities(id)("LastMovementDate"))).ToArray()
                        ' LastMovementDate stays empty when no leaf remains.
                        If movements.Length > 0 Then row("LastMovementDate") = movements.Max()
                        Dim amount As Decimal = values("Amount")
                        ' The balance is debit minus credit. With ShowZero off, zero balances are
                        ' hidden; kind 1 hides negative balances and kind 2 hides positive ones.
                        If Not selection.ShowZero AndAlso amount = 0 Then Continue For
                        If selection.AccountKind = 1 AndAlso amount < 0 Then Continue For
                        If selection.AccountKind = 2 AndAlso amount > 0 Then Continue For
                        row("TreeMelsavel") = amount
                        ' In aging mode, kind 2 takes credit up to the cutoff and other kinds take
                        ' debit up to the cutoff. The opposite side keeps its full total.
                        row("HarakaMa") = If(selection.Aging AndAlso selection.AccountKind <> 2, values("DebitCutoff"), values("Debit"))
                        row("HarakaDa") = If(selection.Aging AndAlso selection.AccountKind = 2, values("CreditCutoff"), values("Credit"))
                        ' Aging balance for kind 2 is DebitToday−CreditCutoff, and for other kinds
                        ' DebitCutoff−CreditToday. For example, DebitCutoff 500 and CreditToday
                        ' 800 give −300, so MelsavelMa=0 and MelsavelDa=300. Without aging, both columns
                        ' are 0.
                        Dim activeBalance As Decimal = If(selection.Aging,
                                                         If(selection.AccountKind = 2, values("DebitToday") - values("CreditCutoff"), values("DebitCutoff") - values("CreditToday")),
                                                         0D)
                        ' Splits the signed aging balance into a debit-side and a credit-side
                        ' column, at most one of which is nonzero.
                        row("MelsavelMa") = Math.Max(activeBalance, 0D)
                        row("MelsavelDa") = Math.Max(-activeBalance, 0D)
                        row("BalanceStatus") = ""
                        report.Rows.Add(row)
                    Next
                    Return New SilaAccountBalanceReportResult(request, report, True)
                End Using
            End Using
        End Using
    End Function

    Friend Shared Function ReadWebAccountReport(source As String,
                                                sessionID As Guid,
                                                actor As Long,
                                                selection As SilaAccountBalanceReportSelection,
                                                capability As String,
                                                rootID As Long,
                                                Optional fromInclusive As DateTime? = Nothing,
                                                Optional toExclusive As DateTime? = Nothing) As SilaAccountBalanceReportResult
        ' Forwards to the scoped web reader, passing Nothing for the remaining optional values and
        ' 0 for the numeric one.
        Return ReadWebAccountReportScoped(source, sessionID, actor, selection, capability, rootID,
                                          fromInclusive, toExclusive, Nothing, 0L, Nothing, Nothing)
    End Function

End Class
