' Builds, restores and fingerprints the data tables of a financial statement package.
' TryImportApprovedSnapshot finds the newest matching issue in another database and gets or
' creates a local imported period through CreateImportedPeriod. It then refills the position,
' performance, cash flow, equity and notes tables from the stored lines, saves the package, and
' only on success links it as the target period's comparative. Row helpers append values in the
' column order the package tables expect, and the equity helpers combine five components.
' PackageSnapshotSignature hashes a sorted, length-prefixed dump of six package tables, so the
' same content always gives the same signature.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Security.Cryptography
Imports System.Text

Partial Public NotInheritable Class SilaFinancialStatementsService

    ''' <summary>
    ''' Collects one equity movement's five component amounts from stored issue lines whose
    ''' StatementCode is EQUITY and whose PeriodRole and LineCode match. ColumnCode is compared in
    ''' upper case, so "capital" and "CAPITAL" both fill Capital. Unknown column codes are ignored,
    ''' and a duplicate code overwrites the earlier amount. If no row matches, each component keeps
    ''' the EquityValues default.
    ''' </summary>
    Private Shared Function EquityFromSnapshot(lines As DataTable, movement As String, periodRole As String) As EquityValues
        Dim result As New EquityValues()
        ' Single quotes in the movement code are doubled so the code can sit inside the DataTable
        ' filter literal; for example O'X becomes O''X.
        Dim filter As String = "StatementCode='EQUITY' AND PeriodRole='" & periodRole & "' AND LineCode='" & movement.Replace("'", "''") & "'"
        For Each row As DataRow In lines.Select(filter)
            Select Case SafeText(row("ColumnCode")).ToUpperInvariant()
                Case "CAPITAL"
                    result.Capital = SafeDecimal(row("Amount"))
                Case "RESERVES"
                    result.Reserves = SafeDecimal(row("Amount"))
                Case "RETAINED"
                    result.Retained = SafeDecimal(row("Amount"))
                Case "PARTNERS"
                    result.Partners = SafeDecimal(row("Amount"))
                Case "OTHER"
                    result.Other = SafeDecimal(row("Amount"))
            End Select
        Next
        Return result
    End Function

    ''' <summary>
    ''' Returns Nothing when no issue has this ID, so callers must test for Nothing before reading
    ''' columns.
    ''' </summary>
    Private Shared Function LoadIssueHeader(issueID As Long) As DataRow
        Dim table As DataTable = ExecuteTable(CurrentConnectionString(),
            "SELECT TOP(1) * FROM dbo.TblFinancialStatementIssue WHERE IssueID=@IssueID",
            New SqlParameter("@IssueID", SqlDbType.BigInt) With {.Value = issueID})
        If table.Rows.Count = 0 Then Return Nothing
        Return table.Rows(0)
    End Function

    ''' <summary>
    ''' Gets or creates the local period that holds an imported comparative. A live imported period
    ''' with the same source database and exact dates is reused, which keeps repeated imports from
    ''' creating duplicate periods. Any exception is turned into a failed result carrying its
    ''' message.
    ''' </summary>
    Private Shared Function CreateImportedPeriod(sourceDatabase As String, fromDate As Date, toDate As Date, profile As SilaFinancialReportingProfile, displayScale As Decimal) As SilaFinancialOperationResult
        Try
            Dim existing As Long = SafeLong(ExecuteScalar(CurrentConnectionString(),
                "SELECT TOP(1) PeriodID FROM dbo.TblFinancialStatementPeriod WHERE IsImported=1 AND SourceDatabaseName=@SourceDatabase AND FromDate=@FromDate AND ToDate=@ToDate AND ISNULL(Del,0)<>1 ORDER BY PeriodID DESC",
                New SqlParameter("@SourceDatabase", SqlDbType.NVarChar, 128) With {.Value = sourceDatabase},
                New SqlParameter("@FromDate", SqlDbType.Date) With {.Value = fromDate.Date},
                New SqlParameter("@ToDate", SqlDbType.Date) With {.Value = toDate.Date}))
            ' When periods match, the highest PeriodID is returned and nothing is inserted.
            If existing <> 0 Then Return SilaFinancialOperationResult.Ok(existing, "")
            ' The insert and SCOPE_IDENTITY run in one batch, so the scalar returned is the new
            ' PeriodID as bigint.
            Dim periodID As Long = SafeLong(ExecuteScalar(
                CurrentConnectionString(),
                "INSERT INTO dbo.TblFinancialStatementPeriod (PeriodName,FromDate,ToDate,PeriodKind,FrameworkCode,DisplayScale,IsFirstOperatingPeriod,SourceDatabaseName,IsImported,SaveUser,SaveDate,SaveTime,Del) " &
                "VALUES (@Name,@FromDate,@ToDate,1,@Profile,@Scale,1,@SourceDatabase,1,@UserID,CAST(GETDATE() AS date),CAST(GETDATE() AS time),0); SELECT CAST(SCOPE_IDENTITY() AS bigint);",
                New SqlParameter("@Name", SqlDbType.NVarChar, 100) With {.Value = "مقارنة " & fromDate.Year.ToString()},
                New SqlParameter("@FromDate", SqlDbType.Date) With {.Value = fromDate.Date},
                New SqlParameter("@ToDate", SqlDbType.Date) With {.Value = toDate.Date},
                New SqlParameter("@Profile", SqlDbType.Int) With {.Value = CInt(profile)},
                New SqlParameter("@Scale", SqlDbType.Decimal) With {.Value = If(displayScale = 0D, 1D, displayScale)},
                New SqlParameter("@SourceDatabase", SqlDbType.NVarChar, 128) With {.Value = sourceDatabase},
                New SqlParameter("@UserID", SqlDbType.BigInt) With {.Value = CurrentUserID()}))
            Return SilaFinancialOperationResult.Ok(periodID, "")
        Catch ex As Exception
            Return SilaFinancialOperationResult.Fail(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Imports an approved issue for the same dates from another database as the comparative for
    ''' targetPeriodID. It fails early if the issue tables are missing there or if no issue has
    ''' StatusCode 2 or 4 with exactly these current dates. Among several matching issues, the
    ''' highest VersionNo wins.
    ''' </summary>
    Private Shared Function TryImportApprovedSnapshot(sourceConnection As String, sourceDatabase As String, targetPeriodID As Long, fromDate As Date, toDate As Date) As SilaFinancialOperationResult
        If Not TableExists(sourceConnection, "TblFinancialStatementIssue") OrElse Not TableExists(sourceConnection, "TblFinancialStatementIssueLine") Then
            Return SilaFinancialOperationResult.Fail("")
        End If
        Dim issueTable As DataTable = ExecuteTable(sourceConnection,
            "SELECT TOP(1) i.* FROM dbo.TblFinancialStatementIssue i WHERE i.StatusCode IN (2,4) AND i.CurrentFromDate=@FromDate AND i.CurrentToDate=@ToDate ORDER BY i.VersionNo DESC",
            New SqlParameter("@FromDate", SqlDbType.Date) With {.Value = fromDate.Date},
            New SqlParameter("@ToDate", SqlDbType.Date) With {.Value = toDate.Date})
        If issueTable.Rows.Count = 0 Then Return SilaFinancialOperationResult.Fail("")

        Dim sourceIssueID As Long = SafeLong(issueTable.Rows(0)("IssueID"))
        ' The profile code and display scale of the source issue are copied onto the new local
        ' period.
        Dim sourcePeriodResult As SilaFinancialOperationResult = CreateImportedPeriod(sourceDatabase, fromDate, toDate, CType(SafeInteger(issueTable.Rows(0)("ProfileCode")), SilaFinancialReportingProfile), SafeDecimal(issueTable.Rows(0)("DisplayScale")))
        If Not sourcePeriodResult.Success Then Return sourcePeriodResult

        ' The source ledger fingerprint is kept on the package, so the saved import still records
        ' which ledger state it came from.
        Dim sourcePackage As New SilaFinancialStatementPackageResult() With {
            .PeriodID = sourcePeriodResult.ID,
            .LedgerFingerprint = SafeText(issueTable.Rows(0)("LedgerFingerprint"))
        }
        ' Lines are read in SortOrder and then IssueLineID order, so the restored tables keep the
        ' order in which the issue stored them.
        Dim lines As DataTable = ExecuteTable(sourceConnection,
            "SELECT * FROM dbo.TblFinancialStatementIssueLine WHERE IssueID=@IssueID ORDER BY SortOrder,IssueLineID",
            New SqlParameter("@IssueID", SqlDbType.BigInt) With {.Value = sourceIssueID})
        RestoreStatement(lines, "POSITION", sourcePackage.FinancialPosition)
        RestoreStatement(lines, "PERFORMANCE", sourcePackage.ProfitLossAndOci)
        RestoreStatement(lines, "CASHFLOW", sourcePackage.CashFlows)
        RestoreEquity(lines, sourcePackage.ChangesInEquity)
        ' Notes are optional in the source database; without that table the package is saved with
        ' no notes.
        If TableExists(sourceConnection, "TblFinancialStatementIssueNote") Then
            Dim notes As DataTable = ExecuteTable(sourceConnection,
                "SELECT * FROM dbo.TblFinancialStatementIssueNote WHERE IssueID=@IssueID ORDER BY DisplayOrder",
                New SqlParameter("@IssueID", SqlDbType.BigInt) With {.Value = sourceIssueID})
            For Each note As DataRow In notes.Rows
                ' The values are passed by position and must follow the Notes table's column
                ' order, including the fixed False in the fifth place.
                sourcePackage.Notes.Rows.Add(SafeText(note("NoteCode")), SafeText(note("NoteTitle")), SafeText(note("NoteText")), SafeBoolean(note("IsRequired")), False, SafeBoolean(note("IsCompleted")), SafeBoolean(note("IsNotApplicable")), SafeText(note("NotApplicableReason")), SafeDecimal(note("CurrentAmount")), SafeDecimal(note("ComparativeAmount")), SafeInteger(note("DisplayOrder")))
            Next
        End If
        ' The package is saved against the newly imported period with Imported status, not against
        ' the target period.
        Dim saveResult As SilaFinancialOperationResult = SavePreparedPackage(sourcePackage, sourcePeriodResult.ID, sourceDatabase, SilaFinancialIssueStatus.Imported)
        ' The comparative link is written only after a successful save, so a failed save never
        ' leaves the target pointing at an empty period.
        If saveResult.Success Then
            ExecuteNonQuery(CurrentConnectionString(),
                "UPDATE dbo.TblFinancialStatementPeriod SET ComparativePeriodID=@ComparativePeriodID WHERE PeriodID=@TargetPeriodID",
                New SqlParameter("@ComparativePeriodID", SqlDbType.BigInt) With {.Value = sourcePeriodResult.ID},
                New SqlParameter("@TargetPeriodID", SqlDbType.BigInt) With {.Value = targetPeriodID})
        End If
        Return saveResult
    End Function

    ''' <summary>
    ''' Appends one statement row. Its caption, note, kind and sort order come from definitions when
    ''' lineCode is known. An unknown code becomes a Detail row whose caption is fallbackCaption or
    ''' else the code itself, and whose default sort of 9999 places it after the defined lines. The
    ''' values follow the column order that PackageSnapshotSignature reads, ending with LineKey set
    ''' to the code and MapTreeID set to 0.
    ''' </summary>
    Private Shared Sub AddStatementLine(table As DataTable, definitions As Dictionary(Of String, LineDefinition),
    lineCode As String, currentAmount As Decimal, comparativeAmount As Decimal,
    Optional fallbackCaption As String = Nothing, Optional fallbackSortOrder As Integer = 9999,
    Optional fallbackNoteCode As String = "")

        Dim definition As LineDefinition = Nothing
        If Not definitions.TryGetValue(lineCode, definition) Then
            definition = New LineDefinition() With {
            .LineCode = lineCode,
            .Caption = If(fallbackCaption, lineCode),
            .NoteCode = fallbackNoteCode,
            .RowKind = "Detail",
            .SortOrder = fallbackSortOrder
        }
        End If
        Dim isHeader As Boolean = String.Equals(definition.RowKind, "Header", StringComparison.OrdinalIgnoreCase)
        ' صفوف العناوين تُضاف بمبالغ صفرية.
        table.Rows.Add(definition.RowKind, lineCode, definition.Caption, definition.NoteCode,
                   If(isHeader, 0D, RoundMoney(currentAmount)),
                   If(isHeader, 0D, RoundMoney(comparativeAmount)),
                   definition.SortOrder, lineCode, 0)
    End Sub

    ''' <summary>
    ''' Writes the current and then the comparative five components and their totals, each rounded,
    ''' followed by the sort order; the order must match the ChangesInEquity columns.
    ''' </summary>
    Private Shared Sub AddEquityRow(table As DataTable, movementCode As String, caption As String, current As EquityValues, comparative As EquityValues, rowKind As String, sortOrder As Integer)
        table.Rows.Add(rowKind, movementCode, caption, RoundMoney(current.Capital), RoundMoney(current.Reserves), RoundMoney(current.Retained), RoundMoney(current.Partners), RoundMoney(current.Other), RoundMoney(current.Total()), RoundMoney(comparative.Capital), RoundMoney(comparative.Reserves), RoundMoney(comparative.Retained), RoundMoney(comparative.Partners), RoundMoney(comparative.Other), RoundMoney(comparative.Total()), sortOrder)
    End Sub

    ''' <summary>
    ''' The diagnostic kind text and the override flag are both derived from severity and code
    ''' through SilaFinancialDiagnosticPolicy, so callers never set them directly.
    ''' </summary>
    Private Shared Sub AddDiagnostic(result As SilaFinancialStatementPackageResult, severity As String, code As String, statementCode As String, message As String, Optional treeID As Long = 0, Optional treeName As String = "", Optional amount As Decimal = 0D, Optional qaidID As Long = 0, Optional idNumber As Long = 0)
        result.Diagnostics.Rows.Add(severity, code, statementCode, message, treeID, treeName, RoundMoney(amount), qaidID, idNumber, SilaFinancialDiagnosticPolicy.KindText(severity, code), SilaFinancialDiagnosticPolicy.CanOverride(severity, code))
    End Sub

    ''' <summary>
    ''' Maps position line totals onto equity components, adding the PriorUnclosedLineCode amount
    ''' into Retained. For example, retained 800 and prior unclosed 200 give Retained 1000. Every
    ''' key must be present, because the dictionary indexer throws when a key is missing.
    ''' </summary>
    Private Shared Function PositionEquityValues(values As Dictionary(Of String, Decimal)) As EquityValues
        Return New EquityValues() With {
            .Capital = values("EQUITY_CAPITAL"),
            .Reserves = values("EQUITY_RESERVES"),
            .Retained = values("EQUITY_RETAINED") + values(PriorUnclosedLineCode),
            .Partners = values("EQUITY_PARTNERS"),
            .Other = values("EQUITY_OTHER")
        }
    End Function

    ''' <summary>
    ''' Sums any number of equity values component by component without rounding; calling it with no
    ''' arguments gives a fresh EquityValues.
    ''' </summary>
    Private Shared Function AddEquityValues(ParamArray values() As EquityValues) As EquityValues
        Dim result As New EquityValues()
        For Each value As EquityValues In values
            result.Capital += value.Capital
            result.Reserves += value.Reserves
            result.Retained += value.Retained
            result.Partners += value.Partners
            result.Other += value.Other
        Next
        Return result
    End Function

    ''' <summary>
    ''' Unlike AddEquityValues, this rounds each difference, for example for a movement computed as
    ''' closing minus opening.
    ''' </summary>
    Private Shared Function SubtractEquityValues(left As EquityValues, right As EquityValues) As EquityValues
        Return New EquityValues() With {
            .Capital = RoundMoney(left.Capital - right.Capital),
            .Reserves = RoundMoney(left.Reserves - right.Reserves),
            .Retained = RoundMoney(left.Retained - right.Retained),
            .Partners = RoundMoney(left.Partners - right.Partners),
            .Other = RoundMoney(left.Other - right.Other)
        }
    End Function

    ''' <summary>
    ''' Picks a movement code when none is given. A null component is treated as empty and falls to
    ''' OTHER. A zero amount counts as positive, so CAPITAL with 0 gives CONTRIBUTION, while CAPITAL
    ''' with -50 gives CAPITAL_REDUCTION.
    ''' </summary>
    Private Shared Function DefaultEquityMovement(component As String, amount As Decimal) As String
        Select Case If(component, "").Trim().ToUpperInvariant()
            Case "CAPITAL" : Return If(amount >= 0D, "CONTRIBUTION", "CAPITAL_REDUCTION")
            Case "PARTNERS" : Return If(amount >= 0D, "CONTRIBUTION", "WITHDRAWAL")
            Case "RESERVES" : Return "INTERNAL_TRANSFER"
            Case Else : Return "OTHER"
        End Select
    End Function

    ''' <summary>
    ''' Decides which statement an account belongs on. Work in progress goes first, then Arabic
    ''' keywords in the tree type, and only then the first digit of the normalised tree number. For
    ''' example, an account with no matching keyword and tree number 2105 maps to POSITION. An
    ''' account that matches none of these rules gets an empty string.
    ''' </summary>
    Private Shared Function ExpectedStatement(account As AccountInfo) As String
        If account.IsWorkInProgress Then Return "POSITION"
        Dim treeType As String = If(account.TreeType, "").Trim()
        If treeType.Contains("ميزانية") Then Return "POSITION"
        If treeType.Contains("أرباح") OrElse treeType.Contains("متاجرة") OrElse treeType.Contains("تشغيل") OrElse treeType.Contains("مبيعات") OrElse treeType.Contains("مشتريات") OrElse treeType.Contains("مصروف") OrElse treeType.Contains("إيراد") Then Return "PERFORMANCE"
        Dim treeNumber As String = NormalizeTreeNumber(account.TreeNum)
        If treeNumber.StartsWith("1") OrElse treeNumber.StartsWith("2") Then Return "POSITION"
        If treeNumber.StartsWith("3") OrElse treeNumber.StartsWith("4") Then Return "PERFORMANCE"
        Return ""
    End Function

    ''' <summary>
    ''' Asset lines keep their debit-positive sign, while every other position code is negated so
    ''' credit balances show as positive; for example, a liability with signed debit -1200 displays
    ''' as 1200.
    ''' </summary>
    Private Shared Function PositionDisplayAmount(code As String, signedDebit As Decimal) As Decimal
        Return If(IsAssetCode(code), RoundMoney(signedDebit), RoundMoney(-signedDebit))
    End Function

    ''' <summary>
    ''' Negates the signed debit, so a revenue balance with signed debit -500 displays as 500.
    ''' </summary>
    Private Shared Function PerformanceDisplayAmount(code As String, signedDebit As Decimal) As Decimal
        Select Case If(code, "").ToUpperInvariant()
            Case "REVENUE", "OTHER_OPERATING_INCOME", "INVESTING_INCOME", "FINANCE_INCOME",
             "OCI_REVALUATION", "OCI_FX", "OCI_OTHER"
                Return RoundMoney(-signedDebit)
            Case Else
                Return RoundMoney(-signedDebit)
        End Select
    End Function

    Private Shared Function IsAssetCode(code As String) As Boolean
        Return code = "CASH_EQUIVALENTS" OrElse code = "TRADE_RECEIVABLES" OrElse
           code = "INVENTORY" OrElse code = "OTHER_CURRENT_ASSET" OrElse
           code = "PPE" OrElse code = "INTANGIBLE_ASSET" OrElse
           code = "LONG_TERM_INVESTMENT" OrElse code = "OTHER_NONCURRENT_ASSET"
    End Function

    ''' <summary>
    ''' Returns the net debit (ma minus da) of the given accounts up to the boundary. With inclusive
    ''' set to False the boundary day itself is excluded, which gives the balance as it stood before
    ''' that date opened.
    ''' </summary>
    Private Shared Function QueryAccountBalance(connectionString As String, accountIDs As List(Of Long), boundary As Date, inclusive As Boolean) As Decimal
        Dim comparison As String = If(inclusive, "<=", "<")
        Return SafeDecimal(ExecuteAccountingScalar(connectionString,
        "SELECT SUM(ISNULL(q.ma,0)-ISNULL(q.da,0)) " &
        "FROM dbo.TblQaid q INNER JOIN dbo.TblQaidNo n ON q.QaidID=n.QaidID " &
        "WHERE q.TreeID IN (" & NumericList(accountIDs) & ") AND n.DocumentDate " & comparison & " @Boundary " & ActiveJournalFilter("q", "n"),
        New SqlParameter("@Boundary", SqlDbType.Date) With {.Value = boundary.Date}))
    End Function

    ''' <summary>
    ''' Returns every journal line, including those on non-cash accounts, of each journal that
    ''' touches a cash account within the dates. Counterpart accounts therefore stay visible for
    ''' cash flow classification. The date, active and branch filters are applied both when choosing
    ''' journals and when returning their lines, and the ordering keeps each journal's lines
    ''' together.
    ''' </summary>
    Private Shared Function LoadCashJournalRows(connectionString As String, cashIDs As List(Of Long), fromDate As Date, toDate As Date, Optional scope As SilaFinancialBranchReadScope = Nothing) As DataTable
        Dim branchParams As List(Of SqlParameter) = Nothing
        Dim branchFilter As String = BuildBranchFilterText(scope, "q.BranchID", "@fsCashRows", branchParams)
        Dim sql As String = "WITH CashJournals AS (" &
        "SELECT DISTINCT q.QaidID FROM dbo.TblQaid q " &
        "INNER JOIN dbo.TblQaidNo n ON q.QaidID=n.QaidID " &
        "WHERE q.TreeID IN (" & NumericList(cashIDs) & ") " &
            "AND n.DocumentDate BETWEEN @FromDate AND @ToDate " & ActiveJournalFilter("q", "n") & branchFilter &
            ") " &
        "SELECT q.IDNumber,q.QaidID,q.TreeID,ISNULL(t.TreeName,N'') TreeName,ISNULL(q.ma,0) ma,ISNULL(q.da,0) da " &
        "FROM dbo.TblQaid q INNER JOIN dbo.TblQaidNo n ON q.QaidID=n.QaidID " &
            "INNER JOIN CashJournals c ON q.QaidID=c.QaidID LEFT JOIN dbo.TblTree t ON q.TreeID=t.TreeID " &
            "WHERE n.DocumentDate BETWEEN @FromDate AND @ToDate " & ActiveJournalFilter("q", "n") & branchFilter &
            " ORDER BY q.QaidID,q.IDNumber"
        Return ExecuteAccountingTable(connectionString, sql, CombineParameters(New SqlParameter() {
            New SqlParameter("@FromDate", SqlDbType.Date) With {.Value = fromDate.Date},
            New SqlParameter("@ToDate", SqlDbType.Date) With {.Value = toDate.Date}}, branchParams))
    End Function


    ''' <summary>
    ''' Builds a deterministic SHA-256 fingerprint of a package's content as 64 lowercase hex
    ''' characters; a null package gives an empty string. Each table is sorted by a fixed key first,
    ''' so row insertion order does not change the result.
    ''' </summary>
    Private Shared Function PackageSnapshotSignature(package As SilaFinancialStatementPackageResult) As String
        If package Is Nothing Then Return ""
        Dim builder As New StringBuilder()
        AppendSnapshotTable(builder, "POSITION", package.FinancialPosition, "SortOrder,LineCode",
        New String() {"RowKind", "LineCode", "StatementLine", "NoteCode", "CurrentAmount", "ComparativeAmount", "SortOrder", "LineKey", "MapTreeID"})
        AppendSnapshotTable(builder, "PERFORMANCE", package.ProfitLossAndOci, "SortOrder,LineCode",
        New String() {"RowKind", "LineCode", "StatementLine", "NoteCode", "CurrentAmount", "ComparativeAmount", "SortOrder", "LineKey", "MapTreeID"})
        AppendSnapshotTable(builder, "CASHFLOW", package.CashFlows, "SortOrder,LineCode",
        New String() {"RowKind", "LineCode", "StatementLine", "NoteCode", "CurrentAmount", "ComparativeAmount", "SortOrder", "LineKey", "MapTreeID"})
        AppendSnapshotTable(builder, "EQUITY", package.ChangesInEquity, "SortOrder,MovementCode",
        New String() {"RowKind", "MovementCode", "StatementLine", "Capital", "Reserves", "RetainedEarnings", "Partners",
                  "OtherEquity", "Total", "ComparativeCapital", "ComparativeReserves", "ComparativeRetainedEarnings",
                  "ComparativePartners", "ComparativeOtherEquity", "ComparativeTotal", "SortOrder"})
        AppendSnapshotTable(builder, "NOTES", package.Notes, "SortOrder,NoteCode",
        New String() {"NoteCode", "NoteTitle", "NoteText", "IsRequired", "IsCompleted", "IsNotApplicable",
                  "NotApplicableReason", "CurrentAmount", "ComparativeAmount", "SortOrder"})
        AppendSnapshotTable(builder, "DIAGNOSTICS", package.Diagnostics, "DiagnosticCode,StatementCode,TreeID,QaidID,IDNumber",
        New String() {"Severity", "DiagnosticCode", "StatementCode", "Message", "TreeID", "TreeName", "Amount", "QaidID", "IDNumber", "DiagnosticKind", "CanOverride"})
        Using sha As SHA256 = SHA256.Create()
            Return BitConverter.ToString(sha.ComputeHash(Encoding.UTF8.GetBytes(builder.ToString()))).Replace("-", "").ToLowerInvariant()
        End Using
    End Function

    ''' <summary>
    ''' Writes a section header, then one line per row sorted by sortExpression. Each value is
    ''' written as its length, a colon, the value and a bar, so "ab" followed by "c" cannot collide
    ''' with "a" followed by "bc". A missing column is written as "0:|", which keeps every row the
    ''' same width, and a null table writes only the header.
    ''' </summary>
    Private Shared Sub AppendSnapshotTable(builder As StringBuilder, prefix As String, table As DataTable, sortExpression As String, columns As IEnumerable(Of String))
        builder.Append(prefix).AppendLine()
        If table Is Nothing Then Return
        For Each row As DataRow In table.Select("", sortExpression)
            For Each column As String In columns
                Dim value As String = If(table.Columns.Contains(column), SnapshotValue(row(column)), "")
                builder.Append(value.Length.ToString(CultureInfo.InvariantCulture)).Append(":"c).Append(value).Append("|"c)
            Next
            builder.AppendLine()
        Next
    End Sub

    ''' <summary>
    ''' Normalises values so the signature does not depend on machine culture or numeric type.
    ''' Decimals and floating values are written with three places, so 12.5 becomes "12.500"; dates
    ''' use the round-trip format, and booleans become 1 or 0.
    ''' </summary>
    Private Shared Function SnapshotValue(value As Object) As String
        If value Is Nothing OrElse Convert.IsDBNull(value) Then Return ""
        If TypeOf value Is Decimal OrElse TypeOf value Is Double OrElse TypeOf value Is Single Then Return Convert.ToDecimal(value).ToString("0.000", CultureInfo.InvariantCulture)
        If TypeOf value Is Date Then Return Convert.ToDateTime(value).ToString("O", CultureInfo.InvariantCulture)
        If TypeOf value Is Boolean Then Return If(Convert.ToBoolean(value), "1", "0")
        Return Convert.ToString(value, CultureInfo.InvariantCulture)
    End Function
End Class
