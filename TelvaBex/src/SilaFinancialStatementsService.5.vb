' Validates a financial statement package, saves it as a versioned issue snapshot, and rebuilds
' statement tables from saved snapshot lines. ValidateComparisonAvailability adds diagnostics when
' the comparative period is missing or has no entries. FinishValidation then turns the collected
' Error diagnostics into the package's save, prepare and approve flags. SavePreparedPackage writes
' the issue header and then every statement, equity, note and diagnostic row inside one
' transaction, so the snapshot is stored whole or not at all. Each statement line is stored once
' as CURRENT and once as COMPARATIVE, and the restore methods pair the two back up by LineCode.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Data.SqlClient

Partial Public NotInheritable Class SilaFinancialStatementsService

#Region "التحقق والاعتماد"
    ''' <summary>
    ''' A first operating period returns at once, since it has no prior figures to compare.
    ''' Otherwise both comparative dates are needed, and a missing one adds COMPARATIVE_REQUIRED
    ''' without running any query. With both dates present, it counts journal headers in the
    ''' comparative range on the source connection, leaving out rows flagged Del or DocumentWait
    ''' (NULL counts as 0) and keeping to the branch scope.
    ''' </summary>
    Private Shared Sub ValidateComparisonAvailability(result As SilaFinancialStatementPackageResult, request As SilaFinancialStatementRequest, sourceConnection As String, scope As SilaFinancialBranchReadScope)
        If request.IsFirstOperatingPeriod Then Return
        If Not request.ComparativeFromDate.HasValue OrElse Not request.ComparativeToDate.HasValue Then
            AddDiagnostic(result, "Error", "COMPARATIVE_REQUIRED", "PACKAGE", "الفترة المقارنة مطلوبة للقوائم المالية.", 0L, "", 0D, 0L, 0L)
            Return
        End If
        Dim parameters As List(Of SqlParameter) = Nothing
        ' BuildBranchFilterText returns SQL text to append to the WHERE clause and fills
        ' parameters with the matching values under the @fsCompare prefix. CombineParameters
        ' merges them with the date parameters, so the filter text and its values travel together.
        Dim branchFilter As String = BuildBranchFilterText(scope, "n.BranchID", "@fsCompare", parameters)
        ' Dates are sent as SqlDbType.Date with the time part removed, so BETWEEN takes in both
        ' end days in full.
        Dim comparativeQaid As Long = SafeLong(ExecuteScalar(sourceConnection,
            "SELECT COUNT(1) FROM dbo.TblQaidNo n WHERE n.DocumentDate BETWEEN @FromDate AND @ToDate AND ISNULL(n.Del,0)<>1 AND ISNULL(n.DocumentWait,0)<>1" & branchFilter,
            CombineParameters(New SqlParameter() {
                New SqlParameter("@FromDate", SqlDbType.Date) With {.Value = request.ComparativeFromDate.Value.Date},
                New SqlParameter("@ToDate", SqlDbType.Date) With {.Value = request.ComparativeToDate.Value.Date}
            }, parameters)))
        ' When no entries match, COMPARATIVE_DATA_MISSING is added, and its message points the
        ' user to the prior-year database import. Both diagnostics here pass zeroes and empty
        ' strings for tree, amount and entry references because they concern the package as a
        ' whole.
        If comparativeQaid = 0 Then AddDiagnostic(result, "Error", "COMPARATIVE_DATA_MISSING", "PACKAGE",
                                                 "لا توجد قيود للفترة المقارنة. استخدم أداة استيراد قاعدة السنة السابقة.", 0L, "", 0D, 0L, 0L)
    End Sub

    ''' <summary>
    ''' Splits the Error-severity diagnostics, matched without regard to case, by CanOverride; other
    ''' severities never change the flags. Example: one non-overridable error and two overridable
    ''' ones give HasHardErrors True, and CanSavePrepared, CanPrepare and CanApprove all False. With
    ''' only the two overridable errors, the package can be saved and prepared with accounting
    ''' exceptions but still cannot be approved.
    ''' </summary>
    Private Shared Sub FinishValidation(result As SilaFinancialStatementPackageResult)
        Dim hard As List(Of DataRow) = result.Diagnostics.AsEnumerable().Where(Function(row) String.Equals(SafeText(row("Severity")), "Error", StringComparison.OrdinalIgnoreCase)).ToList()
        Dim nonOverride As List(Of DataRow) = hard.Where(Function(row) Not SafeBoolean(row("CanOverride"))).ToList()
        Dim [overridable] As List(Of DataRow) = hard.Where(Function(row) SafeBoolean(row("CanOverride"))).ToList()
        result.HasHardErrors = nonOverride.Count > 0
        result.HasAccountingExceptions = [overridable].Count > 0
        result.CanSavePrepared = nonOverride.Count = 0
        result.CanPrepare = result.CanSavePrepared
        result.CanApprove = nonOverride.Count = 0 AndAlso [overridable].Count = 0
        ' The message joins the texts of all Error rows, overridable or not, one per line, with
        ' repeated texts collapsed by Distinct.
        result.ValidationMessage = String.Join(Environment.NewLine, hard.Select(Function(row) SafeText(row("Message"))).Distinct().ToArray())
    End Sub

    ''' <summary>
    ''' Failures come back as a result instead of an exception: any exception becomes Fail with its
    ''' message. Leaving the Using blocks without Commit disposes the transaction, which rolls back
    ''' any rows already inserted. status decides how approval is stamped: Imported fills
    ''' ApprovedUser and ApprovedDate at once and changes the success message.
    ''' </summary>
    Private Shared Function SavePreparedPackage(package As SilaFinancialStatementPackageResult, periodID As Long, sourceDatabaseName As String, status As SilaFinancialIssueStatus) As SilaFinancialOperationResult
        Try
            Using connection As New SqlConnection(CurrentConnectionString())
                connection.Open()
                Using transaction As SqlTransaction = connection.BeginTransaction()
                    Dim versionNo As Integer
                    ' The next version number is one past the highest stored for the period, so a
                    ' period's first issue gets 1. It is read inside the same transaction that
                    ' then inserts the issue.
                    Using versionCommand As New SqlCommand("SELECT ISNULL(MAX(VersionNo),0)+1 FROM dbo.TblFinancialStatementIssue WHERE PeriodID=@PeriodID", connection, transaction)
                        versionCommand.Parameters.Add("@PeriodID", SqlDbType.BigInt).Value = periodID
                        versionNo = Convert.ToInt32(versionCommand.ExecuteScalar())
                    End Using
                    ' The period row comes from the schema service with Nothing as its second
                    ' argument. A missing period rolls back and fails before anything is inserted.
                    Dim period As DataRow = VelratoFinancialStatementsSchemaService.GetPeriod(periodID, Nothing)
                    If period Is Nothing Then
                        transaction.Rollback()
                        Return SilaFinancialOperationResult.Fail("الفترة المالية غير موجودة.")
                    End If
                    ' The comparative dates come from a request rebuilt from the period row, not
                    ' from the package. If RequestFromPeriod yields Nothing or a date has no
                    ' value, that column is stored as NULL.
                    Dim request As SilaFinancialStatementRequest = RequestFromPeriod(period)
                    Dim issueID As Long
                    ' SCOPE_IDENTITY in the same batch returns the new IssueID, and every snapshot
                    ' row written afterwards is keyed by it.
                    Using command As New SqlCommand("INSERT INTO dbo.TblFinancialStatementIssue (PeriodID,VersionNo,StatusCode,LedgerFingerprint,ProfileCode,DisplayScale,CurrentFromDate,CurrentToDate,ComparativeFromDate,ComparativeToDate,SourceDatabaseName,PreparedUser,PreparedDate,ApprovedUser,ApprovedDate,HasAccountingExceptions) " &
                                                    "VALUES (@PeriodID,@VersionNo,@StatusCode,@Fingerprint,@ProfileCode,@DisplayScale,@FromDate,@ToDate,@ComparativeFromDate,@ComparativeToDate,@SourceDatabaseName,@UserID,SYSDATETIME(),@ApprovedUser,@ApprovedDate,@HasAccountingExceptions); SELECT CAST(SCOPE_IDENTITY() AS bigint);", connection, transaction)
                        command.Parameters.Add("@PeriodID", SqlDbType.BigInt).Value = periodID
                        command.Parameters.Add("@VersionNo", SqlDbType.Int).Value = versionNo
                        command.Parameters.Add("@StatusCode", SqlDbType.Int).Value = CInt(status)
                        command.Parameters.Add("@Fingerprint", SqlDbType.VarChar, 64).Value = package.LedgerFingerprint
                        command.Parameters.Add("@ProfileCode", SqlDbType.Int).Value = SafeInteger(period("FrameworkCode"))
                        Dim displayScaleValue As Decimal = SafeDecimal(period("DisplayScale"))
                        ' A stored display scale of 0 is replaced by 1, so the issue never records
                        ' a zero scale.
                        If displayScaleValue = 0D Then displayScaleValue = 1D
                        command.Parameters.Add("@DisplayScale", SqlDbType.Decimal).Value = displayScaleValue
                        ' Precision and scale are set explicitly, so the value is sent as
                        ' decimal(18,3).
                        command.Parameters("@DisplayScale").Precision = 18
                        command.Parameters("@DisplayScale").Scale = 3
                        command.Parameters.Add("@FromDate", SqlDbType.Date).Value = SafeDate(period("FromDate"))
                        command.Parameters.Add("@ToDate", SqlDbType.Date).Value = SafeDate(period("ToDate"))
                        command.Parameters.Add("@ComparativeFromDate", SqlDbType.Date).Value = If(request IsNot Nothing AndAlso request.ComparativeFromDate.HasValue, CType(request.ComparativeFromDate.Value.Date, Object), DBNull.Value)
                        command.Parameters.Add("@ComparativeToDate", SqlDbType.Date).Value = If(request IsNot Nothing AndAlso request.ComparativeToDate.HasValue, CType(request.ComparativeToDate.Value.Date, Object), DBNull.Value)
                        command.Parameters.Add("@SourceDatabaseName", SqlDbType.NVarChar, 128).Value = If(String.IsNullOrWhiteSpace(sourceDatabaseName), DBNull.Value, CObj(sourceDatabaseName))
                        command.Parameters.Add("@UserID", SqlDbType.BigInt).Value = CurrentUserID()
                        ' Only Imported issues carry an approver and approval time when inserted;
                        ' other statuses store NULL. PreparedDate comes from the server's
                        ' SYSDATETIME, while ApprovedDate uses the client clock.
                        command.Parameters.Add("@ApprovedUser", SqlDbType.BigInt).Value = If(status = SilaFinancialIssueStatus.Imported, CObj(CurrentUserID()), DBNull.Value)
                        command.Parameters.Add("@ApprovedDate", SqlDbType.DateTime2).Value = If(status = SilaFinancialIssueStatus.Imported, CObj(DateTime.Now), DBNull.Value)
                        command.Parameters.Add("@HasAccountingExceptions", SqlDbType.Bit).Value = package.HasAccountingExceptions
                        issueID = Convert.ToInt64(command.ExecuteScalar())
                    End Using
                    ' All snapshot writers share this connection and transaction, so they commit
                    ' together with the header or not at all.
                    SaveStatementSnapshot(connection, transaction, issueID, "POSITION", package.FinancialPosition)
                    SaveStatementSnapshot(connection, transaction, issueID, "PERFORMANCE", package.ProfitLossAndOci)
                    SaveStatementSnapshot(connection, transaction, issueID, "CASHFLOW", package.CashFlows)
                    SaveEquitySnapshot(connection, transaction, issueID, package.ChangesInEquity)
                    SaveNoteSnapshot(connection, transaction, issueID, package.Notes)
                    SaveDiagnosticSnapshot(connection, transaction, issueID, package.Diagnostics)
                    transaction.Commit()
                    Return SilaFinancialOperationResult.Ok(issueID, If(status = SilaFinancialIssueStatus.Imported, "تم حفظ لقطة المقارنة المستوردة.", "تم إعداد الإصدار رقم " & versionNo.ToString() & If(package.HasAccountingExceptions, " وحفظه مع الملاحظات المحاسبية.", ".")))
                End Using
            End Using
        Catch exception As Exception
            Return SilaFinancialOperationResult.Fail(exception.Message)
        End Try
    End Function

    ''' <summary>
    ''' Each statement row becomes two issue lines with ColumnCode AMOUNT: CURRENT carries
    ''' CurrentAmount and COMPARATIVE carries ComparativeAmount. Both share the code, caption, note,
    ''' kind, order, key and map tree. For example, 10 rows produce 20 inserts, and RestoreStatement
    ''' pairs them again by LineCode.
    ''' </summary>
    Private Shared Sub SaveStatementSnapshot(connection As SqlConnection, transaction As SqlTransaction, issueID As Long, statementCode As String, table As DataTable)
        For Each row As DataRow In table.Rows
            InsertIssueLine(connection, transaction, issueID, statementCode, "CURRENT", SafeText(row("LineCode")), "AMOUNT", SafeText(row("StatementLine")), SafeText(row("NoteCode")), SafeText(row("RowKind")), SafeDecimal(row("CurrentAmount")), SafeInteger(row("SortOrder")), SafeText(row("LineKey")), SafeLong(row("MapTreeID")))
            InsertIssueLine(connection, transaction, issueID, statementCode, "COMPARATIVE", SafeText(row("LineCode")), "AMOUNT", SafeText(row("StatementLine")), SafeText(row("NoteCode")), SafeText(row("RowKind")), SafeDecimal(row("ComparativeAmount")), SafeInteger(row("SortOrder")), SafeText(row("LineKey")), SafeLong(row("MapTreeID")))
        Next
    End Sub

    Private Shared Sub SaveEquitySnapshot(connection As SqlConnection, transaction As SqlTransaction, issueID As Long, table As DataTable)
        ' Each entry maps a stored ColumnCode to the current and comparative column names in the
        ' equity table. Each movement row therefore yields 12 issue lines, 6 columns times 2
        ' period roles. Note code and line key are left blank and map tree is 0, which
        ' InsertIssueLine stores as NULL.
        Dim pairs As String()() = {New String() {"CAPITAL", "Capital", "ComparativeCapital"}, New String() {"RESERVES", "Reserves", "ComparativeReserves"}, New String() {"RETAINED", "RetainedEarnings", "ComparativeRetainedEarnings"}, New String() {"PARTNERS", "Partners", "ComparativePartners"}, New String() {"OTHER", "OtherEquity", "ComparativeOtherEquity"}, New String() {"TOTAL", "Total", "ComparativeTotal"}}
        For Each row As DataRow In table.Rows
            For Each pair As String() In pairs
                InsertIssueLine(connection, transaction, issueID, "EQUITY", "CURRENT", SafeText(row("MovementCode")), pair(0), SafeText(row("StatementLine")), "", SafeText(row("RowKind")), SafeDecimal(row(pair(1))), SafeInteger(row("SortOrder")), "", 0L)
                InsertIssueLine(connection, transaction, issueID, "EQUITY", "COMPARATIVE", SafeText(row("MovementCode")), pair(0), SafeText(row("StatementLine")), "", SafeText(row("RowKind")), SafeDecimal(row(pair(2))), SafeInteger(row("SortOrder")), "", 0L)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Writes one insert per note row on the shared transaction, with both amounts sent as
    ''' decimal(28,3) and the note text as unbounded nvarchar.
    ''' </summary>
    Private Shared Sub SaveNoteSnapshot(connection As SqlConnection, transaction As SqlTransaction, issueID As Long, table As DataTable)
        Dim sql As String = "INSERT INTO dbo.TblFinancialStatementIssueNote (IssueID,NoteCode,NoteTitle,NoteText,IsRequired,IsCompleted,IsNotApplicable,NotApplicableReason,CurrentAmount,ComparativeAmount,DisplayOrder) " &
                            "VALUES (@IssueID,@NoteCode,@Title,@Text,@Required,@Completed,@NotApplicable,@Reason,@Current,@Comparative,@Order)"
        For Each row As DataRow In table.Rows
            Using command As New SqlCommand(sql, connection, transaction)
                command.Parameters.Add("@IssueID", SqlDbType.BigInt).Value = issueID
                command.Parameters.Add("@NoteCode", SqlDbType.NVarChar, 30).Value = SafeText(row("NoteCode"))
                command.Parameters.Add("@Title", SqlDbType.NVarChar, 200).Value = SafeText(row("NoteTitle"))
                command.Parameters.Add("@Text", SqlDbType.NVarChar, -1).Value = SafeText(row("NoteText"))
                command.Parameters.Add("@Required", SqlDbType.Bit).Value = SafeBoolean(row("IsRequired"))
                command.Parameters.Add("@Completed", SqlDbType.Bit).Value = SafeBoolean(row("IsCompleted"))
                command.Parameters.Add("@NotApplicable", SqlDbType.Bit).Value = SafeBoolean(row("IsNotApplicable"))
                command.Parameters.Add("@Reason", SqlDbType.NVarChar, 500).Value = SafeText(row("NotApplicableReason"))
                command.Parameters.Add("@Current", SqlDbType.Decimal).Value = SafeDecimal(row("CurrentAmount"))
                command.Parameters("@Current").Precision = 28 : command.Parameters("@Current").Scale = 3
                command.Parameters.Add("@Comparative", SqlDbType.Decimal).Value = SafeDecimal(row("ComparativeAmount"))
                command.Parameters("@Comparative").Precision = 28 : command.Parameters("@Comparative").Scale = 3
                command.Parameters.Add("@Order", SqlDbType.Int).Value = SafeInteger(row("SortOrder"))
                command.ExecuteNonQuery()
            End Using
        Next
    End Sub

    ''' <summary>
    ''' A Nothing table writes nothing. TreeID, QaidID and IDNumber values of 0 are stored as NULL
    ''' through NULLIF, so package-level diagnostics that pass 0L, like those from
    ''' ValidateComparisonAvailability, keep no references.
    ''' </summary>
    Private Shared Sub SaveDiagnosticSnapshot(connection As SqlConnection, transaction As SqlTransaction, issueID As Long, table As DataTable)
        If table Is Nothing Then Return
        Dim sql As String = "INSERT INTO dbo.TblFinancialStatementIssueDiagnostic (IssueID,Severity,DiagnosticCode,StatementCode,Message,TreeID,TreeName,Amount,QaidID,IDNumber,DiagnosticKind,CanOverride) " &
                            "VALUES (@IssueID,@Severity,@DiagnosticCode,@StatementCode,@Message,NULLIF(@TreeID,0),@TreeName,@Amount,NULLIF(@QaidID,0),NULLIF(@IDNumber,0),@DiagnosticKind,@CanOverride)"
        For Each row As DataRow In table.Rows
            Using command As New SqlCommand(sql, connection, transaction)
                command.Parameters.Add("@IssueID", SqlDbType.BigInt).Value = issueID
                command.Parameters.Add("@Severity", SqlDbType.VarChar, 20).Value = SafeText(row("Severity"))
                command.Parameters.Add("@DiagnosticCode", SqlDbType.VarChar, 80).Value = SafeText(row("DiagnosticCode"))
                command.Parameters.Add("@StatementCode", SqlDbType.VarChar, 30).Value = SafeText(row("StatementCode"))
                command.Parameters.Add("@Message", SqlDbType.NVarChar, -1).Value = SafeText(row("Message"))
                command.Parameters.Add("@TreeID", SqlDbType.BigInt).Value = SafeLong(row("TreeID"))
                command.Parameters.Add("@TreeName", SqlDbType.NVarChar, 250).Value = SafeText(row("TreeName"))
                command.Parameters.Add("@Amount", SqlDbType.Decimal).Value = SafeDecimal(row("Amount"))
                command.Parameters("@Amount").Precision = 28 : command.Parameters("@Amount").Scale = 3
                command.Parameters.Add("@QaidID", SqlDbType.BigInt).Value = SafeLong(row("QaidID"))
                command.Parameters.Add("@IDNumber", SqlDbType.BigInt).Value = SafeLong(row("IDNumber"))
                command.Parameters.Add("@DiagnosticKind", SqlDbType.VarChar, 20).Value = SafeText(row("DiagnosticKind"))
                command.Parameters.Add("@CanOverride", SqlDbType.Bit).Value = SafeBoolean(row("CanOverride"))
                command.ExecuteNonQuery()
            End Using
        Next
    End Sub

    ''' <summary>
    ''' Every statement and equity line goes through here, with a new command per line. A MapTreeID
    ''' of 0 is stored as NULL, and amounts are sent as decimal(28,3).
    ''' </summary>
    Private Shared Sub InsertIssueLine(connection As SqlConnection, transaction As SqlTransaction, issueID As Long, statementCode As String, periodRole As String, lineCode As String, columnCode As String, caption As String, noteCode As String, rowKind As String, amount As Decimal, sortOrder As Integer, lineKey As String, mapTreeID As Long)
        Dim sql As String = "INSERT INTO dbo.TblFinancialStatementIssueLine (IssueID,StatementCode,PeriodRole,LineCode,ColumnCode,Caption,NoteCode,RowKind,Amount,SortOrder,LineKey,MapTreeID) " &
                            "VALUES(@IssueID,@StatementCode,@PeriodRole,@LineCode,@ColumnCode,@Caption,@NoteCode,@RowKind,@Amount,@SortOrder,@LineKey,NULLIF(@MapTreeID,0))"
        Using command As New SqlCommand(sql, connection, transaction)
            command.Parameters.Add("@IssueID", SqlDbType.BigInt).Value = issueID
            command.Parameters.Add("@StatementCode", SqlDbType.VarChar, 30).Value = statementCode
            command.Parameters.Add("@PeriodRole", SqlDbType.VarChar, 20).Value = periodRole
            command.Parameters.Add("@LineCode", SqlDbType.VarChar, 50).Value = lineCode
            command.Parameters.Add("@ColumnCode", SqlDbType.VarChar, 50).Value = columnCode
            command.Parameters.Add("@Caption", SqlDbType.NVarChar, 250).Value = caption
            command.Parameters.Add("@NoteCode", SqlDbType.NVarChar, 30).Value = noteCode
            command.Parameters.Add("@RowKind", SqlDbType.VarChar, 20).Value = rowKind
            command.Parameters.Add("@Amount", SqlDbType.Decimal).Value = amount
            command.Parameters("@Amount").Precision = 28 : command.Parameters("@Amount").Scale = 3
            command.Parameters.Add("@SortOrder", SqlDbType.Int).Value = sortOrder
            command.Parameters.Add("@LineKey", SqlDbType.NVarChar, 300).Value = lineKey
            command.Parameters.Add("@MapTreeID", SqlDbType.BigInt).Value = mapTreeID
            command.ExecuteNonQuery()
        End Using
    End Sub
#End Region

#Region "استعادة اللقطات"
    ''' <summary>
    ''' Rebuilds target from stored lines. It takes the statement's CURRENT rows ordered by
    ''' SortOrder, then IssueLineID, and finds the COMPARATIVE row with the same LineCode for each.
    ''' No match gives 0, and with several matches the first is used. Values are added by position,
    ''' so target's columns must run RowKind, LineCode, Caption, NoteCode, current, comparative,
    ''' SortOrder, LineKey, MapTreeID.
    ''' </summary>
    Private Shared Sub RestoreStatement(lines As DataTable, statementCode As String, target As DataTable)
        Dim rows As DataRow() = lines.Select("StatementCode='" & statementCode & "' AND PeriodRole='CURRENT'", "SortOrder,IssueLineID")
        For Each row As DataRow In rows
            Dim lineCode As String = SafeText(row("LineCode"))
            ' Single quotes in the line code are doubled so the DataTable.Select filter stays
            ' valid; for example, A'1 becomes 'A''1'.
            Dim comparativeRows As DataRow() = lines.Select("StatementCode='" & statementCode & "' AND PeriodRole='COMPARATIVE' AND LineCode='" & lineCode.Replace("'", "''") & "'")
            target.Rows.Add(SafeText(row("RowKind")), lineCode, SafeText(row("Caption")), SafeText(row("NoteCode")), SafeDecimal(row("Amount")), If(comparativeRows.Length = 0, 0D, SafeDecimal(comparativeRows(0)("Amount"))), SafeInteger(row("SortOrder")), SafeText(row("LineKey")), SafeLong(row("MapTreeID")))
        Next
    End Sub

    ''' <summary>
    ''' Builds one equity row per movement. The CURRENT TOTAL line drives the loop, so each movement
    ''' is visited once even though it has twelve stored lines. EquityFromSnapshot gathers the
    ''' column values for each period role, and AddEquityRow writes them using the caption, kind and
    ''' order from the TOTAL line.
    ''' </summary>
    Private Shared Sub RestoreEquity(lines As DataTable, target As DataTable)
        Dim rows As DataRow() = lines.Select("StatementCode='EQUITY' AND PeriodRole='CURRENT' AND ColumnCode='TOTAL'", "SortOrder,IssueLineID")
        For Each row As DataRow In rows
            Dim lineCode As String = SafeText(row("LineCode"))
            Dim currentValues As SilaFinancialStatementsService.EquityValues = EquityFromSnapshot(lines, lineCode, "CURRENT")
            Dim comparativeValues As SilaFinancialStatementsService.EquityValues = EquityFromSnapshot(lines, lineCode, "COMPARATIVE")
            AddEquityRow(target, lineCode, SafeText(row("Caption")), currentValues, comparativeValues, SafeText(row("RowKind")), SafeInteger(row("SortOrder")))
        Next
    End Sub

#End Region

End Class
