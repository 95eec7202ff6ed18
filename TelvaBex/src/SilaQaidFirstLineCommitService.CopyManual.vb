' Copies the non-deleted lines of an existing manual entry into a new draft entry (DocumentWait=1)
' inside one serializable transaction, checking permissions and re-verifying the source and every
' saved line before commit. CopyManual captures the authority, runs preflight checks on an open
' connection, starts the transaction, calls CopyManualWithin and commits. CopyManualWithin turns
' the authority's checks into delegates for ExecuteCopyManualWithin. That method reads and checks
' the source, builds new line drafts with per-line raw column payloads, and hands them to
' ExecuteCommitBatchCore. SaveLinesWithin inserts and verifies new lines one at a time under
' several profile flags, and the remaining helpers classify sheet base types, explain account
' denials and read sheet or invoice stock rows.
Imports System.Data.SqlClient

Partial Friend NotInheritable Class SilaQaidFirstLineCommitService
    ' Manual-entry copy: creates a new draft (DocumentWait=1) by copying the lines of an existing entry.

    Private Shared Function SaveLinesWithin(
            connection As SqlConnection,
            transaction As SqlTransaction,
            lines As IList(Of VelratoQaidLineDraft),
            qaidID As Int64,
            documentID As Int64,
            documentType As Int64,
            context As VelratoQaidLineValidationContext,
            Optional copyStoredRows As Boolean = False,
            Optional copyPayloads As IList(Of Dictionary(Of String, Object)) = Nothing,
            Optional revaluationBaseCurrency As Int64 = 0,
            Optional openingProfile As Boolean = False,
            Optional receiptCopyProfile As Boolean = False,
            Optional calculatedCashProfile As Boolean = False,
            Optional cashHeaderNote As String = "") As SilaQaidBatchCommitResult
        ' Payloads are matched to lines by index (line i uses copyPayloads(i) for the insert and
        ' the after-check), so a stored-row copy with, say, 3 lines and 2 payloads fails here
        ' before anything is written.
        If copyStoredRows Then
            If copyPayloads Is Nothing OrElse copyPayloads.Count <> lines.Count Then
                Return SilaQaidBatchCommitResult.Failure(-1, "COPY_COLUMNS", "", "")
            End If
        End If
        ' A null context becomes a fresh default one, so normalization and every validator below
        ' always receive a context.
        Dim validationContext = If(context, New VelratoQaidLineValidationContext())
        ' The result starts as successful, and RowsWitness is seeded from ReadBatchRows with line
        ' id 0L. Each saved row is appended later, so the ma/da totals after the loop cover that
        ' initial read plus the new rows.
        Dim result As New SilaQaidBatchCommitResult With {
            .Succeeded = True,
            .QaidID = qaidID,
            .QaidMalyID = documentID,
            .LineCount = lines.Count,
            .RowsWitness = ReadBatchRows(connection, transaction, qaidID, 0L),
            .WitnessConnection = connection,
            .WitnessTransaction = transaction}
        For index As Integer = 0 To lines.Count - 1
            ' Only brand-new lines are accepted. A failure on a later index returns after earlier
            ' lines were already inserted in the same transaction, and CopyManual returns such
            ' failures before Commit, so the transaction is never committed.
            If lines(index) Is Nothing OrElse lines(index).IDNumber > 0 OrElse lines(index).QaidID > 0 Then
                Return SilaQaidBatchCommitResult.Failure(index, "INVALID_NEW_LINE", "", "")
            End If
            If lines(index).RequiresReconcile Then
                Return SilaQaidBatchCommitResult.Failure(index, "COMMIT_OUTCOME_UNKNOWN", "", "")
            End If
            ' The insert works on a fresh draft so the caller's list entry is not modified. Its
            ' identity fields are then forced onto the target entry as an undeleted draft.
            Dim line As New VelratoQaidLineDraft()
            line.CopyPersistedValues(lines(index))
            line.IDNumber = 0
            line.QaidID = qaidID
            line.QaidMalyID = documentID
            line.DocumentType = documentType
            line.DocumentID = documentID
            line.DocumentWait = 1
            line.Del = 0
            ' Normalization runs only for a plain save. Stored-row copies, revaluation and opening
            ' profiles skip it so their values reach the insert unchanged.
            If Not copyStoredRows AndAlso revaluationBaseCurrency = 0 AndAlso Not openingProfile Then
                VelratoQaidLineValidator.Normalize(line, validationContext)
            End If
            ' Any currency-based profile must coerce storage first. A false result stops the batch
            ' at this index.
            If revaluationBaseCurrency > 0 OrElse openingProfile OrElse calculatedCashProfile Then
                If Not CoerceCurrencyProfileStorage(connection, transaction, line) Then
                    Return SilaQaidBatchCommitResult.Failure(index, "CURRENCY_STORAGE_TYPE", "", "")
                End If
            End If
            Dim validationLine = line
            ' For calculated cash, or for receipt copies of stored rows, an empty note is filled
            ' with cashHeaderNote only on a clone used for validation. The row that is written
            ' keeps its empty note.
            If calculatedCashProfile OrElse (receiptCopyProfile AndAlso copyStoredRows) Then
                If line.Note = "" Then
                    validationLine = line.CloneForSqlWrite()
                    validationLine.Note = cashHeaderNote
                End If
            End If
            ' Validator choice: any of the opening, receipt or cash flags selects
            ' ValidateOpeningLine on validationLine; otherwise a positive revaluationBaseCurrency
            ' selects ValidateRevaluationLine; otherwise the general validator runs. For example,
            ' openingProfile=True with revaluationBaseCurrency=5 still takes the opening path.
            Dim validation As VelratoQaidLineValidationResult = If(
                openingProfile OrElse receiptCopyProfile OrElse calculatedCashProfile,
                ValidateOpeningLine(validationLine, validationContext),
                If(revaluationBaseCurrency > 0,
                   ValidateRevaluationLine(line, validationContext, revaluationBaseCurrency),
                   VelratoQaidLineValidator.Validate(line, validationContext)))
            ' A missing ErrorCode is reported as LINE_INVALID, keeping the validator's message and
            ' focus field.
            If validation.State <> SilaQaidLineValidationState.Valid Then
                Return SilaQaidBatchCommitResult.Failure(
                    index, If(validation.ErrorCode, "LINE_INVALID"), validation.ErrorMessage, validation.FocusField)
            End If
            ' The pending party is resolved before references are checked, and an empty string
            ' means success. A failure points the UI at TreeName.
            Dim partyFailure = SilaQaidLineSqlWriter.ResolvePendingParty(connection, transaction, line)
            If partyFailure <> "" Then
                Return SilaQaidBatchCommitResult.Failure(index, "PARTY_LINK", partyFailure, "TreeName")
            End If
            Dim focusField As String = ""
            Dim referenceFailure = SilaQaidLineSqlWriter.ValidateReferences(connection, transaction, line, focusField)
            If referenceFailure <> "" Then
                Return SilaQaidBatchCommitResult.Failure(index, "REFERENCE", referenceFailure, focusField)
            End If
            ' The branch witness is taken before the insert, fed to InheritInsertBranch, and
            ' checked again after the insert. A branch change in between fails the line with
            ' BRANCH_CHANGED_DURING_SAVE.
            Dim branchWitness = SilaQaidLineSqlWriter.CaptureBranchWitness(connection, transaction, line)
            Dim savedID As Int64
            Using command As SqlCommand = SilaQaidLineSqlWriter.CreateSaveCommand(connection, transaction, line)
                SilaQaidLineSqlWriter.InheritInsertBranch(command, branchWitness)
                If copyStoredRows Then
                    ' For stored-row copies, the insert is extended with this line's captured
                    ' source column values.
                    ExtendNativeCopyInsert(command, copyPayloads(index))
                End If
                ' A non-positive identity throws instead of returning a failure. In CopyManual
                ' that reaches the catch before newEntryAllowed is set, so it is reported as
                ' COPY_FAILED.
                savedID = SilaQaidDocumentCommandService.ReadOneIdentity(command, "IDNumber")
                If savedID <= 0 Then
                    Throw New InvalidOperationException("The database did not return the journal-line identity.")
                End If
            End Using
            If line.GarmetraAmalID > 0 Then
                ' When stored rows are copied, only the first line of a calculated cash profile
                ' updates the TblGarmetraAmal row, and only a row with DocumentType 7777 is changed.
                If Not copyStoredRows OrElse (calculatedCashProfile AndAlso index = 0) Then
                    ' The WHERE clause limits the change to a matching id with DocumentType 7777.
                    ' If no row matches, zero rows are affected and no error is raised.
                    Using command As New SqlCommand(
                        "UPDATE TblGarmetraAmal SET GarmetraAmalState=1 WHERE GarmetraAmalID=@GarmetraAmalID AND DocumentType=7777",
                        connection, transaction)
                        command.Parameters.Add("@GarmetraAmalID", SqlDbType.BigInt).Value = line.GarmetraAmalID
                        command.ExecuteNonQuery()
                    End Using
                End If
            End If
            ' The expected row is the written line plus its new identity. It is compared against a
            ' fresh read of the database row, so any value the database altered fails with
            ' LINE_VERIFY.
            Dim expected As New VelratoQaidLineDraft()
            expected.CopyPersistedValues(line)
            expected.IDNumber = savedID
            Dim persisted = SilaQaidLineSqlWriter.ReadPersistedLine(connection, transaction, qaidID, savedID)
            If persisted Is Nothing OrElse Not SilaQaidLineSqlWriter.PersistedMatches(expected, persisted) Then
                Return SilaQaidBatchCommitResult.Failure(index, "LINE_VERIFY", "The saved journal line could not be verified.", "")
            End If
            If Not SilaQaidLineSqlWriter.VerifyBranchWitness(connection, transaction, line, savedID, branchWitness) Then
                Return SilaQaidBatchCommitResult.Failure(index, "BRANCH_CHANGED_DURING_SAVE", "", "")
            End If
            ' The single saved line is read back by its id, and anything other than exactly one
            ' row counts as a verification failure.
            Dim savedRows = ReadBatchRows(connection, transaction, qaidID, savedID)
            If savedRows.Rows.Count <> 1 Then
                Return SilaQaidBatchCommitResult.Failure(index, "LINE_VERIFY", "", "")
            End If
            ' Every stored column that was copied must come back equal to its payload value.
            ' Otherwise the batch fails with COPY_COLUMNS_CHANGED.
            If copyStoredRows AndAlso Not CopyPayloadMatches(copyPayloads(index), savedRows.Rows(0)) Then
                Return SilaQaidBatchCommitResult.Failure(index, "COPY_COLUMNS_CHANGED", "", "")
            End If
            ' RowsWitness grows by one row per line, while BranchLineWitness and
            ' HeaderBranchWitness are replaced on each pass. After the loop they hold the last
            ' line's values, and the branch witness is copied into a new dictionary.
            result.RowsWitness.ImportRow(savedRows.Rows(0))
            result.BranchLineWitness = persisted.CloneForSqlWrite()
            result.HeaderBranchWitness = New Dictionary(Of String, Long)(branchWitness)
        Next
        ' For revaluation and calculated cash, the ma and da totals across RowsWitness must be
        ' equal. For example, rows (ma 100, da 0) and (ma 0, da 100) give 100 = 100 and pass. A
        ' cash profile whose totals are both zero is rejected as well.
        If revaluationBaseCurrency > 0 OrElse calculatedCashProfile Then
            Dim maTotal As Decimal = 0D
            Dim daTotal As Decimal = 0D
            For Each row As DataRow In result.RowsWitness.Rows
                maTotal += Convert.ToDecimal(row("ma"))
                daTotal += Convert.ToDecimal(row("da"))
            Next
            If maTotal <> daTotal Then
                Return SilaQaidBatchCommitResult.Failure(-1, "CURRENCY_STORAGE_BALANCE", "", "")
            End If
            If calculatedCashProfile AndAlso maTotal = 0D AndAlso daTotal = 0D Then
                Return SilaQaidBatchCommitResult.Failure(-1, "CASH_SETTLEMENT_ZERO_STORAGE", "", "")
            End If
        End If
        ' The header is read after all inserts and detached with Copy(), so the result keeps a
        ' snapshot of the entry as it stands inside this transaction.
        result.HeaderWitness = SilaQaidDocumentCommandService.ReadManualHeader(connection, transaction, qaidID).Copy()
        Return result
    End Function

    ''' <summary>
    ''' Public entry point: it owns the connection and the serializable transaction, and the copy
    ''' becomes permanent only at Commit. Every failure path returns or throws before that point.
    ''' </summary>
    Public Function CopyManual(
            sourceQaid As Int64,
            sourceSheet As Int64,
            sourceDocument As Int64,
            request As SilaQaidFirstLineCommitRequest) As SilaQaidBatchCommitResult
        ' A pre-reserved document id or a line flagged for reconcile is refused, as are
        ' non-positive source identifiers.
        If request Is Nothing OrElse request.Line Is Nothing _
            OrElse sourceQaid <= 0 OrElse sourceSheet <= 0 OrElse sourceDocument <= 0 _
            OrElse request.ReservedDocumentID <> 0 OrElse request.Line.RequiresReconcile Then
            Return SilaQaidBatchCommitResult.Failure(-1, "COPY_CONTEXT", "", "")
        End If

        ' Capture and verify the authority object before opening any database connection.
        Dim authority = SilaQaidDocumentCommandService.CurrentAuthority.TryCapture()
        ' The request's SaveUser must be the captured authority's actor, so one user cannot save a
        ' copy under another user's name.
        If authority Is Nothing OrElse request.SaveUser <> authority.Actor Then
            Return SilaQaidBatchCommitResult.Failure(-1, "AUTHORITY_NOT_AVAILABLE", "", "")
        End If

        ' Together the two flags classify an exception. After Commit the saved result is still
        ' returned. Between setting newEntryAllowed and Commit finishing, the outcome is reported
        ' as unknown because the commit may or may not have happened. Earlier failures become
        ' COPY_FAILED.
        Dim newEntryAllowed As Boolean = False, transactionCommitted As Boolean = False
        Dim saved As SilaQaidBatchCommitResult = Nothing
        Try
            Using connection As New SqlConnection(_connectionString)
                connection.Open()
                ' The preflight runs on the open connection with no transaction and uses the
                ' authority's AllowsNewManual as a delegate. A non-empty string is the failure
                ' code.
                Dim preflight = CheckNewManual(
                    connection, Nothing, request.DocumentType, request.SaveUser,
                    AddressOf authority.AllowsNewManual)
                If preflight <> "" Then Return SilaQaidBatchCommitResult.Failure(-1, preflight, "", "")
                Dim allocatorFailure = EnsureNumberAllocator(connection)
                If allocatorFailure <> "" Then Return SilaQaidBatchCommitResult.Failure(-1, allocatorFailure, "", "")

                ' Serializable isolation is required, because ExecuteCopyManualWithin rejects any
                ' other level. Returning inside this block without Commit disposes the
                ' transaction, which rolls it back.
                Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                    saved = CopyManualWithin(sourceQaid, sourceSheet, sourceDocument, request, connection, transaction)
                    If Not saved.Succeeded Then Return saved
                    ' The saved batch is verified again right before Commit, after the check
                    ' already made inside ExecuteCopyManualWithin.
                    If Not VerifySavedBatchWithin(saved, connection, transaction) Then
                        Return SilaQaidBatchCommitResult.Failure(-1, "COPY_CHANGED_BEFORE_COMMIT", "", "")
                    End If
                    newEntryAllowed = True
                    transaction.Commit() ' the single irreversible copy moment
                    transactionCommitted = True
                End Using
            End Using
            Return saved
        Catch ex As Exception
            If transactionCommitted AndAlso saved IsNot Nothing Then Return saved
            Return SilaQaidBatchCommitResult.Failure(
                -1, If(newEntryAllowed, "COMMIT_OUTCOME_UNKNOWN", "COPY_FAILED"), ex.Message, "")
        End Try
    End Function

    ''' <summary>
    ''' Entry point for callers that already hold a connection and transaction. It captures the
    ''' authority again and passes its checks as delegates. The line check lambda closes over the
    ''' request's DocumentType and SaveUser.
    ''' </summary>
    Friend Shared Function CopyManualWithin(
            sourceQaid As Int64,
            sourceSheet As Int64,
            sourceDocument As Int64,
            request As SilaQaidFirstLineCommitRequest,
            connection As SqlConnection,
            transaction As SqlTransaction) As SilaQaidBatchCommitResult
        Dim authority = SilaQaidDocumentCommandService.CurrentAuthority.TryCapture()
        If authority Is Nothing OrElse request Is Nothing OrElse request.SaveUser <> authority.Actor Then
            Return SilaQaidBatchCommitResult.Failure(-1, "AUTHORITY_NOT_AVAILABLE", "", "")
        End If
        Return ExecuteCopyManualWithin(sourceQaid, sourceSheet, sourceDocument, request, connection, transaction,
            AddressOf authority.Allows, AddressOf authority.AllowsNewManual,
            AddressOf authority.AllowsNewStoredManual,
            Function(c, t, line) authority.AllowsCopyLine(c, t, request.DocumentType, request.SaveUser, line))
    End Function

    ''' <summary>
    ''' The core copy steps, written against delegates for source viewing, creation, stored-entry
    ''' creation and per-line account checks.
    ''' </summary>
    Private Shared Function ExecuteCopyManualWithin(
            sourceQaid As Int64, sourceSheet As Int64, sourceDocument As Int64,
            request As SilaQaidFirstLineCommitRequest,
            connection As SqlConnection, transaction As SqlTransaction,
            sourceAuthorize As Func(Of SqlConnection, SqlTransaction, VelratoJournalCommandRecordContext, String, Boolean),
            createAuthorize As Func(Of SqlConnection, SqlTransaction, Int64, Int64, Boolean),
            storedAuthorize As Func(Of SqlConnection, SqlTransaction, VelratoJournalCommandRecordContext, String, Boolean),
            lineAuthorize As Func(Of SqlConnection, SqlTransaction, VelratoQaidLineDraft, Boolean)
        ) As SilaQaidBatchCommitResult
        ' The transaction must belong to the given connection and be Serializable, and all four
        ' delegates must be present. Otherwise nothing is read.
        If request Is Nothing OrElse request.Line Is Nothing _
            OrElse sourceQaid <= 0 OrElse sourceSheet <= 0 OrElse sourceDocument <= 0 _
            OrElse sourceAuthorize Is Nothing OrElse createAuthorize Is Nothing OrElse storedAuthorize Is Nothing OrElse lineAuthorize Is Nothing _
            OrElse transaction Is Nothing OrElse transaction.Connection IsNot connection _
            OrElse transaction.IsolationLevel <> IsolationLevel.Serializable _
            OrElse request.ReservedDocumentID <> 0 OrElse request.Line.RequiresReconcile Then
            Return SilaQaidBatchCommitResult.Failure(-1, "COPY_CONTEXT", "", "")
        End If
        ' From here on, reads use operationRequest rather than request.
        Dim operationRequest = SnapshotRequest(request)
        Dim sourceNumberTable = ReadNativeNumberTable(connection, transaction, sourceSheet)
        Dim targetNumberTable = ResolveTrustedNumberTable(
            connection, transaction, operationRequest.DocumentType, operationRequest.NumberTableName)
        ' The number sequences of both the source and the target tables are locked before the
        ' source is read. An empty table name on either side counts as a lock failure.
        If sourceNumberTable = "" OrElse targetNumberTable = "" OrElse
           Not LockCopyNativeSequences(
               connection, transaction, sourceSheet, sourceNumberTable,
               operationRequest.DocumentType, targetNumberTable) Then
            Return SilaQaidBatchCommitResult.Failure(-1, "COPY_SEQUENCE_LOCK", "", "")
        End If
        ' Read the source entry and check that the caller may view it.
        Dim sourceRecord = SilaQaidDocumentCommandService.ReadManual(
            connection, transaction, sourceQaid, sourceSheet)
        ' The source must exist under the given entry and sheet, carry the expected document id
        ' and not be deleted.
        If sourceRecord Is Nothing OrElse sourceRecord.DocumentID <> sourceDocument _
           OrElse sourceRecord.DeletedState <> 0 Then
            Return SilaQaidBatchCommitResult.Failure(-1, "COPY_SOURCE", "", "")
        End If
        If Not sourceAuthorize(connection, transaction, sourceRecord, "View") Then
            Return SilaQaidBatchCommitResult.Failure(-1, "COPY_SOURCE_DENIED", "", "")
        End If
        ' The source document must have exactly one number row. It is kept on the result for later
        ' rechecks.
        Dim sourceNumber = ReadNativeNumberRow(connection, transaction, sourceNumberTable, sourceDocument)
        If sourceNumber.Rows.Count <> 1 Then Return SilaQaidBatchCommitResult.Failure(-1, "COPY_SOURCE_NUMBER", "", "")
        Dim sourceHeader = SilaQaidDocumentCommandService.ReadManualHeader(connection, transaction, sourceQaid)
        Dim sourceRows = ReadBatchRows(connection, transaction, sourceQaid, 0L)
        Dim targetLines As New List(Of VelratoQaidLineDraft)()
        Dim nativeColumns = NativeCopyColumns(connection, transaction)
        Dim copyPayloads As New List(Of Dictionary(Of String, Object))()
        ' Each source row must belong to the source entry, sheet and document, have a positive id,
        ' and have Del of 0 or 1. Deleted lines are checked and then skipped.
        For Each sourceRow As DataRow In sourceRows.Rows
            Dim line = SilaQaidLineSqlWriter.FromLoadedRow(sourceRow)
            If line.QaidID <> sourceQaid OrElse line.DocumentType <> sourceSheet _
                OrElse line.DocumentID <> sourceDocument OrElse line.IDNumber <= 0 _
                OrElse (line.Del <> 0 AndAlso line.Del <> 1) Then
                Return SilaQaidBatchCommitResult.Failure(-1, "COPY_SOURCE_LINE", "", "")
            End If
            If line.Del = 1 Then Continue For
            ' The stored draft wait value must match the source entry.
            If line.DocumentWait <> sourceRecord.DocumentWait Then
                Return SilaQaidBatchCommitResult.Failure(-1, "COPY_SOURCE_LINE", "", "")
            End If
            ' A denied account stops the copy. The message from DescribeCopyDeniedAccount tells
            ' the user why that account was refused.
            If Not lineAuthorize(connection, transaction, line) Then
                Return SilaQaidBatchCommitResult.Failure(-1, "COPY_ACCOUNT_DENIED", DescribeCopyDeniedAccount(connection, transaction, line.TreeID), "")
            End If
            ' Identity fields are cleared to zero, which satisfies the rule in SaveLinesWithin
            ' that new lines carry no IDNumber or QaidID. The sheet is set to the target document
            ' type.
            line.IDNumber = 0
            line.QaidID = 0
            line.QaidMalyID = 0
            line.DocumentID = 0
            line.DocumentType = operationRequest.DocumentType
            line.DocumentWait = 1
            line.Del = 0
            targetLines.Add(line)
            ' The payload dictionary is case-insensitive. Every native copy column must exist in
            ' the source rows, and byte arrays are cloned so the payload does not share arrays
            ' with the source table.
            Dim columnValues As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
            For Each columnName In nativeColumns
                If Not sourceRows.Columns.Contains(columnName) Then
                    Return SilaQaidBatchCommitResult.Failure(-1, "COPY_COLUMNS", "", "")
                End If
                Dim value = sourceRow(columnName)
                columnValues.Add(columnName, If(TypeOf value Is Byte(), CType(value, Byte()).Clone(), value))
            Next
            copyPayloads.Add(columnValues)
        Next
        ' A source whose lines are all deleted yields COPY_EMPTY.
        If targetLines.Count = 0 Then Return SilaQaidBatchCommitResult.Failure(-1, "COPY_EMPTY", "", "")
        ' Before anything is written, the source header and rows must still match the snapshot and
        ' the source must still be viewable.
        If Not CopySourceUnchanged(connection, transaction, sourceQaid, sourceHeader, sourceRows) _
           OrElse Not sourceAuthorize(connection, transaction, sourceRecord, "View") Then
            Return SilaQaidBatchCommitResult.Failure(-1, "COPY_SOURCE_CHANGED", "", "")
        End If
        ' The batch is committed as a stored-row copy with the captured payloads: zero revaluation
        ' currency and the three profile flags off.
        Dim result = ExecuteCommitBatchCore(operationRequest, targetLines, connection, transaction,
            createAuthorize, storedAuthorize, True, copyPayloads, 0L, False, False, False)
        If Not result.Succeeded Then Return result
        ' After the write, the source is read again and must keep the same identity, stay
        ' undeleted, still match its header and row snapshot, and remain viewable.
        Dim targetRecord = SilaQaidDocumentCommandService.ReadManual(
            connection, transaction, sourceQaid, sourceSheet)
        If targetRecord Is Nothing OrElse Not sourceRecord.SameIdentity(targetRecord) _
           OrElse targetRecord.DeletedState <> 0 OrElse
           Not CopySourceUnchanged(connection, transaction, sourceQaid, sourceHeader, sourceRows) Then
            Return SilaQaidBatchCommitResult.Failure(-1, "COPY_SOURCE_CHANGED", "", "")
        End If
        If Not sourceAuthorize(connection, transaction, targetRecord, "View") Then
            Return SilaQaidBatchCommitResult.Failure(-1, "COPY_SOURCE_DENIED", "", "")
        End If
        ' The source snapshot, the delegates and the target context are stored on the result so
        ' that VerifySavedBatchWithin, here and again in CopyManual, can repeat the checks.
        result.CopySourceRecord = sourceRecord
        result.CopySourceHeader = sourceHeader
        result.CopySourceRows = sourceRows
        result.CopySourceAuthorize = sourceAuthorize
        result.CopySourceNumberTable = sourceNumberTable
        result.CopySourceNumberRow = sourceNumber
        result.CopyLineAuthorize = lineAuthorize
        result.CopyCreateAuthorize = createAuthorize
        result.CopyStoredAuthorize = storedAuthorize
        result.CopyActor = operationRequest.SaveUser
        result.CopySheet = operationRequest.DocumentType
        result.CopyTargetBranch = operationRequest.BranchID
        If Not VerifySavedBatchWithin(result, connection, transaction) Then
            Return SilaQaidBatchCommitResult.Failure(-1, "COPY_SOURCE_CHANGED", "", "")
        End If
        Return result
    End Function

    ''' <summary>
    ''' The message is chosen in order: the account is missing, then hidden, then a parent or
    ''' top-level account (has children, or TreeLevel ≤ 1), otherwise simply not available. Any
    ''' exception returns a generic message. The label "TreeNum - TreeName" is trimmed of spaces and
    ''' dashes, so TreeNum 1203 with an empty name gives "1203".
    ''' </summary>
    Friend Shared Function DescribeCopyDeniedAccount(connection As SqlConnection, transaction As SqlTransaction, treeID As Int64) As String
        Try
            Using command As New SqlCommand(
                "SELECT TOP(1) ISNULL(CONVERT(nvarchar(60),a.TreeNum),N'') AS TreeNum,ISNULL(a.TreeName,N'') AS TreeName," &
                "ISNULL(a.HideTree,0) AS HideTree,ISNULL(a.TreeLevel,0) AS TreeLevel," &
                "CASE WHEN EXISTS(SELECT 1 FROM dbo.TblTree c WHERE c.TreeParentID=a.TreeID) THEN 1 ELSE 0 END AS HasChildren " &
                "FROM dbo.TblTree a WHERE a.TreeID=@tree", connection, transaction)
                command.Parameters.Add("@tree", SqlDbType.BigInt).Value = treeID
                Using reader = command.ExecuteReader()
                    If Not reader.Read() Then Return "حساب أحد الأسطر لم يعد موجودًا في شجرة الحسابات."
                    Dim number = (Convert.ToString(reader("TreeNum")).Trim() + " - " + Convert.ToString(reader("TreeName")).Trim()).Trim(" "c, "-"c)
                    If Convert.ToInt32(reader("HideTree")) <> 0 Then
                        Return "الحساب «" + number + "» مخفي في شجرة الحسابات. أظهره من شجرة الحسابات ثم انسخ القيد مرة أخرى."
                    End If
                    If Convert.ToInt32(reader("HasChildren")) <> 0 OrElse Convert.ToInt32(reader("TreeLevel")) <= 1 Then
                        Return "الحساب «" + number + "» حساب رئيسي لا يُقيَّد عليه مباشرة. انسخ القيد بعد نقل سطره إلى حساب فرعي."
                    End If
                    Return "الحساب «" + number + "» غير متاح لك في القيود. اطلب من المدير إتاحته ثم انسخ القيد مرة أخرى."
                End Using
            End Using
        Catch
            Return "أحد حسابات القيد غير متاح للنسخ."
        End Try
    End Function

    ''' <summary>
    ''' Opens its own connection with no transaction. A missing sheet, or one with Del=1, throws
    ''' COPY_SOURCE_SHEET, and a null Del counts as not deleted.
    ''' </summary>
    Friend Shared Function ReceiptCopySheetType(connectionString As String, sheet As Int64) As Int64
        If sheet <= 0 Then Throw New InvalidOperationException("COPY_SOURCE_SHEET")
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Using command As New SqlCommand(
                "SELECT DocumentType FROM dbo.TblSheet WHERE SheetID=@sheet AND ISNULL(Del,0)<>1", connection)
                command.Parameters.Add("@sheet", SqlDbType.BigInt).Value = sheet
                Dim value = command.ExecuteScalar()
                If value Is Nothing OrElse value Is DBNull.Value Then Throw New InvalidOperationException("COPY_SOURCE_SHEET")
                Return Convert.ToInt64(value)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Fixed set of base types. AutomaticJournalCopyType below is the union of this set and the
    ''' invoice set.
    ''' </summary>
    Friend Shared Function ReceiptCopyType(baseType As Int64) As Boolean
        Return baseType = 8 OrElse baseType = 9 OrElse baseType = 12 OrElse baseType = 19 OrElse baseType = 20
    End Function

    Friend Shared Function InvoiceJournalCopyType(baseType As Int64) As Boolean
        Return baseType = 1 OrElse baseType = 2 OrElse baseType = 3 OrElse baseType = 4 OrElse
               baseType = 6 OrElse baseType = 7 OrElse baseType = 10 OrElse baseType = 14 OrElse
               baseType = 15 OrElse baseType = 16 OrElse baseType = 24
    End Function

    Friend Shared Function AutomaticJournalCopyType(baseType As Int64) As Boolean
        Return ReceiptCopyType(baseType) OrElse InvoiceJournalCopyType(baseType)
    End Function

    ''' <summary>
    ''' Same lookup as ReceiptCopySheetType, but it runs in the caller's transaction with HOLDLOCK,
    ''' so the sheet row stays locked until that transaction ends.
    ''' </summary>
    Private Shared Function ReadAutomaticCopySheetType(
            connection As SqlConnection, transaction As SqlTransaction, sheet As Int64) As Int64
        Using command As New SqlCommand(
            "SELECT DocumentType FROM dbo.TblSheet WITH(HOLDLOCK) WHERE SheetID=@sheet AND ISNULL(Del,0)<>1",
            connection, transaction)
            command.Parameters.Add("@sheet", SqlDbType.BigInt).Value = sheet
            Dim value = command.ExecuteScalar()
            If value Is Nothing OrElse value Is DBNull.Value Then Throw New InvalidOperationException("COPY_SOURCE_SHEET")
            Return Convert.ToInt64(value)
        End Using
    End Function

    ''' <summary>
    ''' Returns Nothing for base types outside the invoice set. Otherwise it returns the document's
    ''' stock rows ordered by IDNumber, locked with UPDLOCK and HOLDLOCK for the rest of the
    ''' transaction.
    ''' </summary>
    Private Shared Function ReadInvoiceCopyStock(
            connection As SqlConnection, transaction As SqlTransaction,
            sheet As Int64, document As Int64, baseType As Int64) As DataTable
        If Not InvoiceJournalCopyType(baseType) Then Return Nothing
        Using command As New SqlCommand(
            "SELECT * FROM dbo.TblFatoraHaraka WITH(UPDLOCK,HOLDLOCK) " &
            "WHERE DocumentType=@sheet AND FatoraID=@document ORDER BY IDNumber",
            connection, transaction)
            Using adapter As New SqlDataAdapter(command)
                command.Parameters.Add("@sheet", SqlDbType.BigInt).Value = sheet
                command.Parameters.Add("@document", SqlDbType.BigInt).Value = document
                Dim table As New DataTable()
                adapter.Fill(table)
                Return table
            End Using
        End Using
    End Function
End Class
