' Builds SQL filter fragments that limit account-statement queries to the document types a user
' may see, and reads statement rows and totals inside one Serializable transaction so both come
' from the same consistent state. NativeCondition and IdentityCondition return text appended after
' an existing WHERE clause, so each starts with AND. ReadStatement takes the company read lock,
' checks the document-classification state against the caller's trustedTotals flag, then fills
' details and aggregates with cloned parameters. The async methods open their own connection and
' transaction around that work. CurrentAuthorityIdentity produces a string that callers can
' compare later to detect a change of user, branch, permissions, scope or permission generation.
Imports System.Data
Imports System.Data.SqlClient

''' <summary>عرض إلكتروني لقراءة كشف الحساب داخل Serializable transaction يتضمن ورش الاعتماد السابقة.</summary>
Public NotInheritable Class SilaAccountStatementQueryScope
    ''' <summary>
    ''' Private constructor; only the shared members are used.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Shared Function NativeCondition(predicate As SilaResourceScopePredicate, actor As Long, headerAlias As String, lineAlias As String, Optional lineDocumentIdField As String = "DocumentID") As String
        ' A letter or underscore followed by letters, digits or underscores; Nothing is replaced
        ' by an empty string below, which fails the match and throws.
        Dim pattern As String = "^[A-Za-z_][A-Za-z0-9_]*$"
        If Not System.Text.RegularExpressions.Regex.IsMatch(If(headerAlias, ""), pattern) OrElse
           Not System.Text.RegularExpressions.Regex.IsMatch(If(lineAlias, ""), pattern) OrElse
           Not System.Text.RegularExpressions.Regex.IsMatch(If(lineDocumentIdField, ""), pattern) Then
            Throw New ArgumentException("Invalid statement alias.")
        End If
        ' A missing or failed predicate, or one bound to a different user than actor, denies
        ' everything with ' AND 1=0 ' instead of throwing, so the caller's query still runs and
        ' returns no rows.
        If predicate Is Nothing OrElse predicate.Failed OrElse predicate.BoundUserNo <> actor Then Return " AND 1=0 "
        ' Ties each line to its header by document type and document id and excludes rows with
        ' negative SaveUser or non-positive DocumentType; this is the same text IdentityCondition
        ' returns.
        Dim identity As String = " AND " & headerAlias & ".SaveUser>=0 AND " & headerAlias & ".DocumentType>0 AND " &
               lineAlias & ".DocumentType=" & headerAlias & ".DocumentType AND " &
               lineAlias & "." & lineDocumentIdField & "=" & headerAlias & ".DocumentID"
        ' Unrestricted predicates skip the per-branch book filter and get only the identity
        ' clause.
        If predicate.Unrestricted Then Return identity
        Dim branchConditions As New List(Of String)
        For Each branch As SilaResourceScopeBranch In predicate.Branches
            ' Non-positive ids are dropped and the rest sorted and formatted invariantly, so the
            ' IN list holds only digits; e.g. books {7,0,3} become "3,7".
            Dim books As String() = branch.AssignedBooks.Where(Function(id) id > 0L).
                OrderBy(Function(id) id).
                Select(Function(id) id.ToString(System.Globalization.CultureInfo.InvariantCulture)).ToArray()
            ' A branch with no usable books adds no condition, because an empty IN () list is a
            ' T-SQL syntax error.
            If books.Length <> 0 Then
                ' Branches are OR-ed, so a row passes if any branch admits it; e.g. books 3,7 with
                ' OwnRowsOnly and actor 42 under alias h give "(h.DocumentType IN (3,7) AND
                ' h.SaveUser=42)".
                branchConditions.Add("(" & headerAlias & ".DocumentType IN (" & String.Join(",", books) & ")" &
                                     If(branch.OwnRowsOnly, " AND " & headerAlias & ".SaveUser=" & actor.ToString(System.Globalization.CultureInfo.InvariantCulture), "") & ")")
            End If
        Next
        ' With no usable branch, everything is denied, because returning the identity clause alone
        ' would admit every document.
        If branchConditions.Count = 0 Then Return " AND 1=0 "
        Return identity & " AND (" & String.Join(" OR ", branchConditions) & ") "
    End Function

    ''' <summary>يقيد أي أوامر SQL مساعدة بهوية قيد/سداد الكشف نفسه.</summary>
    Public Shared Function IdentityCondition(headerAlias As String, lineAlias As String, Optional lineDocumentIdField As String = "DocumentID") As String
        ' Same identifier check as NativeCondition, but no permission filter is added, so callers
        ' that need the user's scope must use NativeCondition.
        Dim pattern As String = "^[A-Za-z_][A-Za-z0-9_]*$"
        If Not System.Text.RegularExpressions.Regex.IsMatch(If(headerAlias, ""), pattern) OrElse
           Not System.Text.RegularExpressions.Regex.IsMatch(If(lineAlias, ""), pattern) OrElse
           Not System.Text.RegularExpressions.Regex.IsMatch(If(lineDocumentIdField, ""), pattern) Then
            Throw New ArgumentException("Invalid statement alias.")
        End If
        Return " AND " & headerAlias & ".SaveUser>=0 AND " & headerAlias & ".DocumentType>0 AND " &
               lineAlias & ".DocumentType=" & headerAlias & ".DocumentType AND " &
               lineAlias & "." & lineDocumentIdField & "=" & headerAlias & ".DocumentID"
    End Function

    ''' <summary>هوية الاعتماد الحية لمنع استعمال نتائج قديمة بعد تغير المستخدم/الفرع/الصلاحيات/النطاق.</summary>
    Public Shared Function CurrentAuthorityIdentity() As String
        ' Without a connection object no identity can be formed, so this returns instead of
        ' throwing.
        If OBJ Is Nothing OrElse OBJ.SQLconn Is Nothing Then Return ""
        Dim userID As Long = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
        Dim company As String = OBJ.SQLconn.ConnectionString
        ' Fields are joined with '|' in a fixed order: connection string, user number, branch,
        ' permission identity, scope identity, then the permission generation read for that
        ' connection and user; a change in any one of them gives a different string.
        Return company & "|" & userID.ToString(System.Globalization.CultureInfo.InvariantCulture) & "|" &
               CurrentBranchID.ToString(System.Globalization.CultureInfo.InvariantCulture) & "|" &
               VelratoWorkspaceAuthorizationService.CurrentPermissionIdentity() & "|" &
               VelratoWorkspaceAuthorizationService.CurrentScopeIdentity() & "|" &
               SilaPermissionEvaluator.GenerationForReader(company, userID)
    End Function

    ''' <summary>
    ''' The caller must pass a connection and a Serializable transaction that belongs to it;
    ''' otherwise ArgumentException is thrown before any SQL runs. On success the caller owns the
    ''' returned DataTable and DataSet; on any failure both are disposed and the exception is
    ''' rethrown.
    ''' </summary>
    Friend Shared Function ReadStatement(connection As SqlConnection, transaction As SqlTransaction, detailsSql As String, aggregateSql As String(),
                                         trustedTotals As Boolean, ParamArray parameters As SqlParameter()) As SilaAccountStatementReadSnapshot
        If connection Is Nothing OrElse transaction Is Nothing OrElse
           Not Object.ReferenceEquals(transaction.Connection, connection) OrElse
           transaction.IsolationLevel <> System.Data.IsolationLevel.Serializable Then Throw New ArgumentException("Statement capture requires Serializable transaction.")
        Dim result As New SilaAccountStatementReadSnapshot With {.Rows = New DataTable, .Totals = New DataSet}
        Try
            ' Called first so that the classification check and both reads run after it inside the
            ' same transaction.
            SilaPermissionPriorPolicyStore.LockCompanyForRead(connection, transaction)
            ' The setting column may not exist, so its presence is tested first and the real query
            ' goes through sp_executesql, which keeps it from being compiled against a missing
            ' column. HOLDLOCK keeps the settings row locked for the rest of the transaction.
            Using classificationCommand As New SqlCommand(
                "IF COL_LENGTH(N'dbo.TblProgSetting',N'DocumentClassificationEnabled') IS NULL SELECT 0 ELSE " &
                "EXEC sys.sp_executesql N'SELECT CASE WHEN EXISTS(SELECT 1 FROM dbo.TblProgSetting WITH(HOLDLOCK) " &
                "WHERE ISNULL(ProgGroupNo,0)=0 AND DocumentClassificationEnabled=1) AND " &
                "(LEFT(APP_NAME(),13)=N''SilaPrivacy1|'' OR SESSION_CONTEXT(N''sila_privacy_session'') IS NOT NULL OR " &
                "SESSION_CONTEXT(N''sila_web_session'') IS NOT NULL) THEN 1 ELSE 0 END'", connection, transaction)
                ' A mismatch means the classification state for this session differs from what the
                ' caller assumed when it chose trustedTotals, so the read is abandoned and the
                ' user is told to search again.
                If (Convert.ToInt64(classificationCommand.ExecuteScalar(), System.Globalization.CultureInfo.InvariantCulture) <> 0L) <> trustedTotals Then Throw New InvalidOperationException("تغير إعداد حماية المستندات أثناء قراءة كشف الحساب. أعد البحث.")
            End Using
            Using detailsCommand As New SqlCommand(detailsSql, connection, transaction)
                Using detailsAdapter As New SqlDataAdapter(detailsCommand)
                    detailsCommand.CommandTimeout = 300
                    For Each parameter As SqlParameter In parameters
                        ' A SqlParameter can belong to only one command's collection, so clones
                        ' are added here and again for the aggregate command, leaving the caller's
                        ' array unattached.
                        detailsCommand.Parameters.Add(CType(CType(parameter, ICloneable).Clone(), SqlParameter))
                    Next
                    detailsAdapter.Fill(result.Rows)
                End Using
            End Using
            ' Only trusted totals enter the classified-cost scope; VB's Using accepts Nothing and
            ' skips disposal in that case.
            Using costReadScope As IDisposable = If(trustedTotals, SilaClassifiedCostReadScope.Enter(connection, transaction, True), Nothing)
                ' All aggregate statements run as one batch separated by semicolons, and the
                ' adapter fills one DataSet table per result set, in order.
                Using aggregateCommand As New SqlCommand(String.Join(vbCrLf & ";" & vbCrLf, aggregateSql), connection, transaction)
                    Using aggregateAdapter As New SqlDataAdapter(aggregateCommand)
                        aggregateCommand.CommandTimeout = 300
                        For Each parameter As SqlParameter In parameters
                            aggregateCommand.Parameters.Add(CType(CType(parameter, ICloneable).Clone(), SqlParameter))
                        Next
                        aggregateAdapter.Fill(result.Totals)
                    End Using
                End Using
            End Using
            ' Example: three aggregate statements must yield exactly three tables; a statement
            ' that returns no result set, or one that returns an extra one, fails the read.
            If result.Totals.Tables.Count <> aggregateSql.Length Then Throw New InvalidOperationException("عدد مجاميع الكشف غير متطابق.")
            ' Totals may expose only these column names, compared case-insensitively; any other
            ' column, such as a document detail field, aborts the read so aggregates cannot carry
            ' row data.
            Dim aggregateColumns As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
                "HasMovement", "TreeMelsavel", "__Number_TreeMelsavel", "CurrName", "CurrMelsavel", "__Number_Debit", "__Number_Credit"}
            For Each aggregate As DataTable In result.Totals.Tables
                For Each column As DataColumn In aggregate.Columns
                    If Not aggregateColumns.Contains(column.ColumnName) Then Throw New InvalidOperationException("قراءة المجاميع لا تقبل تفاصيل المستندات.")
                Next
            Next
            Return result
        Catch
            ' Rows and Totals are created before Try, so they exist here whatever step failed.
            result.Rows.Dispose()
            result.Totals.Dispose()
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Runs on the thread pool with its own connection and Serializable transaction, and commits
    ''' only after ReadStatement succeeds. No SqlParameters are passed, so both SQL texts must be
    ''' complete on their own. The array is cloned first, so later changes to the caller's array do
    ''' not reach the query.
    ''' </summary>
    Friend Shared Function ReadStatementAsync(source As String, detailsSql As String, aggregateSql As String(), trustedTotals As Boolean) As System.Threading.Tasks.Task(Of SilaAccountStatementReadSnapshot)
        Dim aggregateSnapshot As String() = CType(aggregateSql.Clone(), String())
        Return System.Threading.Tasks.Task.Run(Of SilaAccountStatementReadSnapshot)(
            Function() As SilaAccountStatementReadSnapshot
                Dim result As New SilaAccountStatementReadSnapshot With {.Rows = New DataTable, .Totals = New DataSet}
                Try
                    Using connection As New SqlConnection(source)
                        connection.Open()
                        Using transaction As SqlTransaction = connection.BeginTransaction(System.Data.IsolationLevel.Serializable)
                            ' The placeholder objects are disposed before ReadStatement's result
                            ' replaces them; ReadStatement disposes its own objects if it fails.
                            result.Rows.Dispose()
                            result.Totals.Dispose()
                            result = SilaAccountStatementQueryScope.ReadStatement(connection, transaction, detailsSql, aggregateSnapshot, trustedTotals)
                            ' If an exception skips Commit, disposing the transaction rolls it
                            ' back.
                            transaction.Commit()
                            Return result
                        End Using
                    End Using
                Catch
                    result.Rows.Dispose()
                    result.Totals.Dispose()
                    Throw
                End Try
            End Function)
    End Function

    ''' <summary>
    ''' Returns the empty, incomplete default unless the request is available and still current both
    ''' before and after the database work.
    ''' </summary>
    Friend Shared Async Function ReadCompleteTotalsAsync(source As String, request As SilaScopedAccountBalanceRequest,
                                                         ownersSql As String, amountSql As String,
                                                         currenciesSql As String) As Task(Of SilaAccountStatementCompleteTotals)
        Dim result As New SilaAccountStatementCompleteTotals
        If request Is Nothing OrElse Not request.IsAvailable OrElse Not SilaScopedAccountBalance.IsCurrentRequest(request) Then Return result
        Dim completeness As SilaAccountStatementCompleteTotals = Await System.Threading.Tasks.Task.Run(Of SilaAccountStatementCompleteTotals)(
            Function() As SilaAccountStatementCompleteTotals
                Using connection As New SqlConnection(source)
                    connection.Open()
                    Using transaction As SqlTransaction = connection.BeginTransaction(System.Data.IsolationLevel.Serializable)
                        SilaPermissionPriorPolicyStore.LockCompanyForRead(connection, transaction)
                        Using classificationCommand As New SqlCommand(
                            "IF COL_LENGTH(N'dbo.TblProgSetting',N'DocumentClassificationEnabled') IS NULL SELECT 0 ELSE " &
                            "EXEC sys.sp_executesql N'SELECT CASE WHEN EXISTS(SELECT 1 FROM dbo.TblProgSetting WITH(HOLDLOCK) " &
                            "WHERE ISNULL(ProgGroupNo,0)=0 AND DocumentClassificationEnabled=1) AND " &
                            "(LEFT(APP_NAME(),13)=N''SilaPrivacy1|'' OR SESSION_CONTEXT(N''sila_privacy_session'') IS NOT NULL OR " &
                            "SESSION_CONTEXT(N''sila_web_session'') IS NOT NULL) THEN 1 ELSE 0 END'", connection, transaction)
                            ' Unlike ReadStatement, complete totals are refused whenever
                            ' classification applies to this session; the incomplete default is
                            ' returned and the uncommitted transaction rolls back on dispose.
                            If Convert.ToInt64(classificationCommand.ExecuteScalar(), System.Globalization.CultureInfo.InvariantCulture) <> 0L Then Return result
                        End Using
                        Using ownerCommand As New SqlCommand(ownersSql, connection, transaction)
                            Using ownerAdapter As New SqlDataAdapter(ownerCommand)
                                Using owners As New DataTable
                                    ownerCommand.CommandTimeout = 300
                                    ownerAdapter.Fill(owners)
                                    ' Totals are withheld unless the owner rows pass
                                    ' ValidateCoverage for this request.
                                    If Not SilaScopedAccountBalance.ValidateCoverage(request, owners) Then Return result
                                End Using
                            End Using
                        End Using
                        ' Amount and currency queries run as one batch; the first result must have
                        ' exactly one row and exactly two result sets must come back.
                        Using statementCommand As New SqlCommand(amountSql & ";" & currenciesSql, connection, transaction)
                            Using statementAdapter As New SqlDataAdapter(statementCommand)
                                Using statements As New DataSet
                                    statementCommand.CommandTimeout = 300
                                    statementAdapter.Fill(statements)
                                    If statements.Tables.Count <> 2 OrElse statements.Tables(0).Rows.Count <> 1 Then Return result
                                    ' Copy detaches the currency table from the DataSet that is
                                    ' disposed when this block ends.
                                    Dim completed As New SilaAccountStatementCompleteTotals With {
                                        .IsComplete = True,
                                        .Amount = VelratoNumberOutputOnly.DecimalField(statements.Tables(0).Rows(0), "__Number_TreeMelsavel"),
                                        .Currencies = statements.Tables(1).Copy()}
                                    transaction.Commit()
                                    Return completed
                                End Using
                            End Using
                        End Using
                    End Using
                End Using
            End Function)
        ' Checked again after the await because the user or scope may have changed during the
        ' read; the copied currency table is disposed because the caller will never receive it.
        If Not SilaScopedAccountBalance.IsCurrentRequest(request) Then
            If completeness.Currencies IsNot Nothing Then completeness.Currencies.Dispose()
            Return result
        End If
        Return completeness
    End Function
End Class
