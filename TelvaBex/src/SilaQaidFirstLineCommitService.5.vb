' Two balance-adjustment operations are committed here as journal batches. One settles the
' base-currency difference on a foreign-currency account using a given two-line draft. The other
' builds revaluation lines for all balances from supplied rates. Each public entry point checks
' that the captured authority's actor is the request's save user and checks manual-entry rights
' and the number allocator before opening a serializable transaction. It then hands off to a
' shared worker that locks and re-reads settings, sequences and source rows, compares them with
' the caller's expected values, and writes through ExecuteCommitBatchCore. The worker then
' re-reads the same data, and the entry point commits only if nothing moved and every
' authorization still holds.
Imports System.Data.SqlClient

Partial Friend NotInheritable Class SilaQaidFirstLineCommitService

    ''' <summary>
    ''' Returns a failure result with a code instead of throwing. The caller's expected foreign and
    ''' base balances must match the locked rows exactly, or the settlement is refused.
    ''' </summary>
    Friend Function SettleCurrencyDraft(ByVal request As SilaQaidFirstLineCommitRequest, ByVal first As VelratoQaidLineDraft, ByVal offset As VelratoQaidLineDraft, ByVal expectedForeign As Decimal, ByVal expectedBase As Decimal, ByVal targetBase As Decimal, ByVal baseCurrency As Long) As SilaQaidBatchCommitResult
        If request Is Nothing OrElse first Is Nothing OrElse offset Is Nothing Then Return SilaQaidBatchCommitResult.Failure(-1, "SETTLEMENT_CONTEXT", "", "")
        ' The captured authority supplies every permission callback used later, so its actor must
        ' be the same user that the journal will be saved under.
        Dim authority = SilaQaidDocumentCommandService.CurrentAuthority.TryCapture()
        If authority Is Nothing OrElse authority.Actor <> request.SaveUser Then Return SilaQaidBatchCommitResult.Failure(-1, "AUTHORITY_NOT_AVAILABLE", "", "")
        ' The worker receives these snapshots and clones rather than the caller's objects, so the
        ' values it checks are the values it writes.
        Dim frozen = SnapshotRequest(request)
        Dim firstDraft = first.CloneForSqlWrite()
        Dim offsetDraft = offset.CloneForSqlWrite()
        ' The branch is read once here and captured by the source-authorization lambda, so every
        ' check in the transaction uses the same branch.
        Dim branch = CLng(OBJ.ToDec(CurrentBranchID, Nothing))
        ' durable marks the point where Commit has been attempted. An exception after it means the
        ' database may or may not hold the batch.
        Dim durable As Boolean = False
        Dim durableResult As SilaQaidBatchCommitResult = Nothing
        Try
            Using connection As New SqlConnection(_connectionString)
                connection.Open()
                ' This first permission check runs without a transaction so an unauthorized user
                ' fails before any locks are taken. The worker repeats it under the transaction.
                Dim newManualError = CheckNewManual(connection, Nothing, frozen.DocumentType, authority.Actor, AddressOf authority.AllowsNewManual)
                If newManualError <> "" Then Return SilaQaidBatchCommitResult.Failure(-1, newManualError, "", "")
                Dim allocatorError = EnsureNumberAllocator(connection)
                If allocatorError <> "" Then Return SilaQaidBatchCommitResult.Failure(-1, "NUMBER_ALLOCATOR_UNAVAILABLE", allocatorError, "")
                ' Serializable isolation is required by the worker's guard. It keeps the
                ' UPDLOCK/HOLDLOCK ranges read by the worker locked until commit or rollback.
                Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                    ' The lambdas close over this connection and transaction, so authority checks
                    ' read inside the same locked view as the write.
                    Dim result = ExecuteCurrencySettlementWithin(frozen, firstDraft, offsetDraft, expectedForeign, expectedBase, targetBase, baseCurrency, connection, transaction, AddressOf authority.AllowsNewManual, AddressOf authority.AllowsNewStoredManual, Function(line) authority.AllowsCopyLine(connection, transaction, frozen.DocumentType, frozen.SaveUser, line), Function(table, exclude) RevaluationRecordAllowed(table, exclude, branch, baseCurrency, frozen.SaveUser))
                    ' Returning here disposes the uncommitted transaction, which rolls back
                    ' everything the worker wrote.
                    If Not result.Succeeded Then Return result
                    ' durable is set before Commit so that a failure thrown by Commit itself is
                    ' reported as COMMIT_OUTCOME_UNKNOWN, not as an ordinary SQL error.
                    durable = True
                    transaction.Commit()
                    durableResult = result
                    Return result
                End Using
            End Using
        Catch exception As Exception
            ' durableResult is only set after Commit returned, so an exception raised while
            ' disposing still reports the committed success.
            If durableResult IsNot Nothing Then Return durableResult
            Return SilaQaidBatchCommitResult.Failure(-1, If(durable, "COMMIT_OUTCOME_UNKNOWN", SilaQaidSqlFailureCode.FromException(exception)), "", "")
        End Try
    End Function

    ''' <summary>
    ''' Every input is validated inside the transaction it is given. Any mismatch returns a failure
    ''' and leaves rollback to the caller.
    ''' </summary>
    Private Shared Function ExecuteCurrencySettlementWithin(ByVal request As SilaQaidFirstLineCommitRequest, ByVal first As VelratoQaidLineDraft, ByVal offset As VelratoQaidLineDraft, ByVal expectedForeign As Decimal, ByVal expectedBase As Decimal, ByVal targetBase As Decimal, ByVal baseCurrency As Long, ByVal connection As SqlConnection, ByVal transaction As SqlTransaction, ByVal createAuthorize As Func(Of SqlConnection, SqlTransaction, Long, Long, Boolean), ByVal storedAuthorize As Func(Of SqlConnection, SqlTransaction, VelratoJournalCommandRecordContext, String, Boolean), ByVal lineAuthorize As Func(Of VelratoQaidLineDraft, Boolean), ByVal sourceAuthorize As Func(Of DataTable, Long, Boolean)) As SilaQaidBatchCommitResult
        ' The first line must be a foreign-currency account, and both lines must be new,
        ' unreconciled drafts with no journal id. The transaction must belong to this connection
        ' and be serializable.
        If request Is Nothing OrElse request.Line Is Nothing OrElse first Is Nothing OrElse offset Is Nothing OrElse first.TreeID <= 0 OrElse first.CurrID <= 0 OrElse baseCurrency <= 0 OrElse first.CurrID = baseCurrency OrElse first.IDNumber <> 0 OrElse first.QaidID <> 0 OrElse offset.IDNumber <> 0 OrElse offset.QaidID <> 0 OrElse first.RequiresReconcile OrElse offset.RequiresReconcile OrElse request.ReservedDocumentID <> 0 OrElse lineAuthorize Is Nothing OrElse sourceAuthorize Is Nothing OrElse transaction Is Nothing OrElse connection Is Nothing OrElse transaction.Connection IsNot connection OrElse transaction.IsolationLevel <> IsolationLevel.Serializable Then Return SilaQaidBatchCommitResult.Failure(-1, "SETTLEMENT_CONTEXT", "", "")
        request = SnapshotRequest(request)
        first = first.CloneForSqlWrite()
        offset = offset.CloneForSqlWrite()
        ' Example: targetBase 1000 and expectedBase 950 give difference 50, so the first line must
        ' carry ma 50 and da 0, and the offset must carry da 50. With a target of 900 the
        ' difference is -50: the first line has da 50 and the offset has ma 50.
        Dim difference = targetBase - expectedBase
        If difference = 0D Then Return SilaQaidBatchCommitResult.Failure(-1, "SETTLEMENT_NO_DIFFERENCE", "", "")
        ' The first line adjusts only base amounts, leaving Currma and Currda at zero. The offset
        ' is in base currency at rate 1 and mirrors the first line, with its currency amounts
        ' equal to its base amounts.
        If first.Currma <> 0D OrElse first.Currda <> 0D OrElse first.ma <> If(difference > 0D, difference, 0D) OrElse first.da <> If(difference < 0D, -difference, 0D) OrElse offset.CurrID <> baseCurrency OrElse offset.CurrSarf <> 1D OrElse offset.ma <> first.da OrElse offset.da <> first.ma OrElse offset.Currma <> offset.ma OrElse offset.Currda <> offset.da Then Return SilaQaidBatchCommitResult.Failure(-1, "SETTLEMENT_AMOUNT_CHANGED", "", "")
        Dim newManualError = CheckNewManual(connection, transaction, request.DocumentType, request.SaveUser, createAuthorize)
        If newManualError <> "" Then Return SilaQaidBatchCommitResult.Failure(-1, newManualError, "", "")
        Dim numberTable = ResolveTrustedNumberTable(connection, transaction, request.DocumentType, request.NumberTableName)
        ' The document's number sequences are locked before anything is written, so numbering
        ' cannot change between this check and commit.
        If numberTable = "" OrElse Not LockCopyNativeSequences(connection, transaction, request.DocumentType, numberTable, request.DocumentType, numberTable) Then Return SilaQaidBatchCommitResult.Failure(-1, "SETTLEMENT_SEQUENCE", "", "")
        ' Locking the settings row keeps the base currency fixed until the transaction ends.
        Dim settings = ReadRevaluationTable(connection, transaction, "SELECT * FROM dbo.TblProgSetting WITH(UPDLOCK,HOLDLOCK) WHERE ISNULL(ProgGroupNo,0)=0")
        If settings.Rows.Count <> 1 OrElse Convert.ToInt64(settings.Rows(0)("CurrID")) <> baseCurrency Then Return SilaQaidBatchCommitResult.Failure(-1, "SETTLEMENT_SETTINGS_CHANGED", "", "")
        ' -1 is passed as the excluded journal id because no journal exists yet.
        Dim sources = ReadCurrencySettlementSources(connection, transaction, first.TreeID, first.CurrID, -1, "")
        If Not sourceAuthorize(sources, -1) Then Return SilaQaidBatchCommitResult.Failure(-1, "SETTLEMENT_SOURCE_DENIED", "", "")
        Dim foreign As Decimal = 0D
        Dim base As Decimal = 0D
        ' Rows with a null in either column of a pair add nothing to that sum. Example: Currma 100
        ' and Currda 40 add 60 to foreign.
        For Each row As DataRow In sources.Rows
            If Not row.IsNull("Currma") AndAlso Not row.IsNull("Currda") Then foreign += Convert.ToDecimal(row("Currma")) - Convert.ToDecimal(row("Currda"))
            If Not row.IsNull("ma") AndAlso Not row.IsNull("da") Then base += Convert.ToDecimal(row("ma")) - Convert.ToDecimal(row("da"))
        Next
        ' Exact equality is required, so any posting to this account and currency since the caller
        ' computed its preview stops the settlement.
        If foreign <> expectedForeign OrElse base <> expectedBase Then Return SilaQaidBatchCommitResult.Failure(-1, "SETTLEMENT_BALANCES_CHANGED", "", "")
        ' The list order puts the adjustment line first and the offset second.
        Dim lines As New List(Of VelratoQaidLineDraft) From {first, offset}
        For Each item In lines
            Dim validation = ValidateRevaluationLine(item, request.ValidationContext, baseCurrency)
            If validation.State <> SilaQaidLineValidationState.Valid Then Return SilaQaidBatchCommitResult.Failure(-1, validation.ErrorCode, validation.ErrorMessage, validation.FocusField)
            If Not lineAuthorize(item) Then Return SilaQaidBatchCommitResult.Failure(-1, "SETTLEMENT_ACCOUNT_DENIED", "", "")
        Next
        ' The batch is written inside the same transaction, so the checks below can still cancel
        ' it through rollback.
        Dim result = ExecuteCommitBatchCore(request, lines, connection, transaction, createAuthorize, storedAuthorize, False, Nothing, baseCurrency, False, False, False)
        If Not result.Succeeded Then Return result
        ' Sources are re-read while excluding the new journal, so only postings other than the one
        ' just written are compared. The settings, source authority and manual-entry right are all
        ' checked again after the write.
        If Not VerifySavedBatchWithin(result, connection, transaction) OrElse Not SameNativeCopyTable(sources, ReadCurrencySettlementSources(connection, transaction, first.TreeID, first.CurrID, result.QaidID, "")) OrElse Not SameNativeCopyTable(settings, ReadRevaluationTable(connection, transaction, "SELECT * FROM dbo.TblProgSetting WITH(UPDLOCK,HOLDLOCK) WHERE ISNULL(ProgGroupNo,0)=0")) OrElse Not sourceAuthorize(sources, result.QaidID) OrElse CheckNewManual(connection, transaction, request.DocumentType, request.SaveUser, createAuthorize) <> "" Then Return SilaQaidBatchCommitResult.Failure(-1, "SETTLEMENT_CHANGED_BEFORE_COMMIT", "", "")
        ' Account permission is checked a second time, after the write, against the same two
        ' drafts.
        For Each item In lines
            If Not lineAuthorize(item) Then Return SilaQaidBatchCommitResult.Failure(-1, "SETTLEMENT_ACCOUNT_CHANGED", "", "")
        Next
        If Not CreatedAuthorityAllows(connection, transaction, result.QaidID, request.DocumentType, storedAuthorize) Then Return SilaQaidBatchCommitResult.Failure(-1, "SETTLEMENT_SCOPE_CHANGED", "", "")
        ' Only the settlement path sets PublicationWait. Revaluation leaves it as
        ' ExecuteCommitBatchCore returned it.
        result.PostedSheet = request.DocumentType
        result.PublicationWait = 1
        Return result
    End Function

    ''' <summary>
    ''' Reads the live rows of one account in one currency with UPDLOCK/HOLDLOCK, which under
    ''' serializable isolation holds the range until the transaction ends. The left join leaves the
    ''' __Settlement columns null for rows with no TblQaidNo entry. branchFilter is appended to the
    ''' SQL text as written, and both calls here pass an empty string.
    ''' </summary>
    Private Shared Function ReadCurrencySettlementSources(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction, ByVal account As Long, ByVal currency As Long, ByVal [exclude] As Long, Optional ByVal branchFilter As String = "") As DataTable
        ' Ordering by IDNumber gives repeated reads the same row order for the before-and-after
        ' comparison.
        Using command As New SqlCommand("SELECT q.*,n.SaveUser AS __SettlementOwner,n.DocumentType AS __SettlementSheet,n.DocumentID AS __SettlementDocument FROM dbo.TblQaid q WITH(UPDLOCK,HOLDLOCK) LEFT JOIN dbo.TblQaidNo n WITH(HOLDLOCK) ON n.QaidID=q.QaidID WHERE q.TreeID=@account AND q.CurrID=@currency AND q.DocumentWait<>1 AND q.Del<>1 AND q.QaidID<>@exclude " & branchFilter & " ORDER BY q.IDNumber", connection, transaction)
            command.Parameters.Add("@account", SqlDbType.BigInt).Value = account
            command.Parameters.Add("@currency", SqlDbType.BigInt).Value = currency
            command.Parameters.Add("@exclude", SqlDbType.BigInt).Value = [exclude]
            Dim table As New DataTable()
            Using reader = command.ExecuteReader()
                table.Load(reader)
            End Using
            Return table
        End Using
    End Function

    ''' <summary>
    ''' Recomputes balances under lock and rejects the run unless they match expectedBalances. It
    ''' then builds lines from rates, posts the result, and refreshes journal and currency-cost data
    ''' before committing.
    ''' </summary>
    Friend Function RevalueManual(ByVal request As SilaQaidFirstLineCommitRequest, ByVal expectedBalances As DataTable, ByVal rates As IDictionary(Of Long, Decimal), ByVal baseCurrency As Long, ByVal lossAccount As Long, ByVal profitAccount As Long, ByVal costCurrency As Long) As SilaQaidBatchCommitResult
        If request Is Nothing OrElse request.Line Is Nothing OrElse expectedBalances Is Nothing OrElse rates Is Nothing Then Return SilaQaidBatchCommitResult.Failure(-1, "REVALUATION_CONTEXT", "", "")
        Dim authority = SilaQaidDocumentCommandService.CurrentAuthority.TryCapture()
        If authority Is Nothing OrElse request Is Nothing OrElse request.SaveUser <> authority.Actor Then Return SilaQaidBatchCommitResult.Failure(-1, "AUTHORITY_NOT_AVAILABLE", "", "")
        Dim branchID = CLng(OBJ.ToDec(CurrentBranchID, Nothing))
        Dim frozen = SnapshotRequest(request)
        ' The rates dictionary and the balance table are copied so later changes by the caller
        ' cannot reach the running transaction.
        Dim frozenRates = New Dictionary(Of Long, Decimal)(rates)
        Dim frozenBalances = expectedBalances.Copy()
        Dim durable As Boolean = False
        ' posted is set only after Commit returned, so the catch blocks return the success result
        ' once the batch is known to be durable.
        Dim posted As Boolean = False
        Dim durableResult As SilaQaidBatchCommitResult = Nothing
        Try
            Using connection As New SqlConnection(_connectionString)
                connection.Open()
                Dim newManualError = CheckNewManual(connection, Nothing, frozen.DocumentType, authority.Actor, AddressOf authority.AllowsNewManual)
                If newManualError <> "" Then Return SilaQaidBatchCommitResult.Failure(-1, newManualError, "", "")
                Dim allocatorError = EnsureNumberAllocator(connection)
                If allocatorError <> "" Then Return SilaQaidBatchCommitResult.Failure(-1, "NUMBER_ALLOCATOR_UNAVAILABLE", allocatorError, "")
                Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                    ' Besides the settlement callbacks, this adds a post callback and a final
                    ' check that the created record still allows "Create" under the same
                    ' transaction.
                    Dim result = ExecuteRevaluationWithin(frozen, frozenBalances, frozenRates, baseCurrency, lossAccount, profitAccount, costCurrency, connection, transaction, AddressOf authority.AllowsNewManual, AddressOf authority.AllowsNewStoredManual,
                                                          Function(item) authority.AllowsCopyLine(connection, transaction, frozen.DocumentType, frozen.SaveUser, item),
                                                          Function(table, exclude) RevaluationRecordAllowed(table, exclude, branchID, baseCurrency, frozen.SaveUser),
                                                          Function(commandResult) PostRevaluationDocument(connection, transaction, commandResult, frozen.DocumentType, frozen.SaveUser),
                                                          Function(record) authority.AllowsNewStoredManual(connection, transaction, record, "Create"))
                    If Not result.Succeeded Then Return result
                    durable = True
                    transaction.Commit()
                    durableResult = result
                    posted = True
                    Return result
                End Using
            End Using
        Catch exception As SqlException
            If posted Then Return durableResult
            Return SilaQaidBatchCommitResult.Failure(-1, If(durable, "COMMIT_OUTCOME_UNKNOWN", "SQL_" & exception.Number.ToString(System.Globalization.CultureInfo.InvariantCulture)), "", "")
        Catch exception As Exception
            If posted Then Return durableResult
            Return SilaQaidBatchCommitResult.Failure(-1, If(durable, "COMMIT_OUTCOME_UNKNOWN", "REVALUATION_EXCEPTION"), "", "")
        End Try
    End Function

    ''' <summary>
    ''' Guards, locks and re-checks follow the same order as the settlement worker. After the batch
    ''' is written, this worker also runs the post callback and the two refresh steps, and checks
    ''' the final record.
    ''' </summary>
    Private Shared Function ExecuteRevaluationWithin(ByVal request As SilaQaidFirstLineCommitRequest, ByVal expectedBalances As DataTable, ByVal rates As IDictionary(Of Long, Decimal), ByVal baseCurrency As Long, ByVal lossAccount As Long, ByVal profitAccount As Long, ByVal costCurrency As Long, ByVal connection As SqlConnection, ByVal transaction As SqlTransaction, ByVal createAuthorize As Func(Of SqlConnection, SqlTransaction, Long, Long, Boolean), ByVal storedAuthorize As Func(Of SqlConnection, SqlTransaction, VelratoJournalCommandRecordContext, String, Boolean), ByVal lineAuthorize As Func(Of VelratoQaidLineDraft, Boolean), ByVal sourceAuthorize As Func(Of DataTable, Long, Boolean), ByVal post As Func(Of SilaQaidBatchCommitResult, String), ByVal finalAuthorize As Func(Of VelratoJournalCommandRecordContext, Boolean)) As SilaQaidBatchCommitResult
        ' At least one rate is required. costCurrency may be zero, but both gain and loss accounts
        ' must be positive.
        If request Is Nothing OrElse request.Line Is Nothing OrElse expectedBalances Is Nothing OrElse rates Is Nothing OrElse rates.Count = 0 OrElse baseCurrency <= 0 OrElse lossAccount <= 0 OrElse profitAccount <= 0 OrElse costCurrency < 0 OrElse request.ReservedDocumentID <> 0 OrElse lineAuthorize Is Nothing OrElse sourceAuthorize Is Nothing OrElse post Is Nothing OrElse finalAuthorize Is Nothing OrElse connection Is Nothing OrElse transaction Is Nothing OrElse transaction.Connection IsNot connection OrElse transaction.IsolationLevel <> IsolationLevel.Serializable Then Return SilaQaidBatchCommitResult.Failure(-1, "REVALUATION_CONTEXT", "", "")
        request = SnapshotRequest(request)
        Dim newManualError = CheckNewManual(connection, transaction, request.DocumentType, request.SaveUser, createAuthorize)
        If newManualError <> "" Then Return SilaQaidBatchCommitResult.Failure(-1, newManualError, "", "")
        Dim numberTable = ResolveTrustedNumberTable(connection, transaction, request.DocumentType, request.NumberTableName)
        If numberTable = "" OrElse Not LockCopyNativeSequences(connection, transaction, request.DocumentType, numberTable, request.DocumentType, numberTable) Then Return SilaQaidBatchCommitResult.Failure(-1, "REVALUATION_SEQUENCE", "", "")
        ' The single TblTreeStatic row must name the same loss and profit accounts the caller
        ' passed, and it stays locked until the transaction ends.
        Dim matrix = ReadRevaluationTable(connection, transaction, "SELECT * FROM dbo.TblTreeStatic WITH(UPDLOCK,HOLDLOCK)")
        Dim settings = ReadRevaluationTable(connection, transaction, "SELECT * FROM dbo.TblProgSetting WITH(UPDLOCK,HOLDLOCK) WHERE ISNULL(ProgGroupNo,0)=0")
        If matrix.Rows.Count <> 1 OrElse settings.Rows.Count <> 1 OrElse Convert.ToInt64(matrix.Rows(0)("TreeID_CurrencyKhasara")) <> lossAccount OrElse Convert.ToInt64(matrix.Rows(0)("TreeID_CurrencyRebah")) <> profitAccount OrElse Convert.ToInt64(settings.Rows(0)("CurrID")) <> baseCurrency Then Return SilaQaidBatchCommitResult.Failure(-1, "REVALUATION_SETTINGS_CHANGED", "", "")
        Dim sources = ReadRevaluationSources(connection, transaction, baseCurrency, -1, "")
        ' The authorization callback must accept every source row, so a user limited to part of
        ' the data cannot revalue.
        If Not sourceAuthorize(sources, -1) Then Return SilaQaidBatchCommitResult.Failure(-1, "REVALUATION_FULL_SCOPE_REQUIRED", "", "")
        Dim balances = ReadRevaluationBalances(connection, transaction, baseCurrency)
        ' The whole balance table must match the caller's copy, so lines are always built from the
        ' balances the caller saw.
        If Not SameNativeCopyTable(expectedBalances, balances) Then Return SilaQaidBatchCommitResult.Failure(-1, "REVALUATION_BALANCES_CHANGED", "", "")
        ' Nothing from the builder is reported as a missing rate. An empty list means no balance
        ' needs adjusting.
        Dim lines = BuildRevaluationLines(balances, rates, baseCurrency, lossAccount, profitAccount)
        If lines Is Nothing Then Return SilaQaidBatchCommitResult.Failure(-1, "REVALUATION_RATE_REQUIRED", "", "")
        If lines.Count = 0 Then Return SilaQaidBatchCommitResult.Failure(-1, "REVALUATION_NO_DIFFERENCE", "", "")
        For Each item In lines
            Dim validation = ValidateRevaluationLine(item, request.ValidationContext, baseCurrency)
            If validation.State <> SilaQaidLineValidationState.Valid Then Return SilaQaidBatchCommitResult.Failure(-1, validation.ErrorCode, validation.ErrorMessage, validation.FocusField)
            Dim lineError = ""
            ' A non-empty reference code or a denied account stops the run. The reference code and
            ' its detail text are passed back in the failure.
            Dim lineReferences = SilaQaidLineSqlWriter.ValidateReferences(connection, transaction, item, lineError)
            If lineReferences <> "" OrElse Not lineAuthorize(item) Then Return SilaQaidBatchCommitResult.Failure(-1, "REVALUATION_ACCOUNT_DENIED", lineReferences, lineError)
        Next
        Dim result = ExecuteCommitBatchCore(request, lines, connection, transaction, createAuthorize, storedAuthorize, False, Nothing, baseCurrency, False, False, False)
        If Not result.Succeeded Then Return result
        If Not VerifySavedBatchWithin(result, connection, transaction) Then Return SilaQaidBatchCommitResult.Failure(-1, "REVALUATION_SAVE_CHANGED", "", "")
        ' The post callback returns an empty string on success, and anything else becomes the
        ' failure code.
        Dim postError = post(result)
        If postError <> "" Then Return SilaQaidBatchCommitResult.Failure(-1, postError, "", "")
        ' Both refreshes run inside the transaction, so a failed check below rolls them back with
        ' the journal.
        SilaInventoryAtomicOperations.RefreshJournal(result.QaidID, connection, transaction)
        SilaInventoryAtomicOperations.RefreshCurrencyCost(costCurrency, baseCurrency, connection, transaction)
        ' The posted state, sources, account matrix, settings, full-scope authority and manual
        ' right are re-read after posting. Any difference cancels the commit.
        If Not RevaluationPostedMatches(connection, transaction, result, request.SaveUser) OrElse Not SameNativeCopyTable(sources, ReadRevaluationSources(connection, transaction, baseCurrency, result.QaidID, "")) OrElse Not SameNativeCopyTable(matrix, ReadRevaluationTable(connection, transaction, "SELECT * FROM dbo.TblTreeStatic WITH(UPDLOCK,HOLDLOCK)")) OrElse Not SameNativeCopyTable(settings, ReadRevaluationTable(connection, transaction, "SELECT * FROM dbo.TblProgSetting WITH(UPDLOCK,HOLDLOCK) WHERE ISNULL(ProgGroupNo,0)=0")) OrElse Not sourceAuthorize(sources, result.QaidID) OrElse CheckNewManual(connection, transaction, request.DocumentType, request.SaveUser, createAuthorize) <> "" Then Return SilaQaidBatchCommitResult.Failure(-1, "REVALUATION_CHANGED_BEFORE_COMMIT", "", "")
        For Each item In lines
            If Not lineAuthorize(item) Then Return SilaQaidBatchCommitResult.Failure(-1, "REVALUATION_ACCOUNT_CHANGED", "", "")
        Next
        ' The stored record is re-read and checked by finalAuthorize, so authority is judged on
        ' what was actually saved.
        Dim finalRecord = SilaQaidDocumentCommandService.ReadManual(connection, transaction, result.QaidID, request.DocumentType)
        If finalRecord Is Nothing OrElse Not finalAuthorize(finalRecord) Then Return SilaQaidBatchCommitResult.Failure(-1, "REVALUATION_AUTHORITY_CHANGED", "", "")
        result.PostedSheet = request.DocumentType
        Return result
    End Function

    ''' <summary>
    ''' Runs the given SQL text without parameters. Every caller here passes a fixed query whose
    ''' lock hints hold under the caller's transaction.
    ''' </summary>
    Private Shared Function ReadRevaluationTable(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction, ByVal sql As String) As DataTable
        Dim table As New DataTable()
        Using command As New SqlCommand(sql, connection, transaction)
            Using reader = command.ExecuteReader()
                table.Load(reader)
            End Using
        End Using
        Return table
    End Function

End Class
