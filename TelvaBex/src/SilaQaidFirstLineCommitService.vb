' Creates new manual journals (a header plus lines) in SQL Server under the current user's
' captured authority, and appends lines to existing journals. Commit opens its own connection and
' serializable transaction. It obtains a document number, inserts the header and the first line,
' then re-reads and re-checks the header, line, number reservation, branch and permissions before
' committing. CommitBatch and AppendBatch run inside a connection and transaction supplied by the
' caller, and no code in them commits or rolls back that transaction. Every path returns an error
' code in a result object. After the commit call has started, any error becomes
' COMMIT_OUTCOME_UNKNOWN and marks the line for reconciliation.
Imports System.Data.SqlClient

Partial Friend NotInheritable Class SilaQaidFirstLineCommitService
    ''' <summary>
    ''' Set once in the constructor. Commit opens a new connection from it on every call, so no
    ''' connection is kept between commits.
    ''' </summary>
    Private ReadOnly _connectionString As String

    Public Sub New(connectionString As String)
        ' A blank or whitespace-only string fails here, at construction, instead of later on the
        ' first Commit when SqlConnection would reject it.
        If String.IsNullOrWhiteSpace(connectionString) Then
            Throw New ArgumentException("A database connection string is required.", NameOf(connectionString))
        End If

        _connectionString = connectionString
    End Sub

    ''' <summary>
    ''' Public entry point for saving a journal's first line. It gates on reconcile state and
    ''' authority, then runs the full transactional path with the captured authority's two checks
    ''' passed as delegates.
    ''' </summary>
    Public Function Commit(request As SilaQaidFirstLineCommitRequest) As SilaQaidFirstLineCommitResult
        ' A line already flagged by an earlier unknown outcome is refused before any database
        ' work. This stops a second save of a row that may already exist.
        If request IsNot Nothing AndAlso
           request.Line IsNot Nothing AndAlso
           request.Line.RequiresReconcile Then
            Return SilaQaidFirstLineCommitResult.Failure("COMMIT_OUTCOME_UNKNOWN")
        End If

        ' The authority is captured once, and its methods are bound as delegates. Every later
        ' permission check in this commit therefore consults the same captured authority.
        Dim authority = SilaQaidDocumentCommandService.CurrentAuthority.TryCapture()
        ' The captured actor must be the user recorded as SaveUser. For example, actor 5 with
        ' SaveUser 7 fails here, so nobody can save rows in another user's name.
        If authority Is Nothing OrElse request Is Nothing OrElse
           authority.Actor <> request.SaveUser Then
            Return SilaQaidFirstLineCommitResult.Failure("AUTHORITY_NOT_AVAILABLE")
        End If
        Dim result = ExecuteCommitWithStoredAuthority(
            _connectionString,
            request,
            AddressOf authority.AllowsNewManual,
            AddressOf authority.AllowsNewStoredManual)
        ' The flag goes on the caller's own line object, not on the snapshot used inside the
        ' commit. The next Commit call with this line therefore stops at the first check.
        If request IsNot Nothing AndAlso
           request.Line IsNot Nothing AndAlso
           result.ErrorCode = "COMMIT_OUTCOME_UNKNOWN" Then
            request.Line.RequiresReconcile = True
        End If
        Return result
    End Function

    ''' <summary>
    ''' Same as ExecuteCommitWithStoredAuthority, but with Nothing in place of the stored-record
    ''' authorization delegate.
    ''' </summary>
    Private Shared Function ExecuteCommit(
        source As String,
        request As SilaQaidFirstLineCommitRequest,
        authorize As Func(Of SqlConnection, SqlTransaction, Long, Long, Boolean)) _
        As SilaQaidFirstLineCommitResult
        Return ExecuteCommitWithStoredAuthority(
            source,
            request,
            authorize,
            Nothing)
    End Function

    ''' <summary>
    ''' Core single-line commit. Validation and the line draft are prepared before any connection
    ''' opens. The header and line are then inserted and checked again inside one serializable
    ''' transaction.
    ''' </summary>
    Private Shared Function ExecuteCommitWithStoredAuthority(
        source As String,
        request As SilaQaidFirstLineCommitRequest,
        authorize As Func(Of SqlConnection, SqlTransaction, Long, Long, Boolean),
        authorizeStored As Func(Of SqlConnection, SqlTransaction, VelratoJournalCommandRecordContext, String, Boolean)) _
        As SilaQaidFirstLineCommitResult
        ' A non-Nothing result from ValidateRequest is the failure to return. Nothing means the
        ' request passed and the code below can use request.Line without a null check.
        Dim validationResult = ValidateRequest(request)
        If validationResult IsNot Nothing Then
            Return validationResult
        End If

        ' Checked again here because ExecuteCommitWithStoredAuthority can be reached without going
        ' through Commit's own check.
        If request.Line.RequiresReconcile Then
            Return SilaQaidFirstLineCommitResult.Failure("COMMIT_OUTCOME_UNKNOWN")
        End If
        ' Everything below reads the snapshot, so changes the caller makes to its request object
        ' during the commit cannot affect what is written or checked.
        request = SnapshotRequest(request)

        ' Becomes True just before transaction.Commit. Both catch blocks use it to tell a failure
        ' before the commit (a specific SQL failure code) from one during or after it (outcome
        ' unknown).
        Dim rowWasCommitted = False
        ' The row is written from a fresh draft, not from the caller's line. Identity and document
        ' fields are cleared, and the real values are filled in only after the header exists.
        Dim lineToSave = New VelratoQaidLineDraft()
        lineToSave.CopyPersistedValues(request.Line)
        lineToSave.IDNumber = 0
        lineToSave.QaidID = 0
        lineToSave.QaidMalyID = 0
        lineToSave.DocumentID = 0
        lineToSave.DocumentType = request.DocumentType
        ' Both values are fixed here, before normalization and validation, so the validator always
        ' sees the same state for a new first line whatever the caller's draft held.
        lineToSave.DocumentWait = 1
        lineToSave.Del = 0

        Dim validationContext = request.ValidationContext
        ' When no context is supplied, a default one is used, so Normalize and Validate always get
        ' a non-Nothing context.
        If validationContext Is Nothing Then
            validationContext = New VelratoQaidLineValidationContext()
        End If

        VelratoQaidLineValidator.Normalize(lineToSave, validationContext)
        Dim validation = VelratoQaidLineValidator.Validate(lineToSave, validationContext)
        ' Any state other than Valid fails before a connection is opened. Missing validator
        ' details fall back to LINE_INVALID and a generic message.
        If validation.State <> SilaQaidLineValidationState.Valid Then
            Return SilaQaidFirstLineCommitResult.Failure(
                If(validation.ErrorCode, "LINE_INVALID"),
                If(validation.ErrorMessage, "The first journal line is incomplete."),
                validation.FocusField)
        End If

        Try
            Using connection As New SqlConnection(source)
                connection.Open()
                ' The first permission check runs with no transaction, so an unauthorized user is
                ' turned away before a transaction is started or a number is allocated.
                Dim authorizationFailure = CheckNewManual(
                    connection, Nothing,
                    request.DocumentType,
                    request.SaveUser, authorize)
                If authorizationFailure <> "" Then
                    Return SilaQaidFirstLineCommitResult.Failure(authorizationFailure)
                End If

                ' The allocator is prepared only when no number was reserved (ReservedDocumentID =
                ' 0). This step runs outside the transaction, and a non-empty string it returns is
                ' the failure code.
                Dim allocatorFailure = If(
                    request.ReservedDocumentID = 0L,
                    EnsureNumberAllocator(connection),
                    "")
                If allocatorFailure <> "" Then
                    Return SilaQaidFirstLineCommitResult.Failure(allocatorFailure)
                End If

                ' Serializable isolation keeps the rows read by the checks below locked until
                ' commit or rollback. What is verified inside therefore still holds when the
                ' transaction commits. Early Returns inside this block leave the rollback to
                ' disposal of the transaction.
                Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                    Try
                        ' Permission is checked again inside the transaction, so a change made
                        ' since the first check is seen under the transaction's locks.
                        authorizationFailure = CheckNewManual(
                            connection, transaction,
                            request.DocumentType,
                            request.SaveUser, authorize)
                        If authorizationFailure <> "" Then
                            Return SilaQaidFirstLineCommitResult.Failure(authorizationFailure)
                        End If

                        If Not NewBranchExists(connection, transaction, request.BranchID) Then
                            Return SilaQaidFirstLineCommitResult.Failure("INVALID_BRANCH")
                        End If

                        ' The number table name comes from the request, but only the name resolved
                        ' here is used later. An empty result means the name was not accepted for
                        ' this document type.
                        Dim numberTableName = ResolveTrustedNumberTable(connection, transaction, request.DocumentType, request.NumberTableName)
                        If numberTableName = "" Then
                            transaction.Rollback()
                            Return SilaQaidFirstLineCommitResult.Failure(
                                                            "NUMBER_TABLE",
                                                            "The journal number table is not valid.")
                        End If

                        Dim freshDocumentId As Long
                        ' A positive reservation must still match its number-table row before any
                        ' insert. The zeros say no header or line exists yet, and 1 is the
                        ' expected line count.
                        If request.ReservedDocumentID > 0 Then
                            If Not ReservedNumberMatches(
                                    connection, transaction, numberTableName,
                                    request, 0L, 0L, 1L) Then
                                Return SilaQaidFirstLineCommitResult.Failure("NUMBER_RESERVATION")
                            End If
                            freshDocumentId = request.ReservedDocumentID
                        Else
                            ' With no reservation, a new document ID is allocated inside the
                            ' transaction, so a rollback leaves the allocation undone too.
                            freshDocumentId = AllocateDocumentID(
                                connection, transaction,
                                numberTableName, request.DocumentType,
                                request.SaveUser)
                        End If
                        ' The final document number may be the requested one or one derived from
                        ' the document ID. Either way the value is kept and later compared by
                        ' CreatedHeaderMatches.
                        Dim freshDocumentNo = ResolveDocumentNo(
                            connection, transaction, request.DocumentType,
                            request.DocumentNo, freshDocumentId)
                        Dim newQaidId = InsertHeader(
                            connection, transaction, request,
                            freshDocumentId, freshDocumentNo)
                        ' A non-positive identity means the insert returned no usable ID. Throwing
                        ' lets the catch block roll back and map the error.
                        If newQaidId <= 0 Then
                            Throw New InvalidOperationException(
                                "The database did not return the journal identity.")
                        End If
                        ' The new header is read back and compared with the values just written
                        ' before any line is attached to it.
                        If Not CreatedHeaderMatches(
                                connection, transaction, newQaidId,
                                freshDocumentId, freshDocumentNo, request) Then
                            Return SilaQaidFirstLineCommitResult.Failure("HEADER_VERIFY")
                        End If
                        ' The stored-record check runs against the header as it now exists in the
                        ' database, in addition to the earlier check that used only the document
                        ' type and user.
                        If Not CreatedAuthorityAllows(
                                connection, transaction, newQaidId,
                                request.DocumentType, authorizeStored) Then
                            Return SilaQaidFirstLineCommitResult.Failure("PERMISSION_DENIED")
                        End If

                        ' The line is linked to the new header: QaidMalyID and DocumentID both
                        ' take the document ID, and QaidID takes the header identity.
                        lineToSave.QaidID = newQaidId
                        lineToSave.QaidMalyID = freshDocumentId
                        lineToSave.DocumentType = request.DocumentType
                        lineToSave.DocumentID = freshDocumentId
                        ' A non-empty string is a failure message. It is reported against the
                        ' TreeName field, and the transaction is rolled back explicitly.
                        Dim partyFailure = SilaQaidLineSqlWriter.ResolvePendingParty(
                            connection, transaction, lineToSave)
                        If partyFailure <> "" Then
                            transaction.Rollback()
                            Return SilaQaidFirstLineCommitResult.Failure(
                                                                    "PARTY_LINK",
                                                                    partyFailure, "TreeName")
                        End If

                        Dim referenceField As String = ""
                        ' ValidateReferences fills referenceField by reference with the failing
                        ' field's name, so the result can point the user at that field.
                        Dim referenceFailure = SilaQaidLineSqlWriter.ValidateReferences(
                            connection, transaction, lineToSave, referenceField)
                        If referenceFailure <> "" Then
                            transaction.Rollback()
                            Return SilaQaidFirstLineCommitResult.Failure(
                                                                    "REFERENCE",
                                                                    referenceFailure,
                                                                    referenceField)
                        End If
                        ' The branch state is captured before the insert. The same witness is
                        ' copied onto the insert command and later compared by VerifyBranchWitness
                        ' to detect a change during the save.
                        Dim branchWitness = SilaQaidLineSqlWriter.CaptureBranchWitness(
                            connection, transaction, lineToSave)

                        Dim newLineId As Long
                        Dim expectedLine As VelratoQaidLineDraft
                        Dim persistedLine As VelratoQaidLineDraft
                        Using command = SilaQaidLineSqlWriter.CreateSaveCommand(
                            connection, transaction, lineToSave)
                            SilaQaidLineSqlWriter.InheritInsertBranch(
                                command, branchWitness)
                            ' The save command is expected to return exactly one identity in the
                            ' IDNumber column. A value of 0 or less is treated as a failed insert.
                            newLineId = SilaQaidDocumentCommandService.ReadOneIdentity(
                                command, "IDNumber")
                            If newLineId <= 0 Then
                                Throw New InvalidOperationException(
                                    "The database did not return the first journal-line identity.")
                            End If
                        End Using

                        ' A zero or negative GarmetraAmalID skips this update. Only rows with
                        ' DocumentType 7777 are changed, and the number of rows affected is not
                        ' checked.
                        If lineToSave.GarmetraAmalID > 0 Then
                            Using command As New SqlCommand(
                                "UPDATE TblGarmetraAmal " &
                                "SET GarmetraAmalState=1 " &
                                "WHERE GarmetraAmalID=@GarmetraAmalID AND DocumentType=7777",
                                connection, transaction)
                                ' Declared as BigInt to match the Long ID, so SQL Server does not
                                ' have to infer the parameter type.
                                command.Parameters.Add(
                                    "@GarmetraAmalID", SqlDbType.BigInt).Value =
                                    lineToSave.GarmetraAmalID
                                command.ExecuteNonQuery()
                            End Using
                        End If
                        ' The expected row is the saved draft plus the new identity.
                        ' PersistedMatches compares it with what the database actually holds,
                        ' catching triggers, defaults or truncation that changed the row.
                        expectedLine = New VelratoQaidLineDraft()
                        expectedLine.CopyPersistedValues(lineToSave)
                        expectedLine.IDNumber = newLineId
                        persistedLine = SilaQaidLineSqlWriter.ReadPersistedLine(connection, transaction, newQaidId, newLineId)
                        If persistedLine Is Nothing OrElse
                           Not SilaQaidLineSqlWriter.PersistedMatches(expectedLine, persistedLine) Then
                            Throw New InvalidOperationException(
                                "The first journal line could not be verified.")
                        End If

                        ' Checks that the header, document ID, identity and number table still
                        ' agree after the line was written, before the final checks.
                        If Not HeaderMatches(connection, transaction, request.DocumentType, freshDocumentId, newQaidId, numberTableName) Then
                            Throw New InvalidOperationException(
                                "The journal header could not be verified.")
                        End If
                        ' Final pass: permission, header, reservation, branch witness, stored
                        ' authority and branch existence are all checked again after every write.
                        ' Any change in the database since the first checks fails the commit.
                        authorizationFailure = CheckNewManual(
                            connection, transaction,
                            request.DocumentType,
                            request.SaveUser, authorize)
                        If authorizationFailure <> "" Then
                            Return SilaQaidFirstLineCommitResult.Failure(authorizationFailure)
                        End If
                        If Not CreatedHeaderMatches(
                                connection, transaction, newQaidId,
                                freshDocumentId, freshDocumentNo, request) Then
                            Return SilaQaidFirstLineCommitResult.Failure("HEADER_VERIFY")
                        End If
                        ' After the insert, the reservation is checked against the new header and
                        ' line identities, still with one expected line.
                        If request.ReservedDocumentID > 0 AndAlso
                           Not ReservedNumberMatches(
                                connection, transaction, numberTableName,
                                request, newQaidId, newLineId, 1L) Then
                            Return SilaQaidFirstLineCommitResult.Failure("NUMBER_RESERVATION")
                        End If
                        If Not SilaQaidLineSqlWriter.VerifyBranchWitness(
                                connection, transaction, lineToSave,
                                newLineId, branchWitness) Then
                            Return SilaQaidFirstLineCommitResult.Failure("BRANCH_CHANGED_DURING_SAVE")
                        End If
                        If Not CreatedAuthorityAllows(
                                connection, transaction, newQaidId,
                                request.DocumentType, authorizeStored) Then
                            Return SilaQaidFirstLineCommitResult.Failure("PERMISSION_DENIED")
                        End If
                        If Not NewBranchExists(connection, transaction, request.BranchID) Then
                            Return SilaQaidFirstLineCommitResult.Failure("INVALID_BRANCH")
                        End If

                        ' Set before Commit, not after it. If Commit throws, the server may
                        ' already have committed, so the outcome must be reported as unknown, not
                        ' as a plain failure.
                        rowWasCommitted = True
                        transaction.Commit()
                        ' The re-read row lacks this value until it is set here. AcceptPersisted
                        ' then marks the returned line as matching the stored state.
                        persistedLine.QaidMalyID = freshDocumentId
                        persistedLine.AcceptPersisted()
                        Return SilaQaidFirstLineCommitResult.Success(
                            freshDocumentId,
                            newQaidId,
                            newLineId,
                            freshDocumentNo,
                            persistedLine)
                    Catch rowException As Exception
                        ' Rollback can itself throw, for example if the connection is broken or
                        ' the transaction has already completed. That error is swallowed so the
                        ' original exception decides the code.
                        Try
                            transaction.Rollback()
                        Catch
                        End Try
                        ' Before the commit the exception is mapped to a specific SQL failure
                        ' code. After it, for example when AcceptPersisted throws, the result is
                        ' COMMIT_OUTCOME_UNKNOWN.
                        Return SilaQaidFirstLineCommitResult.Failure(
                            If(rowWasCommitted,
                               "COMMIT_OUTCOME_UNKNOWN",
                               SilaQaidSqlFailureCode.FromException(rowException)))
                    End Try
                End Using
            End Using
        Catch ex As Exception
            ' Catches failures outside the transaction block: opening the connection, the first
            ' permission check, the allocator step, or BeginTransaction. The same commit-flag rule
            ' applies.
            Return SilaQaidFirstLineCommitResult.Failure(If(rowWasCommitted, "COMMIT_OUTCOME_UNKNOWN", SilaQaidSqlFailureCode.FromException(ex)))
        End Try
    End Function

    ''' <summary>
    ''' Lets callers prepare the number allocator on a connection they own, the same preparation
    ''' Commit runs when no number is reserved.
    ''' </summary>
    Friend Function EnsureAllocator(connection As SqlConnection) As String
        Return EnsureNumberAllocator(connection)
    End Function

    ''' <summary>
    ''' Batch entry point for a new journal inside the caller's connection and transaction. The
    ''' actor check is the same as Commit's, and the outcome is returned uncommitted.
    ''' </summary>
    Friend Shared Function CommitBatch(
        request As SilaQaidFirstLineCommitRequest,
        lines As IList(Of VelratoQaidLineDraft),
        connection As SqlConnection,
        transaction As SqlTransaction) As SilaQaidBatchCommitResult
        Dim authority = SilaQaidDocumentCommandService.CurrentAuthority.TryCapture()
        If authority Is Nothing OrElse request Is Nothing OrElse
           request.SaveUser <> authority.Actor Then
            ' The -1 index marks a failure of the whole batch, not of one line.
            Return SilaQaidBatchCommitResult.Failure(-1, "AUTHORITY_NOT_AVAILABLE")
        End If
        Return ExecuteCommitBatchWithStoredAuthority(
            request,
            lines,
            connection,
            transaction,
            AddressOf authority.AllowsNewManual,
            AddressOf authority.AllowsNewStoredManual)
    End Function

    Private Shared Function ExecuteCommitBatch(
        request As SilaQaidFirstLineCommitRequest,
        lines As IList(Of VelratoQaidLineDraft),
        connection As SqlConnection,
        transaction As SqlTransaction,
        authorize As Func(Of SqlConnection, SqlTransaction, Long, Long, Boolean)) _
        As SilaQaidBatchCommitResult
        Return ExecuteCommitBatchWithStoredAuthority(
            request, lines, connection, transaction,
            authorize, Nothing)
    End Function

    ''' <summary>
    ''' Plain batch path: stored rows are not copied and all profile flags keep their defaults.
    ''' </summary>
    Private Shared Function ExecuteCommitBatchWithStoredAuthority(
        request As SilaQaidFirstLineCommitRequest,
        lines As IList(Of VelratoQaidLineDraft),
        connection As SqlConnection,
        transaction As SqlTransaction,
        authorize As Func(Of SqlConnection, SqlTransaction, Long, Long, Boolean),
        authorizeStored As Func(Of SqlConnection, SqlTransaction, VelratoJournalCommandRecordContext, String, Boolean)) _
        As SilaQaidBatchCommitResult
        Return ExecuteCommitBatchCore(
            request, lines, connection, transaction,
            authorize, authorizeStored, False)
    End Function

    ''' <summary>
    ''' Shared batch path. The header is checked against the first line, a number is reserved or
    ''' allocated, the header is inserted, all lines are saved, and everything is checked again. The
    ''' transaction is left to the caller.
    ''' </summary>
    Private Shared Function ExecuteCommitBatchCore(
        request As SilaQaidFirstLineCommitRequest,
        lines As IList(Of VelratoQaidLineDraft),
        connection As SqlConnection,
        transaction As SqlTransaction,
        authorize As Func(Of SqlConnection, SqlTransaction, Long, Long, Boolean),
        authorizeStored As Func(Of SqlConnection, SqlTransaction, VelratoJournalCommandRecordContext, String, Boolean),
        copyStoredRows As Boolean,
        Optional copyPayloads As IList(Of Dictionary(Of String, Object)) = Nothing,
        Optional revaluationBaseCurrency As Long = 0L,
        Optional openingProfile As Boolean = False,
        Optional receiptCopyProfile As Boolean = False,
        Optional calculatedCashProfile As Boolean = False) As SilaQaidBatchCommitResult
        If lines Is Nothing OrElse lines.Count = 0 Then
            Return SilaQaidBatchCommitResult.Failure(-1, "LINE", "The journal has no lines.")
        End If
        ' This changes the caller's request object before the snapshot, so ValidateRequest checks
        ' the header together with the first line of the batch.
        If request IsNot Nothing Then request.Line = lines(0)
        Dim headerFailure = ValidateRequest(request)
        If headerFailure IsNot Nothing Then
            ' Index 0, not -1: the header was validated together with lines(0), so the failure is
            ' reported against the first line.
            Return SilaQaidBatchCommitResult.Failure(
                0, headerFailure.ErrorCode,
                headerFailure.ErrorMessage, headerFailure.FocusField)
        End If

        ' Reserved numbers are accepted in a batch only for the calculated-cash profile. Any other
        ' batch with a non-zero reservation fails before any write.
        If request IsNot Nothing AndAlso
           request.ReservedDocumentID <> 0L AndAlso
           Not calculatedCashProfile Then
            Return SilaQaidBatchCommitResult.Failure(
                -1, "NUMBER_RESERVATION_BATCH")
        End If

        request = SnapshotRequest(request)
        Dim authorizationFailure = CheckNewManual(
            connection, transaction,
            request.DocumentType,
            request.SaveUser, authorize)
        If authorizationFailure <> "" Then
            Return SilaQaidBatchCommitResult.Failure(-1, authorizationFailure)
        End If

        If Not NewBranchExists(connection, transaction, request.BranchID) Then
            Return SilaQaidBatchCommitResult.Failure(-1, "INVALID_BRANCH")
        End If

        Dim numberTableName = ResolveTrustedNumberTable(connection, transaction, request.DocumentType, request.NumberTableName)
        If numberTableName = "" Then
            Return SilaQaidBatchCommitResult.Failure(-1, "NUMBER_TABLE", "The journal number table is not valid.")
        End If

        Dim documentId As Long
        ' A positive reservation is used only with the calculated-cash profile, and only after it
        ' matches before the insert. Otherwise a new document ID is allocated.
        If calculatedCashProfile AndAlso
           request.ReservedDocumentID > 0 Then
            If Not ReservedNumberMatches(
                    connection, transaction, numberTableName,
                    request, 0L, 0L, 1L) Then
                Return SilaQaidBatchCommitResult.Failure(
                    -1, "NUMBER_RESERVATION")
            End If
            documentId = request.ReservedDocumentID
        Else
            documentId = AllocateDocumentID(
                connection, transaction, numberTableName, request.DocumentType,
                request.SaveUser)
        End If
        ' The number row is read back to confirm it belongs to this save. There must be exactly
        ' one row, its SaveUser must not be null, and it must equal the request's SaveUser. For
        ' example, a row with SaveUser 5 for request user 7 fails as NUMBER_VERIFY.
        Dim numberRow = ReadNativeNumberRow(
            connection, transaction, numberTableName, documentId)
        If numberRow.Rows.Count <> 1 OrElse
           numberRow.Rows(0).IsNull("SaveUser") OrElse
           Convert.ToInt64(numberRow.Rows(0)("SaveUser")) <> request.SaveUser Then
            Return SilaQaidBatchCommitResult.Failure(
                -1, "NUMBER_VERIFY")
        End If
        Dim documentNo = ResolveDocumentNo(
            connection, transaction, request.DocumentType, request.DocumentNo, documentId)
        Dim qaidID = InsertHeader(connection, transaction, request, documentId, documentNo)
        ' Unlike Commit, nothing here catches exceptions. An exception goes to the caller, which
        ' owns the transaction.
        If qaidID <= 0 Then Throw New InvalidOperationException("The database did not return the journal identity.")
        If Not CreatedHeaderMatches(connection, transaction, qaidID, documentId, documentNo, request) Then
            Return SilaQaidBatchCommitResult.Failure(-1, "HEADER_VERIFY")
        End If
        If Not CreatedAuthorityAllows(connection, transaction, qaidID, request.DocumentType, authorizeStored) Then
            Return SilaQaidBatchCommitResult.Failure(-1, "PERMISSION_DENIED")
        End If

        ' SaveLinesWithin writes every line under the new header and passes on the batch's copy
        ' and profile options. Its result becomes this method's result, or is returned unchanged
        ' on failure.
        Dim saved = SaveLinesWithin(
            connection, transaction, lines, qaidID, documentId,
            request.DocumentType, request.ValidationContext,
            copyStoredRows, copyPayloads, revaluationBaseCurrency,
            openingProfile, receiptCopyProfile,
            calculatedCashProfile, request.QaidNote)
        If Not saved.Succeeded Then Return saved
        ' The table name and the number row read before the insert are stored on the result along
        ' with the saved lines.
        saved.NumberTableName = numberTableName
        saved.NumberRowWitness = numberRow
        If Not HeaderMatches(connection, transaction, request.DocumentType, documentId, qaidID, numberTableName) Then
            Return SilaQaidBatchCommitResult.Failure(-1, "HEADER_VERIFY", "The journal header could not be verified.")
        End If
        ' As in Commit, permission, header, branch and stored authority are all checked again
        ' after the writes, and VerifySavedBatchWithin re-reads the saved lines.
        Dim authorizationFailureAfterWrite = CheckNewManual(
            connection, transaction,
            request.DocumentType,
            request.SaveUser, authorize)
        If authorizationFailureAfterWrite <> "" Then
            Return SilaQaidBatchCommitResult.Failure(-1, authorizationFailureAfterWrite)
        End If
        If Not CreatedHeaderMatches(connection, transaction, qaidID, documentId, documentNo, request) Then
            Return SilaQaidBatchCommitResult.Failure(-1, "HEADER_VERIFY")
        End If
        If Not NewBranchExists(connection, transaction, request.BranchID) Then
            Return SilaQaidBatchCommitResult.Failure(-1, "INVALID_BRANCH")
        End If
        If Not CreatedAuthorityAllows(connection, transaction, qaidID, request.DocumentType, authorizeStored) Then
            Return SilaQaidBatchCommitResult.Failure(-1, "PERMISSION_DENIED")
        End If
        If Not VerifySavedBatchWithin(saved, connection, transaction) Then
            Return SilaQaidBatchCommitResult.Failure(
                -1, "BATCH_CHANGED_DURING_SAVE")
        End If
        ' After the save, the reservation is checked with the header identity, no single line ID
        ' (0), and the number of lines actually saved as the expected count.
        If request.ReservedDocumentID > 0 AndAlso
           Not ReservedNumberMatches(
                connection, transaction, numberTableName,
                request, qaidID,
                0L, saved.LineCount) Then
            Return SilaQaidBatchCommitResult.Failure(
                -1, "NUMBER_RESERVATION")
        End If

        ' Header identity, document ID and document number are set on the result only after every
        ' check has passed.
        saved.QaidID = qaidID
        saved.QaidMalyID = documentId
        saved.DocumentNo = documentNo
        Return saved
    End Function

    ''' <summary>
    ''' Appends lines to an existing journal in the caller's transaction. Unlike CommitBatch, it
    ''' does not compare SaveUser with the actor, because the authority's record-level Allows check
    ''' is used.
    ''' </summary>
    Friend Shared Function AppendBatch(
        qaidID As Long,
        documentID As Long,
        documentType As Long,
        lines As IList(Of VelratoQaidLineDraft),
        context As VelratoQaidLineValidationContext,
        connection As SqlConnection,
        transaction As SqlTransaction) As SilaQaidBatchCommitResult
        Dim authority =
            SilaQaidDocumentCommandService.CurrentAuthority.TryCapture()
        If authority Is Nothing Then
            Return SilaQaidBatchCommitResult.Failure(
                -1, "AUTHORITY_NOT_AVAILABLE")
        End If
        Return ExecuteAppendBatch(
            qaidID, documentID, documentType, lines,
            context, connection, transaction,
            AddressOf authority.Allows)
    End Function

    ''' <summary>
    ''' Append path: the header must be editable and authorized before the lines are saved, and
    ''' authorized again, with the same identity, after they are saved.
    ''' </summary>
    Private Shared Function ExecuteAppendBatch(
        qaidID As Long,
        documentID As Long,
        documentType As Long,
        lines As IList(Of VelratoQaidLineDraft),
        context As VelratoQaidLineValidationContext,
        connection As SqlConnection,
        transaction As SqlTransaction,
        authorize As Func(Of SqlConnection, SqlTransaction, VelratoJournalCommandRecordContext, String, Boolean)) _
        As SilaQaidBatchCommitResult
        If lines Is Nothing OrElse lines.Count = 0 Then
            Return SilaQaidBatchCommitResult.Failure(
                -1, "LINE", "The journal has no lines.")
        End If

        ' CheckEditableManual fills beforeCommand by reference with the header's identity. It is
        ' compared with the identity captured after the save.
        Dim beforeCommand As VelratoJournalCommandRecordContext = Nothing
        Dim authorizationFailure = SilaQaidDocumentCommandService.CheckEditableManual(
            connection, transaction,
            qaidID, documentType, documentID, authorize, beforeCommand)
        If authorizationFailure <> "" Then
            Return SilaQaidBatchCommitResult.Failure(-1, authorizationFailure)
        End If

        ' A second, writer-level editability check. Its message is returned under
        ' HEADER_NOT_EDITABLE with index -1.
        Dim headerFailure = SilaQaidLineSqlWriter.ValidateEditableJournal(
            connection, transaction, qaidID, documentID, documentType)
        If headerFailure <> "" Then
            Return SilaQaidBatchCommitResult.Failure(
                -1, "HEADER_NOT_EDITABLE", headerFailure)
        End If

        ' Called without profile arguments. Copying stored rows is off and there are no copy
        ' payloads.
        Dim saved = SaveLinesWithin(
            connection, transaction, lines, qaidID, documentID, documentType, context, False, Nothing)
        ' A failed save result is returned as it is, with its own index and code. Only a
        ' successful save goes through the checks below.
        If saved.Succeeded Then
            Dim afterCommand As VelratoJournalCommandRecordContext = Nothing
            authorizationFailure =
                SilaQaidDocumentCommandService.CheckEditableManual(
                    connection, transaction,
                    qaidID, documentType, documentID, authorize, afterCommand)
            If authorizationFailure <> "" Then
                Return SilaQaidBatchCommitResult.Failure(
                    -1, authorizationFailure)
            End If
            ' If the header's identity differs between the two editability checks, someone changed
            ' it while the lines were being written, and the append is refused.
            If Not beforeCommand.SameIdentity(afterCommand) Then
                Return SilaQaidBatchCommitResult.Failure(
                    -1, "HEADER_CHANGED_DURING_COMMAND")
            End If
            If Not VerifySavedBatchWithin(
                    saved, connection, transaction) Then
                Return SilaQaidBatchCommitResult.Failure(
                    -1, "BATCH_CHANGED_DURING_SAVE")
            End If
            ' Only header identity and document ID are set on an append result. The document
            ' number is not set in this path.
            saved.QaidID = qaidID
            saved.QaidMalyID = documentID
        End If
        Return saved
    End Function

End Class
