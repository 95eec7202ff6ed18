' Builds the raw figures behind the financial statements and checks them against the account tree.
' LoadAccountFigures sums journal lines per account for the main period and an optional
' comparative period. It then calls ApplyLegacyOpeningFigures, which adds opening amounts from
' completed rollovers that have no opening entry, or refuses when the read is branch-scoped.
' LoadLineDefinitions reads the visible statement lines for a profile. When comparison figures
' come from a different database, ValidateExternalAccountLinks matches each active account to the
' current tree by normalized number, then compares names and AccountNumberPath parent chains.
Option Strict On
Option Explicit On

Imports System.Data
Imports System.Data.SqlClient

Partial Public NotInheritable Class SilaFinancialStatementsService

    ''' <summary>
    ''' Returns an AccountFigures entry for every requested account ID, plus any extra TreeID the
    ''' query returns. All eight figures come from one grouped query of conditional SUMs of ma minus
    ''' da.
    ''' </summary>
    Private Shared Function LoadAccountFigures(ByVal connectionString As String,
                                               ByVal request As SilaFinancialStatementRequest,
                                               ByVal accountIDs As IEnumerable(Of Long),
                                               ByVal scope As SilaFinancialBranchReadScope) As Dictionary(Of Long, AccountFigures)

        ' Distinct keeps ToDictionary from throwing on repeated IDs. Accounts with no posted rows
        ' still appear, holding a fresh AccountFigures.
        Dim result = accountIDs.Distinct().ToDictionary(Function(x) x, Function(x) New AccountFigures())
        Dim parameters As List(Of SqlParameter) = Nothing
        ' The filter text goes into the WHERE clause, and the parameters variable goes into
        ' CombineParameters below, so both must come from this same call.
        Dim branchFilter = BuildBranchFilterText(scope, "q.BranchID", "@fsFigures", parameters)
        ' Closing takes every row up to ToDate, minus IsQaidLast rows dated on or after FromDate.
        ' Opening takes rows before FromDate, plus in-period rows that are IsQaidFirst but not
        ' IsQaidLast. Prior takes rows before FromDate only. Movement takes in-period rows with
        ' neither flag. For example, a pre-period row with ma 100 and da 40 adds 60 to Closing,
        ' Opening and Prior, but not to Movement. The WHERE clause drops rows after @ToDate, so
        ' the comparative sums also see only those rows.
        Dim sql =
            "SELECT q.TreeID," &
            "SUM(CASE WHEN n.DocumentDate<=@ToDate AND (ISNULL(n.IsQaidLast,0)<>1 OR n.DocumentDate<@FromDate) THEN ISNULL(q.ma,0)-ISNULL(q.da,0) ELSE 0 END) ClosingAmount," &
            "SUM(CASE WHEN n.DocumentDate<@FromDate OR (n.DocumentDate BETWEEN @FromDate AND @ToDate AND ISNULL(n.IsQaidFirst,0)=1 AND ISNULL(n.IsQaidLast,0)<>1) THEN ISNULL(q.ma,0)-ISNULL(q.da,0) ELSE 0 END) OpeningAmount," &
            "SUM(CASE WHEN n.DocumentDate<@FromDate THEN ISNULL(q.ma,0)-ISNULL(q.da,0) ELSE 0 END) PriorAmount," &
            "SUM(CASE WHEN n.DocumentDate BETWEEN @FromDate AND @ToDate AND ISNULL(n.IsQaidFirst,0)<>1 AND ISNULL(n.IsQaidLast,0)<>1 THEN ISNULL(q.ma,0)-ISNULL(q.da,0) ELSE 0 END) MovementAmount," &
            "SUM(CASE WHEN @HasComparative=1 AND n.DocumentDate<=@ComparativeToDate AND (ISNULL(n.IsQaidLast,0)<>1 OR n.DocumentDate<@ComparativeFromDate) THEN ISNULL(q.ma,0)-ISNULL(q.da,0) ELSE 0 END) ComparativeClosing," &
            "SUM(CASE WHEN @HasComparative=1 AND (n.DocumentDate<@ComparativeFromDate OR (n.DocumentDate BETWEEN @ComparativeFromDate AND @ComparativeToDate AND ISNULL(n.IsQaidFirst,0)=1 AND ISNULL(n.IsQaidLast,0)<>1)) THEN ISNULL(q.ma,0)-ISNULL(q.da,0) ELSE 0 END) ComparativeOpening," &
            "SUM(CASE WHEN @HasComparative=1 AND n.DocumentDate<@ComparativeFromDate THEN ISNULL(q.ma,0)-ISNULL(q.da,0) ELSE 0 END) ComparativePrior," &
            "SUM(CASE WHEN @HasComparative=1 AND n.DocumentDate BETWEEN @ComparativeFromDate AND @ComparativeToDate AND ISNULL(n.IsQaidFirst,0)<>1 AND ISNULL(n.IsQaidLast,0)<>1 THEN ISNULL(q.ma,0)-ISNULL(q.da,0) ELSE 0 END) ComparativeMovement " &
            "FROM dbo.TblQaid q INNER JOIN dbo.TblQaidNo n ON q.QaidID=n.QaidID " &
            "WHERE ISNULL(q.Del,0)<>1 AND ISNULL(q.DocumentWait,0)<>1 AND ISNULL(n.Del,0)<>1 AND ISNULL(n.DocumentWait,0)<>1 AND n.DocumentDate<=@ToDate" & branchFilter & " GROUP BY q.TreeID"
        ' Both comparative dates are required; a single date counts as no comparative.
        Dim hasComparative As Boolean = (request.ComparativeFromDate.HasValue AndAlso request.ComparativeToDate.HasValue)
        ' Without a comparative, the comparative date parameters still get dates one year before
        ' the main range, but @HasComparative=0 makes every comparative SUM zero.
        Dim table = ExecuteAccountingTable(
            connectionString, sql,
            CombineParameters(New SqlParameter() {
            New SqlParameter("@FromDate", SqlDbType.[Date]) With {.Value = request.FromDate.Date},
            New SqlParameter("@ToDate", SqlDbType.[Date]) With {.Value = request.ToDate.Date},
            New SqlParameter("@HasComparative", SqlDbType.Bit) With {.Value = hasComparative},
            New SqlParameter("@ComparativeFromDate", SqlDbType.[Date]) With {.Value = If(hasComparative, request.ComparativeFromDate.Value.Date, request.FromDate.AddYears(-1).Date)},
            New SqlParameter("@ComparativeToDate", SqlDbType.[Date]) With {.Value = If(hasComparative, request.ComparativeToDate.Value.Date, request.ToDate.AddYears(-1).Date)}
        }, parameters))

        ' Rows for TreeIDs that were not requested are added too, so the result can hold more keys
        ' than accountIDs.
        For Each row As DataRow In table.Rows
            Dim treeID = SafeLong(row("TreeID"))
            If Not result.ContainsKey(treeID) Then
                result(treeID) = New AccountFigures()
            End If
            result(treeID).Closing = SafeDecimal(row("ClosingAmount"))
            result(treeID).Opening = SafeDecimal(row("OpeningAmount"))
            result(treeID).Prior = SafeDecimal(row("PriorAmount"))
            result(treeID).ComparativePrior = SafeDecimal(row("ComparativePrior"))
            result(treeID).Movement = SafeDecimal(row("MovementAmount"))
            result(treeID).ComparativeClosing = SafeDecimal(row("ComparativeClosing"))
            result(treeID).ComparativeOpening = SafeDecimal(row("ComparativeOpening"))
            result(treeID).ComparativeMovement = SafeDecimal(row("ComparativeMovement"))
        Next
        ' Legacy amounts are added on top of the query figures, so each period must be applied
        ' exactly once. The main period goes first; the comparative period follows only when both
        ' of its dates exist.
        ApplyLegacyOpeningFigures(connectionString, result, request.FromDate.Date, False, scope)
        If hasComparative Then ApplyLegacyOpeningFigures(connectionString, result, request.ComparativeFromDate.Value.Date, True, scope)
        Return result
    End Function

    Private Shared Sub ApplyLegacyOpeningFigures(ByVal connectionString As String, ByVal figures As Dictionary(Of Long, AccountFigures), ByVal periodFromDate As Date, ByVal comparative As Boolean, ByVal scope As SilaFinancialBranchReadScope)
        If TableExists(connectionString, "TblFiscalYearRollover") AndAlso
                TableExists(connectionString, "TblFiscalYearRolloverBalance") AndAlso
                ColumnExists(connectionString, "TblFiscalYearRollover", "OpeningModeCode") Then
            ' The rollover balances carry no branch filter here. So a branch-scoped read adds
            ' nothing; instead it throws LEGACY_OPENING_UNALLOCATED if any qualifying non-zero
            ' balance starts on or before the period. Otherwise it returns with the figures
            ' unchanged.
            If scope IsNot Nothing AndAlso scope.IsBranchScoped Then
                Dim legacyCount = SafeLong(ExecuteScalar(
                connectionString,
                "SELECT CASE WHEN EXISTS(" &
                "SELECT 1 FROM dbo.TblFiscalYearRollover r " &
                "INNER JOIN dbo.TblFiscalYearRolloverBalance b ON b.RolloverID=r.RolloverID " &
                "WHERE r.StatusCode=@Completed AND r.OpeningModeCode=@Legacy " &
                "AND r.NewPeriodFromDate<=@FromDate AND ISNULL(r.OpeningQaidID,0)=0 " &
                "AND ISNULL(b.OpeningAmount,0)<>0) THEN 1 ELSE 0 END",
                New SqlParameter() {
                    New SqlParameter("@Completed", SqlDbType.Int) With {.Value = 7},
                    New SqlParameter("@Legacy", SqlDbType.Int) With {.Value = 1},
                    New SqlParameter("@FromDate", SqlDbType.[Date]) With {.Value = periodFromDate}
                }))
                If legacyCount <> 0 Then
                    Throw New InvalidOperationException("LEGACY_OPENING_UNALLOCATED")
                End If
                Return
            End If
            ' Unscoped reads take only rollovers whose NewPeriodFromDate equals the period start
            ' exactly, and sum their balances per TreeID.
            Dim table = ExecuteTable(
            connectionString,
            "SELECT b.TreeID,SUM(ISNULL(b.OpeningAmount,0)) OpeningAmount " &
            "FROM dbo.TblFiscalYearRollover r INNER JOIN dbo.TblFiscalYearRolloverBalance b ON b.RolloverID=r.RolloverID " &
            "WHERE r.StatusCode=@Completed AND r.OpeningModeCode=@Legacy " &
            "AND r.NewPeriodFromDate=@FromDate AND ISNULL(r.OpeningQaidID,0)=0 " &
            "GROUP BY b.TreeID",
            New SqlParameter() {
                New SqlParameter("@Completed", SqlDbType.Int) With {.Value = 7},
                New SqlParameter("@Legacy", SqlDbType.Int) With {.Value = 1},
                New SqlParameter("@FromDate", SqlDbType.[Date]) With {.Value = periodFromDate}
            })

            For Each row As DataRow In table.Rows
                Dim treeID = SafeLong(row("TreeID"))
                ' A TreeID missing from the dictionary gets a new entry, so legacy-only accounts
                ' still appear.
                If Not figures.ContainsKey(treeID) Then figures(treeID) = New AccountFigures()
                Dim amount = SafeDecimal(row("OpeningAmount"))
                ' The amount goes into opening, prior and closing of the chosen set, never into
                ' movement. For example, 500 on an account with Opening 200 gives Opening 700 and
                ' adds 500 to both Prior and Closing.
                If comparative Then
                    figures(treeID).ComparativeOpening += amount
                    figures(treeID).ComparativePrior += amount
                    figures(treeID).ComparativeClosing += amount
                Else
                    figures(treeID).Opening += amount
                    figures(treeID).Prior += amount
                    figures(treeID).Closing += amount
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Reads the non-deleted, visible lines for the profile's integer code. ISNULL turns a null
    ''' NoteCode into an empty string.
    ''' </summary>
    Private Shared Function LoadLineDefinitions(ByVal connectionString As String,
                                                ByVal profile As SilaFinancialReportingProfile) As Dictionary(Of String, LineDefinition)
        Dim table = ExecuteTable(
            connectionString,
            "SELECT LineCode,CaptionAr,ISNULL(NoteCode,N'') NoteCode,RowKind,SortOrder FROM dbo.TblFinancialStatementLine " &
            "WHERE ProfileCode=@ProfileCode AND ISNULL(Del,0)<>1 AND IsVisible=1",
            New SqlParameter() {New SqlParameter("@ProfileCode", SqlDbType.Int) With {.Value = CInt(profile)}})
        ' Keys compare case-insensitively, so when two rows have the same LineCode, even in
        ' different case, the later row overwrites the earlier one.
        Dim result As New Dictionary(Of String, LineDefinition)(StringComparer.OrdinalIgnoreCase)

        For Each row As DataRow In table.Rows
            result(SafeText(row("LineCode"))) = New LineDefinition() With {
                .LineCode = SafeText(row("LineCode")),
                .Caption = SafeText(row("CaptionAr")),
                .NoteCode = SafeText(row("NoteCode")),
                .RowKind = SafeText(row("RowKind")),
                .SortOrder = SafeInteger(row("SortOrder"))
            }
        Next

        Return result
    End Function

    ''' <summary>
    ''' Runs only when the figures come from a database other than the mapping one. Each active
    ''' source account is linked to the target tree by normalized TreeNum, and every problem is
    ''' recorded as an Error diagnostic rather than thrown.
    ''' </summary>
    Private Shared Sub ValidateExternalAccountLinks(ByVal result As SilaFinancialStatementPackageResult,
                                                    ByVal sourceConnection As String,
                                                    ByVal mappingConnection As String,
                                                    ByVal sourceAccounts As Dictionary(Of Long, AccountInfo),
                                                    ByVal figures As Dictionary(Of Long, AccountFigures))
        If SameDatabase(sourceConnection, mappingConnection) Then Return

        Dim targetAccounts = LoadAccounts(mappingConnection)
        ' Blank normalized numbers are left out. When target numbers repeat, the first account in
        ' the Values enumeration wins.
        Dim targetByNumber = targetAccounts.Values.
            Where(Function(account) NormalizeTreeNumber(account.TreeNum) <> "").
            GroupBy(Function(account) NormalizeTreeNumber(account.TreeNum)).
            ToDictionary(Function(group) group.Key, Function(group) group.First(), StringComparer.OrdinalIgnoreCase)

        For Each entry In figures
            Dim figure = entry.Value
            ' An account whose closing and movement both lie within 0.0005 counts as inactive and
            ' is skipped. For example, closing 0.0004 with movement 0 is not checked.
            If Math.Abs(figure.Closing) <= 0.0005D AndAlso
                    Math.Abs(figure.Movement) <= 0.0005D Then
                Continue For
            End If
            ' Every key in figures must exist in sourceAccounts; otherwise the indexer throws.
            Dim sourceAccount = sourceAccounts(entry.Key)
            Dim sourceNumber = NormalizeTreeNumber(sourceAccount.TreeNum)
            Dim targetAccount As AccountInfo = Nothing
            ' With no target account, the diagnostic carries TreeID 0. The Continue then skips the
            ' name and path checks.
            If sourceNumber = "" OrElse
                    Not targetByNumber.TryGetValue(sourceNumber, targetAccount) Then
                AddDiagnostic(
                result, "Error", "COMPARATIVE_ACCOUNT_NOT_LINKED", "PACKAGE",
                "تعذر ربط حساب من قاعدة المقارنة برقم الحساب في الشجرة الحالية.", 0,
                sourceAccount.TreeName, figure.Closing, 0, 0)
                Continue For
            End If
            ' The name check and the path check are independent, so one account can report both
            ' errors.
            If Not String.Equals(sourceAccount.TreeName.Trim(),
                                 targetAccount.TreeName.Trim(),
                                 StringComparison.OrdinalIgnoreCase) Then
                AddDiagnostic(
                    result, "Error", "COMPARATIVE_ACCOUNT_NAME_MISMATCH", "PACKAGE",
                    "رقم الحساب متطابق لكن اسم الحساب مختلف بين قاعدة المقارنة والشجرة الحالية.",
                    targetAccount.TreeID, targetAccount.TreeName, figure.Closing, 0, 0)
            End If
            Dim sourcePath = AccountNumberPath(sourceAccount.TreeID, sourceAccounts)
            Dim targetPath = AccountNumberPath(targetAccount.TreeID, targetAccounts)
            If Not String.Equals(sourcePath, targetPath, StringComparison.OrdinalIgnoreCase) Then
                AddDiagnostic(
                    result, "Error", "COMPARATIVE_ACCOUNT_PATH_MISMATCH", "PACKAGE",
                    "مسار الحساب في قاعدة المقارنة يختلف عن مساره في الشجرة الحالية.",
                    targetAccount.TreeID, targetAccount.TreeName, figure.Closing, 0, 0)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Walks up ParentID from treeID, collecting normalized numbers. The walk stops at parent 0, at
    ''' an ID missing from accounts, or at an ID already visited, which guards against cycles.
    ''' </summary>
    Private Shared Function AccountNumberPath(ByVal treeID As Long,
                                              ByVal accounts As Dictionary(Of Long, AccountInfo)) As String
        Dim parts As New List(Of String)()
        Dim currentID = treeID
        Dim visited As New HashSet(Of Long)()
        While currentID <> 0 AndAlso visited.Add(currentID)
            Dim account As AccountInfo = Nothing
            If Not accounts.TryGetValue(currentID, account) Then Exit While
            parts.Add(NormalizeTreeNumber(account.TreeNum))
            currentID = account.ParentID
        End While
        ' The list is reversed so the path runs root first, and blank numbers are dropped before
        ' joining. For example, 1101 under 11 under 1 gives "1/11/1101".
        parts.Reverse()
        Return String.Join("/", parts.Where(Function(value) value <> "").ToArray())
    End Function

End Class
