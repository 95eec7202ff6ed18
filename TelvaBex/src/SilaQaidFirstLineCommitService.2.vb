' Copies the live lines of an existing journal entry into a new manual journal, and captures
' ledger data for a cash-account settlement. CopyReceiptJournal checks the caller's authority,
' opens a connection and a serializable transaction, and hands off to ExecuteReceiptCopyWithin.
' That method locks and reads the source number row, document row, stock, memo and header, and
' validates them. It then rewrites each live source line as a new draft and saves the drafts
' through ExecuteCommitBatchCore. It stores its snapshots and authorization delegates on the
' result, so VerifyReceiptCopyWithin can reread the same rows in the same transaction and compare
' them before the commit. CaptureCashSettlementSources reads the settings, accounts, ledger lines
' and headers for one cash account in a single serializable transaction.
Partial Friend NotInheritable Class SilaQaidFirstLineCommitService

    ''' <summary>
    ''' Returns Nothing unless baseType is 24. Otherwise it locks and loads exactly one memo row and
    ''' that row's session lines, as the tables "Memo" then "Lines". Any failed check throws
    ''' COPY_MEMO_SOURCE.
    ''' </summary>
    Private Shared Function ReadInvoiceCopyMemo(connection As SqlClient.SqlConnection, transaction As SqlClient.SqlTransaction,
                                                sheet As Long, document As Long, qaid As Long,
                                                baseType As Long) As DataSet
        ' SameInvoiceCopyMemo treats two Nothing results as equal, so for other base types a later
        ' verification compares Nothing with Nothing and passes.
        If baseType <> 24 Then Return Nothing
        Dim result As New DataSet
        ' A memo matches the sheet through SheetID, or through DocumentType when SheetID is null
        ' or zero. It also needs a TblFatora row with the same qaid and store and a DocumentNo
        ' that is byte-identical, because the varbinary cast bypasses collation. UPDLOCK,HOLDLOCK
        ' hold the rows until the transaction ends.
        Using memo As New SqlClient.SqlCommand(
            "SELECT m.* FROM dbo.TblItemJardMemo m WITH(UPDLOCK,HOLDLOCK) WHERE ((m.SheetID=@sheet AND (ISNULL(m.DocumentType,0)=0 OR m.DocumentType=@sheet)) OR (ISNULL(m.SheetID,0)=0 AND m.DocumentType=@sheet)) AND m.FatoraID=@document AND EXISTS(SELECT 1 FROM dbo.TblFatora f WITH(HOLDLOCK) WHERE f.FatoraID=m.FatoraID AND f.DocumentType=@sheet AND f.QaidID=m.QaidID AND f.StoreID=m.StoreID AND CONVERT(varbinary(max),f.DocumentNo)=CONVERT(varbinary(max),m.DocumentNo))",
            connection, transaction)
            Using adapter As New SqlClient.SqlDataAdapter(memo)
                ' The parameters are added after the adapter is built, which works because the
                ' adapter fills from this same command object.
                memo.Parameters.Add("@sheet", SqlDbType.BigInt).Value = sheet
                memo.Parameters.Add("@document", SqlDbType.BigInt).Value = document
                Dim table As New DataTable("Memo")
                adapter.Fill(table) : result.Tables.Add(table)
                ' Zero matching rows and several matching rows both fail.
                If table.Rows.Count <> 1 Then Throw New InvalidOperationException("COPY_MEMO_SOURCE")
                Dim row As DataRow = table.Rows(0)
                ' Rejects the memo when any of these holds: the session id is null or not
                ' positive; SaveUser or QaidID is null; QaidID differs from qaid; Del is 1;
                ' DocumentType is neither null, 0 nor sheet; FormTypeNumber is neither null, 0 nor
                ' 24; or SessionStatus is not "Approved" in any letter case. A null SessionStatus
                ' converts to "" and fails.
                If row.IsNull("JardSessionID") OrElse Convert.ToInt64(row("JardSessionID")) <= 0 _
                   OrElse row.IsNull("SaveUser") OrElse row.IsNull("QaidID") _
                   OrElse Convert.ToInt64(row("QaidID")) <> qaid _
                   OrElse (Not row.IsNull("Del") AndAlso Convert.ToInt32(row("Del")) = 1) _
                   OrElse (Not row.IsNull("DocumentType") AndAlso Not Convert.ToInt64(row("DocumentType")) = 0 AndAlso Not Convert.ToInt64(row("DocumentType")) = sheet) _
                   OrElse (Not row.IsNull("FormTypeNumber") AndAlso Not Convert.ToInt64(row("FormTypeNumber")) = 0 AndAlso Not Convert.ToInt64(row("FormTypeNumber")) = 24) _
                   OrElse Not String.Equals(Convert.ToString(row("SessionStatus")), "Approved", StringComparison.OrdinalIgnoreCase) Then
                    Throw New InvalidOperationException("COPY_MEMO_SOURCE")
                End If
                ' The lines are ordered by JardSessionLineID, so two reads of unchanged data give
                ' rows in the same order for the table comparison.
                Using lines As New SqlClient.SqlCommand("SELECT * FROM dbo.TblItemJardMemoLine WITH(UPDLOCK,HOLDLOCK) WHERE SessionID=@session ORDER BY JardSessionLineID", connection, transaction)
                    Using lineAdapter As New SqlClient.SqlDataAdapter(lines)
                        lines.Parameters.Add("@session", SqlDbType.BigInt).Value = Convert.ToInt64(row("JardSessionID"))
                        Dim lineTable As New DataTable("Lines")
                        lineAdapter.Fill(lineTable) : result.Tables.Add(lineTable)
                    End Using
                End Using
            End Using
        End Using
        Return result
    End Function

    ''' <summary>
    ''' A single Nothing makes the result False. Otherwise each DataSet must hold exactly two
    ''' tables, and they are compared pairwise in the Memo-then-Lines order that ReadInvoiceCopyMemo
    ''' builds.
    ''' </summary>
    Private Shared Function SameInvoiceCopyMemo(left As DataSet, right As DataSet) As Boolean
        If left Is Nothing OrElse right Is Nothing Then Return left Is Nothing AndAlso right Is Nothing
        Return left.Tables.Count = 2 AndAlso right.Tables.Count = 2 _
               AndAlso SameNativeCopyTable(left.Tables(0), right.Tables(0)) _
               AndAlso SameNativeCopyTable(left.Tables(1), right.Tables(1))
    End Function

    ''' <summary>
    ''' Entry point for a copy. It fails with AUTHORITY_NOT_AVAILABLE when no authority is captured,
    ''' when request is Nothing, or when the authority's actor is not the request's SaveUser.
    ''' </summary>
    Friend Function CopyReceiptJournal(sourceQaid As Long, sourceSheet As Long, sourceDocument As Long,
                                       request As SilaQaidFirstLineCommitRequest) As SilaQaidBatchCommitResult
        Dim authority = SilaQaidDocumentCommandService.CurrentAuthority.TryCapture()
        If authority Is Nothing OrElse request Is Nothing OrElse authority.Actor <> request.SaveUser Then Return SilaQaidBatchCommitResult.Failure(-1, "AUTHORITY_NOT_AVAILABLE", "", "")
        Dim commitSucceeded As Boolean = False
        Dim savedResult As SilaQaidBatchCommitResult = Nothing
        Try
            Using connection As New SqlClient.SqlConnection(_connectionString)
                connection.Open()
                ' This first create check runs without a transaction. ExecuteReceiptCopyWithin
                ' repeats it inside the serializable transaction.
                Dim createCode = CheckNewManual(connection, Nothing, request.DocumentType, request.SaveUser, AddressOf authority.AllowsNewManual)
                If createCode <> "" Then Return SilaQaidBatchCommitResult.Failure(-1, createCode, "", "")
                If EnsureNumberAllocator(connection) <> "" Then Return SilaQaidBatchCommitResult.Failure(-1, "NUMBER_ALLOCATOR_UNAVAILABLE", "", "")
                ' Serializable is required, because ExecuteReceiptCopyWithin returns COPY_SOURCE
                ' for any other isolation level.
                Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                    ' The lambdas capture this connection and transaction, so authority checks run
                    ' inside the same transaction. They are also stored on the result for the
                    ' later verification pass.
                    Dim result = ExecuteReceiptCopyWithin(sourceQaid, sourceSheet, sourceDocument, request, connection, transaction,
                                                         AddressOf authority.AllowsNewManual, AddressOf authority.AllowsNewStoredManual,
                                                         Function(line) authority.AllowsCopyLine(connection, transaction, request.DocumentType, request.SaveUser, line),
                                                         Function(receipt, header) authority.AllowsReceiptCopySource(connection, transaction, receipt, header))
                    If Not result.Succeeded Then Return result
                    ' Last verification just before the commit. Returning here disposes the
                    ' transaction without Commit, which rolls back the saved batch.
                    If Not VerifySavedBatchWithin(result, connection, transaction) Then Return SilaQaidBatchCommitResult.Failure(-1, "COPY_CHANGED_BEFORE_COMMIT", "", "")
                    ' The flag is set before Commit, so an exception from Commit itself is
                    ' reported as COMMIT_OUTCOME_UNKNOWN instead of a SQL failure code.
                    commitSucceeded = True
                    transaction.Commit()
                    savedResult = result
                    Return result
                End Using
            End Using
        Catch ex As Exception
            ' savedResult is assigned only after Commit returns, so a later exception, such as one
            ' during disposal, still reports the committed result.
            If savedResult IsNot Nothing Then Return savedResult
            Return SilaQaidBatchCommitResult.Failure(-1, If(commitSucceeded, "COMMIT_OUTCOME_UNKNOWN", SilaQaidSqlFailureCode.FromException(ex)), "", "")
        End Try
    End Function

    ''' <summary>
    ''' Uses TblFatora/FatoraID for invoice copy types and TblEsal/EsalID for the other automatic
    ''' types. The concatenated identifiers come only from these fixed names. It returns every
    ''' matching row, and callers require exactly one.
    ''' </summary>
    Private Shared Function ReadReceiptCopySource(connection As SqlClient.SqlConnection, transaction As SqlClient.SqlTransaction, sheet As Long, document As Long, Optional baseType As Long = 8) As DataTable
        If Not AutomaticJournalCopyType(baseType) Then Throw New InvalidOperationException("COPY_SOURCE_FAMILY")
        Dim sourceTable = If(InvoiceJournalCopyType(baseType), "TblFatora", "TblEsal")
        Dim sourceColumn = If(InvoiceJournalCopyType(baseType), "FatoraID", "EsalID")
        Using command As New SqlClient.SqlCommand("SELECT * FROM dbo.[" & sourceTable & "] WITH(UPDLOCK,HOLDLOCK) WHERE DocumentType=@sheet AND [" & sourceColumn & "]=@document", connection, transaction)
            command.Parameters.Add("@sheet", SqlDbType.BigInt).Value = sheet
            command.Parameters.Add("@document", SqlDbType.BigInt).Value = document
            Dim table As New DataTable
            Using reader = command.ExecuteReader() : table.Load(reader) : End Using
            Return table
        End Using
    End Function

    ''' <summary>
    ''' tableName is inserted into the SQL, so the pattern limits it to a letter or underscore
    ''' followed by letters, digits or underscores. For example, "Num_1" passes, while "Num]x", ""
    ''' or Nothing throw COPY_SOURCE_NUMBER.
    ''' </summary>
    Private Shared Function ReadReceiptCopyNumber(connection As SqlClient.SqlConnection, transaction As SqlClient.SqlTransaction,
                                                  tableName As String, document As Long, Optional baseType As Long = 8) As DataTable
        If Not System.Text.RegularExpressions.Regex.IsMatch(If(tableName, ""), "^[A-Za-z_][A-Za-z0-9_]*$") OrElse Not AutomaticJournalCopyType(baseType) Then Throw New InvalidOperationException("COPY_SOURCE_NUMBER")
        Dim sourceColumn = If(InvoiceJournalCopyType(baseType), "FatoraID", "EsalID")
        Using command As New SqlClient.SqlCommand("SELECT * FROM dbo.[" & tableName & "] WITH(UPDLOCK,HOLDLOCK) WHERE [" & sourceColumn & "]=@document", connection, transaction)
            command.Parameters.Add("@document", SqlDbType.BigInt).Value = document
            Dim table As New DataTable : Using reader = command.ExecuteReader() : table.Load(reader) : End Using
            Return table
        End Using
    End Function

    ''' <summary>
    ''' Steps run in this order: guard, create check, sequence locks, source reads and validation,
    ''' line rewriting, commit, then verification. Every failure returns a result with a code
    ''' instead of throwing, except exceptions raised by the readers.
    ''' </summary>
    Private Shared Function ExecuteReceiptCopyWithin(sourceQaid As Long, sourceSheet As Long, sourceDocument As Long,
                                                    request As SilaQaidFirstLineCommitRequest, connection As SqlClient.SqlConnection, transaction As SqlClient.SqlTransaction,
                                                    createAuthorize As Func(Of SqlClient.SqlConnection, SqlClient.SqlTransaction, Long, Long, Boolean),
                                                    storedAuthorize As Func(Of SqlClient.SqlConnection, SqlClient.SqlTransaction, VelratoJournalCommandRecordContext, String, Boolean),
                                                    lineAuthorize As Func(Of VelratoQaidLineDraft, Boolean),
                                                    viewAuthorize As Func(Of DataTable, DataTable, Boolean)) As SilaQaidBatchCommitResult
        ' createAuthorize and storedAuthorize are not checked for Nothing here. A nonzero
        ' ReservedDocumentID, a foreign transaction or a non-serializable transaction all give
        ' COPY_SOURCE.
        If sourceQaid <= 0 OrElse sourceSheet <= 0 OrElse sourceDocument <= 0 OrElse request Is Nothing OrElse request.ReservedDocumentID <> 0 _
           OrElse connection Is Nothing OrElse transaction Is Nothing OrElse transaction.Connection IsNot connection _
           OrElse transaction.IsolationLevel <> IsolationLevel.Serializable OrElse lineAuthorize Is Nothing OrElse viewAuthorize Is Nothing Then Return SilaQaidBatchCommitResult.Failure(-1, "COPY_SOURCE", "", "")
        ' Every later use of request reads the SnapshotRequest result.
        request = SnapshotRequest(request)
        Dim createCode = CheckNewManual(connection, transaction, request.DocumentType, request.SaveUser, createAuthorize)
        If createCode <> "" Then Return SilaQaidBatchCommitResult.Failure(-1, createCode, "", "")
        Dim numberTable = ResolveTrustedNumberTable(connection, transaction, request.DocumentType, request.NumberTableName)
        Dim sourceNumberTable = ReadNativeNumberTable(connection, transaction, sourceSheet)
        ' The target and source number tables must both resolve, and both sequences must lock,
        ' before any source document row is read. Otherwise the result is COPY_SEQUENCE_LOCK.
        If numberTable = "" OrElse sourceNumberTable = "" OrElse Not LockCopyNativeSequences(connection, transaction, request.DocumentType, numberTable, sourceSheet, sourceNumberTable) Then Return SilaQaidBatchCommitResult.Failure(-1, "COPY_SEQUENCE_LOCK", "", "")
        ' The copy type comes from the source sheet, not from the request. It selects the source
        ' table and decides whether stock and memo are compared.
        Dim copyType = ReadAutomaticCopySheetType(connection, transaction, sourceSheet)
        If Not AutomaticJournalCopyType(copyType) Then Return SilaQaidBatchCommitResult.Failure(-1, "COPY_SOURCE_FAMILY", "", "")
        Dim number = ReadReceiptCopyNumber(connection, transaction, sourceNumberTable, sourceDocument, copyType)
        Dim receipt = ReadReceiptCopySource(connection, transaction, sourceSheet, sourceDocument, copyType)
        Dim stock = ReadInvoiceCopyStock(connection, transaction, sourceSheet, sourceDocument, copyType)
        Dim memo = ReadInvoiceCopyMemo(connection, transaction, sourceSheet, sourceDocument, sourceQaid, copyType)
        Dim sourceHeader = SilaQaidDocumentCommandService.ReadManualHeader(connection, transaction, sourceQaid)
        ' Number, document and header must each have exactly one row. Stock and memo row counts
        ' are not checked here.
        If number.Rows.Count <> 1 OrElse receipt.Rows.Count <> 1 OrElse sourceHeader.Rows.Count <> 1 Then Return SilaQaidBatchCommitResult.Failure(-1, "COPY_SOURCE", "", "")
        Dim rec = receipt.Rows(0)
        Dim hdr = sourceHeader.Rows(0)
        ' The header's journal type, sheet and document must match the source. The document must
        ' belong to sourceQaid and have a nonnegative SaveUser. Neither the document nor the
        ' header may be deleted, and viewAuthorize must approve.
        If Convert.ToInt64(hdr("__SilaJournalType")) <> copyType OrElse Convert.ToInt64(hdr("DocumentType")) <> sourceSheet OrElse Convert.ToInt64(hdr("DocumentID")) <> sourceDocument OrElse Convert.ToInt64(rec("QaidID")) <> sourceQaid OrElse rec.IsNull("SaveUser") OrElse Convert.ToInt64(rec("SaveUser")) < 0 OrElse Convert.ToInt32(rec("Del")) <> 0 OrElse Convert.ToInt32(hdr("Del")) <> 0 OrElse Not viewAuthorize(receipt, sourceHeader) Then Return SilaQaidBatchCommitResult.Failure(-1, "COPY_SOURCE_DENIED", "", "")
        If InvoiceJournalCopyType(copyType) Then
            ' For invoice copies the document's DocumentWait must be non-null and equal to the
            ' header's, otherwise the result is COPY_SOURCE_STATE.
            If rec.IsNull("DocumentWait") OrElse Convert.ToInt32(rec("DocumentWait")) <> Convert.ToInt32(hdr("DocumentWait")) Then Return SilaQaidBatchCommitResult.Failure(-1, "COPY_SOURCE_STATE", "", "")
        End If
        Dim lineTable = ReadBatchRows(connection, transaction, sourceQaid, 0)
        Dim columns = NativeCopyColumns(connection, transaction)
        Dim drafts As New List(Of VelratoQaidLineDraft)
        Dim nativeRows As New List(Of Dictionary(Of String, Object))
        For Each row As DataRow In lineTable.Rows
            Dim draft = SilaQaidLineSqlWriter.FromLoadedRow(row)
            ' Each loaded line must have a positive IDNumber, point back to the same qaid, sheet
            ' and document, and have a Del of exactly 0 or 1.
            If draft.IDNumber <= 0 OrElse draft.QaidID <> sourceQaid OrElse draft.DocumentType <> sourceSheet OrElse draft.DocumentID <> sourceDocument OrElse (draft.Del <> 0 AndAlso draft.Del <> 1) Then Return SilaQaidBatchCommitResult.Failure(-1, "COPY_SOURCE_LINE", "", "")
            ' Deleted lines are skipped before the wait check, so their DocumentWait is never
            ' compared and they are not copied.
            If draft.Del = 1 Then Continue For
            If draft.DocumentWait <> Convert.ToInt32(hdr("DocumentWait")) Then Return SilaQaidBatchCommitResult.Failure(-1, "COPY_SOURCE_LINE", "", "")
            ' Identity fields are zeroed instead of carried over, and the line is retargeted to
            ' the request's sheet as waiting and live. For example, a line with IDNumber 57 and
            ' QaidID 12 becomes IDNumber 0 and QaidID 0.
            draft.IDNumber = 0 : draft.QaidID = 0 : draft.QaidMalyID = 0 : draft.DocumentID = 0 : draft.DocumentType = request.DocumentType : draft.DocumentWait = 1 : draft.Del = 0
            ' Authorization sees the rewritten draft, so it judges the target sheet, not the
            ' source sheet.
            If Not lineAuthorize(draft) Then Return SilaQaidBatchCommitResult.Failure(-1, "COPY_ACCOUNT_DENIED", "", "")
            drafts.Add(draft)
            ' Keys are case-insensitive, and byte arrays are cloned so the stored value does not
            ' share the DataRow's array. nativeRows stays index-aligned with drafts.
            Dim out As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
            For Each columnName In columns
                Dim value = row(columnName) : out.Add(columnName, If(TypeOf value Is Byte(), DirectCast(value, Byte()).Clone(), value))
            Next
            nativeRows.Add(out)
        Next
        ' A source that has only deleted lines, or no lines at all, gives COPY_EMPTY.
        If drafts.Count = 0 Then Return SilaQaidBatchCommitResult.Failure(-1, "COPY_EMPTY", "", "")
        Dim saved = ExecuteCommitBatchCore(request, drafts, connection, transaction, createAuthorize, storedAuthorize, True, nativeRows, 0, False, True, False)
        If Not saved.Succeeded Then Return saved
        ' These snapshots and delegates are exactly what VerifyReceiptCopyWithin reads back. A
        ' field left unset makes that verification return False.
        saved.ReceiptCopyBaseType = copyType
        saved.ReceiptCopyStock = stock
        saved.ReceiptCopyMemo = memo
        saved.ReceiptCopyQaid = sourceQaid : saved.ReceiptCopySheet = sourceSheet : saved.ReceiptCopyDocument = sourceDocument : saved.ReceiptCopyNumberTable = sourceNumberTable : saved.ReceiptCopyNumber = number : saved.ReceiptCopyReceipt = receipt : saved.ReceiptCopyHeader = sourceHeader : saved.ReceiptCopyRows = lineTable : saved.ReceiptCopyView = viewAuthorize : saved.ReceiptCopyLine = lineAuthorize
        saved.CopyCreateAuthorize = createAuthorize : saved.CopyStoredAuthorize = storedAuthorize : saved.CopySheet = request.DocumentType : saved.CopyActor = request.SaveUser : saved.CopyTargetBranch = request.BranchID
        ' Verified once here, and verified again by CopyReceiptJournal just before the commit.
        If Not VerifySavedBatchWithin(saved, connection, transaction) Then Return SilaQaidBatchCommitResult.Failure(-1, "COPY_SOURCE_CHANGED", "", "")
        Return saved
    End Function

    ''' <summary>
    ''' Returns False when a required snapshot or delegate is missing. Otherwise it rereads each
    ''' source under the same locks and requires it to be unchanged.
    ''' </summary>
    Private Shared Function VerifyReceiptCopyWithin(saved As SilaQaidBatchCommitResult, connection As SqlClient.SqlConnection, transaction As SqlClient.SqlTransaction) As Boolean
        If saved.ReceiptCopyQaid <= 0 OrElse saved.ReceiptCopyReceipt Is Nothing OrElse saved.ReceiptCopyHeader Is Nothing OrElse saved.ReceiptCopyRows Is Nothing OrElse saved.ReceiptCopyNumber Is Nothing OrElse saved.ReceiptCopyView Is Nothing OrElse saved.ReceiptCopyLine Is Nothing OrElse saved.CopyCreateAuthorize Is Nothing OrElse saved.CopyStoredAuthorize Is Nothing Then Return False
        ' A change to the sheet's number table name or copy type fails the verification.
        If ReadNativeNumberTable(connection, transaction, saved.ReceiptCopySheet) <> saved.ReceiptCopyNumberTable OrElse ReadAutomaticCopySheetType(connection, transaction, saved.ReceiptCopySheet) <> saved.ReceiptCopyBaseType Then Return False
        ' The memo is compared for every base type, and for types other than 24 both sides are
        ' Nothing.
        If Not SameInvoiceCopyMemo(saved.ReceiptCopyMemo, ReadInvoiceCopyMemo(connection, transaction, saved.ReceiptCopySheet, saved.ReceiptCopyDocument, saved.ReceiptCopyQaid, saved.ReceiptCopyBaseType)) Then Return False
        Dim number = ReadReceiptCopyNumber(connection, transaction, saved.ReceiptCopyNumberTable, saved.ReceiptCopyDocument, saved.ReceiptCopyBaseType)
        Dim receipt = ReadReceiptCopySource(connection, transaction, saved.ReceiptCopySheet, saved.ReceiptCopyDocument, saved.ReceiptCopyBaseType)
        ' Stock is compared only for invoice copy types.
        If InvoiceJournalCopyType(saved.ReceiptCopyBaseType) AndAlso Not SameNativeCopyTable(saved.ReceiptCopyStock, ReadInvoiceCopyStock(connection, transaction, saved.ReceiptCopySheet, saved.ReceiptCopyDocument, saved.ReceiptCopyBaseType)) Then Return False
        Dim header = SilaQaidDocumentCommandService.ReadManualHeader(connection, transaction, saved.ReceiptCopyQaid)
        ' Besides the table comparisons, this re-runs the view check on the fresh rows and
        ' confirms the target branch still exists. It also checks that create rights still hold
        ' and that the stored authority allows the new qaid.
        If Not SameNativeCopyTable(saved.ReceiptCopyNumber, number) OrElse Not SameNativeCopyTable(saved.ReceiptCopyReceipt, receipt) _
           OrElse Not CopySourceUnchanged(connection, transaction, saved.ReceiptCopyQaid, saved.ReceiptCopyHeader, saved.ReceiptCopyRows) _
           OrElse Not saved.ReceiptCopyView(receipt, header) _
           OrElse Not NewBranchExists(connection, transaction, saved.CopyTargetBranch) _
           OrElse CheckNewManual(connection, transaction, saved.CopySheet, saved.CopyActor, saved.CopyCreateAuthorize) <> "" _
           OrElse Not CreatedAuthorityAllows(connection, transaction, saved.QaidID, saved.CopySheet, saved.CopyStoredAuthorize) Then Return False
        ' Each saved line witness must still pass the line authorization.
        For Each row As DataRow In saved.RowsWitness.Rows
            If Not saved.ReceiptCopyLine(SilaQaidLineSqlWriter.FromLoadedRow(row)) Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' Reads with exclude 0, then commits at once, which releases the locks, so the caller receives
    ''' a snapshot and not a held lock.
    ''' </summary>
    Friend Function CaptureCashSettlementSources(cash As Long, income As Long,
                                                untilExclusive As DateTime?) As DataSet
        Using connection As New SqlClient.SqlConnection(_connectionString)
            connection.Open()
            Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                Dim result = ReadCashSettlementSources(connection, transaction, cash, income, untilExclusive, 0)
                transaction.Commit()
                Return result
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Adds the tables Settings, Program, Accounts, Ledger and Headers, in that order. Rows whose
    ''' qaid equals exclude are left out of Ledger and Headers.
    ''' </summary>
    Private Shared Function ReadCashSettlementSources(connection As SqlClient.SqlConnection, transaction As SqlClient.SqlTransaction,
                                                     cash As Long, income As Long, untilExclusive As DateTime?,
                                                     exclude As Long) As DataSet
        Dim result = New DataSet()
        Dim setting = ReadRevaluationTable(connection, transaction, "SELECT * FROM dbo.TblTreeStatic WITH(UPDLOCK,HOLDLOCK)")
        setting.TableName = "Settings"
        result.Tables.Add(setting)
        Dim program = ReadRevaluationTable(connection, transaction, "SELECT * FROM dbo.TblProgSetting WITH(UPDLOCK,HOLDLOCK) WHERE ISNULL(ProgGroupNo,0)=0")
        program.TableName = "Program"
        result.Tables.Add(program)
        ' Both uniqueness checks run after their tables are already added, and a failure throws
        ' away the whole DataSet.
        If setting.Rows.Count <> 1 Then Throw New InvalidOperationException("SETTLEMENT_ACCOUNT_CONFIGURATION_NOT_UNIQUE")
        If program.Rows.Count <> 1 Then Throw New InvalidOperationException("SETTLEMENT_PROGRAM_CONFIGURATION_NOT_UNIQUE")
        ' Reads at most four TblTree rows. The IN list returns one row per distinct id, so when
        ' cash equals income, Accounts has a single row for it.
        Using command As New SqlClient.SqlCommand("SELECT * FROM dbo.TblTree WITH(UPDLOCK,HOLDLOCK) WHERE TreeID IN (@cash,@income,@variance,@fee) ORDER BY TreeID", connection, transaction)
            command.Parameters.Add("@cash", SqlDbType.BigInt).Value = cash
            command.Parameters.Add("@income", SqlDbType.BigInt).Value = income
            ' This setting must be present, because Convert.ToInt64 throws on DBNull, while the
            ' fee id below falls back to 0.
            command.Parameters.Add("@variance", SqlDbType.BigInt).Value = Convert.ToInt64(setting.Rows(0)("TreeID_AjezFaied"))
            command.Parameters.Add("@fee", SqlDbType.BigInt).Value = If(setting.Rows(0).IsNull("TreeID_CardMasrof"), 0L, Convert.ToInt64(setting.Rows(0)("TreeID_CardMasrof")))
            Dim accounts As New DataTable("Accounts")
            Using reader = command.ExecuteReader() : accounts.Load(reader) : End Using
            result.Tables.Add(accounts)
        End Using
        ' Rebuilds the save moment as a datetime2: DocumentDate, plus SaveTime's whole seconds,
        ' plus its nanosecond part, with a null SaveTime taken as midnight. For example, SaveTime
        ' 13:05:07.25 adds 47107 seconds and 250000000 ns. A row is kept only when that moment is
        ' strictly before @until.
        Dim untilFilter = If(untilExclusive.HasValue, " AND DATEADD(NANOSECOND,DATEPART(NANOSECOND,ISNULL(n.SaveTime,CAST('00:00:00' AS time))),DATEADD(SECOND,DATEDIFF(SECOND,CAST('00:00:00' AS time),ISNULL(n.SaveTime,CAST('00:00:00' AS time))),CAST(n.DocumentDate AS datetime2(7))))<@until", "")
        ' Ledger lines are on the cash account, with line and header neither waiting nor deleted,
        ' and carry the header fields under the __Cash prefix. In SQL, "<>1" is also false for
        ' NULL, so rows with a null DocumentWait or Del are excluded.
        Using command As New SqlClient.SqlCommand("SELECT q.*,n.SaveUser AS __CashOwner,n.DocumentType AS __CashSheet,n.DocumentID AS __CashDocument,n.DocumentDate AS __CashDate,n.SaveTime AS __CashTime,n.DocumentWait AS __CashWait,n.Del AS __CashDel FROM dbo.TblQaid q WITH(UPDLOCK,HOLDLOCK) JOIN dbo.TblQaidNo n WITH(HOLDLOCK) ON n.QaidID=q.QaidID WHERE q.TreeID=@cash AND q.DocumentWait<>1 AND q.Del<>1 AND n.DocumentWait<>1 AND n.Del<>1 AND q.QaidID<>@exclude" & untilFilter & " ORDER BY q.IDNumber", connection, transaction)
            command.Parameters.Add("@cash", SqlDbType.BigInt).Value = cash
            command.Parameters.Add("@exclude", SqlDbType.BigInt).Value = exclude
            ' @until is added only when untilFilter actually references it.
            If untilExclusive.HasValue Then command.Parameters.Add("@until", SqlDbType.DateTime2).Value = untilExclusive.Value
            Dim ledger As New DataTable("Ledger") : Using reader = command.ExecuteReader() : ledger.Load(reader) : End Using : result.Tables.Add(ledger)
        End Using
        ' One header per qualifying TblQaidNo row that has at least one live cash line. EXISTS
        ' avoids one duplicate per line. The LEFT JOIN leaves __SilaJournalType null when no
        ' TblSheet row matches.
        Using command As New SqlClient.SqlCommand("SELECT n.*,s.DocumentType AS __SilaJournalType FROM dbo.TblQaidNo n WITH(UPDLOCK,HOLDLOCK) LEFT JOIN dbo.TblSheet s WITH(HOLDLOCK) ON s.SheetID=n.DocumentType WHERE n.DocumentWait<>1 AND n.Del<>1 AND n.QaidID<>@exclude" & untilFilter &
                                                   " AND EXISTS (SELECT 1 FROM dbo.TblQaid q WITH(UPDLOCK,HOLDLOCK) WHERE q.QaidID=n.QaidID AND q.TreeID=@cash AND q.DocumentWait<>1 AND q.Del<>1) ORDER BY n.QaidID", connection, transaction)
            command.Parameters.Add("@cash", SqlDbType.BigInt).Value = cash
            command.Parameters.Add("@exclude", SqlDbType.BigInt).Value = exclude
            If untilExclusive.HasValue Then command.Parameters.Add("@until", SqlDbType.DateTime2).Value = untilExclusive.Value
            Dim headers As New DataTable("Headers") : Using reader = command.ExecuteReader() : headers.Load(reader) : End Using : result.Tables.Add(headers)
        End Using
        Return result
    End Function

End Class
