' Saves journal lines of one expected document type to SQL Server and loads them back. Each write
' runs in one serializable transaction that authorizes the caller, checks the header and line
' against the snapshots taken when they were opened, writes, re-reads and verifies, and only then
' commits. SaveLine and SaveLineOrder first capture the current authority, then share the helpers
' here for validation, branch locking, command building and row mapping. Once commit has been
' reached, any exception becomes COMMIT_OUTCOME_UNKNOWN and the caller's drafts are flagged
' RequiresReconcile, which later saves refuse. Shared hook properties let other code inject SQL
' expressions into the select that every read uses.
Imports System.Data.SqlClient
Imports System.Globalization

Friend NotInheritable Class SilaQaidLineSqlWriter
    Implements ISilaQaidLineWriter
    ''' <summary>
    ''' Every public operation opens a new connection from this string, and nothing is kept open
    ''' between calls.
    ''' </summary>
    Private ReadOnly _connectionString As String
    ''' <summary>
    ''' This is the only DocumentType accepted. Both the draft and the stored header row must carry
    ''' it, or the save is rejected as invalid or not editable.
    ''' </summary>
    Private ReadOnly _expectedDocumentType As Long

    ''' <summary>
    ''' The constructor fails fast, so a writer can never exist with a blank connection string or a
    ''' non-positive document type.
    ''' </summary>
    Public Sub New(connectionString As String, expectedDocumentType As Long)
        If String.IsNullOrWhiteSpace(connectionString) Then Throw New ArgumentException("A database connection string is required.", NameOf(connectionString))
        If expectedDocumentType <= 0 Then Throw New ArgumentOutOfRangeException(NameOf(expectedDocumentType))
        _connectionString = connectionString
        _expectedDocumentType = expectedDocumentType
    End Sub

    ''' <summary>
    ''' Works in two layers. This public layer handles the authority and the reconcile flag on the
    ''' caller's own draft. ExecuteLineSave does the transactional work on a clone.
    ''' </summary>
    Public Function SaveLine(draft As VelratoQaidLineDraft) As VelratoQaidLineSaveResult Implements ISilaQaidLineWriter.SaveLine
        ' When no authority can be captured, the save stops before any database work is done.
        Dim authority = SilaQaidDocumentCommandService.CurrentAuthority.TryCapture()
        If authority Is Nothing Then Return VelratoQaidLineSaveResult.Failure("", "", "AUTHORITY_NOT_AVAILABLE")
        ' A draft whose earlier commit outcome is unknown must be reconciled first. Saving it
        ' again could duplicate an insert whose commit actually succeeded.
        If draft IsNot Nothing AndAlso draft.RequiresReconcile Then Return VelratoQaidLineSaveResult.Failure("", "", "COMMIT_OUTCOME_UNKNOWN")

        ' The authority's Allows method is passed as a delegate, so the permission check runs
        ' inside the transaction against the locked header rather than before it.
        Dim result = ExecuteLineSave(_connectionString, _expectedDocumentType, draft, AddressOf authority.Allows)
        ' The flag is set on the caller's draft, not on the internal clone, so the next SaveLine
        ' call on this draft is refused at the check above.
        If draft IsNot Nothing AndAlso result.ErrorCode = "COMMIT_OUTCOME_UNKNOWN" Then draft.RequiresReconcile = True
        Return result
    End Function

    ''' <summary>
    ''' The order of steps matters. Authorize and lock, compare the snapshots, validate, capture
    ''' branches, apply header edits, write the line, verify the written row, re-authorize, verify
    ''' the header and branches, then commit. Every failure returns a result instead of throwing.
    ''' </summary>
    Private Shared Function ExecuteLineSave(source As String, expectedSheet As Long, draft As VelratoQaidLineDraft, authorize As Func(Of SqlConnection, SqlTransaction, VelratoJournalCommandRecordContext, String, Boolean)) As VelratoQaidLineSaveResult
        ' A line can only be saved under a header that already has a positive QaidID. A null draft
        ' fails here too.
        If draft Is Nothing OrElse draft.QaidID <= 0 Then Return VelratoQaidLineSaveResult.Failure("The journal header must be saved before its line.", "", "HEADER_IDENTITY")
        If draft.RequiresReconcile Then Return VelratoQaidLineSaveResult.Failure("", "", "COMMIT_OUTCOME_UNKNOWN")
        ' All later mutation happens on the object returned by CloneForSqlWrite. One example is
        ' ResolvePendingParty setting TreeID. The caller's draft reference is not touched.
        draft = draft.CloneForSqlWrite()
        Dim headerEditSnapshot = TryCast(draft.PendingHeaderSnapshot, SilaJournalHeaderEdit)
        ' A pending header snapshot of any type other than SilaJournalHeaderEdit is refused rather
        ' than ignored. A Nothing snapshot means there are no header edits to apply.
        If draft.PendingHeaderSnapshot IsNot Nothing AndAlso headerEditSnapshot Is Nothing Then Return VelratoQaidLineSaveResult.Failure("", "", "HEADER_SNAPSHOT_REQUIRED")
        ' This stays False until just before Commit. The catch block uses it to tell a failure
        ' before commit from an unknown commit outcome.
        Dim committed = False
        ' The draft must name the expected sheet and a positive DocumentID, and have DocumentWait
        ' exactly 1 and Del exactly 0. For example, a draft with DocumentWait 0 is rejected before
        ' any connection is opened.
        If draft.DocumentType <> expectedSheet OrElse draft.DocumentID <= 0 OrElse draft.DocumentWait <> 1 OrElse draft.Del <> 0 Then Return VelratoQaidLineSaveResult.Failure("", "", "INVALID_LINE_STATE")

        Try
            Using connection = New SqlConnection(source)
                connection.Open()
                ' Serializable isolation is used because the UPDLOCK and HOLDLOCK reads below keep
                ' the header and branch rows locked until commit. Concurrent writers then wait
                ' instead of interleaving.
                Using tx = connection.BeginTransaction(System.Data.IsolationLevel.Serializable)
                    Dim authoredContext As VelratoJournalCommandRecordContext = Nothing
                    ' Authorizes against the header inside the transaction and returns the context
                    ' that is compared after the write. Any early Return from here on disposes the
                    ' uncommitted transaction, which rolls it back.
                    Dim failureCode = SilaQaidDocumentCommandService.CheckEditableManual(connection, tx, draft.QaidID, expectedSheet, draft.DocumentID, authorize, authoredContext)
                    If failureCode <> "" Then Return VelratoQaidLineSaveResult.Failure("", "", failureCode)
                    Dim lockedHeader As DataTable = Nothing
                    ' The header is only read and compared when there are header edits to apply.
                    ' lockedHeader is kept as the before-image for MatchesCommitted after the
                    ' write.
                    If headerEditSnapshot IsNot Nothing Then
                        lockedHeader = SilaQaidDocumentCommandService.ReadManualHeader(connection, tx, draft.QaidID)
                        If Not headerEditSnapshot.Matches(lockedHeader) Then Return VelratoQaidLineSaveResult.Failure("", "", "STALE_HEADER")
                    End If
                    ' An existing line (IDNumber above 0) needs the values captured when it was
                    ' opened. The stored row must still equal them, so edits made by someone else
                    ' since then are rejected as STALE_LINE.
                    If draft.IDNumber > 0 AndAlso Not draft.HasOpeningWitness Then Return VelratoQaidLineSaveResult.Failure("", "", "LINE_SNAPSHOT_REQUIRED")
                    If draft.IDNumber > 0 AndAlso Not draft.OpeningMatches(ReadPersistedLine(connection, tx, draft.QaidID, draft.IDNumber)) Then Return VelratoQaidLineSaveResult.Failure("", "", "STALE_LINE")

                    ' Any non-empty message from the header check is returned as the result's
                    ' first field with code HEADER_NOT_EDITABLE.
                    Dim headerCode = ValidateEditableJournal(connection, tx, draft.QaidID, draft.DocumentID, expectedSheet)
                    If headerCode <> "" Then
                        tx.Rollback()
                        Return VelratoQaidLineSaveResult.Failure(headerCode, "", "HEADER_NOT_EDITABLE")
                    End If
                    ' This may replace the clone's TreeID with the resolved leaf account. It
                    ' therefore has to run before ValidateReferences checks that TreeID exists.
                    Dim partyCode = ResolvePendingParty(connection, tx, draft)
                    If partyCode <> "" Then
                        tx.Rollback()
                        Return VelratoQaidLineSaveResult.Failure(partyCode, "TreeName", "PARTY_LINK")
                    End If
                    Dim focusField = ""
                    ' focusField comes back naming the field whose check failed, so the caller can
                    ' move focus there.
                    Dim referenceCode = ValidateReferences(connection, tx, draft, focusField)
                    If referenceCode <> "" Then
                        tx.Rollback()
                        Return VelratoQaidLineSaveResult.Failure(referenceCode, focusField, "REFERENCE")
                    End If
                    ' Taken before the header delta and the line write, so VerifyBranchWitness can
                    ' later prove that neither branch changed during this command. It throws when
                    ' the schema state is not allowed, and the catch turns that into a failure
                    ' code.
                    Dim branchWitness = CaptureBranchWitness(connection, tx, draft)
                    ' The header edits are applied inside the same transaction before the line is
                    ' written. A rejected header edit leaves nothing written.
                    If Not SilaQaidDocumentCommandService.ApplyHeaderDeltaWithin(connection, tx, authoredContext, headerEditSnapshot) Then Return VelratoQaidLineSaveResult.Failure("", "", "HEADER_NOT_UPDATED")

                    Dim savedIdentity As Long
                    Using command = CreateSaveCommand(connection, tx, draft)
                        ' Only inserts inherit the branch. An update keeps the branch the row
                        ' already has, and the witness checks that branch afterwards.
                        If draft.IDNumber <= 0 Then InheritInsertBranch(command, branchWitness)
                        ' The command returns the IDNumber through its OUTPUT table. An UPDATE
                        ' that matched no row under this QaidID returns no identity, which falls
                        ' into the check below.
                        savedIdentity = SilaQaidDocumentCommandService.ReadOneIdentity(command, "IDNumber")
                        If savedIdentity <= 0 Then
                            tx.Rollback()
                            Return VelratoQaidLineSaveResult.Failure("The database did not return the saved journal-line serial.", "", "LINE_IDENTITY")
                        End If
                    End Using

                    ' GARMETRA AMAL CONNECTION — 28_DEC_2025
                    'زتا سحب/تثبيت امر عمل
                    If draft.GarmetraAmalID > 0 Then
                        ' Sets the linked work order's state to 1 in the same transaction, but
                        ' only for a row that also has the DocumentType fixed in the filter. The
                        ' affected row count is not checked, so a non-matching row is silently
                        ' left alone.
                        Using cmdCASE = New SqlCommand("UPDATE TblGarmetraAmal SET GarmetraAmalState=1 WHERE GarmetraAmalID=@GarmetraAmalID AND DocumentType=7777", connection, tx)
                            cmdCASE.Parameters.Add("@GarmetraAmalID", SqlDbType.BigInt).Value = draft.GarmetraAmalID
                            cmdCASE.ExecuteNonQuery()
                        End Using
                    End If
                    ' GARMETRA AMAL CONNECTION — 28_DEC_2025

                    Dim saved = ReadPersistedLine(connection, tx, draft.QaidID, savedIdentity)
                    ' The draft is given the identity the database returned. This lets a new line,
                    ' whose IDNumber was 0, be compared field by field with the row read back.
                    If saved Is Nothing OrElse Not PersistedMatches(WithIdentity(draft, savedIdentity), saved) Then
                        tx.Rollback()
                        Return VelratoQaidLineSaveResult.Failure("The saved journal line could not be verified.", "", "LINE_VERIFY")
                    End If
                    Dim verifiedContext As VelratoJournalCommandRecordContext = Nothing
                    ' Authorization is re-run after the writes. SameIdentity then compares the
                    ' header context with the one captured before writing, so a header swapped or
                    ' altered mid-command blocks the commit.
                    failureCode = SilaQaidDocumentCommandService.CheckEditableManual(connection, tx, draft.QaidID, expectedSheet, draft.DocumentID, authorize, verifiedContext)
                    If failureCode <> "" Then Return VelratoQaidLineSaveResult.Failure("", "", failureCode)
                    If Not authoredContext.SameIdentity(verifiedContext) Then Return VelratoQaidLineSaveResult.Failure("", "", "HEADER_CHANGED_DURING_COMMAND")
                    If headerEditSnapshot IsNot Nothing Then
                        Dim postWriteHeader = SilaQaidDocumentCommandService.ReadManualHeader(connection, tx, draft.QaidID)
                        ' Checks that the header now holds exactly the locked before-image with
                        ' this command's edits applied, and nothing else.
                        If Not SilaJournalHeaderEdit.MatchesCommitted(lockedHeader, postWriteHeader, headerEditSnapshot) Then Return VelratoQaidLineSaveResult.Failure("", "", "HEADER_VERIFY")
                    End If
                    ' For a new line the stored line branch must equal the header branch copied
                    ' into the witness. For an existing line it must be unchanged.
                    If Not VerifyBranchWitness(connection, tx, draft, savedIdentity, branchWitness) Then Return VelratoQaidLineSaveResult.Failure("", "", "BRANCH_CHANGED_DURING_SAVE")
                    ' Set before Commit, so an exception thrown by Commit itself is reported as
                    ' COMMIT_OUTCOME_UNKNOWN rather than as an ordinary failure.
                    committed = True
                    tx.Commit()
                    Return VelratoQaidLineSaveResult.Success(savedIdentity, saved)
                End Using
            End Using
        Catch ex As Exception
            ' Exceptions before commit are mapped to a SQL failure code by
            ' SilaQaidSqlFailureCode.FromException. Exceptions after it become
            ' COMMIT_OUTCOME_UNKNOWN.
            Return VelratoQaidLineSaveResult.Failure("", "", If(committed, "COMMIT_OUTCOME_UNKNOWN", SilaQaidSqlFailureCode.FromException(ex)))
        End Try
    End Function

    ''' <summary>
    ''' Builds a map with up to two entries, "header" and "line", holding the BranchID values locked
    ''' for this command. Which entries exist depends on which tables have a BranchID column.
    ''' </summary>
    Friend Shared Function CaptureBranchWitness(connection As SqlConnection, transaction As SqlTransaction, draft As VelratoQaidLineDraft) As Dictionary(Of String, Long)
        Dim witness As New Dictionary(Of String, Long)(StringComparer.Ordinal)
        Dim schema As Integer
        ' Encodes the schema as bit flags. Bit 1 means TblQaidNo has BranchID and bit 2 means
        ' TblQaid has it. For example, both columns present gives 3, and only the header column
        ' gives 1.
        Using command As New SqlCommand("SELECT CASE WHEN COL_LENGTH(N'dbo.TblQaidNo',N'BranchID') IS NULL THEN 0 ELSE 1 END + CASE WHEN COL_LENGTH(N'dbo.TblQaid',N'BranchID') IS NULL THEN 0 ELSE 2 END", connection, transaction)
            schema = Convert.ToInt32(command.ExecuteScalar())
        End Using
        ' The header branch is read, with its row locked, whenever the header table has the
        ' column.
        If (schema And 1) <> 0 Then witness.Add("header", ReadSavedBranch(connection, transaction, draft, 0))
        If (schema And 2) <> 0 Then
            ' An existing line locks and records its own stored branch. A new line takes the
            ' header's branch as the value it must be inserted with.
            If draft.IDNumber > 0 Then
                witness.Add("line", ReadSavedBranch(connection, transaction, draft, draft.IDNumber))
            ElseIf witness.ContainsKey("header") Then
                witness.Add("line", witness("header"))
            End If
        ElseIf draft.IDNumber <= 0 AndAlso witness.ContainsKey("header") AndAlso witness("header") > 0 Then
            Throw New InvalidOperationException("BRANCH_SCHEMA_REQUIRED")
        End If
        Return witness
    End Function

    ''' <summary>
    ''' Reads one BranchID, treating NULL as 0. A lineID above 0 reads the line row and 0 reads the
    ''' header row. Both lookups are also filtered by the draft's QaidID, DocumentType and
    ''' DocumentID.
    ''' </summary>
    Private Shared Function ReadSavedBranch(connection As SqlConnection, transaction As SqlTransaction, draft As VelratoQaidLineDraft, lineID As Long) As Long
        ' UPDLOCK and HOLDLOCK keep the row locked until the transaction ends, so the branch
        ' cannot change between capture and verification.
        Dim sql = If(lineID > 0, "SELECT ISNULL(BranchID,0) FROM dbo.TblQaid WITH(UPDLOCK,HOLDLOCK) WHERE IDNumber=@line AND QaidID=@qaid AND DocumentType=@sheet AND DocumentID=@document", "SELECT ISNULL(BranchID,0) FROM dbo.TblQaidNo WITH(UPDLOCK,HOLDLOCK) WHERE QaidID=@qaid AND DocumentType=@sheet AND DocumentID=@document")
        Using command As New SqlCommand(sql, connection, transaction)
            ' @line is always added, even though the header query does not use it.
            command.Parameters.Add("@line", SqlDbType.BigInt).Value = lineID
            command.Parameters.Add("@qaid", SqlDbType.BigInt).Value = draft.QaidID
            command.Parameters.Add("@sheet", SqlDbType.BigInt).Value = draft.DocumentType
            command.Parameters.Add("@document", SqlDbType.BigInt).Value = draft.DocumentID
            Using reader = command.ExecuteReader()
                ' A missing row throws. This also catches a line or header that no longer matches
                ' the draft's QaidID, sheet or DocumentID.
                If Not reader.Read() OrElse reader.IsDBNull(0) Then Throw New InvalidOperationException("BRANCH_IDENTITY_REQUIRED")
                Dim branchID = Convert.ToInt64(reader(0))
                ' A second matching row or a negative branch throws as well, so the witness always
                ' rests on exactly one row.
                If branchID < 0 OrElse reader.Read() Then Throw New InvalidOperationException("INVALID_BRANCH")
                Return branchID
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Rewrites the INSERT text from CreateSaveCommand to add a BranchID column and parameter, and
    ''' only when both witness entries exist. A line branch of 0 is stored as NULL.
    ''' </summary>
    Friend Shared Sub InheritInsertBranch(command As SqlCommand, witness As Dictionary(Of String, Long))
        If witness.ContainsKey("line") AndAlso witness.ContainsKey("header") Then
            ' The rewrite depends on the exact ",Del) " and ",@Del);" markers that end the
            ' insert's column and value lists. If either marker is missing, the command throws
            ' instead of running unmodified.
            If Not command.CommandText.Contains(",Del) ") OrElse Not command.CommandText.Contains(",@Del);") Then Throw New InvalidOperationException("Unexpected original line insert")
            command.CommandText = command.CommandText.Replace(",Del) ", ",Del,BranchID) ").Replace(",@Del);", ",@Del,@SavedHeaderBranch);")
            command.Parameters.Add("@SavedHeaderBranch", SqlDbType.BigInt).Value = If(witness("line") = 0L, DBNull.Value, CObj(witness("line")))
        End If
    End Sub

    ''' <summary>
    ''' Re-reads, with locks, each branch recorded in the witness and compares it to the witness. A
    ''' missing key means there is nothing to check. savedLine is the identity the write returned,
    ''' so a new line is checked under its real IDNumber.
    ''' </summary>
    Friend Shared Function VerifyBranchWitness(connection As SqlConnection, transaction As SqlTransaction, draft As VelratoQaidLineDraft, savedLine As Long, witness As Dictionary(Of String, Long)) As Boolean
        If witness.ContainsKey("header") AndAlso ReadSavedBranch(connection, transaction, draft, 0) <> witness("header") Then Return False
        Return Not witness.ContainsKey("line") OrElse ReadSavedBranch(connection, transaction, draft, savedLine) = witness("line")
    End Function

    ''' <summary>
    ''' Reads every line of the journal without a transaction, ordered the same way SaveLineOrder
    ''' writes. A non-positive qaidID returns an empty list without connecting.
    ''' </summary>
    Public Function LoadLines(qaidID As Long) As List(Of VelratoQaidLineDraft)
        Dim rows As New List(Of VelratoQaidLineDraft)()
        If qaidID <= 0 Then Return rows
        Using connection = New SqlConnection(_connectionString)
            connection.Open()
            Using command = CreateLoadCommand(connection, Nothing, qaidID)
                Using reader = command.ExecuteReader()
                    Do While reader.Read()
                        rows.Add(MapPersistedLine(reader))
                    Loop
                End Using
            End Using
        End Using
        Return rows
    End Function

    ''' <summary>
    ''' Stores a new display order for lines that are already saved, together with the header edits,
    ''' in one transaction. The position of each line in the list becomes its order, starting at 1.
    ''' </summary>
    Public Function SaveLineOrder(lines As IList(Of VelratoQaidLineDraft), headerEdits As SilaJournalHeaderEdit) As VelratoQaidLineSaveResult
        ' Header edits are required here even when unchanged, because they supply the snapshot the
        ' locked header is compared against.
        If lines Is Nothing OrElse lines.Count = 0 OrElse headerEdits Is Nothing Then Return VelratoQaidLineSaveResult.Failure("", "", "HEADER_SNAPSHOT_REQUIRED")
        Dim authority = SilaQaidDocumentCommandService.CurrentAuthority.TryCapture()
        If authority Is Nothing Then Return VelratoQaidLineSaveResult.Failure("", "", "AUTHORITY_NOT_AVAILABLE")
        Dim ordered As New List(Of VelratoQaidLineDraft)()
        Dim lineIDs As New List(Of Long)()
        For Each draft In lines
            ' Every line must be saved, unmodified and free of any pending reconcile. One failing
            ' line rejects the whole list before anything is opened.
            If draft Is Nothing OrElse draft.IDNumber <= 0 OrElse draft.IsDirty OrElse draft.RequiresReconcile Then Return VelratoQaidLineSaveResult.Failure("", "", "LINE_ORDER_UNSAVED_LINES")
            ordered.Add(draft.CloneForSqlWrite())
            lineIDs.Add(draft.IDNumber)
        Next

        ' The first line supplies the QaidID and DocumentID that every other line must share.
        Dim identity = ordered(0)
        Dim committed = False
        Try
            Using connection = New SqlConnection(_connectionString)
                connection.Open()
                Using tx = connection.BeginTransaction(System.Data.IsolationLevel.Serializable)
                    Dim authorizedHeader As VelratoJournalCommandRecordContext = Nothing
                    Dim failureCode = SilaQaidDocumentCommandService.CheckEditableManual(connection, tx, identity.QaidID, _expectedDocumentType, identity.DocumentID, AddressOf authority.Allows, authorizedHeader)
                    If failureCode <> "" Then Return VelratoQaidLineSaveResult.Failure("", "", failureCode)
                    Dim lockedHeader = SilaQaidDocumentCommandService.ReadManualHeader(connection, tx, identity.QaidID)
                    If Not headerEdits.Matches(lockedHeader) Then Return VelratoQaidLineSaveResult.Failure("", "", "STALE_HEADER")
                    ' Stops with LINE_ORDER_SCHEMA_REQUIRED when VelratoDocumentLineOrder.IsReady
                    ' returns False.
                    If Not VelratoDocumentLineOrder.IsReady(connection, tx, False) Then Return VelratoQaidLineSaveResult.Failure("", "", "LINE_ORDER_SCHEMA_REQUIRED")
                    Dim branchWitnesses As New List(Of Dictionary(Of String, Long))()
                    For Each draft In ordered
                        ' Every line must belong to the same header and document as the first, and
                        ' must carry the expected sheet.
                        If draft.QaidID <> identity.QaidID OrElse draft.DocumentID <> identity.DocumentID OrElse draft.DocumentType <> _expectedDocumentType Then Return VelratoQaidLineSaveResult.Failure("", "", "INVALID_LINE_STATE")
                        Dim persisted = ReadPersistedLine(connection, tx, identity.QaidID, draft.IDNumber)
                        ' The stored row must equal both the opening snapshot and the draft. Since
                        ' the drafts are clean, this proves nobody changed the line since it was
                        ' loaded.
                        If Not draft.OpeningMatches(persisted) OrElse Not PersistedMatches(draft, persisted) Then Return VelratoQaidLineSaveResult.Failure("", "", "STALE_LINE")
                        ' Branch witnesses are stored by list index, so each one is checked later
                        ' against the line at the same position.
                        branchWitnesses.Add(CaptureBranchWitness(connection, tx, draft))
                    Next
                    If Not SilaQaidDocumentCommandService.ApplyHeaderDeltaWithin(connection, tx, authorizedHeader, headerEdits) Then Return VelratoQaidLineSaveResult.Failure("", "", "HEADER_NOT_UPDATED")
                    ' lineIDs keeps the caller's list order, so the line at position 0 is meant to
                    ' receive order 1.
                    VelratoDocumentLineOrder.ApplyWithin(connection, tx, False, _expectedDocumentType, identity.QaidID, lineIDs)
                    For index = 0 To ordered.Count - 1
                        Dim draft = ordered(index)
                        ' The expected order is set on the clone before verification. For example,
                        ' with three lines the second one must read back with VelratoLineOrder 2.
                        draft.VelratoLineOrder = index + 1
                        If Not PersistedMatches(draft, ReadPersistedLine(connection, tx, identity.QaidID, draft.IDNumber)) OrElse Not VerifyBranchWitness(connection, tx, draft, draft.IDNumber, branchWitnesses(index)) Then Return VelratoQaidLineSaveResult.Failure("", "", "LINE_ORDER_VERIFY")
                    Next
                    Dim verifiedHeader As VelratoJournalCommandRecordContext = Nothing
                    failureCode = SilaQaidDocumentCommandService.CheckEditableManual(connection, tx, identity.QaidID, _expectedDocumentType, identity.DocumentID, AddressOf authority.Allows, verifiedHeader)
                    ' Re-authorizes after writing. A failure code or a different header identity
                    ' is reported as one code, HEADER_CHANGED_DURING_COMMAND.
                    If failureCode <> "" OrElse Not authorizedHeader.SameIdentity(verifiedHeader) Then Return VelratoQaidLineSaveResult.Failure("", "", "HEADER_CHANGED_DURING_COMMAND")
                    If Not SilaJournalHeaderEdit.MatchesCommitted(lockedHeader, SilaQaidDocumentCommandService.ReadManualHeader(connection, tx, identity.QaidID), headerEdits) Then Return VelratoQaidLineSaveResult.Failure("", "", "HEADER_VERIFY")
                    committed = True
                    tx.Commit()
                    ' On success, the result carries the journal's QaidID and no line data.
                    Return VelratoQaidLineSaveResult.Success(identity.QaidID, Nothing)
                End Using
            End Using
        Catch ex As Exception
            ' Only when commit was reached are all of the caller's original lines flagged, because
            ' the new order may or may not have been stored.
            If committed Then
                For Each draft In lines
                    draft.RequiresReconcile = True
                Next
            End If
            ' Every exception is recorded for diagnostics, whether it happened before or after
            ' commit.
            VelratoFailureDiagnostics.Capture(ex, "SilaQaidLineSqlWriter.SaveLineOrder", "", Nothing)
            Return VelratoQaidLineSaveResult.Failure("", "", If(committed, "COMMIT_OUTCOME_UNKNOWN", SilaQaidSqlFailureCode.FromException(ex)))
        End Try
    End Function

    ''' <summary>
    ''' Builds an INSERT when IDNumber is 0 or below and an UPDATE otherwise. Both send the affected
    ''' IDNumber through an OUTPUT table variable and a final SELECT, so the caller reads the
    ''' identity the same way for either statement.
    ''' </summary>
    Friend Shared Function CreateSaveCommand(connection As SqlConnection, transaction As SqlTransaction, draft As VelratoQaidLineDraft) As SqlCommand
        If connection Is Nothing Then Throw New ArgumentNullException(NameOf(connection))
        If draft Is Nothing Then Throw New ArgumentNullException(NameOf(draft))
        Dim command = New SqlCommand()
        command.Connection = connection
        command.Transaction = transaction
        If draft.IDNumber <= 0 Then
            command.CommandText =
                "DECLARE @saved TABLE(IDNumber bigint); " &
                "INSERT INTO TblQaid (QaidID,DocumentType,DocumentID,TreeID,TreeCostID,ProjectID,ProjectItemID,GarmetraAmalID,GarmetraAmalHarakaType,Currma,Currda,ma,da,DocumentWait,Note,CurrID,CurrSarf,LineDate,Del) " &
                "OUTPUT INSERTED.[IDNumber] INTO @saved " &
                "VALUES (@QaidID,@DocumentType,@DocumentID,@TreeID,@TreeCostID,@ProjectID,@ProjectItemID,@GarmetraAmalID,@GarmetraAmalHarakaType,@Currma,@Currda,@ma,@da,@DocumentWait,@Note,@CurrID,@CurrSarf,@LineDate,@Del); " &
                "SELECT IDNumber FROM @saved;"
        Else
            ' The UPDATE matches on IDNumber and QaidID together and never changes QaidID, so a
            ' line cannot be moved to another journal by this command.
            command.CommandText =
                "DECLARE @saved TABLE(IDNumber bigint); " &
                "UPDATE TblQaid SET DocumentType=@DocumentType,DocumentID=@DocumentID," &
                "TreeID=@TreeID,TreeCostID=@TreeCostID,ProjectID=@ProjectID,ProjectItemID=@ProjectItemID,GarmetraAmalID=@GarmetraAmalID,GarmetraAmalHarakaType=@GarmetraAmalHarakaType,Currma=@Currma,Currda=@Currda,ma=@ma,da=@da," &
                "DocumentWait=@DocumentWait,Note=@Note,CurrID=@CurrID,CurrSarf=@CurrSarf,Del=@Del,LineDate=@LineDate " &
                "OUTPUT INSERTED.[IDNumber] INTO @saved " &
                "WHERE IDNumber=@IDNumber AND QaidID=@QaidID; " &
                "SELECT IDNumber FROM @saved;"
            command.Parameters.Add("@IDNumber", SqlDbType.BigInt).Value = draft.IDNumber
        End If
        command.Parameters.Add("@QaidID", SqlDbType.BigInt).Value = draft.QaidID
        command.Parameters.Add("@DocumentType", SqlDbType.BigInt).Value = draft.DocumentType
        command.Parameters.Add("@DocumentID", SqlDbType.BigInt).Value = draft.DocumentID
        command.Parameters.Add("@TreeID", SqlDbType.BigInt).Value = draft.TreeID
        command.Parameters.Add("@TreeCostID", SqlDbType.BigInt).Value = draft.TreeCostID
        ' Without a positive ProjectID, both the project and its item are stored as NULL. This
        ' matches PersistedMatches, which expects item 0 when there is no project.
        command.Parameters.Add("@ProjectID", SqlDbType.BigInt).Value = If(draft.ProjectID > 0, CObj(draft.ProjectID), CObj(DBNull.Value))
        command.Parameters.Add("@ProjectItemID", SqlDbType.BigInt).Value = If(draft.ProjectID > 0 AndAlso draft.ProjectItemID > 0, CObj(draft.ProjectItemID), CObj(DBNull.Value))
        command.Parameters.Add("@GarmetraAmalID", SqlDbType.BigInt).Value = draft.GarmetraAmalID
        command.Parameters.Add("@GarmetraAmalHarakaType", SqlDbType.Int).Value = draft.GarmetraAmalHarakaType
        AddDecimal(command, "@Currma", draft.Currma)
        AddDecimal(command, "@Currda", draft.Currda)
        AddDecimal(command, "@ma", draft.ma)
        AddDecimal(command, "@da", draft.da)
        command.Parameters.Add("@DocumentWait", SqlDbType.Int).Value = draft.DocumentWait
        ' A Nothing note is stored as an empty string. Comparisons trim both sides, so only
        ' surrounding whitespace differs between the two forms.
        command.Parameters.Add("@Note", SqlDbType.NVarChar, -1).Value = If(draft.Note, "")
        command.Parameters.Add("@CurrID", SqlDbType.BigInt).Value = draft.CurrID
        AddDecimal(command, "@CurrSarf", draft.CurrSarf)
        command.Parameters.Add("@Del", SqlDbType.Int).Value = draft.Del
        ' Only the date part is sent. A draft without a date stores NULL.
        command.Parameters.Add("@LineDate", SqlDbType.Date).Value = If(draft.LineDate.HasValue, CObj(draft.LineDate.Value.Date), CObj(DBNull.Value))
        Return command
    End Function

    Friend Shared Function CreateLoadCommand(connection As SqlConnection, transaction As SqlTransaction, qaidID As Long) As SqlCommand
        If connection Is Nothing Then Throw New ArgumentNullException(NameOf(connection))
        ' The ORDER BY comes from VelratoDocumentLineOrder, so loading uses the same order that
        ' SaveLineOrder writes.
        Dim command = New SqlCommand(OrderedSelectSql(connection, transaction) & " WHERE a.QaidID=@QaidID ORDER BY " & VelratoDocumentLineOrder.OrderSql(connection, transaction, False, "a"), connection, transaction)
        command.Parameters.Add("@QaidID", SqlDbType.BigInt).Value = qaidID
        Return command
    End Function

    ''' <summary>
    ''' Field-by-field comparison used both for staleness checks and for verification after writes.
    ''' Either argument being Nothing counts as a mismatch.
    ''' </summary>
    Friend Shared Function PersistedMatches(expected As VelratoQaidLineDraft, actual As VelratoQaidLineDraft) As Boolean
        If expected Is Nothing OrElse actual Is Nothing Then Return False
        Return expected.IDNumber = actual.IDNumber AndAlso
            expected.VelratoLineOrder = actual.VelratoLineOrder AndAlso
            expected.QaidID = actual.QaidID AndAlso
            expected.DocumentType = actual.DocumentType AndAlso
            expected.DocumentID = actual.DocumentID AndAlso
            expected.DocumentWait = actual.DocumentWait AndAlso
            expected.Del = actual.Del AndAlso
            expected.TreeID = actual.TreeID AndAlso
            expected.TreeCostID = actual.TreeCostID AndAlso
            expected.ProjectID = actual.ProjectID AndAlso
            (If(expected.ProjectID > 0, expected.ProjectItemID, 0L)) = actual.ProjectItemID AndAlso
            expected.GarmetraAmalID = actual.GarmetraAmalID AndAlso
            (expected.GarmetraAmalID = 0 OrElse expected.GarmetraAmalHarakaType = actual.GarmetraAmalHarakaType) AndAlso
            expected.Currma = actual.Currma AndAlso
            expected.Currda = actual.Currda AndAlso
            expected.ma = actual.ma AndAlso
            expected.da = actual.da AndAlso
            expected.CurrID = actual.CurrID AndAlso
            expected.CurrSarf = actual.CurrSarf AndAlso
            (Not expected.LineDate.HasValue OrElse Nullable.Equals(expected.LineDate, actual.LineDate)) AndAlso
            String.Equals(If(expected.Note, "").Trim(), If(actual.Note, "").Trim(), StringComparison.Ordinal)
    End Function

    ''' <summary>
    ''' Every monetary or rate value is sent as decimal with precision 28 and scale 8.
    ''' </summary>
    Private Shared Sub AddDecimal(command As SqlCommand, name As String, value As Decimal)
        Dim parameter = command.Parameters.Add(name, SqlDbType.Decimal)
        parameter.Precision = 28
        parameter.Scale = 8
        parameter.Value = value
    End Sub

    ''' <summary>
    ''' Returns an empty string when the header can be edited, and otherwise the first failing
    ''' reason in this order: missing, wrong sheet, wrong DocumentID, deleted, DocumentWait other
    ''' than 1, QaidDon equal to 1. The row stays locked until the transaction ends.
    ''' </summary>
    Friend Shared Function ValidateEditableJournal(connection As SqlConnection, transaction As SqlTransaction, qaidID As Long, documentID As Long, expectedDocumentType As Long) As String
        ' Missing values are read as editable defaults: DocumentWait as 1, and Del and QaidDon as
        ' 0. A NULL DocumentType becomes 0, which never equals the positive expected sheet.
        Using command = New SqlCommand("SELECT TOP(1) ISNULL(DocumentType,0),ISNULL(DocumentID,0),ISNULL(DocumentWait,1),ISNULL(Del,0),ISNULL(QaidDon,0) FROM TblQaidNo WITH (UPDLOCK,HOLDLOCK) WHERE QaidID=@QaidID", connection, transaction)
            command.Parameters.Add("@QaidID", SqlDbType.BigInt).Value = qaidID
            Using reader = command.ExecuteReader()
                If Not reader.Read() Then Return "The journal header does not exist."
                If Convert.ToInt64(reader.GetValue(0)) <> expectedDocumentType Then Return "Automatic source journals are read-only."
                If Convert.ToInt64(reader.GetValue(1)) <= 0 OrElse Convert.ToInt64(reader.GetValue(1)) <> documentID Then Return "The journal sequence identity is invalid."
                If Convert.ToInt32(reader.GetValue(3)) = 1 Then Return "The journal is deleted."
                If Convert.ToInt32(reader.GetValue(2)) <> 1 Then Return "The journal is posted or locked."
                If Convert.ToInt32(reader.GetValue(4)) = 1 Then Return "The journal is completed and cannot be edited."
            End Using
        End Using
        Return ""
    End Function

    ''' <summary>
    ''' Checks each referenced record in a fixed order and returns at the first problem. focusField
    ''' is assigned before each check, so a failure leaves it naming that field. On success it is
    ''' reset to empty.
    ''' </summary>
    Friend Shared Function ValidateReferences(connection As SqlConnection, transaction As SqlTransaction, draft As VelratoQaidLineDraft, Optional ByRef focusField As String = "") As String
        focusField = "TreeName"
        Using command = New SqlCommand("SELECT COUNT(1) FROM TblTree WHERE TreeID=@TreeID", connection, transaction)
            command.Parameters.Add("@TreeID", SqlDbType.BigInt).Value = draft.TreeID
            ' The account and the currency are always checked, so a TreeID or CurrID of 0 fails
            ' unless a row with ID 0 exists.
            If Convert.ToInt32(command.ExecuteScalar()) <> 1 Then Return "The selected account does not exist."
        End Using
        focusField = "CurrName"
        Using command = New SqlCommand("SELECT COUNT(1) FROM TblCurrency WHERE CurrID=@CurrID", connection, transaction)
            command.Parameters.Add("@CurrID", SqlDbType.BigInt).Value = draft.CurrID
            If Convert.ToInt32(command.ExecuteScalar()) <> 1 Then Return "The selected currency does not exist."
        End Using
        focusField = "TreeCostName"
        ' Cost center, project and work order are optional. A value of 0 skips their check.
        If draft.TreeCostID > 0 Then
            Using command = New SqlCommand("SELECT COUNT(1) FROM TblTreeCost WHERE TreeCostID=@TreeCostID", connection, transaction)
                command.Parameters.Add("@TreeCostID", SqlDbType.BigInt).Value = draft.TreeCostID
                If Convert.ToInt32(command.ExecuteScalar()) <> 1 Then Return "The selected cost center does not exist."
            End Using
        End If
        focusField = "ProjectName"
        If draft.ProjectID > 0 Then
            ' A project must exist and not be deleted. Its item is only checked when a project is
            ' set, and the item must belong to that same project.
            Using command = New SqlCommand("SELECT COUNT(1) FROM TblProject WHERE ProjectID=@ProjectID AND Del=0", connection, transaction)
                command.Parameters.Add("@ProjectID", SqlDbType.BigInt).Value = draft.ProjectID
                If Convert.ToInt32(command.ExecuteScalar()) <> 1 Then Return "المشروع المختار غير موجود أو محذوف؛ اختر المشروع من جديد."
            End Using
            If draft.ProjectItemID > 0 Then
                Using command = New SqlCommand("SELECT COUNT(1) FROM TblProjectItem WHERE ProjectItemID=@ProjectItemID AND ProjectID=@ProjectID AND Del=0", connection, transaction)
                    command.Parameters.Add("@ProjectItemID", SqlDbType.BigInt).Value = draft.ProjectItemID
                    command.Parameters.Add("@ProjectID", SqlDbType.BigInt).Value = draft.ProjectID
                    If Convert.ToInt32(command.ExecuteScalar()) <> 1 Then Return "بند المشروع المختار لا يتبع هذا المشروع؛ اختر البند من جديد."
                End Using
            End If
        End If
        focusField = "GarmetraAmalName"
        If draft.GarmetraAmalID > 0 Then
            Using command = New SqlCommand("SELECT TOP(1) ISNULL(GarmetraAmalState,0) FROM TblGarmetraAmal WHERE GarmetraAmalID=@GarmetraAmalID", connection, transaction)
                command.Parameters.Add("@GarmetraAmalID", SqlDbType.BigInt).Value = draft.GarmetraAmalID
                Dim state = command.ExecuteScalar()
                If state Is Nothing OrElse state Is DBNull.Value Then Return "The selected work order does not exist."
                ' A work order is accepted in any state except 3, which is reported as stopped. A
                ' missing work order or a NULL state is reported as not existing.
                If Convert.ToInt32(state) = 3 Then Return "The selected work order is stopped."
            End Using
        End If
        focusField = ""
        Return ""
    End Function

    ''' <summary>
    ''' Reads one line through the same ordered select the loader uses, so the compared draft
    ''' includes VelratoLineOrder. Returns Nothing when no row matches both IDs.
    ''' </summary>
    Friend Shared Function ReadPersistedLine(connection As SqlConnection, transaction As SqlTransaction, qaidID As Long, idNumber As Long) As VelratoQaidLineDraft
        Using command = New SqlCommand(OrderedSelectSql(connection, transaction) & " WHERE a.QaidID=@QaidID AND a.IDNumber=@IDNumber", connection, transaction)
            command.Parameters.Add("@QaidID", SqlDbType.BigInt).Value = qaidID
            command.Parameters.Add("@IDNumber", SqlDbType.BigInt).Value = idNumber
            Using reader = command.ExecuteReader()
                If Not reader.Read() Then Return Nothing
                Return MapPersistedLine(reader)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Optional rewrite hook for the parent-account expression. It receives the default subquery
    ''' text and returns the SQL to use instead. A null, blank or throwing hook keeps the default.
    ''' </summary>
    Public Shared Property TreeParentNameSql As Func(Of String, String)

    ''' <summary>
    ''' Optional hook that supplies the SQL expression for the PartyName column. Without it, the
    ''' column is an empty string.
    ''' </summary>
    Public Shared Property PartyNameSql As Func(Of String)

    ''' <summary>
    ''' Optional hook that returns a bigint SQL expression. True yields the SelectedControlTreeID
    ''' column and False yields SelectedPartyID.
    ''' </summary>
    Public Shared Property PartyIdentitySql As Func(Of Boolean, String)

    ''' <summary>
    ''' Falls back to a bigint 0 literal when there is no hook or the hook returns blank text.
    ''' Unlike the other hooks, an exception thrown by this one is not caught.
    ''' </summary>
    Private Shared Function PartyIdentityExpression(control As Boolean) As String
        Dim resolver = PartyIdentitySql
        If resolver Is Nothing Then Return "CONVERT(bigint,0)"
        Dim expression = resolver(control)
        Return If(String.IsNullOrWhiteSpace(expression), "CONVERT(bigint,0)", expression)
    End Function

    ''' <summary>
    ''' Resolver hook called with the connection, the transaction, PartyID and PendingControlTreeID.
    ''' It returns the leaf TreeID for the pair, and 0 or below means it could not be resolved.
    ''' </summary>
    Public Shared Property PartyLeafResolver As Func(Of SqlConnection, SqlTransaction, Long, Long, Long)

    ''' <summary>
    ''' Returns an empty string when nothing needs resolving or resolution succeeded. Otherwise it
    ''' returns a message. A line with neither a party nor a pending control account needs nothing.
    ''' </summary>
    Friend Shared Function ResolvePendingParty(connection As SqlConnection, transaction As SqlTransaction, line As VelratoQaidLineDraft) As String
        If line Is Nothing Then Return ""
        If line.PendingControlTreeID > 0 AndAlso line.PartyID <= 0 Then Return "اختر الأستاذ المساعد للحساب المالي."
        If line.PartyID <= 0 Then Return ""
        ' A party and a control account must be chosen together. Either one without the other is
        ' refused with its own message.
        If line.PendingControlTreeID <= 0 Then Return "اختر الحساب الإجمالي لبطاقة الجهة."
        Dim resolver = PartyLeafResolver
        If resolver Is Nothing Then Return "تعذر ربط بطاقة الجهة بحساب تحليلي في هذا المسار."
        Try
            Dim leaf = resolver(connection, transaction, line.PartyID, line.PendingControlTreeID)
            If leaf <= 0 Then Return "لم يُحدَّد الحساب التحليلي لبطاقة الجهة."
            ' An already-set TreeID must equal the resolved leaf. For example, party 5 under
            ' control 10 resolving to 42 is accepted when TreeID is 0 or 42, but refused when it
            ' is 41.
            If line.TreeID > 0 AndAlso line.TreeID <> leaf Then Return "تغيّر حساب الأستاذ المساعد؛ أعد اختياره."
            line.TreeID = leaf
            Return ""
        Catch ex As Exception
            ' Resolver exceptions become the returned message, so the caller reports them as a
            ' PARTY_LINK failure rather than a SQL failure.
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Returns the PartyName SQL expression, or an empty N'' literal when the hook is missing,
    ''' blank or throws.
    ''' </summary>
    Private Shared Function PartyNameExpression() As String
        Dim expression = PartyNameSql
        If expression Is Nothing Then Return "N''"
        Try
            Dim value = expression.Invoke()
            Return If(String.IsNullOrWhiteSpace(value), "N''", value)
        Catch
            Return "N''"
        End Try
    End Function

    ''' <summary>
    ''' Applies TreeParentNameSql to the default subquery, keeping the default whenever the hook is
    ''' missing, blank or throws.
    ''' </summary>
    Private Shared Function ParentNameExpression(legacySql As String) As String
        Dim rewrite = TreeParentNameSql
        If rewrite Is Nothing Then Return legacySql
        Try
            Dim expression = rewrite(legacySql)
            Return If(String.IsNullOrWhiteSpace(expression), legacySql, expression)
        Catch
            Return legacySql
        End Try
    End Function

    ''' <summary>
    ''' Inserts the order expression from VelratoDocumentLineOrder as SilaLineOrder in front of
    ''' IDNumber. This relies on BaseSelectSql starting with exactly "SELECT a.IDNumber,".
    ''' </summary>
    Private Shared Function OrderedSelectSql(connection As SqlConnection, transaction As SqlTransaction) As String
        Return BaseSelectSql().Replace("SELECT a.IDNumber,", "SELECT " & VelratoDocumentLineOrder.ValueSql(connection, transaction) & " AS SilaLineOrder,a.IDNumber,")
    End Function

    ''' <summary>
    ''' The line row plus display columns built from correlated lookups. NULLs become defaults: 0
    ''' for IDs and amounts, 1 for DocumentWait, -1 for GarmetraAmalHarakaType and empty text for
    ''' names. The hook expressions are evaluated each time this text is built.
    ''' </summary>
    Private Shared Function BaseSelectSql() As String
        Return "SELECT a.IDNumber,a.QaidID,a.DocumentType,a.DocumentID,a.TreeID," &
            "ISNULL(a.TreeCostID,0) TreeCostID,ISNULL(a.ProjectID,0) ProjectID,ISNULL(a.ProjectItemID,0) ProjectItemID,ISNULL((SELECT TOP(1) ItemName FROM TblProjectItem WHERE ProjectItemID=a.ProjectItemID),'') ProjectItemName," &
            "ISNULL(a.GarmetraAmalID,0) GarmetraAmalID,ISNULL(a.GarmetraAmalHarakaType,-1) GarmetraAmalHarakaType,ISNULL(a.Currma,0) Currma,ISNULL(a.Currda,0) Currda,ISNULL(a.ma,0) ma,ISNULL(a.da,0) da,ISNULL(a.DocumentWait,1) DocumentWait," &
            "ISNULL(a.Note,'') Note,ISNULL(a.CurrID,0) CurrID,ISNULL(a.CurrSarf,0) CurrSarf,ISNULL(a.Del,0) Del,a.LineDate," &
            "ISNULL((SELECT TOP(1) TreeNum+'-'+TreeName FROM TblTree WHERE TreeID=a.TreeID),'') TreeName," &
            "ISNULL(" & ParentNameExpression("(SELECT TOP(1) TreeNum+'-'+TreeName FROM TblTree WHERE TreeID=(SELECT TOP(1) TreeID_3 FROM ViewTree WHERE TreeID=a.TreeID))") & ",'') TreeParentName," &
            "ISNULL((SELECT TOP(1) CONVERT(nvarchar,TreeCostID)+'-'+TreeCostName FROM TblTreeCost WHERE TreeCostID=a.TreeCostID),'') TreeCostName," &
            "ISNULL((SELECT TOP(1) ProjectName FROM TblProject WHERE ProjectID=a.ProjectID),'') ProjectName," &
            "ISNULL((SELECT TOP(1) CONVERT(nvarchar,GarmetraAmalID)+' - '+GarmetraAmalName FROM TblGarmetraAmal WHERE GarmetraAmalID=a.GarmetraAmalID),'') GarmetraAmalName," &
            "ISNULL((SELECT TOP(1) GarmetraAmalState FROM TblGarmetraAmal WHERE GarmetraAmalID=a.GarmetraAmalID),0) GarmetraAmalState," &
            "ISNULL(" & PartyNameExpression() & ",'') PartyName," &
            PartyIdentityExpression(False) & " AS SelectedPartyID," &
            PartyIdentityExpression(True) & " AS SelectedControlTreeID," &
            "ISNULL((SELECT TOP(1) CurrName FROM TblCurrency WHERE CurrID=a.CurrID),'') CurrName FROM TblQaid a"
    End Function

    ''' <summary>
    ''' Maps one row from an already loaded DataTable by copying it into a cloned table. Display
    ''' columns the row lacks are added, because MapPersistedLine reads those by name and would
    ''' otherwise throw. The added columns read back as empty names and state 0.
    ''' </summary>
    Friend Shared Function FromLoadedRow(row As DataRow) As VelratoQaidLineDraft
        If row Is Nothing OrElse row.RowState = DataRowState.Deleted Then Throw New ArgumentException("One loaded row required.")
        ' Cloning copies only the schema, so the added columns never change the caller's table.
        Dim source = row.Table.Clone()
        source.Rows.Add(row.ItemArray)
        For Each name In {"TreeName", "TreeParentName", "PartyName", "TreeCostName", "ProjectName", "ProjectItemName", "GarmetraAmalName", "CurrName"}
            If Not source.Columns.Contains(name) Then source.Columns.Add(name, GetType(String))
        Next
        If Not source.Columns.Contains("GarmetraAmalState") Then source.Columns.Add("GarmetraAmalState", GetType(Integer))
        Using reader = source.CreateDataReader()
            If Not reader.Read() Then Throw New ArgumentException("One loaded row required.")
            Return MapPersistedLine(reader)
        End Using
    End Function

    ''' <summary>
    ''' Builds a draft from one record through the lenient converters, so NULL or unparsable values
    ''' become 0 or empty text. The order, party and control columns are optional and read 0 when
    ''' absent. AcceptPersisted is called before the draft is returned.
    ''' </summary>
    Private Shared Function MapPersistedLine(reader As IDataRecord) As VelratoQaidLineDraft
        Dim draft = New VelratoQaidLineDraft With {
            .IDNumber = ToLong(reader("IDNumber")),
            .VelratoLineOrder = OptionalIdentity(reader, "SilaLineOrder"),
            .QaidID = ToLong(reader("QaidID")),
            .DocumentType = ToLong(reader("DocumentType")),
            .DocumentID = ToLong(reader("DocumentID")),
            .TreeID = ToLong(reader("TreeID")),
            .TreeName = Convert.ToString(reader("TreeName")),
            .TreeParentName = Convert.ToString(reader("TreeParentName")),
            .PartyName = Convert.ToString(reader("PartyName")),
            .PartyID = OptionalIdentity(reader, "SelectedPartyID"),
            .PendingControlTreeID = OptionalIdentity(reader, "SelectedControlTreeID"),
            .TreeCostID = ToLong(reader("TreeCostID")),
            .TreeCostName = Convert.ToString(reader("TreeCostName")),
            .ProjectID = ToLong(reader("ProjectID")),
            .ProjectName = Convert.ToString(reader("ProjectName")),
            .ProjectItemID = ToLong(reader("ProjectItemID")),
            .ProjectItemName = Convert.ToString(reader("ProjectItemName")),
            .GarmetraAmalID = ToLong(reader("GarmetraAmalID")),
            .GarmetraAmalName = Convert.ToString(reader("GarmetraAmalName")),
            .GarmetraAmalState = CInt(ToLong(reader("GarmetraAmalState"))),
            .GarmetraAmalHarakaType = CInt(ToLong(reader("GarmetraAmalHarakaType"))),
            .Currma = ToDecimal(reader("Currma")),
            .Currda = ToDecimal(reader("Currda")),
            .ma = ToDecimal(reader("ma")),
            .da = ToDecimal(reader("da")),
            .DocumentWait = CInt(ToLong(reader("DocumentWait"))),
            .Note = Convert.ToString(reader("Note")),
            .CurrID = ToLong(reader("CurrID")),
            .CurrName = Convert.ToString(reader("CurrName")),
            .CurrSarf = ToDecimal(reader("CurrSarf")),
            .Del = CInt(ToLong(reader("Del"))),
            .LineDate = OptionalDate(reader, "LineDate")
        }
        draft.AcceptPersisted()
        Return draft
    End Function

    ''' <summary>
    ''' Finds the column by case-insensitive name. A missing column or a NULL value gives Nothing,
    ''' and a present value keeps only its date part.
    ''' </summary>
    Private Shared Function OptionalDate(reader As IDataRecord, name As String) As Date?
        For index = 0 To reader.FieldCount - 1
            If String.Equals(reader.GetName(index), name, StringComparison.OrdinalIgnoreCase) Then
                If reader.IsDBNull(index) Then Return Nothing
                Return Convert.ToDateTime(reader.GetValue(index), CultureInfo.InvariantCulture).Date
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns 0 when the column is absent, which lets the same mapper read rows that lack the
    ''' order or party columns.
    ''' </summary>
    Private Shared Function OptionalIdentity(reader As IDataRecord, name As String) As Long
        For index = 0 To reader.FieldCount - 1
            If String.Equals(reader.GetName(index), name, StringComparison.OrdinalIgnoreCase) Then
                Return ToLong(reader(index))
            End If
        Next
        Return 0
    End Function

    ''' <summary>
    ''' Produces a fresh draft carrying the source's values through CopyPersistedValues, with only
    ''' the identity replaced.
    ''' </summary>
    Private Shared Function WithIdentity(source As VelratoQaidLineDraft, idNumber As Long) As VelratoQaidLineDraft
        Dim draft = New VelratoQaidLineDraft()
        draft.CopyPersistedValues(source)
        draft.IDNumber = idNumber
        Return draft
    End Function

    ''' <summary>
    ''' Converts through text with TryParse, so anything that is not an integer string gives 0. For
    ''' example, the text "3.5" becomes 0.
    ''' </summary>
    Private Shared Function ToLong(value As Object) As Long
        If value Is Nothing OrElse value Is DBNull.Value Then Return 0
        Dim result As Long
        Long.TryParse(Convert.ToString(value), result)
        Return result
    End Function

    ''' <summary>
    ''' Any value Convert.ToDecimal cannot handle becomes 0 instead of throwing.
    ''' </summary>
    Private Shared Function ToDecimal(value As Object) As Decimal
        If value Is Nothing OrElse value Is DBNull.Value Then Return 0D
        Try
            Return Convert.ToDecimal(value)
        Catch
            Return 0D
        End Try
    End Function
End Class
