' Imports a prior-year comparative period, records equity-movement classifications for journal
' lines, and lists the journal lines behind a single statement line. ImportComparative first tries
' an approved snapshot in the source database. Otherwise it builds a draft from the source
' journal, using the current database's account mappings, and saves it as a new imported period.
' That period is then linked to the target through ComparativePeriodID, which RequestFromPeriod
' and TryLoadImportedComparative later read. The public methods return an error message, a failed
' result or an empty table instead of letting exceptions escape.
Imports System.Data.SqlClient

Partial Public NotInheritable Class SilaFinancialStatementsService

#Region "-- Comparative Import --"

    ''' <summary>
    ''' Sets the completion flag and stamps the editor for one period. Returns an empty string on
    ''' success and the exception text on failure. A PeriodID that matches no row updates nothing
    ''' and still returns an empty string.
    ''' </summary>
    Public Shared Function MarkTarheelCompleted(ByVal periodID As Long) As String
        Try
            ' TarheelCompletedDate keeps the full SYSDATETIME value. EditDate and EditTime split
            ' GETDATE into separate date and time columns, like the other audit stamps in this
            ' class.
            ExecuteNonQuery(CurrentConnectionString(),
                "UPDATE dbo.TblFinancialStatementPeriod " &
                "SET TarheelCompleted=1,TarheelCompletedDate=SYSDATETIME(),EditUser=@UserID,EditDate=CAST(GETDATE() AS date),EditTime=CAST(GETDATE() AS time) " &
                "WHERE PeriodID=@PeriodID",
                New SqlParameter("@UserID", SqlDbType.BigInt) With {.Value = CurrentUserID()},
                New SqlParameter("@PeriodID", SqlDbType.BigInt) With {.Value = periodID})
            Return ""
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Builds a new request that copies every field except the comparative range, which it clears.
    ''' A build from the copy therefore covers only FromDate to ToDate, and changes to the copy
    ''' leave the caller's request untouched.
    ''' </summary>
    Private Shared Function CloneWithoutComparative(ByVal request As SilaFinancialStatementRequest) As SilaFinancialStatementRequest
        Return New SilaFinancialStatementRequest With {
            .PeriodID = request.PeriodID,
            .PeriodName = request.PeriodName,
            .FromDate = request.FromDate,
            .ToDate = request.ToDate,
            .ComparativeFromDate = Nothing,
            .ComparativeToDate = Nothing,
            .Profile = request.Profile,
            .DisplayScale = request.DisplayScale,
            .IsFirstOperatingPeriod = request.IsFirstOperatingPeriod,
            .ConnectionString = request.ConnectionString,
            .MappingConnectionString = request.MappingConnectionString
        }
    End Function

    ''' <summary>
    ''' Returns a failed result for bad input or any exception. On success, the target period is
    ''' linked to a read-only comparative period that holds the saved package.
    ''' </summary>
    Public Shared Function ImportComparative(ByVal sourceDatabase As String,
                                             ByVal sourceFromDate As Date,
                                             ByVal sourceToDate As Date,
                                             ByVal targetPeriodID As Long) As SilaFinancialOperationResult
        If String.IsNullOrWhiteSpace(sourceDatabase) Then Return SilaFinancialOperationResult.Fail("حدد قاعدة بيانات السنة السابقة.")
        ' Only the date parts are compared, so times on either argument do not affect the range
        ' check.
        If sourceFromDate.Date > sourceToDate.Date Then Return SilaFinancialOperationResult.Fail("نطاق فترة المقارنة غير صحيح.")

        ' The target period supplies the framework and display scale, so the comparative is built
        ' and shown on the same basis as the current period.
        Dim targetRow As DataRow = VelratoFinancialStatementsSchemaService.GetPeriod(targetPeriodID, Nothing)
        If targetRow Is Nothing Then Return SilaFinancialOperationResult.Fail("الفترة الحالية غير موجودة.")

        Try
            ' The database name is trimmed once here and again for each later use, so all of them
            ' see the same name.
            Dim sourceConnectionString As String = BuildDatabaseConnectionString(sourceDatabase.Trim())
            ValidateSourceDatabase(sourceConnectionString)
            ' An approved snapshot already in the source database takes priority and is returned
            ' as is. When it fails, its message is dropped and a fresh draft is built instead.
            Dim existingSnapshot As SilaFinancialOperationResult = TryImportApprovedSnapshot(sourceConnectionString, sourceDatabase.Trim(), targetPeriodID, sourceFromDate, sourceToDate)
            If existingSnapshot.Success Then
                Return existingSnapshot
            End If
            ' Journal data comes from the source database, but mappings are read through the
            ' current connection, so last year's accounts are classified with this year's mapping.
            ' IsFirstOperatingPeriod True and empty comparative dates keep the draft from looking
            ' for a comparative of its own. The name is the Arabic prefix followed by the year of
            ' sourceFromDate.
            Dim builtPackage As SilaFinancialStatementPackageResult = BuildDraft(New SilaFinancialStatementRequest With {
                .PeriodName = "مقارنة " & sourceFromDate.Year.ToString(),
                .FromDate = sourceFromDate.Date,
                .ToDate = sourceToDate.Date,
                .ComparativeFromDate = Nothing,
                .ComparativeToDate = Nothing,
                .Profile = CType(SafeInteger(targetRow("FrameworkCode")), SilaFinancialReportingProfile),
                .DisplayScale = SafeDecimal(targetRow("DisplayScale")),
                .IsFirstOperatingPeriod = True,
                .ConnectionString = sourceConnectionString,
                .MappingConnectionString = CurrentConnectionString()
            })
            ' Any diagnostic with severity Error, matched case-insensitively, blocks the import.
            ' The one exception is NOTES_INCOMPLETE, so missing notes alone do not stop it, and
            ' warnings never do.
            If builtPackage.Diagnostics.AsEnumerable().Any(
                Function(row)
                    Return String.Equals(SafeText(row("Severity")), "Error", StringComparison.OrdinalIgnoreCase) AndAlso
                           SafeText(row("DiagnosticCode")) <> "NOTES_INCOMPLETE"
                End Function) Then
                Return SilaFinancialOperationResult.Fail("تعذر استيراد المقارنة بسبب اختلافات أو حسابات غير مصنفة." & Environment.NewLine & builtPackage.ValidationMessage)
            End If

            ' The period row is created only after the draft passes the diagnostic check, so a
            ' rejected draft leaves no imported period behind.
            Dim createdPeriod As SilaFinancialOperationResult = CreateImportedPeriod(sourceDatabase.Trim(), sourceFromDate, sourceToDate, CType(SafeInteger(targetRow("FrameworkCode")), SilaFinancialReportingProfile), SafeDecimal(targetRow("DisplayScale")))
            If Not createdPeriod.Success Then Return createdPeriod

            ' The package was built with no PeriodID, so it is pointed at the new period before
            ' saving.
            builtPackage.PeriodID = createdPeriod.ID
            Dim saved As SilaFinancialOperationResult = SavePreparedPackage(builtPackage, createdPeriod.ID, sourceDatabase.Trim(), SilaFinancialIssueStatus.Imported)
            If Not saved.Success Then Return saved

            ' The target is linked last, only after both the period and the package were saved
            ' successfully.
            ExecuteNonQuery(CurrentConnectionString(),
                "UPDATE dbo.TblFinancialStatementPeriod SET ComparativePeriodID=@ComparativePeriodID WHERE PeriodID=@TargetPeriodID",
                New SqlParameter("@ComparativePeriodID", SqlDbType.BigInt) With {.Value = createdPeriod.ID},
                New SqlParameter("@TargetPeriodID", SqlDbType.BigInt) With {.Value = targetPeriodID})

            ' The ID returned is the one from the save result, not the new period's ID.
            Return SilaFinancialOperationResult.Ok(saved.ID, "تم استيراد فترة المقارنة وحفظ لقطة قراءة فقط.")
        Catch ex As Exception
            Return SilaFinancialOperationResult.Fail(ex.Message)
        End Try
    End Function

#End Region

#Region "-- Equity Classification --"

    ''' <summary>
    ''' Inserts or updates the one mapping row per journal line and returns an empty string on
    ''' success. Only zero is rejected as a line ID.
    ''' </summary>
    Public Shared Function SaveEquityMovementClassification(ByVal journalLineID As Long, ByVal movementCode As String, ByVal movementNote As String) As String
        If journalLineID = 0 Then Return "لم يتم تحديد سطر القيد."
        If String.IsNullOrWhiteSpace(movementCode) Then Return "حدد نوع حركة حقوق الملكية."
        Try
            ' The UPDATE branch also sets Del=0, so saving again revives a mapping that had been
            ' marked deleted instead of adding a second row.
            Dim sql As String =
"IF EXISTS(SELECT 1 FROM dbo.TblFinancialStatementEquityMovementMap WHERE JournalLineID=@JournalLineID)
UPDATE dbo.TblFinancialStatementEquityMovementMap SET MovementCode=@MovementCode,MovementNote=@MovementNote,EditUser=@UserID,EditDate=CAST(GETDATE() AS date),EditTime=CAST(GETDATE() AS time),Del=0 WHERE JournalLineID=@JournalLineID
ELSE INSERT INTO dbo.TblFinancialStatementEquityMovementMap (JournalLineID,MovementCode,MovementNote,SaveUser,SaveDate,SaveTime,Del)
VALUES (@JournalLineID,@MovementCode,@MovementNote,@UserID,CAST(GETDATE() AS date),CAST(GETDATE() AS time),0)"
            ExecuteNonQuery(CurrentConnectionString(), sql,
                New SqlParameter("@JournalLineID", SqlDbType.BigInt) With {.Value = journalLineID},
                New SqlParameter("@MovementCode", SqlDbType.VarChar, 50) With {.Value = movementCode.Trim().ToUpperInvariant()},
                New SqlParameter("@MovementNote", SqlDbType.NVarChar, 300) With {.Value = If(movementNote, "")},
                New SqlParameter("@UserID", SqlDbType.BigInt) With {.Value = CurrentUserID()})
            Return ""
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    Public Shared Function GetLineDetails(ByVal request As SilaFinancialStatementRequest,
                                          ByVal statementCode As String,
                                          ByVal lineCode As String,
                                          Optional ByVal lineKey As String = "") As DataTable
        ' Passing Nothing as the scope gives the unscoped lookup, with no branch filter.
        Return GetLineDetails(request, statementCode, lineCode, lineKey, Nothing)
    End Function

    ''' <summary>
    ''' Returns the journal lines that make up one statement line. Accounts are chosen by their
    ''' resolved mapping, or by the sign of their balance for side-fallback accounts, and the rows
    ''' are then filtered by the dates that statement uses.
    ''' </summary>
    Friend Shared Function GetLineDetails(ByVal request As SilaFinancialStatementRequest,
                                          ByVal statementCode As String,
                                          ByVal lineCode As String,
                                          ByVal lineKey As String,
                                          ByVal scope As SilaFinancialBranchReadScope) As DataTable
        ' Returning the empty details table, rather than Nothing, gives callers the same columns
        ' in every case.
        If request Is Nothing Then Return CreateDetailsTable()

        ' A request with no connection string reads the current database, as happens for requests
        ' built by RequestFromPeriod.
        Dim sourceConnection As String = If(String.IsNullOrWhiteSpace(request.ConnectionString), CurrentConnectionString(), request.ConnectionString)
        ' Cash-flow details come from the cash-flow builder only when the source is the current
        ' database. Branch scoping picks the overload that takes the connection and scope. Cash
        ' flow from another database goes through the account path below.
        If String.Equals(statementCode, "CASHFLOW", StringComparison.OrdinalIgnoreCase) AndAlso SameDatabase(sourceConnection, CurrentConnectionString()) Then
            Dim cashFlow As VelratoCashFlowBuildResult = If(
                scope IsNot Nothing AndAlso scope.IsBranchScoped,
                VelratoCashFlowService.Build(request.FromDate, request.ToDate, sourceConnection, scope),
                VelratoCashFlowService.Build(request.FromDate, request.ToDate))
            Return cashFlow.GetDetails(lineKey)
        End If

        Dim mappingConnection As String = If(String.IsNullOrWhiteSpace(request.MappingConnectionString), CurrentConnectionString(), request.MappingConnectionString)
        ' Accounts are loaded first because MarkWorkInProgress and LoadMappings both take them.
        ' Mappings are read with the mapping connection, which can differ from the journal source,
        ' as in ImportComparative.
        Dim accounts As Dictionary(Of Long, AccountInfo) = LoadAccounts(sourceConnection)
        MarkWorkInProgress(sourceConnection, accounts)
        Dim mappings As Dictionary(Of Long, MapInfo) = LoadMappings(sourceConnection, mappingConnection, accounts)
        ' The cache is shared across all ResolveMap calls in the loop, so repeated lookups for a
        ' TreeID reuse one resolution.
        Dim resolvedCache As New Dictionary(Of Long, ResolvedMap)()
        ' treeIDs holds accounts chosen directly. fallbackTreeIDs holds side-fallback accounts,
        ' whose line is decided later from their balance.
        Dim treeIDs As New List(Of Long)()
        Dim fallbackTreeIDs As New List(Of Long)()
        ' This mode lists the performance and OCI accounts whose entries fall before FromDate, the
        ' activity that makes up the earlier, unclosed result line.
        Dim openingPositionAccounts As Boolean = String.Equals(statementCode,
                                                               "POSITION",
                                                               StringComparison.OrdinalIgnoreCase) AndAlso
                                                 String.Equals(lineCode,
                                                               PriorUnclosedLineCode,
                                                               StringComparison.OrdinalIgnoreCase)

        For Each accountInfo As AccountInfo In accounts.Values
            Dim resolved As ResolvedMap = ResolveMap(accountInfo.TreeID,
                                                     accounts,
                                                     mappings,
                                                     resolvedCache)
            ' In opening mode, an account qualifies if it has a performance or OCI code, or if it
            ' falls back to the performance side. Every other account is skipped, so the normal
            ' matching below never runs.
            If openingPositionAccounts Then
                If resolved.PerformanceCode <> "" _
                   OrElse resolved.OciCode <> "" _
                   OrElse (resolved.NeedsSideFallback AndAlso
                           resolved.ExpectedSide = "PERFORMANCE") Then
                    treeIDs.Add(accountInfo.TreeID)
                End If
                Continue For
            End If
            ' A fallback account counts only for the statement on its expected side, and it is
            ' checked before the direct codes.
            If resolved.NeedsSideFallback AndAlso
               String.Equals(statementCode, resolved.ExpectedSide,
                             StringComparison.OrdinalIgnoreCase) Then
                fallbackTreeIDs.Add(accountInfo.TreeID)
            ElseIf String.Equals(statementCode, "POSITION", StringComparison.OrdinalIgnoreCase) AndAlso
                   String.Equals(resolved.PositionCode, lineCode, StringComparison.OrdinalIgnoreCase) Then
                treeIDs.Add(accountInfo.TreeID)
            ElseIf String.Equals(statementCode, "PERFORMANCE", StringComparison.OrdinalIgnoreCase) AndAlso
                   (String.Equals(resolved.PerformanceCode, lineCode, StringComparison.OrdinalIgnoreCase) OrElse
                    String.Equals(resolved.OciCode, lineCode, StringComparison.OrdinalIgnoreCase)) Then
                treeIDs.Add(accountInfo.TreeID)
            ElseIf String.Equals(statementCode, "EQUITY", StringComparison.OrdinalIgnoreCase) AndAlso
                   resolved.EquityComponentCode <> "" Then
                treeIDs.Add(accountInfo.TreeID)
            End If
        Next

        If fallbackTreeIDs.Count > 0 Then
            Dim postPositionFallback As Boolean = String.Equals(statementCode,
                                                                "POSITION",
                                                                StringComparison.OrdinalIgnoreCase)
            ' POSITION sums everything up to ToDate but drops closing entries dated on or after
            ' FromDate. Other statements sum only in-period entries, leaving out opening and
            ' closing ones. Each tree's ma minus da total is then turned into a line code.
            Dim fallbackTable As DataTable = ExecuteAccountingTable(
                sourceConnection,
                "SELECT q.TreeID,SUM(ISNULL(q.ma,0)-ISNULL(q.da,0)) Amount " &
                "FROM dbo.TblQaid q INNER JOIN dbo.TblQaidNo n ON q.QaidID=n.QaidID " &
                "WHERE q.TreeID IN (" & NumericList(fallbackTreeIDs) & ") AND " &
                If(postPositionFallback,
                   "n.DocumentDate<=@ToDate AND (ISNULL(n.IsQaidLast,0)<>1 OR n.DocumentDate<@FromDate)",
                   "n.DocumentDate BETWEEN @FromDate AND @ToDate " &
                   "AND ISNULL(n.IsQaidFirst,0)<>1 AND ISNULL(n.IsQaidLast,0)<>1") &
                ActiveJournalFilter("q", "n") &
                " GROUP BY q.TreeID",
                New SqlParameter("@FromDate", SqlDbType.Date) With {.Value = request.FromDate.Date},
                New SqlParameter("@ToDate", SqlDbType.Date) With {.Value = request.ToDate.Date})
            For Each fallbackRow As DataRow In fallbackTable.Rows
                ' A fallback account is added only when the code for the sign of its total equals
                ' lineCode. A tree with no rows in the period returns no row and is never added.
                If String.Equals(If(postPositionFallback,
                                    PositionFallbackCode(SafeDecimal(fallbackRow("Amount"))),
                                    PerformanceFallbackCode(SafeDecimal(fallbackRow("Amount")))),
                                 lineCode,
                                 StringComparison.OrdinalIgnoreCase) Then
                    treeIDs.Add(SafeLong(fallbackRow("TreeID")))
                End If
            Next
        End If
        ' With no matching accounts, the empty table is returned without running the details
        ' query.
        If treeIDs.Count = 0 Then Return CreateDetailsTable()

        Dim dateFilter As String
        ' Opening mode keeps every entry before FromDate, closing entries included. POSITION uses
        ' the same cumulative rule as its fallback query. Everything else shows in-period
        ' movements without opening or closing entries.
        If openingPositionAccounts Then
            dateFilter = "n.DocumentDate<@FromDate"
        ElseIf String.Equals(statementCode, "POSITION", StringComparison.OrdinalIgnoreCase) Then
            dateFilter = "n.DocumentDate<=@ToDate AND " &
                         "(ISNULL(n.IsQaidLast,0)<>1 OR n.DocumentDate<@FromDate)"
        Else
            dateFilter = "n.DocumentDate BETWEEN @FromDate AND @ToDate " &
                         "AND ISNULL(n.IsQaidFirst,0)<>1 AND ISNULL(n.IsQaidLast,0)<>1"
        End If

        ' The LEFT JOINs keep lines whose account or cost centre has no name row, showing empty
        ' text. The IN list is built inline from the Long IDs collected above.
        Dim sql As String =
"SELECT q.IDNumber,q.QaidID,n.DocumentType,n.DocumentID,ISNULL(n.DocumentNo,N'') DocumentNo,
n.DocumentDate,n.SaveTime,q.TreeID,ISNULL(t.TreeNum,N'') TreeNum,ISNULL(t.TreeName,N'') TreeName,
q.TreeCostID,ISNULL(tc.TreeCostName,N'') TreeCostName,ISNULL(q.ma,0) ma,ISNULL(q.da,0) da,ISNULL(q.Note,N'') Note,
ISNULL(n.QaidNote,N'') QaidNote
FROM dbo.TblQaid q
INNER JOIN dbo.TblQaidNo n ON q.QaidID=n.QaidID
LEFT JOIN dbo.TblTree t ON q.TreeID=t.TreeID
LEFT JOIN dbo.TblTreeCost tc ON q.TreeCostID=tc.TreeCostID
WHERE q.TreeID IN (" & NumericList(treeIDs) & ") AND " & dateFilter & ActiveJournalFilter("q", "n")
        Dim branchScopeParameters As List(Of SqlParameter) = Nothing
        ' The branch filter text and its parameters are produced together, using the @fsDetails
        ' prefix, and are appended to the query and parameter list.
        Dim branchFilter As String = BuildBranchFilterText(scope,
                                                           "q.BranchID",
                                                           "@fsDetails",
                                                           branchScopeParameters)
        ' Ordering by date, save time and then the journal IDs gives a stable chronological order
        ' when several entries share a date.
        sql &= branchFilter & " ORDER BY n.DocumentDate,n.SaveTime,q.QaidID,q.IDNumber"
        Dim parameters As SqlParameter() = CombineParameters(
            New SqlParameter() {
                New SqlParameter("@FromDate", SqlDbType.Date) With {.Value = request.FromDate.Date},
                New SqlParameter("@ToDate", SqlDbType.Date) With {.Value = request.ToDate.Date}},
            branchScopeParameters)
        ' In a restricted session, the query runs on both the display source and the full source.
        ' AppendHiddenDifference uses the complete result, comparing ma and da and writing to
        ' Note, to adjust the displayed table, and only the displayed table is returned.
        If SilaDocumentClassification.IsRestrictedSession() Then
            Dim originalTable As DataTable = ExecuteTable(
                VelratoDocumentClassificationRuntime.DisplaySource(sourceConnection),
                sql,
                parameters.Select(Function(p) CType(CType(p, ICloneable).Clone(), SqlParameter)).ToArray())
            Using complete As DataTable = ExecuteTable(
                sourceConnection,
                sql,
                parameters.Select(Function(p) CType(CType(p, ICloneable).Clone(), SqlParameter)).ToArray())
                SilaClassifiedStatementRows.AppendHiddenDifference(originalTable,
                                                                   complete,
                                                                   {"ma", "da"},
                                                                   "Note")
            End Using
            Return originalTable
        End If

        Return ExecuteTable(sourceConnection, sql, parameters)
    End Function

    ''' <summary>
    ''' Builds a table with the same column names and types as the details query, so empty and
    ''' filled results bind the same way.
    ''' </summary>
    Public Shared Function CreateDetailsTable() As DataTable
        Dim table As New DataTable("FinancialStatementDetails")
        With table.Columns
            .Add("IDNumber", GetType(Long)) : .Add("QaidID", GetType(Long)) : .Add("DocumentType", GetType(Long))
            .Add("DocumentID", GetType(Long)) : .Add("DocumentNo", GetType(String)) : .Add("DocumentDate", GetType(Date))
            .Add("SaveTime", GetType(TimeSpan)) : .Add("TreeID", GetType(Long)) : .Add("TreeNum", GetType(String))
            .Add("TreeName", GetType(String)) : .Add("TreeCostID", GetType(Long)) : .Add("TreeCostName", GetType(String))
            .Add("ma", GetType(Decimal)) : .Add("da", GetType(Decimal)) : .Add("Note", GetType(String)) : .Add("QaidNote", GetType(String))
        End With
        Return table
    End Function

#End Region

#Region "-- Private Helpers --"

    ''' <summary>
    ''' Rebuilds a request from a stored period row. Connection strings are left unset, so later
    ''' reads use the current database.
    ''' </summary>
    Private Shared Function RequestFromPeriod(ByVal period As DataRow) As SilaFinancialStatementRequest
        Dim request As New SilaFinancialStatementRequest With {
            .PeriodID = SafeLong(period("PeriodID")),
            .PeriodName = SafeText(period("PeriodName")),
            .FromDate = SafeDate(period("FromDate")),
            .ToDate = SafeDate(period("ToDate")),
            .Profile = CType(SafeInteger(period("FrameworkCode")), SilaFinancialReportingProfile),
            .DisplayScale = If(SafeDecimal(period("DisplayScale")) = 0D, 1D, SafeDecimal(period("DisplayScale"))),
            .IsFirstOperatingPeriod = SafeBoolean(period("IsFirstOperatingPeriod"))
        }
        Dim comparativePeriodID As Long = SafeLong(period("ComparativePeriodID"))
        ' A linked comparative takes its stored dates. If the link points to a missing period, no
        ' comparative is set at all, and the one-year shift below is not applied.
        If comparativePeriodID <> 0 Then
            Dim comparativePeriod As DataRow = VelratoFinancialStatementsSchemaService.GetPeriod(comparativePeriodID, Nothing)
            If comparativePeriod IsNot Nothing Then
                request.ComparativeFromDate = SafeDate(comparativePeriod("FromDate"))
                request.ComparativeToDate = SafeDate(comparativePeriod("ToDate"))
            End If
        ElseIf Not request.IsFirstOperatingPeriod Then
            ' Date.AddYears keeps month and day where possible, so a period ending on 29 February
            ' compares against 28 February of the year before.
            request.ComparativeFromDate = request.FromDate.AddYears(-1)
            request.ComparativeToDate = request.ToDate.AddYears(-1)
        End If
        Return request
    End Function

    ''' <summary>
    ''' Returns Nothing in every case where no imported comparative can be found. The outer Catch
    ''' also turns any error into Nothing, so callers cannot tell a failure from a missing snapshot.
    ''' </summary>
    Private Shared Function TryLoadImportedComparative(ByVal periodID As Long) As ImportedComparativeSnapshot
        If periodID = 0 Then Return Nothing
        Try
            Dim currentPeriod As DataRow = VelratoFinancialStatementsSchemaService.GetPeriod(periodID, Nothing)
            If currentPeriod Is Nothing Then Return Nothing
            Dim comparativePeriodID As Long = SafeLong(currentPeriod("ComparativePeriodID"))
            If comparativePeriodID = 0 Then Return Nothing
            Dim comparativePeriod As DataRow = VelratoFinancialStatementsSchemaService.GetPeriod(comparativePeriodID, Nothing)
            ' Only comparative periods flagged IsImported qualify. Comparatives that are plain
            ' links to local periods are built from the journal instead.
            If comparativePeriod Is Nothing OrElse Not SafeBoolean(comparativePeriod("IsImported")) Then Return Nothing
            ' Takes the highest VersionNo among issues with status code 4 or 2. A missing row or a
            ' null result becomes 0 through SafeLong.
            Dim issueID As Long = SafeLong(ExecuteScalar(
                CurrentConnectionString(),
                "SELECT TOP(1) IssueID FROM dbo.TblFinancialStatementIssue " &
                "WHERE PeriodID=@PeriodID AND StatusCode IN (4,2) ORDER BY VersionNo DESC",
                New SqlParameter("@PeriodID", SqlDbType.BigInt) With {.Value = comparativePeriodID}))
            If issueID = 0 Then Return Nothing
            ' The snapshot keeps the comparative period's own scale, with zero again replaced by
            ' 1.
            Return New ImportedComparativeSnapshot With {
                .Package = LoadApproved(issueID),
                .DisplayScale = If(SafeDecimal(comparativePeriod("DisplayScale")) = 0D, 1D, SafeDecimal(comparativePeriod("DisplayScale")))
            }
        Catch
            Return Nothing
        End Try
    End Function

#End Region

End Class
