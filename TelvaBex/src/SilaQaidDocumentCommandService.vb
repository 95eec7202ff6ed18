' Changes the state of manual journal documents in SQL Server: soft delete, moving a document
' between approved (wait 0) and waiting (wait 1), saving header edits, and deleting single draft
' lines. Each public Try method captures a CurrentAuthority and passes its Allows and AllowsBranch
' methods as delegates into a shared Execute method. That method opens its own serializable
' transaction, reads the header with UPDLOCK/HOLDLOCK, checks its state and permissions, writes,
' then reads it again and checks again before committing. The Within variants run the same steps
' inside a transaction the caller owns. Results are reason codes, where an empty string means
' success.
Imports System.Data.SqlClient
Imports System.Globalization

''' <summary>
''' The only instance state is the connection string. The shared members carry no state, so other
''' services can call them with their own connection and transaction.
''' </summary>
Friend NotInheritable Class SilaQaidDocumentCommandService
    ''' <summary>
    ''' Used only to open new connections. CurrentAuthority compares its own captured connection
    ''' string against the application's live connection instead, so these two strings are checked
    ''' independently.
    ''' </summary>
    Private ReadOnly _connectionString As String

    Public Sub New(connectionString As String)
        ' A null or blank string fails here, when the service is built, instead of later inside a
        ' Try method where it would turn into a generic exception reason code.
        If String.IsNullOrWhiteSpace(connectionString) Then Throw New ArgumentException("A database connection string is required.", NameOf(connectionString))
        _connectionString = connectionString
    End Sub

    ''' <summary>
    ''' Soft-deletes the whole document. It returns False with a reason code instead of throwing. A
    ''' non-positive id is rejected before any authority capture or database work takes place.
    ''' </summary>
    Public Function TrySoftDelete(qaidID As Long, ByRef reasonCode As String) As Boolean
        reasonCode = ""
        If qaidID <= 0 Then
            reasonCode = "INVALID_QAID"
            Return False
        End If

        ' The authority is captured on every call. A Nothing result means the current user's
        ' permission snapshot could not be trusted, and nothing is attempted.
        Dim au As CurrentAuthority = CurrentAuthority.TryCapture()
        If au Is Nothing Then
            reasonCode = "AUTHORITY_NOT_AVAILABLE"
            Return False
        End If

        ' AddressOf au.Allows binds the delegate to this captured instance. Every permission check
        ' inside the transaction is therefore made against the actor, connection and identity
        ' recorded at capture. An expected sheet of 0 passes the guard in ExecuteManualDelete,
        ' which rejects only negative values.
        Return ExecuteManualDelete(_connectionString, qaidID, 0, AddressOf au.Allows, reasonCode)
    End Function

    ''' <summary>
    ''' documentWait 0 approves the document and 1 returns it to waiting. The caller-supplied
    ''' editUser must equal the captured actor, because it is later written to EditUser and checked
    ''' after the update. No header edits are passed.
    ''' </summary>
    Public Function TrySetPostingState(qaidID As Long, documentType As Long, documentWait As Integer, editUser As Long, ByRef reasonCode As String) As Boolean
        Dim au As CurrentAuthority = CurrentAuthority.TryCapture()
        If au Is Nothing OrElse au.Actor <> editUser Then
            reasonCode = "AUTHORITY_NOT_AVAILABLE"
            Return False
        End If
        Return ExecuteManualPostingCore(_connectionString, qaidID, documentType, documentWait, editUser, Nothing, AddressOf au.Allows, AddressOf au.AllowsBranch, reasonCode)
    End Function

    ''' <summary>
    ''' Saves header edits and changes the posting state in one transaction. The actor comes from
    ''' the captured authority, not from the caller. A missing authority and missing edits share the
    ''' HEADER_SNAPSHOT_REQUIRED code.
    ''' </summary>
    Friend Function TrySaveHeaderAndSetPostingState(qaidID As Long, sheetID As Long, documentWait As Integer, edits As SilaJournalHeaderEdit, ByRef reasonCode As String) As Boolean
        Dim au As CurrentAuthority = CurrentAuthority.TryCapture()
        If au Is Nothing OrElse edits Is Nothing Then
            reasonCode = "HEADER_SNAPSHOT_REQUIRED"
            Return False
        End If
        Return ExecuteManualPostingCore(_connectionString, qaidID, sheetID, documentWait, au.Actor, edits, AddressOf au.Allows, AddressOf au.AllowsBranch, reasonCode)
    End Function

    ''' <summary>
    ''' On success, treeID returns the TreeID that the deleted line carried. On any failure it stays
    ''' 0, so callers must check the return value before using it.
    ''' </summary>
    Public Function TryDeleteEditableLine(qaidID As Long, sheetID As Long, lineID As Long, ByRef treeID As Long, ByRef reasonCode As String) As Boolean
        treeID = 0
        Dim au As CurrentAuthority = CurrentAuthority.TryCapture()
        If au Is Nothing Then
            reasonCode = "AUTHORITY_NOT_AVAILABLE"
            Return False
        End If
        Return ExecuteEditableLineDelete(_connectionString, qaidID, sheetID, lineID, AddressOf au.Allows, treeID, reasonCode)
    End Function

    ''' <summary>
    ''' Returns an empty string when the header exists, is a live draft (DocumentWait 1, not
    ''' deleted, not reviewed) and the caller may perform "EditDraft". Otherwise it returns the
    ''' first failing reason. record is assigned before the state and permission checks, so it can
    ''' be non-null even when a reason code comes back.
    ''' </summary>
    Friend Shared Function CheckEditableManual(connection As SqlConnection, transaction As SqlTransaction, qaidID As Long, sheetID As Long, documentID As Long, authorize As Func(Of SqlConnection, SqlTransaction, VelratoJournalCommandRecordContext, String, Boolean), ByRef record As VelratoJournalCommandRecordContext) As String
        record = Nothing
        If qaidID <= 0 OrElse sheetID <= 0 OrElse documentID < 0 OrElse authorize Is Nothing Then Return "INVALID_QAID"

        record = ReadManual(connection, transaction, qaidID, sheetID)
        ' A documentID of 0 skips the document comparison. For example, passing 5 when the stored
        ' DocumentID is 6 returns HEADER_NOT_FOUND, while passing 0 accepts 6.
        If record Is Nothing OrElse (documentID > 0 AndAlso record.DocumentID <> documentID) Then Return "HEADER_NOT_FOUND"
        If record.DocumentWait <> 1 OrElse record.DeletedState <> 0 OrElse record.ReviewedState <> 0 Then Return "HEADER_NOT_EDITABLE"
        If Not authorize(connection, transaction, record, "EditDraft") Then Return "PERMISSION_DENIED"
        Return ""
    End Function

    ''' <summary>
    ''' Deletes one draft line. The steps are: check that the header is editable, lock and read the
    ''' line, delete it and capture the deleted id, confirm the id is gone, then re-check the header
    ''' before committing. Any early Return False leaves the Using block without a commit, and
    ''' disposing an uncommitted SqlTransaction rolls it back.
    ''' </summary>
    Private Shared Function ExecuteEditableLineDelete(source As String, qaidID As Long, sheetID As Long, lineID As Long, authorize As Func(Of SqlConnection, SqlTransaction, VelratoJournalCommandRecordContext, String, Boolean), ByRef treeID As Long, ByRef reasonCode As String) As Boolean
        treeID = 0
        reasonCode = ""
        If lineID <= 0 Then
            reasonCode = "INVALID_LINE"
            Return False
        End If
        Dim committed As Boolean = False
        Try
            Using connection As New SqlConnection(source)
                connection.Open()
                ' Serializable isolation, together with the lock hints below, keeps the header and
                ' line rows fixed from the first read until commit. The before and after
                ' comparisons depend on this.
                Using transaction As SqlTransaction = connection.BeginTransaction(IsolationLevel.Serializable)
                    Dim header As VelratoJournalCommandRecordContext = Nothing
                    ' Passing 0 as documentID accepts whatever DocumentID the header stores.
                    ' header.DocumentID then pins every later query in this transaction to that
                    ' document.
                    reasonCode = CheckEditableManual(connection, transaction, qaidID, sheetID, 0, authorize, header)
                    If reasonCode <> "" Then Return False

                    Dim previousTreeID As Long
                    ' The line must belong to this header's id, sheet and document and must itself
                    ' be an undeleted draft. UPDLOCK/HOLDLOCK keeps it locked until commit, so the
                    ' delete below acts on the row that was read.
                    Using readCommand As New SqlCommand("SELECT TreeID FROM dbo.TblQaid WITH(UPDLOCK,HOLDLOCK) WHERE IDNumber=@line AND QaidID=@qaid AND DocumentType=@sheet AND DocumentID=@document AND ISNULL(Del,0)=0 AND DocumentWait=1", connection, transaction)
                        readCommand.Parameters.Add("@line", SqlDbType.BigInt).Value = lineID
                        readCommand.Parameters.Add("@qaid", SqlDbType.BigInt).Value = qaidID
                        readCommand.Parameters.Add("@sheet", SqlDbType.BigInt).Value = sheetID
                        readCommand.Parameters.Add("@document", SqlDbType.BigInt).Value = header.DocumentID
                        Using reader As SqlDataReader = readCommand.ExecuteReader()
                            If Not reader.Read() OrElse reader.IsDBNull(0) Then reasonCode = "LINE_NOT_EDITABLE" : Return False
                            previousTreeID = Convert.ToInt64(reader(0))
                            ' A second readable row means the IDNumber matched more than one line,
                            ' and a TreeID of 0 or below is not accepted. Both cases refuse the
                            ' delete rather than pick one row.
                            If previousTreeID <= 0 OrElse reader.Read() Then reasonCode = "LINE_NOT_EDITABLE" : Return False
                        End Using
                    End Using

                    ' The deleted ids are collected through OUTPUT into a table variable and
                    ' returned under a distinctive column alias. ReadOneIdentity can then
                    ' recognise that result set by name among any others the batch produces.
                    Using deleteCommand As New SqlCommand("DECLARE @deleted TABLE(IDNumber bigint NOT NULL); DELETE FROM dbo.TblQaid OUTPUT deleted.IDNumber INTO @deleted WHERE IDNumber=@line AND QaidID=@qaid AND DocumentType=@sheet AND DocumentID=@document AND DocumentWait=1 AND ISNULL(Del,0)=0; SELECT IDNumber AS __SilaJournalLineDeleted FROM @deleted;", connection, transaction)
                        deleteCommand.Parameters.Add("@line", SqlDbType.BigInt).Value = lineID
                        deleteCommand.Parameters.Add("@qaid", SqlDbType.BigInt).Value = qaidID
                        deleteCommand.Parameters.Add("@sheet", SqlDbType.BigInt).Value = sheetID
                        deleteCommand.Parameters.Add("@document", SqlDbType.BigInt).Value = header.DocumentID
                        ' ReadOneIdentity returns 0 unless exactly one positive id came back.
                        ' Deleting no rows, or several rows, therefore fails this comparison.
                        If ReadOneIdentity(deleteCommand, "__SilaJournalLineDeleted") <> lineID Then reasonCode = "LINE_NOT_DELETED" : Return False
                    End Using

                    ' Counts rows with this IDNumber anywhere in the table, whatever header they
                    ' belong to. Any survivor aborts the transaction, so the success path
                    ' guarantees the id no longer exists.
                    Using verify As New SqlCommand("SELECT COUNT(1) FROM dbo.TblQaid WHERE IDNumber=@line", connection, transaction)
                        verify.Parameters.Add("@line", SqlDbType.BigInt).Value = lineID
                        If Convert.ToInt64(verify.ExecuteScalar()) <> 0 Then reasonCode = "LINE_CHANGED_DURING_DELETE" : Return False
                    End Using

                    Dim current As VelratoJournalCommandRecordContext = Nothing
                    ' The header is checked again with its DocumentID pinned. SameIdentity then
                    ' confirms that the document read after the delete is the same one read before
                    ' it.
                    reasonCode = CheckEditableManual(connection, transaction, qaidID, sheetID, header.DocumentID, authorize, current)
                    If reasonCode <> "" OrElse Not header.SameIdentity(current) Then
                        ' If CheckEditableManual passed but the identity differs, this fills in a
                        ' specific reason, so a False result never carries an empty code.
                        If reasonCode = "" Then reasonCode = "HEADER_CHANGED_DURING_COMMAND"
                        Return False
                    End If

                    ' The flag is set just before Commit. An exception thrown by Commit itself is
                    ' then reported as COMMIT_OUTCOME_UNKNOWN, because the server may have
                    ' committed, while earlier exceptions report the normal failure codes.
                    committed = True
                    transaction.Commit()
                    ' treeID is published only after a successful commit, so a rolled-back delete
                    ' never exposes a TreeID.
                    treeID = previousTreeID
                    Return True
                End Using
            End Using
        Catch ex As SqlException
            ' The SQL error number is formatted with the invariant culture, so the code has a
            ' stable form such as SQL_1205 whatever the UI culture is.
            reasonCode = If(committed, "COMMIT_OUTCOME_UNKNOWN", "SQL_" & ex.Number.ToString(CultureInfo.InvariantCulture))
            Return False
        Catch
            reasonCode = If(committed, "COMMIT_OUTCOME_UNKNOWN", "LINE_DELETE_EXCEPTION")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Walks every result set of the command and reads only single-column sets whose column name
    ''' matches field exactly, with an ordinal comparison. It counts the rows across all matching
    ''' sets and returns the value only when there is exactly one positive row. For example, rows 7
    ''' and 9 give a count of 2 and a result of 0, and a NULL row returns 0 at once.
    ''' </summary>
    Friend Shared Function ReadOneIdentity(command As SqlCommand, field As String) As Long
        Dim count As Integer = 0
        Dim value As Long = 0

        Using reader As SqlDataReader = command.ExecuteReader()
            Do
                If reader.FieldCount = 1 AndAlso String.Equals(reader.GetName(0), field, StringComparison.Ordinal) Then
                    Do While reader.Read()
                        count += 1
                        If reader.IsDBNull(0) Then Return 0
                        value = Convert.ToInt64(reader(0))
                    Loop
                End If
            Loop While reader.NextResult()
        End Using

        ' A single row holding 0 or a negative value also yields 0. Callers can therefore treat 0
        ' as "no usable identity" in every case.
        Return If(count = 1 AndAlso value > 0, value, 0)
    End Function

    ''' <summary>
    ''' Checks whether an import may write into a document, in one of two modes. When appendQaid is
    ''' positive, the existing header must be an editable draft and match expected if one is given.
    ''' Otherwise the new-document check from SilaQaidFirstLineCommitService runs with
    ''' createAuthorize. If expected is supplied, its header is then re-read and must still be a
    ''' live, unreviewed draft owned by actor with the same identity.
    ''' </summary>
    Private Shared Function CheckImportBoundary(connection As SqlConnection, transaction As SqlTransaction, sheet As Long, actor As Long, appendQaid As Long, appendDocument As Long, expected As VelratoJournalCommandRecordContext, createAuthorize As Func(Of SqlConnection, SqlTransaction, Long, Long, Boolean), editAuthorize As Func(Of SqlConnection, SqlTransaction, VelratoJournalCommandRecordContext, String, Boolean), ByRef actual As VelratoJournalCommandRecordContext) As String
        actual = Nothing
        If appendQaid > 0 Then
            Dim reason As String = CheckEditableManual(connection, transaction, appendQaid, sheet, appendDocument, editAuthorize, actual)
            If reason <> "" Then Return reason
            If expected IsNot Nothing AndAlso Not expected.SameIdentity(actual) Then Return "HEADER_CHANGED_DURING_COMMAND"
            Return ""
        End If

        ' In this mode, actual stays Nothing unless expected is supplied. Callers should not rely
        ' on it after a new-document check.
        Dim firstLine As String = SilaQaidFirstLineCommitService.CheckNewManual(connection, transaction, sheet, actor, createAuthorize)
        If firstLine <> "" Then Return firstLine
        If expected IsNot Nothing Then
            actual = ReadManual(connection, transaction, expected.QaidID, sheet)
            If actual Is Nothing OrElse Not expected.SameIdentity(actual) OrElse actual.OwnerUserNo <> actor OrElse actual.DocumentWait <> 1 OrElse actual.DeletedState <> 0 OrElse actual.ReviewedState <> 0 Then Return "HEADER_CHANGED_DURING_COMMAND"
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Soft-deletes a document. It reads and locks the header, rejects reviewed or already-deleted
    ''' documents, and authorizes "Delete". It then marks the line rows and the header deleted and
    ''' waiting, re-reads and verifies the header, and authorizes "Delete" again against the changed
    ''' record before committing.
    ''' </summary>
    Private Shared Function ExecuteManualDelete(source As String, qaidID As Long, expectedSheet As Long, authorize As Func(Of SqlConnection, SqlTransaction, VelratoJournalCommandRecordContext, String, Boolean), ByRef reasonCode As String) As Boolean
        reasonCode = ""
        ' A negative expectedSheet or a missing delegate is rejected before a connection is
        ' opened. Reviewed documents are checked before deleted ones, so a document that is both
        ' reports REVIEWED_DOCUMENT.
        If qaidID <= 0 OrElse expectedSheet < 0 OrElse authorize Is Nothing Then reasonCode = "INVALID_QAID" : Return False

        Dim committed As Boolean = False
        Try
            Using connection As New SqlConnection(source)
                connection.Open()
                Using transaction As SqlTransaction = connection.BeginTransaction(IsolationLevel.Serializable)
                    Dim record As VelratoJournalCommandRecordContext = ReadManual(connection, transaction, qaidID, expectedSheet)
                    If record Is Nothing Then reasonCode = "HEADER_NOT_FOUND" : Return False
                    If record.ReviewedState <> 0 Then reasonCode = "REVIEWED_DOCUMENT" : Return False
                    If record.DeletedState <> 0 Then reasonCode = "DOCUMENT_ALREADY_DELETED" : Return False
                    If Not authorize(connection, transaction, record, "Delete") Then reasonCode = "PERMISSION_DENIED" : Return False

                    ' Marks every TblQaid row with this QaidID as deleted and waiting. The number
                    ' of rows affected is not used, so this step also succeeds when there are no
                    ' rows.
                    Using headerCommand As New SqlCommand("UPDATE TblQaid SET Del=1, DocumentWait=1 WHERE QaidID=@QaidID", connection, transaction)
                        headerCommand.Parameters.Add("@QaidID", SqlDbType.BigInt).Value = qaidID
                        headerCommand.ExecuteNonQuery()
                    End Using
                    ' The ISNULL(Del,0)<>1 filter plus the exactly-once check make this the step
                    ' that decides the outcome. If another command deleted the header first, no
                    ' row changes and the result is HEADER_NOT_UPDATED. The identity parameters
                    ' use the stored record.SheetID, not the expectedSheet argument.
                    Using headerNoCommand As New SqlCommand("DECLARE @changed TABLE(QaidID bigint NOT NULL); UPDATE TblQaidNo SET Del=1, DocumentWait=1 OUTPUT inserted.QaidID INTO @changed WHERE QaidID=@QaidID AND DocumentType=@DocumentType AND ISNULL(Del,0)<>1; SELECT QaidID AS __SilaJournalChanged FROM @changed;", connection, transaction)
                        AddIdentityParameters(headerNoCommand, qaidID, record.SheetID)
                        If Not HeaderChangedExactlyOnce(headerNoCommand, qaidID) Then reasonCode = "HEADER_NOT_UPDATED" : Return False
                    End Using

                    Dim current As VelratoJournalCommandRecordContext = ReadManual(connection, transaction, qaidID, record.SheetID)
                    ' After the update, the header must be the same document, still unreviewed,
                    ' now deleted, and waiting. Any other state means something else changed it
                    ' inside the window.
                    If Not record.SameIdentity(current) OrElse current.ReviewedState <> 0 OrElse current.DeletedState <> 1 OrElse current.DocumentWait <> 1 Then reasonCode = "HEADER_CHANGED_DURING_COMMAND" : Return False
                    ' The second check uses the post-update record. A denial here gets its own
                    ' code, PERMISSION_CHANGED, so it can be told apart from a denial before any
                    ' write.
                    If Not authorize(connection, transaction, current, "Delete") Then reasonCode = "PERMISSION_CHANGED" : Return False

                    committed = True
                    transaction.Commit()
                    Return True
                End Using
            End Using
        Catch ex As SqlException
            reasonCode = If(committed, "COMMIT_OUTCOME_UNKNOWN", "SQL_" & ex.Number.ToString(CultureInfo.InvariantCulture))
            Return False
        Catch
            reasonCode = If(committed, "COMMIT_OUTCOME_UNKNOWN", "COMMAND_EXCEPTION")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Passes Nothing for the branch delegate. If the header table has a BranchID column,
    ''' ExecuteManualPostingWithinCore then returns BRANCH_SCOPE_DENIED at its branch check.
    ''' </summary>
    Private Shared Function ExecuteManualPosting(source As String, qaidID As Long, sheetID As Long, targetWait As Integer, actor As Long, edits As SilaJournalHeaderEdit, authorize As Func(Of SqlConnection, SqlTransaction, VelratoJournalCommandRecordContext, String, Boolean), ByRef reasonCode As String) As Boolean
        Return ExecuteManualPostingCore(source, qaidID, sheetID, targetWait, actor, edits, authorize, Nothing, reasonCode)
    End Function

    ''' <summary>
    ''' Owns the connection and the serializable transaction, and leaves every state check to
    ''' ExecuteManualPostingWithinCore. The argument checks are repeated here so that invalid input
    ''' fails before a connection is opened. The core's TRANSACTION_REQUIRED check always passes for
    ''' the transaction created here.
    ''' </summary>
    Private Shared Function ExecuteManualPostingCore(source As String, qaidID As Long, sheetID As Long, targetWait As Integer, actor As Long, edits As SilaJournalHeaderEdit, authorize As Func(Of SqlConnection, SqlTransaction, VelratoJournalCommandRecordContext, String, Boolean), branchAuthorize As Func(Of SqlConnection, SqlTransaction, VelratoJournalCommandRecordContext, Long, Boolean, Boolean), ByRef reasonCode As String) As Boolean
        reasonCode = ""
        If qaidID <= 0 OrElse sheetID <= 0 OrElse actor < 0 OrElse authorize Is Nothing Then reasonCode = "INVALID_QAID" : Return False
        If targetWait <> 0 AndAlso targetWait <> 1 Then reasonCode = "INVALID_POSTING_STATE" : Return False

        Dim committed As Boolean = False
        Try
            Using connection As New SqlConnection(source)
                connection.Open()
                Using transaction As SqlTransaction = connection.BeginTransaction(IsolationLevel.Serializable)
                    ' If the core returns False, the Using block disposes the transaction without
                    ' committing, which rolls back every write the core made.
                    If Not ExecuteManualPostingWithinCore(connection, transaction, qaidID, sheetID, targetWait, actor, edits, authorize, branchAuthorize, reasonCode) Then Return False
                    committed = True
                    transaction.Commit()
                    Return True
                End Using
            End Using
        Catch ex As SqlException
            reasonCode = If(committed, "COMMIT_OUTCOME_UNKNOWN", "SQL_" & ex.Number.ToString(CultureInfo.InvariantCulture))
            Return False
        Catch
            reasonCode = If(committed, "COMMIT_OUTCOME_UNKNOWN", "POSTING_STATE_EXCEPTION")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Runs the posting change in the caller's transaction and never commits or rolls back; the
    ''' caller owns both. The actor must equal the freshly captured authority's actor, as in
    ''' TrySetPostingState.
    ''' </summary>
    Friend Shared Function TrySetPostingStateWithin(connection As SqlConnection, transaction As SqlTransaction, qaidID As Long, sheetID As Long, targetWait As Integer, actor As Long, ByRef reasonCode As String) As Boolean
        Dim au As CurrentAuthority = CurrentAuthority.TryCapture()
        If au Is Nothing OrElse au.Actor <> actor Then
            reasonCode = "AUTHORITY_NOT_AVAILABLE"
            Return False
        End If
        Return ExecuteManualPostingWithinCore(connection, transaction, qaidID, sheetID, targetWait, actor, Nothing, AddressOf au.Allows, AddressOf au.AllowsBranch, reasonCode)
    End Function

    ''' <summary>
    ''' Approves a cash or card settlement (target wait 0) in the caller's transaction. The
    ''' authorize lambda sends "Approve" checks to AllowsNewCashSettlement, using the record's sheet
    ''' or else the sheet argument. Any other action, such as the extra "Edit" check made when
    ''' approving a deleted header, goes to AllowsCashSettlement.
    ''' </summary>
    Friend Shared Function PostCashSettlementWithin(connection As SqlConnection, transaction As SqlTransaction, qaid As Long, sheet As Long, frame As CurrentAuthority, card As Boolean, ByRef reason As String) As Boolean
        If frame Is Nothing Then reason = "AUTHORITY_NOT_AVAILABLE" : Return False
        Return ExecuteManualPostingWithinCore(connection, transaction, qaid, sheet, 0, frame.Actor, Nothing,
            Function(c, t, r, a)
                ' The action comparison ignores case, so "approve" and "Approve" take the same
                ' path.
                If Not String.Equals(a, "Approve", StringComparison.OrdinalIgnoreCase) Then Return frame.AllowsCashSettlement(c, t, r, a, card)
                Return frame.AllowsNewCashSettlement(c, t, If(r Is Nothing, sheet, r.SheetID), frame.Actor, card)
            End Function,
            AddressOf frame.AllowsBranch, reason)
    End Function

    ''' <summary>
    ''' Does the posting work on an open serializable transaction. It reads and checks the header,
    ''' chooses the permission action, plans branch synchronisation, and updates the lines and the
    ''' header with exactly-once confirmation. On approval it fills empty line dates and rewrites
    ''' line branches if needed. Finally it re-reads the header and requires the expected state, the
    ''' same identity, unchanged other columns, and still-valid permissions.
    ''' </summary>
    Private Shared Function ExecuteManualPostingWithinCore(connection As SqlConnection, transaction As SqlTransaction, qaidID As Long, sheetID As Long, targetWait As Integer, actor As Long, edits As SilaJournalHeaderEdit, authorize As Func(Of SqlConnection, SqlTransaction, VelratoJournalCommandRecordContext, String, Boolean), branchAuthorize As Func(Of SqlConnection, SqlTransaction, VelratoJournalCommandRecordContext, Long, Boolean, Boolean), ByRef reasonCode As String) As Boolean
        reasonCode = ""
        ' The transaction must belong to this connection, be open and be serializable. The locked
        ' reads here and the after-update comparison rely on rows staying fixed until the caller
        ' commits.
        If connection Is Nothing OrElse transaction Is Nothing OrElse transaction.Connection IsNot connection OrElse connection.State <> ConnectionState.Open OrElse transaction.IsolationLevel <> IsolationLevel.Serializable Then reasonCode = "TRANSACTION_REQUIRED" : Return False
        If qaidID <= 0 OrElse sheetID <= 0 OrElse actor < 0 OrElse authorize Is Nothing Then reasonCode = "INVALID_QAID" : Return False
        If targetWait <> 0 AndAlso targetWait <> 1 Then reasonCode = "INVALID_POSTING_STATE" : Return False

        ' The full header row is kept as a DataTable. edits.Matches compares against it to detect
        ' edits prepared from an older version, and PostedHeaderMatches later compares it column
        ' by column with the re-read row.
        Dim beforeData As DataTable = ReadManualHeader(connection, transaction, qaidID)
        Dim beforeRecord As VelratoJournalCommandRecordContext = Nothing
        If beforeData.Rows.Count <> 1 OrElse Not VelratoJournalCommandRecordContext.TryCreate(beforeData.Rows(0), qaidID, sheetID, beforeRecord) Then reasonCode = "HEADER_NOT_FOUND" : Return False
        If beforeRecord.ReviewedState <> 0 Then reasonCode = "REVIEWED_DOCUMENT" : Return False
        If edits IsNot Nothing AndAlso Not edits.Matches(beforeData) Then reasonCode = "STALE_HEADER" : Return False

        ' With targetWait 0 the action is "Approve". With targetWait 1 it is "Edit" for a deleted
        ' header, which restores it as waiting, and "Cancel" for a live header, which returns it
        ' from approved to waiting.
        Dim action As String = If(targetWait = 0, "Approve", If(beforeRecord.DeletedState = 1, "Edit", "Cancel"))
        If Not authorize(connection, transaction, beforeRecord, action) Then reasonCode = "PERMISSION_DENIED" : Return False

        Dim targetBranch As Long = 0
        Dim hasTargetBranch, changeBranch, changeHeader, trustCurrentHeader As Boolean
        Dim explicitBranchChange As Boolean = edits IsNot Nothing AndAlso edits.HasBranchChange
        ' Branch handling runs only when the header table has a BranchID column. targetBranch
        ' starts as the stored value and is replaced by the edit's target when the edit changes
        ' the branch. An unparsable value of either kind returns INVALID_BRANCH.
        If beforeData.Columns.Contains("BranchID") Then
            If Not SilaJournalHeaderEdit.TryBranchValue(beforeData.Rows(0)("BranchID"), targetBranch) OrElse (explicitBranchChange AndAlso Not edits.TryGetBranchTarget(targetBranch)) Then reasonCode = "INVALID_BRANCH" : Return False
            If branchAuthorize Is Nothing OrElse Not branchAuthorize(connection, transaction, beforeRecord, targetBranch, explicitBranchChange) Then reasonCode = "BRANCH_SCOPE_DENIED" : Return False
            ' PlanBranchSync reports whether line branches can be synchronised (hasTargetBranch)
            ' and whether any line differs from targetBranch (changeBranch).
            reasonCode = PlanBranchSync(connection, transaction, beforeRecord, targetBranch, hasTargetBranch, changeBranch)
            If reasonCode <> "" Then Return False
        End If
        ' Returning to waiting a header that is not a live draft, without an explicit branch edit,
        ' drops any line-branch sync. Cancelling an approved document or restoring a deleted one
        ' therefore leaves line branches alone and does not trip the editable check below.
        If targetWait = 1 AndAlso Not explicitBranchChange AndAlso (beforeRecord.DocumentWait <> 1 OrElse beforeRecord.DeletedState <> 0) Then hasTargetBranch = False : changeBranch = False
        If explicitBranchChange OrElse changeBranch Then
            ' Branch writes of either kind are limited to live drafts. For example, approving an
            ' approved-state header whose lines differ from its branch returns
            ' BRANCH_HEADER_NOT_EDITABLE.
            If beforeRecord.DocumentWait <> 1 OrElse beforeRecord.DeletedState <> 0 Then reasonCode = "BRANCH_HEADER_NOT_EDITABLE" : Return False
        End If
        changeHeader = edits IsNot Nothing AndAlso edits.HasChanges
        ' The header counts as changed by this command when edits change it, when line branches
        ' will be rewritten, or when a deleted header is approved directly. Each case also needs
        ' "Edit" permission, and that permission is checked again after the update.
        trustCurrentHeader = changeHeader OrElse changeBranch OrElse (beforeRecord.DeletedState = 1 AndAlso targetWait = 0)
        If trustCurrentHeader AndAlso Not authorize(connection, transaction, beforeRecord, "Edit") Then reasonCode = "HEADER_EDIT_DENIED" : Return False

        If targetWait = 0 Then
            ' Approval needs at least one undeleted line. The lock hints keep that count valid
            ' until commit, so lines cannot be removed between this check and the update.
            Using countLines As New SqlCommand("SELECT COUNT(1) FROM TblQaid WITH(UPDLOCK,HOLDLOCK) WHERE QaidID=@QaidID AND ISNULL(Del,0)<>1", connection, transaction)
                countLines.Parameters.Add("@QaidID", SqlDbType.BigInt).Value = qaidID
                If Convert.ToInt64(countLines.ExecuteScalar()) <= 0 Then reasonCode = "NO_PERSISTED_LINES" : Return False
            End Using
        End If

        ' Every line row of the document gets the target wait state and is undeleted. This
        ' includes rows previously soft-deleted together with the header.
        Using updateHeader As New SqlCommand("UPDATE TblQaid SET Del=0,DocumentWait=@wait WHERE QaidID=@QaidID", connection, transaction)
            updateHeader.Parameters.Add("@wait", SqlDbType.Int).Value = targetWait
            updateHeader.Parameters.Add("@QaidID", SqlDbType.BigInt).Value = qaidID
            updateHeader.ExecuteNonQuery()
        End Using
        Using updateHeaderNo As New SqlCommand()
            updateHeaderNo.Connection = connection
            updateHeaderNo.Transaction = transaction
            ' AddAssignments adds its parameters to this command and returns a SET fragment. The
            ' fragment is placed directly before "Del=0", so it must end with its own separator;
            ' ApplyHeaderDeltaWithin trims exactly such a trailing comma.
            Dim headerAssignments As String = If(changeHeader, edits.AddAssignments(updateHeaderNo), "")
            ' Stamps EditUser with the actor and EditDate/EditTime from the server clock, and
            ' clears the delete audit columns. The OUTPUT table lets HeaderChangedExactlyOnce
            ' confirm that exactly this header row was updated.
            updateHeaderNo.CommandText = "DECLARE @changed TABLE(QaidID bigint NOT NULL); UPDATE dbo.TblQaidNo SET " & headerAssignments & "Del=0,DocumentWait=@wait,EditUser=@actor,EditDate=CONVERT(date,GETDATE()),EditTime=CONVERT(time(0),GETDATE()),DeleteUser=NULL,DeleteDate=NULL,DeleteTime=NULL OUTPUT inserted.QaidID INTO @changed WHERE QaidID=@QaidID AND DocumentType=@DocumentType; SELECT QaidID AS __SilaJournalChanged FROM @changed;"
            updateHeaderNo.Parameters.Add("@wait", SqlDbType.Int).Value = targetWait
            updateHeaderNo.Parameters.Add("@actor", SqlDbType.BigInt).Value = actor
            AddIdentityParameters(updateHeaderNo, qaidID, sheetID)
            If Not HeaderChangedExactlyOnce(updateHeaderNo, qaidID) Then reasonCode = "HEADER_NOT_UPDATED" : Return False
        End Using
        ' Done after the header update, so lines without a LineDate take the DocumentDate the
        ' header now holds, including any date set by the edits.
        If targetWait = 0 Then FillEmptyLineDatesWithin(connection, transaction, qaidID, sheetID)

        If hasTargetBranch Then
            If changeBranch Then
                ' Rewrites only lines whose branch differs, treating NULL as 0. Through
                ' AddBranchParameters, a target of 0 is stored as NULL.
                Using updateBranch As New SqlCommand("UPDATE dbo.TblQaid SET BranchID=@branch WHERE QaidID=@qaid AND DocumentType=@sheet AND DocumentID=@document AND ISNULL(BranchID,0)<>@value", connection, transaction)
                    AddBranchParameters(updateBranch, beforeRecord, targetBranch)
                    updateBranch.ExecuteNonQuery()
                End Using
            End If
        End If

        If hasTargetBranch Then
            Dim okBranch As Boolean, stillDiffers As Boolean
            ' The plan is run again after the writes. It must now report that synchronisation is
            ' possible and that no line differs, which catches rows added or changed that the
            ' update did not reach.
            reasonCode = PlanBranchSync(connection, transaction, beforeRecord, targetBranch, okBranch, stillDiffers)
            If reasonCode <> "" OrElse Not okBranch OrElse stillDiffers Then
                If reasonCode = "" Then reasonCode = "BRANCH_CHANGED_DURING_COMMAND"
                Return False
            End If
        End If

        Dim afterData As DataTable = ReadManualHeader(connection, transaction, qaidID)
        Dim afterRecord As VelratoJournalCommandRecordContext = Nothing
        ' The re-read header must be the same document, unreviewed, undeleted, at the target wait
        ' state, and carry this actor as EditUser. PostedHeaderMatches must also show that no
        ' column changed other than those the edits and this command set.
        If afterData.Rows.Count <> 1 OrElse Not VelratoJournalCommandRecordContext.TryCreate(afterData.Rows(0), qaidID, sheetID, afterRecord) OrElse Not beforeRecord.SameIdentity(afterRecord) OrElse afterRecord.ReviewedState <> 0 OrElse afterRecord.DeletedState <> 0 OrElse afterRecord.DocumentWait <> targetWait OrElse Not PostedHeaderMatches(connection, transaction, beforeData, afterData, edits) OrElse afterData.Rows(0).IsNull("EditUser") OrElse Convert.ToInt64(afterData.Rows(0)("EditUser")) <> actor Then reasonCode = "HEADER_CHANGED_DURING_COMMAND" : Return False
        ' Permissions are evaluated again against the state after the update. For example,
        ' approval may change what the permission evaluator decides for the record, and a denial
        ' now rolls the command back as PERMISSION_CHANGED.
        If Not authorize(connection, transaction, afterRecord, action) OrElse (trustCurrentHeader AndAlso Not authorize(connection, transaction, afterRecord, "Edit")) Then reasonCode = "PERMISSION_CHANGED" : Return False
        ' branchAuthorize cannot be Nothing here, because the same BranchID-column condition
        ' required it to succeed at the earlier branch check.
        If beforeData.Columns.Contains("BranchID") AndAlso Not branchAuthorize(connection, transaction, afterRecord, targetBranch, explicitBranchChange) Then reasonCode = "BRANCH_PERMISSION_CHANGED" : Return False
        Return True
    End Function

    ''' <summary>
    ''' Compares the header before and after with SilaJournalHeaderEdit.MatchesCommitted. It first
    ''' drops columns that sys.columns reports as computed, generated-always, or matching the
    ''' type-id filter, because the server sets those values and they would differ even when nothing
    ''' else changed.
    ''' </summary>
    Private Shared Function PostedHeaderMatches(connection As SqlConnection, transaction As SqlTransaction, before As DataTable, after As DataTable, edits As SilaJournalHeaderEdit) As Boolean
        If before Is Nothing OrElse after Is Nothing Then Return False
        Dim expected As DataTable = before.Copy()
        Dim actual As DataTable = after.Copy()
        ' Copies carry the source's primary key and constraints, and DataTable refuses to remove a
        ' column that belongs to one. Clearing both allows any column to be removed below.
        expected.PrimaryKey = New DataColumn() {}
        actual.PrimaryKey = New DataColumn() {}
        expected.Constraints.Clear()
        actual.Constraints.Clear()
        Using command As New SqlCommand("SELECT name FROM sys.columns WHERE object_id=OBJECT_ID(N'dbo.TblQaidNo') AND (is_computed=1 OR system_type_id=189 OR generated_always_type<>0)", connection, transaction)
            Using reader As SqlDataReader = command.ExecuteReader()
                Do While reader.Read()
                    Dim name As String = reader.GetString(0)
                    If expected.Columns.Contains(name) Then expected.Columns.Remove(name)
                    If actual.Columns.Contains(name) Then actual.Columns.Remove(name)
                Loop
            End Using
        End Using
        Return SilaJournalHeaderEdit.MatchesCommitted(expected, actual, edits)
    End Function

    Private Shared Sub AddBranchParameters(command As SqlCommand, record As VelratoJournalCommandRecordContext, branch As Long)
        command.Parameters.Add("@qaid", SqlDbType.BigInt).Value = record.QaidID
        command.Parameters.Add("@sheet", SqlDbType.BigInt).Value = record.SheetID
        command.Parameters.Add("@document", SqlDbType.BigInt).Value = record.DocumentID
        command.Parameters.Add("@value", SqlDbType.BigInt).Value = branch
        command.Parameters.Add("@branch", SqlDbType.BigInt).Value = If(branch = 0, DBNull.Value, CObj(branch))
    End Sub

    ''' <summary>
    ''' Returns an empty string with sync False when TblQaid has no BranchID column and the target
    ''' is 0. A positive target on that schema returns BRANCH_SCHEMA_REQUIRED. Otherwise every line
    ''' of the QaidID must carry the header's sheet and document before sync is set; differs reports
    ''' whether any line's branch is not the target.
    ''' </summary>
    Private Shared Function PlanBranchSync(connection As SqlConnection, transaction As SqlTransaction, record As VelratoJournalCommandRecordContext, target As Long, ByRef sync As Boolean, ByRef differs As Boolean) As String
        sync = False : differs = False
        Using schema As New SqlCommand("SELECT CASE WHEN COL_LENGTH(N'dbo.TblQaid',N'BranchID') IS NULL THEN 0 ELSE 1 END", connection, transaction)
            If Convert.ToInt32(schema.ExecuteScalar()) = 0 Then Return If(target > 0, "BRANCH_SCHEMA_REQUIRED", "")
        End Using

        Using mismatch As New SqlCommand("SELECT COUNT(1) FROM dbo.TblQaid WITH(UPDLOCK,HOLDLOCK) WHERE QaidID=@qaid AND (DocumentType IS NULL OR DocumentType<>@sheet OR DocumentID IS NULL OR DocumentID<>@document)", connection, transaction)
            AddBranchParameters(mismatch, record, target)
            ' A line under this QaidID with a NULL or different sheet or document blocks the whole
            ' plan. A branch rewrite scoped by sheet and document would not reach such a line.
            If Convert.ToInt64(mismatch.ExecuteScalar()) <> 0 Then Return "LINE_IDENTITY_MISMATCH"
            ' The same command object is reused with new text, so the parameters added above carry
            ' over to the second query.
            mismatch.CommandText = "SELECT COUNT(1) FROM dbo.TblQaid WITH(UPDLOCK,HOLDLOCK) WHERE QaidID=@qaid AND DocumentType=@sheet AND DocumentID=@document AND ISNULL(BranchID,0)<>@value"
            differs = Convert.ToInt64(mismatch.ExecuteScalar()) <> 0
        End Using
        sync = True : Return ""
    End Function

    ''' <summary>
    ''' Returns the full locked header row plus the sheet's base type under the alias
    ''' __SilaJournalType. Because of the inner join, a header whose sheet has no TblSheet row comes
    ''' back as an empty table, just like a missing header.
    ''' </summary>
    Friend Shared Function ReadManualHeader(connection As SqlConnection, transaction As SqlTransaction, qaidID As Long) As DataTable
        Dim data As New DataTable()
        Using cm As New SqlCommand("SELECT q.*,s.DocumentType AS __SilaJournalType FROM dbo.TblQaidNo q WITH(UPDLOCK,HOLDLOCK) JOIN dbo.TblSheet s WITH(HOLDLOCK) ON s.SheetID=q.DocumentType WHERE q.QaidID=@QaidID", connection, transaction)
            cm.Parameters.Add("@QaidID", SqlDbType.BigInt).Value = qaidID
            Using r As SqlDataReader = cm.ExecuteReader()
                data.Load(r)
            End Using
        End Using
        Return data
    End Function

    ''' <summary>
    ''' Applies header edits only, with no state or permission checks, so the caller must already
    ''' hold the header in a valid state. No changes, or an empty assignment list, returns True
    ''' without running any SQL.
    ''' </summary>
    Friend Shared Function ApplyHeaderDeltaWithin(connection As SqlConnection, transaction As SqlTransaction, record As VelratoJournalCommandRecordContext, edits As SilaJournalHeaderEdit) As Boolean
        If edits Is Nothing OrElse Not edits.HasChanges Then Return True
        Using cm As New SqlCommand()
            cm.Connection = connection
            cm.Transaction = transaction
            ' The trailing comma is trimmed because nothing follows the assignments here, unlike
            ' the posting update which appends Del=0.
            Dim assignments As String = edits.AddAssignments(cm).TrimEnd(","c)
            If assignments = "" Then Return True
            cm.CommandText = "DECLARE @changed TABLE(QaidID bigint NOT NULL); UPDATE dbo.TblQaidNo SET " & assignments & " OUTPUT inserted.QaidID INTO @changed WHERE QaidID=@qaid AND DocumentType=@sheet AND DocumentID=@document; SELECT QaidID AS __SilaJournalChanged FROM @changed;"
            cm.Parameters.Add("@qaid", SqlDbType.BigInt).Value = record.QaidID
            cm.Parameters.Add("@sheet", SqlDbType.BigInt).Value = record.SheetID
            cm.Parameters.Add("@document", SqlDbType.BigInt).Value = record.DocumentID
            Return HeaderChangedExactlyOnce(cm, record.QaidID)
        End Using
    End Function

    ''' <summary>
    ''' Any matching row holding NULL or another QaidID returns False at once. Otherwise the rows
    ''' across all result sets with the alias __SilaJournalChanged must total exactly one.
    ''' </summary>
    Friend Shared Function HeaderChangedExactlyOnce(command As SqlCommand, expectedQaid As Long) As Boolean
        Dim count As Integer = 0
        Using r As SqlDataReader = command.ExecuteReader()
            Do
                If r.FieldCount = 1 AndAlso String.Equals(r.GetName(0), "__SilaJournalChanged", StringComparison.Ordinal) Then
                    Do While r.Read()
                        If r.IsDBNull(0) OrElse Convert.ToInt64(r(0)) <> expectedQaid Then Return False
                        count += 1
                    Loop
                End If
            Loop While r.NextResult()
        End Using
        Return count = 1
    End Function

    ''' <summary>
    ''' Reads the columns VelratoJournalCommandRecordContext.TryCreate needs, with the same locks
    ''' and join as ReadManualHeader. It returns Nothing when there is no row, more than one row, or
    ''' TryCreate rejects the row for expectedSheet.
    ''' </summary>
    Friend Shared Function ReadManual(connection As SqlConnection, transaction As SqlTransaction, qaidID As Long, expectedSheet As Long) As VelratoJournalCommandRecordContext
        Dim data As New DataTable()
        Using cm As New SqlCommand("SELECT q.QaidID,q.DocumentType,q.DocumentID,q.SaveUser,q.DocumentWait,q.Del,q.QaidDon,s.DocumentType AS __SilaJournalType FROM dbo.TblQaidNo q WITH(UPDLOCK,HOLDLOCK) JOIN dbo.TblSheet s WITH(HOLDLOCK) ON s.SheetID=q.DocumentType WHERE q.QaidID=@QaidID", connection, transaction)
            cm.Parameters.Add("@QaidID", SqlDbType.BigInt).Value = qaidID
            Using r As SqlDataReader = cm.ExecuteReader()
                data.Load(r)
            End Using
        End Using
        Dim record As VelratoJournalCommandRecordContext = Nothing
        If data.Rows.Count <> 1 OrElse Not VelratoJournalCommandRecordContext.TryCreate(data.Rows(0), qaidID, expectedSheet, record) Then Return Nothing
        Return record
    End Function

    ''' <summary>
    ''' Soft-deletes inside the caller's transaction without any permission, review or ownership
    ''' checks; the caller must have made them. Only the header update's row count decides the
    ''' result.
    ''' </summary>
    Friend Shared Function SoftDeleteWithin(connection As SqlConnection, transaction As SqlTransaction, qaidID As Long) As String
        If qaidID <= 0 Then Return "INVALID_QAID"
        Using headerCommand As New SqlCommand("UPDATE TblQaid SET Del=1, DocumentWait=1 WHERE QaidID=@QaidID", connection, transaction)
            headerCommand.Parameters.Add("@QaidID", SqlDbType.BigInt).Value = qaidID
            headerCommand.ExecuteNonQuery()
        End Using
        Using headerNoCommand As New SqlCommand("UPDATE TblQaidNo SET Del=1, DocumentWait=1 WHERE QaidID=@QaidID AND ISNULL(Del,0)<>1", connection, transaction)
            headerNoCommand.Parameters.Add("@QaidID", SqlDbType.BigInt).Value = qaidID
            ' This relies on ExecuteNonQuery's affected-row count. A header that is already
            ' deleted matches no row and returns HEADER_NOT_UPDATED.
            If headerNoCommand.ExecuteNonQuery() <> 1 Then Return "HEADER_NOT_UPDATED"
        End Using
        Return ""
    End Function

    ''' <summary>
    ''' Sets the posting state inside the caller's transaction without permission checks. It returns
    ''' an empty string on success. Unlike ExecuteManualPostingWithinCore, it confirms the header
    ''' update by affected-row count, not by an OUTPUT result set.
    ''' </summary>
    Friend Shared Function SetPostingStateWithin(connection As SqlConnection, transaction As SqlTransaction, qaidID As Long, documentType As Long, documentWait As Integer, editUser As Long) As String
        If qaidID <= 0 OrElse documentType <= 0 Then Return "INVALID_QAID"
        If documentWait <> 0 AndAlso documentWait <> 1 Then Return "INVALID_POSTING_STATE"

        Using existsCommand As New SqlCommand("SELECT COUNT(1) FROM TblQaidNo WITH (UPDLOCK,HOLDLOCK) WHERE QaidID=@QaidID AND DocumentType=@DocumentType", connection, transaction)
            AddIdentityParameters(existsCommand, qaidID, documentType)
            ' The locked count must be exactly 1, so the header exists for this sheet and stays in
            ' place until the caller commits.
            If Convert.ToInt32(existsCommand.ExecuteScalar()) <> 1 Then Return "HEADER_NOT_FOUND"
        End Using

        If documentWait = 0 Then
            Using countLines As New SqlCommand("SELECT COUNT(1) FROM TblQaid WHERE QaidID=@QaidID AND ISNULL(Del,0)<>1", connection, transaction)
                countLines.Parameters.Add("@QaidID", SqlDbType.BigInt).Value = qaidID
                If Convert.ToInt32(countLines.ExecuteScalar()) <= 0 Then Return "NO_PERSISTED_LINES"
            End Using
        End If

        Using headerCommand As New SqlCommand("UPDATE TblQaid SET Del=0, DocumentWait=@DocumentWait WHERE QaidID=@QaidID", connection, transaction)
            headerCommand.Parameters.Add("@DocumentWait", SqlDbType.Int).Value = documentWait
            headerCommand.Parameters.Add("@QaidID", SqlDbType.BigInt).Value = qaidID
            headerCommand.ExecuteNonQuery()
        End Using

        Using headerNoCommand As New SqlCommand("UPDATE TblQaidNo SET Del=0, DocumentWait=@DocumentWait, EditUser=@EditUser, EditDate=CONVERT(date,GETDATE()), EditTime=CONVERT(time(0),GETDATE()), DeleteUser=NULL, DeleteDate=NULL, DeleteTime=NULL WHERE QaidID=@QaidID AND DocumentType=@DocumentType", connection, transaction)
            headerNoCommand.Parameters.Add("@DocumentWait", SqlDbType.Int).Value = documentWait
            ' A negative editUser is stored as 0. For example, -1 becomes 0 and 12 stays 12.
            headerNoCommand.Parameters.Add("@EditUser", SqlDbType.BigInt).Value = Math.Max(0L, editUser)
            AddIdentityParameters(headerNoCommand, qaidID, documentType)
            If headerNoCommand.ExecuteNonQuery() <> 1 Then Return "HEADER_NOT_UPDATED"
        End Using
        If documentWait = 0 Then FillEmptyLineDatesWithin(connection, transaction, qaidID, documentType)
        Return ""
    End Function

    ''' <summary>
    ''' On undeleted lines without a LineDate, copies the header's DocumentDate into LineDate;
    ''' existing dates and headers without a date are left alone. The UPDATE sits inside
    ''' sp_executesql behind a COL_LENGTH test, so it is compiled only when TblQaid has a LineDate
    ''' column.
    ''' </summary>
    Friend Shared Sub FillEmptyLineDatesWithin(connection As SqlConnection, transaction As SqlTransaction, qaidID As Long, documentType As Long)
        If qaidID <= 0 Then Return
        Using forwardFillCommand As New SqlCommand("IF COL_LENGTH(N'dbo.TblQaid',N'LineDate') IS NOT NULL EXEC sys.sp_executesql N'UPDATE q SET q.LineDate=n.DocumentDate FROM dbo.TblQaid q JOIN dbo.TblQaidNo n ON n.QaidID=q.QaidID WHERE q.QaidID=@QaidID AND n.DocumentType=@DocumentType AND q.LineDate IS NULL AND ISNULL(q.Del,0)<>1 AND n.DocumentDate IS NOT NULL',N'@QaidID bigint,@DocumentType bigint',@QaidID=@QaidID,@DocumentType=@DocumentType", connection, transaction)
            AddIdentityParameters(forwardFillCommand, qaidID, documentType)
            forwardFillCommand.ExecuteNonQuery()
        End Using
    End Sub

    Private Shared Sub AddIdentityParameters(command As SqlCommand, qaidID As Long, documentType As Long)
        command.Parameters.Add("@QaidID", SqlDbType.BigInt).Value = qaidID
        command.Parameters.Add("@DocumentType", SqlDbType.BigInt).Value = documentType
    End Sub

    ''' <summary>
    ''' A snapshot of the signed-in actor taken at capture: the application connection string,
    ''' permission identity, source binding and current branch. Each check made through
    ''' AllowsContext compares the identity values with the live ones and denies on any difference.
    ''' Several checks also deny when the branch has moved since capture.
    ''' </summary>
    Friend NotInheritable Class CurrentAuthority
        Public ReadOnly Actor As Long
        ''' <summary>
        ''' The captured application connection string. AllowsContext requires it to be equal, by
        ''' ordinal comparison, to the live one on every check.
        ''' </summary>
        Private ReadOnly Source As String
        Private ReadOnly PermissionIdentity As String
        Private ReadOnly SourceBinding As String
        ''' <summary>
        ''' The branch recorded at capture. Many checks return False as soon as the current branch
        ''' value no longer equals it.
        ''' </summary>
        Private ReadOnly BranchAtCapture As Long

        Private Sub New(actorValue As Long, sourceValue As String, identityValue As String, bindingValue As String)
            Actor = actorValue
            Source = sourceValue
            PermissionIdentity = identityValue
            SourceBinding = bindingValue
            BranchAtCapture = CLng(OBJ.ToDec(CurrentBranchID, Nothing))
        End Sub

        ''' <summary>
        ''' Returns Nothing when the application connection is missing, the actor number is
        ''' negative, or the permission snapshot is absent, failed to load, belongs to another user,
        ''' has no store, or has a blank source binding. Exceptions are logged under
        ''' settlement.authority.capture and also give Nothing.
        ''' </summary>
        Public Shared Function TryCapture() As CurrentAuthority
            Try
                If OBJ Is Nothing OrElse OBJ.SQLconn Is Nothing Then Return Nothing

                Dim actorValue As Long = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
                Dim snapshot As SilaPermissionSnapshot = SilaPermissionSubject.Current().Snapshot
                If actorValue < 0 OrElse snapshot Is Nothing OrElse snapshot.UserNo <> actorValue OrElse snapshot.LoadFailed OrElse snapshot.StoreUnavailable OrElse String.IsNullOrWhiteSpace(snapshot.NativeSourceBinding) Then Return Nothing
                Return New CurrentAuthority(actorValue, OBJ.SQLconn.ConnectionString, VelratoWorkspaceAuthorizationService.CurrentPermissionIdentity(), snapshot.NativeSourceBinding)
            Catch ex As Exception
                VelratoFailureDiagnostics.Capture(ex, "settlement.authority.capture", "", Nothing)
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' The request actor must be the captured actor. The new-document and existing-document
        ''' checks in CheckImportBoundary then run through this instance's AllowsNewManual and
        ''' Allows.
        ''' </summary>
        Friend Function ValidateImportBoundary(connection As SqlConnection, transaction As SqlTransaction, sheet As Long, requestActor As Long, appendQaid As Long, appendDocument As Long, expected As VelratoJournalCommandRecordContext, ByRef actual As VelratoJournalCommandRecordContext) As String
            actual = Nothing
            If requestActor <> Actor Then Return "AUTHORITY_NOT_AVAILABLE"
            Return CheckImportBoundary(connection, transaction, sheet, requestActor, appendQaid, appendDocument, expected, AddressOf AllowsNewManual, AddressOf Allows, actual)
        End Function

        ''' <summary>
        ''' Only the actor may own a new manual journal. The context is checked for "Create", which
        ''' AllowsContext turns into the key accounting.journal.create.
        ''' </summary>
        Public Function AllowsNewManual(connection As SqlConnection, transaction As SqlTransaction, sheet As Long, owner As Long) As Boolean
            If owner <> Actor Then Return False
            Return AllowsContext(connection, transaction, New VelratoPermissionContext() With {
                .ResourceKey = "accounting.journal",
                .OwnerUserNo = owner,
                .SheetID = sheet},
                "Create", "")
        End Function

        ''' <summary>
        ''' Besides create permission, the line's account must be visible under the user's
        ''' tree-selection predicate. Missing program or user settings, or any exception, give
        ''' False.
        ''' </summary>
        Friend Function AllowsCopyLine(connection As SqlConnection, transaction As SqlTransaction, sheet As Long, owner As Long, line As VelratoQaidLineDraft) As Boolean
            If line Is Nothing OrElse line.TreeID <= 0 OrElse Not AllowsNewManual(connection, transaction, sheet, owner) Then Return False
            Try
                If ProgDr Is Nothing OrElse UserDr Is Nothing Then Return False
                Dim where As String = FrmSearchTree.NativeSelectionPredicate(
                    CLng(OBJ.ToDec(ProgDr("TreeType"), Nothing)),
                    OBJ.ToDec(UserDr("ShowHideTree"), Nothing) <> 0,
                    OBJ.ToDec(ProgDr("ShowTreeAsTreeCost"), Nothing) = 1,
                    line.TreeCostID, True)
                ' Exactly one TblTree row must match the id together with the predicate. An
                ' account hidden by the predicate gives 0.
                Using command As New SqlCommand("SELECT COUNT(1) FROM dbo.TblTree a WITH(HOLDLOCK) WHERE a.TreeID=@tree" & where, connection, transaction)
                    command.Parameters.Add("@tree", SqlDbType.BigInt).Value = line.TreeID
                    Return Convert.ToInt32(command.ExecuteScalar()) = 1
                End Using
            Catch
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Only for "Create", and only while the branch is unchanged since capture. After Allows,
        ''' the stored header branch must fit the captured branch. For example, with a captured
        ''' branch of 0 the header must also have branch 0. With a captured branch of 3 and a header
        ''' branch of 0, the main branch is used as the target: say it is 1. It is allowed if 1
        ''' equals 3, if the session may change branches, or if the sheet's own book branch is 1 and
        ''' is allowed.
        ''' </summary>
        Friend Function AllowsNewStoredManual(connection As SqlConnection, transaction As SqlTransaction, record As VelratoJournalCommandRecordContext, action As String) As Boolean
            If action <> "Create" OrElse BranchAtCapture <> CLng(OBJ.ToDec(CurrentBranchID, Nothing)) OrElse Not Allows(connection, transaction, record, action) Then Return False
            Dim data As DataTable = SilaQaidDocumentCommandService.ReadManualHeader(connection, transaction, record.QaidID)
            If data.Rows.Count <> 1 Then Return False
            If Not data.Columns.Contains("BranchID") Then Return BranchAtCapture <= 0
            Dim target As Long
            If Not SilaJournalHeaderEdit.TryBranchValue(data.Rows(0)("BranchID"), target) Then Return False
            If BranchAtCapture <= 0 Then Return target = 0
            If target = 0 Then
                ' Picks the lowest live, unhidden main branch. With none, the decision fails
                ' closed.
                Using command As New SqlCommand("SELECT TOP(1) BranchID FROM dbo.TblBranch WITH(HOLDLOCK) WHERE Del=0 AND ISNULL(IsMainBranch,0)<>0 AND ISNULL(HideBranch,0)=0 ORDER BY BranchID", connection, transaction)
                    Dim value As Object = command.ExecuteScalar()
                    If value Is Nothing OrElse value Is DBNull.Value Then Return False
                    target = Convert.ToInt64(value)
                End Using
            End If
            Return target = BranchAtCapture OrElse SilaBranchSession.CanChangeBranch() OrElse IsOwnBookBranch(connection, transaction, record.SheetID, target)
        End Function

        ''' <summary>
        ''' True only when the sheet's own BranchID equals branch and VelratoBranchScope.BookAllowed
        ''' accepts it. Zero or negative ids and any exception return False.
        ''' </summary>
        Private Function IsOwnBookBranch(connection As SqlConnection, transaction As SqlTransaction, sheetId As Long, branch As Long) As Boolean
            If branch <= 0 OrElse sheetId <= 0 Then Return False
            Try
                Using command As New SqlCommand("SELECT ISNULL(BranchID,0) FROM dbo.TblSheet WITH(HOLDLOCK) WHERE SheetID=@sheet", connection, transaction)
                    command.Parameters.Add("@sheet", SqlDbType.BigInt).Value = sheetId
                    Dim value As Object = command.ExecuteScalar()
                    If value Is Nothing OrElse value Is DBNull.Value OrElse Convert.ToInt64(value) <> branch Then Return False
                End Using
                Return VelratoBranchScope.BookAllowed(branch)
            Catch
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Fails unless every captured identity value still matches its live value; the source
        ''' binding is re-read inside the caller's transaction. The key is either receiptViewKey or
        ''' "accounting.journal." plus the lower-cased action. For example, "EditDraft" becomes
        ''' accounting.journal.editdraft.
        ''' </summary>
        Private Function AllowsContext(connection As SqlConnection, transaction As SqlTransaction, context As VelratoPermissionContext, action As String, Optional receiptViewKey As String = "") As Boolean
            If context Is Nothing OrElse OBJ Is Nothing OrElse OBJ.SQLconn Is Nothing OrElse Actor <> VelratoWorkspaceAuthorizationService.CurrentUserNumber() OrElse Not String.Equals(Source, OBJ.SQLconn.ConnectionString, StringComparison.Ordinal) OrElse Not String.Equals(PermissionIdentity, VelratoWorkspaceAuthorizationService.CurrentPermissionIdentity(), StringComparison.Ordinal) OrElse Not String.Equals(SourceBinding, SilaPermissionPriorPolicyStore.ReadSourceBinding(connection, transaction), StringComparison.Ordinal) Then Return False
            Return SilaPermissionEvaluator.Evaluate(If(receiptViewKey = "", "accounting.journal." & action.ToLowerInvariant(), receiptViewKey), context, False).ExecuteAllowed
        End Function

        ''' <summary>
        ''' Receipts can be copied into a journal only while the branch is unchanged since capture.
        ''' Invoice-journal base types go to AllowsInvoiceJournalCopySource. Receipt types need view
        ''' permission on the receipt owner's context and exactly one live TblEsal row linking the
        ''' receipt to its journal under the branch report filter.
        ''' </summary>
        Friend Function AllowsReceiptCopySource(connection As SqlConnection, transaction As SqlTransaction, receipt As DataTable, header As DataTable) As Boolean
            If receipt Is Nothing OrElse header Is Nothing OrElse receipt.Rows.Count <> 1 OrElse header.Rows.Count <> 1 OrElse BranchAtCapture <> CLng(OBJ.ToDec(CurrentBranchID, Nothing)) Then Return False
            Dim baseType As Long = Convert.ToInt64(header.Rows(0)("__SilaJournalType"))
            If SilaQaidFirstLineCommitService.InvoiceJournalCopyType(baseType) Then Return AllowsInvoiceJournalCopySource(connection, transaction, receipt, header, baseType)
            If Not SilaQaidFirstLineCommitService.ReceiptCopyType(baseType) Then Return False
            Dim viewKey As String = SilaPermissionCatalog.ReceiptPermissionKey(baseType, "View")
            If viewKey = "" Then Return False
            Dim row As DataRow = receipt.Rows(0)
            Dim sheet As Long = Convert.ToInt64(row("DocumentType"))
            Dim document As Long = Convert.ToInt64(row("EsalID"))
            ' The resource key is the view key minus its last dotted segment. For example,
            ' a.b.view gives a.b.
            If row.IsNull("SaveUser") OrElse Not AllowsContext(connection, transaction, New VelratoPermissionContext() With {.ResourceKey = viewKey.Substring(0, viewKey.LastIndexOf("."c)), .OwnerUserNo = Convert.ToInt64(row("SaveUser")), .SheetID = sheet}, "View", viewKey) Then Return False
            ' The filter string is appended to the SQL as returned. An empty filter leaves the
            ' query limited by document, id, journal and Del only.
            Dim branch As String = VelratoBranchScope.ReportFilter("e.BranchID", "")
            Using command As New SqlCommand("SELECT COUNT(*) FROM dbo.TblEsal e WITH(HOLDLOCK) WHERE e.DocumentType=@sheet AND e.EsalID=@document AND e.QaidID=@qaid AND e.Del=0 " & branch, connection, transaction)
                command.Parameters.Add("@sheet", SqlDbType.BigInt).Value = sheet
                command.Parameters.Add("@document", SqlDbType.BigInt).Value = document
                command.Parameters.Add("@qaid", SqlDbType.BigInt).Value = Convert.ToInt64(row("QaidID"))
                Return Convert.ToInt32(command.ExecuteScalar()) = 1
            End Using
        End Function

        ''' <summary>
        ''' Base types 7 and 24 map to fixed inventory view keys; every other type takes the
        ''' catalog's document view key.
        ''' </summary>
        Friend Shared Function InvoiceJournalCopyViewKey(baseType As Long) As String
            If baseType = 7 Then Return "inventory.count.view"
            If baseType = 24 Then Return "inventory.countmemo.view"
            Return SilaPermissionCatalog.DocumentPermissionKey(baseType, "View")
        End Function

        ''' <summary>
        ''' Checks that the source invoice is live and has its id, owner and journal link set, that
        ''' its header branch is permitted, and that the actor can view it. For memo sources, the
        ''' approved memo's owner and store replace those on the invoice row. Every invoice line
        ''' must then pass the view check for its own store and the branch check.
        ''' </summary>
        Private Function AllowsInvoiceJournalCopySource(connection As SqlConnection, transaction As SqlTransaction, source As DataTable, header As DataTable, baseType As Long) As Boolean
            Dim viewKey As String = InvoiceJournalCopyViewKey(baseType), definition As VelratoPermissionDefinition = SilaPermissionCatalog.Find(viewKey)
            If definition Is Nothing OrElse source.Rows.Count <> 1 OrElse header.Rows.Count <> 1 Then Return False

            Dim row As DataRow = source.Rows(0)
            If row.IsNull("SaveUser") OrElse row.IsNull("FatoraID") OrElse row.IsNull("QaidID") OrElse row.IsNull("Del") OrElse Convert.ToInt32(row("Del")) <> 0 Then Return False
            Dim owner As Long = Convert.ToInt64(row("SaveUser"))
            Dim sheet As Long = Convert.ToInt64(row("DocumentType"))
            Dim document As Long = Convert.ToInt64(row("FatoraID"))
            Dim store As Long = If(row.Table.Columns.Contains("StoreID") AndAlso Not row.IsNull("StoreID"), Convert.ToInt64(row("StoreID")), 0)
            Dim core As New VelratoPermissionContext() With {
                .ResourceKey = definition.ResourceKey,
                .OwnerUserNo = owner,
                .SheetID = sheet,
                .StoreID = store}
            If Not AllowsCorrectionBranch(connection, transaction, row, False, Nothing) Then Return False

            ' A memo's persisted owner and store decide the permission check.
            If baseType = 24 Then
                ' The memo must have this invoice's id and journal. It must match the sheet either
                ' through SheetID, with DocumentType empty or equal, or through DocumentType alone
                ' when SheetID is empty.
                Using command As New SqlCommand("SELECT * FROM dbo.TblItemJardMemo WITH(HOLDLOCK) WHERE FatoraID=@id AND ((SheetID=@sheet AND (ISNULL(DocumentType,0)=0 OR DocumentType=@sheet)) OR (ISNULL(SheetID,0)=0 AND DocumentType=@sheet)) AND QaidID=@qaid", connection, transaction)
                    Using adapter As New SqlDataAdapter(command)
                        command.Parameters.Add("@id", SqlDbType.BigInt).Value = document
                        command.Parameters.Add("@sheet", SqlDbType.BigInt).Value = sheet
                        command.Parameters.Add("@qaid", SqlDbType.BigInt).Value = Convert.ToInt64(row("QaidID"))
                        Dim memo As New DataTable()
                        adapter.Fill(memo)
                        If memo.Rows.Count <> 1 Then Return False
                        Dim memoRow As DataRow = memo.Rows(0)
                        ' A memo with no owner or store, or marked deleted, or whose session
                        ' status is not Approved (compared without regard to case), cannot be a
                        ' copy source.
                        If memoRow.IsNull("SaveUser") OrElse memoRow.IsNull("StoreID") OrElse (Not memoRow.IsNull("Del") AndAlso Convert.ToInt32(memoRow("Del")) = 1) OrElse Not String.Equals(Convert.ToString(memoRow("SessionStatus")), "Approved", StringComparison.OrdinalIgnoreCase) Then Return False
                        owner = Convert.ToInt64(memoRow("SaveUser"))
                        core.OwnerUserNo = owner
                        core.StoreID = Convert.ToInt64(memoRow("StoreID"))
                    End Using
                End Using
            End If

            If Not AllowsContext(connection, transaction, core, "View", viewKey) Then Return False
            ' A line with no StoreID denies the copy. An invoice with no lines passes on its
            ' header checks alone.
            Using command As New SqlCommand("SELECT * FROM dbo.TblFatoraHaraka WITH(HOLDLOCK) WHERE DocumentType=@sheet AND FatoraID=@id ORDER BY IDNumber", connection, transaction)
                Using adapter As New SqlDataAdapter(command)
                    command.Parameters.Add("@sheet", SqlDbType.BigInt).Value = sheet
                    command.Parameters.Add("@id", SqlDbType.BigInt).Value = document
                    Dim lines As New DataTable()
                    adapter.Fill(lines)
                    For Each line As DataRow In lines.Rows
                        If line.IsNull("StoreID") Then Return False
                        Dim lineContext As New VelratoPermissionContext() With {
                            .ResourceKey = definition.ResourceKey,
                            .OwnerUserNo = owner,
                            .SheetID = sheet,
                            .StoreID = Convert.ToInt64(line("StoreID"))}
                        If Not AllowsContext(connection, transaction, lineContext, "View", viewKey) OrElse Not AllowsCorrectionBranch(connection, transaction, line, False, Nothing) Then Return False
                    Next
                End Using
            End Using
            Return True
        End Function

        ''' <summary>
        ''' Only for the actor's own document, and only while the branch is unchanged. The card flag
        ''' picks the resource. For example, card True gives receipts.cardsettlement with the key
        ''' receipts.cardsettlement.create.
        ''' </summary>
        Friend Function AllowsNewCashSettlement(connection As SqlConnection, transaction As SqlTransaction, sheet As Long, owner As Long, card As Boolean) As Boolean
            If owner <> Actor OrElse BranchAtCapture <> CLng(OBJ.ToDec(CurrentBranchID, Nothing)) Then Return False
            Dim key As String = If(card, "receipts.cardsettlement", "receipts.cashsettlement")
            Return AllowsContext(connection, transaction, New VelratoPermissionContext() With {
                .ResourceKey = key,
                .OwnerUserNo = owner,
                .SheetID = sheet},
                "Create", key & ".create")
        End Function

        ''' <summary>
        ''' Requires the actor to own the record, the branch to be unchanged, and permission for the
        ''' action under the settlement resource, such as receipts.cashsettlement.edit. It then
        ''' checks the stored header branch with AllowsBranch, without treating it as a change.
        ''' </summary>
        Friend Function AllowsCashSettlement(connection As SqlConnection, transaction As SqlTransaction, record As VelratoJournalCommandRecordContext, action As String, card As Boolean) As Boolean
            If record Is Nothing OrElse record.OwnerUserNo <> Actor OrElse BranchAtCapture <> CLng(OBJ.ToDec(CurrentBranchID, Nothing)) Then Return False
            Dim key As String = If(card, "receipts.cardsettlement", "receipts.cashsettlement")
            If Not AllowsContext(connection, transaction, New VelratoPermissionContext() With {
                .ResourceKey = key,
                .OwnerUserNo = record.OwnerUserNo,
                .SheetID = record.SheetID},
                action, key & "." & action.ToLowerInvariant()) Then Return False

            Dim data As DataTable = SilaQaidDocumentCommandService.ReadManualHeader(connection, transaction, record.QaidID)
            If data.Rows.Count <> 1 Then Return False
            If Not data.Columns.Contains("BranchID") Then Return BranchAtCapture <= 0
            Dim branch As Long
            If Not SilaJournalHeaderEdit.TryBranchValue(data.Rows(0)("BranchID"), branch) Then Return False
            Dim target As Long = branch
            ' Only "Create" applies the placement rule of AllowsNewStoredManual. A header branch
            ' of 0 resolves to the main branch, which must equal the captured branch unless a
            ' branch change or the sheet's own book branch allows it.
            If action = "Create" Then
                If BranchAtCapture <= 0 Then Return branch = 0
                If target = 0 Then
                    Using command As New SqlCommand("SELECT TOP(1) BranchID FROM dbo.TblBranch WITH(HOLDLOCK) WHERE Del=0 AND ISNULL(IsMainBranch,0)<>0 AND ISNULL(HideBranch,0)=0 ORDER BY BranchID", connection, transaction)
                        Dim value As Object = command.ExecuteScalar()
                        If value Is Nothing OrElse value Is DBNull.Value Then Return False
                        target = Convert.ToInt64(value)
                    End Using
                End If
                If target <> BranchAtCapture AndAlso Not SilaBranchSession.CanChangeBranch() AndAlso Not IsOwnBookBranch(connection, transaction, record.SheetID, target) Then Return False
            End If
            Return AllowsBranch(connection, transaction, record, branch, False)
        End Function

        ''' <summary>
        ''' Accepts a settlement line account in three ways. An account other than the cash account
        ''' passes if it is one of the special accounts named in TblTreeStatic, with the income
        ''' account accepted only when it equals income. The cash account must satisfy the user's
        ''' cash-box condition when there is one, or otherwise simply exist. Every other account
        ''' must pass the tree-selection predicate.
        ''' </summary>
        Friend Function AllowsCashSettlementLine(connection As SqlConnection, transaction As SqlTransaction, sheet As Long, card As Boolean, line As VelratoQaidLineDraft, cash As Long, income As Long) As Boolean
            If line Is Nothing OrElse line.TreeID <= 0 OrElse Not AllowsNewCashSettlement(connection, transaction, sheet, Actor, card) Then Return False
            Try
                Dim where As String
                If line.TreeID <> cash Then
                    ' The column name comes from a fixed choice on card, not from input, so only
                    ' the parameters vary. @card=1 also admits the card-expense account.
                    Using command As New SqlCommand("SELECT COUNT(1) FROM dbo.TblTree a WITH(HOLDLOCK) WHERE a.TreeID=@tree AND EXISTS(SELECT 1 FROM dbo.TblTreeStatic s WITH(HOLDLOCK) WHERE (@tree=@income AND @tree=s." & If(card, "TreeID_EradCard", "TreeID_EradKhazena") & ") OR @tree=s.TreeID_AjezFaied OR (@card=1 AND @tree=s.TreeID_CardMasrof))", connection, transaction)
                        command.Parameters.Add("@tree", SqlDbType.BigInt).Value = line.TreeID
                        command.Parameters.Add("@income", SqlDbType.BigInt).Value = income
                        command.Parameters.Add("@card", SqlDbType.Bit).Value = card
                        If Convert.ToInt32(command.ExecuteScalar()) = 1 Then Return True
                    End Using
                End If
                If ProgDr Is Nothing OrElse UserDr Is Nothing Then Return False
                If line.TreeID = cash Then
                    Dim khazena As String = TelvaBexModule.UserKhazenaSearchCondition(If(card, "AllowChangeCardKhazena", "AllowChangeEsalKhazena"), "a")
                    If khazena <> "" Then
                        ' The condition must begin with WHERE, and Substring(6) strips those six
                        ' characters. For example, "  WHERE a.X=1" becomes "a.X=1" after
                        ' TrimStart, and a condition without the prefix is refused.
                        If Not khazena.TrimStart().StartsWith("WHERE ", StringComparison.OrdinalIgnoreCase) Then Return False
                        Using command As New SqlCommand("SELECT COUNT(1) FROM dbo.TblTree a WITH(HOLDLOCK) WHERE a.TreeID=@tree AND (" & khazena.TrimStart().Substring(6) & ")", connection, transaction)
                            command.Parameters.Add("@tree", SqlDbType.BigInt).Value = line.TreeID
                            Return Convert.ToInt32(command.ExecuteScalar()) = 1
                        End Using
                    End If
                    Using command As New SqlCommand("SELECT COUNT(1) FROM dbo.TblTree a WITH(HOLDLOCK) WHERE a.TreeID=@tree", connection, transaction)
                        command.Parameters.Add("@tree", SqlDbType.BigInt).Value = line.TreeID
                        Return Convert.ToInt32(command.ExecuteScalar()) = 1
                    End Using
                End If
                ' The last argument here is False, whereas AllowsCopyLine passes True for the same
                ' predicate builder.
                where = FrmSearchTree.NativeSelectionPredicate(
                    CLng(OBJ.ToDec(ProgDr("TreeType"), Nothing)),
                    OBJ.ToDec(UserDr("ShowHideTree"), Nothing) <> 0,
                    OBJ.ToDec(ProgDr("ShowTreeAsTreeCost"), Nothing) = 1,
                    line.TreeCostID, False)
                Using command As New SqlCommand("SELECT COUNT(1) FROM dbo.TblTree a WITH(HOLDLOCK) WHERE a.TreeID=@tree" & where, connection, transaction)
                    command.Parameters.Add("@tree", SqlDbType.BigInt).Value = line.TreeID
                    Return Convert.ToInt32(command.ExecuteScalar()) = 1
                End Using
            Catch ex As Exception
                VelratoFailureDiagnostics.Capture(ex, "settlement.account.check", "", Nothing)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Each source line, looked up by IDNumber, must fall inside the branch report filter. When
        ''' the filter is empty or there are no rows, only the create permission decides.
        ''' </summary>
        Friend Function AllowsCashSettlementSources(connection As SqlConnection, transaction As SqlTransaction, sheet As Long, card As Boolean, rows As DataTable) As Boolean
            If rows Is Nothing OrElse Not AllowsNewCashSettlement(connection, transaction, sheet, Actor, card) Then Return False
            Dim where As String = VelratoBranchScope.ReportFilter("q.BranchID", "")
            If where = "" OrElse rows.Rows.Count = 0 Then Return True
            Using command As New SqlCommand("SELECT q.IDNumber FROM dbo.TblQaid q WITH(HOLDLOCK) WHERE q.IDNumber=@id" & where, connection, transaction)
                Dim id As SqlParameter = command.Parameters.Add("@id", SqlDbType.BigInt)
                For Each row As DataRow In rows.Rows
                    id.Value = Convert.ToInt64(row("IDNumber"))
                    ' ExecuteScalar returns Nothing when the filtered query finds no row, which
                    ' means that line lies outside the user's branches.
                    If command.ExecuteScalar() Is Nothing Then Return False
                Next
            End Using
            Return True
        End Function

        ''' <summary>
        ''' Maps 0 entries to the main branch. An empty list with a positive main branch becomes the
        ''' main branch alone, and a saved 0 also means the main branch. For example, {0,5} with
        ''' main 1 and saved 0 becomes {1,5}, which contains 1, so the result is True.
        ''' </summary>
        Private Shared Function EffectiveBranchMember(raw As IEnumerable(Of Long), main As Long, saved As Long) As Boolean
            Dim allowedBranches As List(Of Long) = If(raw, Enumerable.Empty(Of Long)()).Select(Function(value) If(value = 0, main, value)).ToList()
            If allowedBranches.Count = 0 AndAlso main > 0 Then allowedBranches.Add(main)
            Return allowedBranches.Contains(If(saved = 0, main, saved))
        End Function

        Private Function AllowsCorrectionBranch(connection As SqlConnection, transaction As SqlTransaction, row As DataRow, creating As Boolean, book As DataRow) As Boolean
            Return AllowsCorrectionBranch(connection, transaction, row, creating, book, Nothing)
        End Function

        ''' <summary>
        ''' Always allows when branch sessions are inactive, and denies once the branch has changed
        ''' since capture. The row's branch, with 0 meaning main, must be one the actor may see and
        ''' must be an active, unhidden branch. When creating, it must also match the captured
        ''' branch unless a branch change or the book's branch permits otherwise. The optional memo
        ''' caches database reads across repeated calls.
        ''' </summary>
        Private Function AllowsCorrectionBranch(connection As SqlConnection, transaction As SqlTransaction, row As DataRow, creating As Boolean, book As DataRow, memo As CorrectionBranchMemo) As Boolean
            If Not SilaBranchSession.Active() Then Return True
            If BranchAtCapture <> CLng(OBJ.ToDec(CurrentBranchID, Nothing)) Then Return False

            Dim raw As Long = 0
            ' A row without a BranchID column counts as branch 0, meaning main. A present but
            ' unparsable value denies.
            If row.Table.Columns.Contains("BranchID") AndAlso Not SilaJournalHeaderEdit.TryBranchValue(row("BranchID"), raw) Then Return False
            Dim main As Long
            Dim effective As Long
            If memo IsNot Nothing AndAlso memo.MainBranchRead Then
                main = memo.MainBranch
            Else
                Using command As New SqlCommand("SELECT TOP(1) BranchID FROM dbo.TblBranch WITH(HOLDLOCK) WHERE Del=0 AND ISNULL(IsMainBranch,0)<>0 AND ISNULL(HideBranch,0)=0 ORDER BY BranchID", connection, transaction)
                    Dim value As Object = command.ExecuteScalar()
                    If value Is Nothing OrElse value Is DBNull.Value Then Return False
                    main = Convert.ToInt64(value)
                End Using
                If memo IsNot Nothing Then
                    memo.MainBranch = main
                    memo.MainBranchRead = True
                End If
            End If
            ' For example, a row branch of 0 with main 1 gives an effective branch of 1, and a row
            ' branch of 6 stays 6.
            effective = If(raw = 0, main, raw)

            If Not SilaBranchSession.CanSeeAllBranches() Then
                If memo IsNot Nothing AndAlso memo.AllowedIdsRead Then
                    If Not EffectiveBranchMember(memo.AllowedIds, main, raw) Then Return False
                Else
                    Dim allowed As List(Of Long) = VelratoBranchService.AllowedBranchIds(connection, transaction, Actor)
                    If memo IsNot Nothing Then
                        memo.AllowedIds = allowed
                        memo.AllowedIdsRead = True
                    End If
                    If Not EffectiveBranchMember(allowed, main, raw) Then Return False
                End If
            End If

            ' The book counts as permitting the placement only when its BranchID is set, equals
            ' the effective branch, is positive, and BookAllowed accepts it.
            Dim bookMatches As Boolean = book IsNot Nothing AndAlso book.Table.Columns.Contains("BranchID") AndAlso Not book.IsNull("BranchID") AndAlso Convert.ToInt64(book("BranchID")) = effective AndAlso effective > 0 AndAlso VelratoBranchScope.BookAllowed(effective)
            ' For example, creating into effective branch 3 with a captured branch of 2 and no
            ' branch-change right succeeds only if the book's BranchID is 3 and that branch is
            ' allowed.
            If creating AndAlso effective <> BranchAtCapture AndAlso Not SilaBranchSession.CanChangeBranch() AndAlso Not bookMatches Then Return False
            ' A book tied to a non-zero branch forbids creating into any other branch, even when
            ' the session may change branches.
            If creating AndAlso book IsNot Nothing AndAlso book.Table.Columns.Contains("BranchID") AndAlso Not book.IsNull("BranchID") AndAlso Convert.ToInt64(book("BranchID")) <> 0 AndAlso Convert.ToInt64(book("BranchID")) <> effective Then Return False

            Dim activeBranch As Boolean
            ' The cached active flag is keyed by effective branch, so rows that resolve to the
            ' same branch are counted in TblBranch only once per memo.
            If memo IsNot Nothing AndAlso memo.BranchCounts.TryGetValue(effective, activeBranch) Then Return activeBranch
            Using command As New SqlCommand("SELECT COUNT(*) FROM dbo.TblBranch WITH(HOLDLOCK) WHERE BranchID=@id AND Del=0 AND ISNULL(HideBranch,0)=0", connection, transaction)
                command.Parameters.Add("@id", SqlDbType.BigInt).Value = effective
                activeBranch = Convert.ToInt32(command.ExecuteScalar()) = 1
            End Using
            If memo IsNot Nothing Then memo.BranchCounts(effective) = activeBranch
            Return activeBranch
        End Function

        ''' <summary>
        ''' Checks a production-order revision. The source header branch must be permitted, and its
        ''' sheet must exist in TblSheet with DocumentType 14. When creating, that sheet must also
        ''' not be deleted or stopped, and the branch must be valid for creation. Each stock row
        ''' must then pass the branch checks and the revision permissions for its store.
        ''' </summary>
        Friend Function AllowsManufacturingRevision(connection As SqlConnection, transaction As SqlTransaction,
                                                    header As DataRow, stock As DataTable, creating As Boolean) As Boolean
            If Actor <= 0 OrElse header Is Nothing OrElse stock Is Nothing OrElse header.IsNull("SaveUser") OrElse
               header.IsNull("StoreID") OrElse Not AllowsCorrectionBranch(connection, transaction, header, False, Nothing) Then Return False
            Dim sheet As Long = Convert.ToInt64(header("DocumentType"))
            Dim definition As New DataTable()
            Using command As New SqlCommand("SELECT * FROM dbo.TblSheet WITH(HOLDLOCK) WHERE SheetID=@id AND DocumentType=14", connection, transaction)
                Using adapter As New SqlDataAdapter(command)
                    command.Parameters.Add("@id", SqlDbType.BigInt).Value = sheet
                    adapter.Fill(definition)
                End Using
            End Using
            If definition.Rows.Count <> 1 Then Return False
            If creating AndAlso
               ((Not definition.Rows(0).IsNull("Del") AndAlso Convert.ToInt64(definition.Rows(0)("Del")) = 1) OrElse
                (Not definition.Rows(0).IsNull("StopFatoraHaraka") AndAlso Convert.ToInt64(definition.Rows(0)("StopFatoraHaraka")) = 1) OrElse
                Not AllowsCorrectionBranch(connection, transaction, header, True, definition.Rows(0))) Then Return False
            Dim source As New VelratoPermissionContext() With {.ResourceKey = "workorders.production",
                .OwnerUserNo = Convert.ToInt64(header("SaveUser")),
                .SheetID = sheet, .StoreID = Convert.ToInt64(header("StoreID"))}
            Dim target As New VelratoPermissionContext() With {.ResourceKey = "workorders.production",
                .OwnerUserNo = Actor, .SheetID = sheet, .StoreID = source.StoreID}
            If Not AllowsRevisionContexts(connection, transaction, source, target, creating) Then Return False
            For Each row As DataRow In stock.Rows
                If row.IsNull("StoreID") OrElse Not AllowsCorrectionBranch(connection, transaction, row, False, Nothing) OrElse (creating AndAlso Not AllowsCorrectionBranch(connection, transaction, row, True, definition.Rows(0))) Then Return False
                source.StoreID = Convert.ToInt64(row("StoreID"))
                target.StoreID = source.StoreID
                If Not AllowsRevisionContexts(connection, transaction, source, target, creating) Then Return False
            Next
            ' With no stock rows, the revision is denied even if all header checks passed.
            Return stock.Rows.Count > 0
        End Function

        ''' <summary>
        ''' Viewing the source is always needed. Creating also needs edit permission on the source
        ''' owner's context and create permission with the actor as owner of the new document.
        ''' </summary>
        Private Function AllowsRevisionContexts(connection As SqlConnection, transaction As SqlTransaction,
                                                source As VelratoPermissionContext, target As VelratoPermissionContext,
                                                creating As Boolean) As Boolean
            If Not AllowsContext(connection, transaction, source, "View", SilaPermissionCatalog.DocumentPermissionKey(14, "View")) Then Return False
            Return Not creating OrElse
                (AllowsContext(connection, transaction, source, "Edit", SilaPermissionCatalog.DocumentPermissionKey(14, "Edit")) AndAlso
                 AllowsContext(connection, transaction, target, "Create", SilaPermissionCatalog.DocumentPermissionKey(14, "Create")))
        End Function

        ''' <summary>
        ''' Grants reading a dependency document only while the branch is unchanged. The actor needs
        ''' the view permission mapped from the document's sheet base type, for the given store, and
        ''' the header branch must be permitted.
        ''' </summary>
        Friend Function AllowsManufacturingDependencyRead(connection As SqlConnection, transaction As SqlTransaction,
                                                          header As DataRow, store As Long) As Boolean
            If header Is Nothing OrElse Actor <= 0 OrElse header.IsNull("SaveUser") OrElse
               BranchAtCapture <> CLng(OBJ.ToDec(CurrentBranchID, Nothing)) Then Return False

            Dim sheet As New DataTable()
            Using command As New SqlCommand("SELECT DocumentType FROM dbo.TblSheet WITH(HOLDLOCK) WHERE SheetID=@id", connection, transaction)
                Using adapter As New SqlDataAdapter(command)
                    command.Parameters.Add("@id", SqlDbType.BigInt).Value = Convert.ToInt64(header("DocumentType"))
                    adapter.Fill(sheet)
                End Using
            End Using
            If sheet.Rows.Count <> 1 Then Return False

            Dim baseType As Long = Convert.ToInt64(sheet.Rows(0)(0))
            ' This mapping is the same as InvoiceJournalCopyViewKey.
            Dim viewKey As String = If(baseType = 7, "inventory.count.view", If(baseType = 24, "inventory.countmemo.view", SilaPermissionCatalog.DocumentPermissionKey(baseType, "View")))
            Dim definition As VelratoPermissionDefinition = SilaPermissionCatalog.Find(viewKey)
            If definition Is Nothing Then Return False

            Dim context As New VelratoPermissionContext() With {
                .ResourceKey = definition.ResourceKey,
                .OwnerUserNo = Convert.ToInt64(header("SaveUser")),
                .SheetID = Convert.ToInt64(header("DocumentType")),
                .StoreID = store}
            Return AllowsContext(connection, transaction, context, "View", viewKey) AndAlso
                AllowsCorrectionBranch(connection, transaction, header, False, Nothing)
        End Function

        ''' <summary>
        ''' At stage "Known" the source only needs to be viewable. At other stages the source also
        ''' needs the approve or cancel key (chosen by approving) and the target book needs approve.
        ''' Source lines, stock rows and journal accounts are each checked, and stock rows taken
        ''' from other documents need view permission on their origin.
        ''' </summary>
        Friend Function AllowsManufacturingCorrection(connection As SqlConnection, transaction As SqlTransaction, sourceHeader As DataRow, targetBook As DataRow, stock As DataTable, journal As DataTable, stage As String, approving As Boolean) As Boolean
            If sourceHeader Is Nothing OrElse targetBook Is Nothing OrElse Actor <= 0 OrElse BranchAtCapture <> CLng(OBJ.ToDec(CurrentBranchID, Nothing)) Then Return False
            Dim viewKey As String = SilaPermissionCatalog.DocumentPermissionKey(14, "View")
            Dim left As String = If(stage = "Known", viewKey, SilaPermissionCatalog.DocumentPermissionKey(14, If(approving, "Approve", "Cancel")))
            Dim targetType As Long = Convert.ToInt64(targetBook("DocumentType"))
            Dim targetSheet As Long = Convert.ToInt64(targetBook("SheetID"))
            ' Only target book types 10, 15 and 16 are accepted, and the source header must have
            ' both an owner and a store.
            If Not New Long() {10, 15, 16}.Contains(targetType) OrElse sourceHeader.IsNull("SaveUser") OrElse sourceHeader.IsNull("StoreID") Then Return False
            Dim source As New VelratoPermissionContext() With {.ResourceKey = "workorders.production",
                .OwnerUserNo = Convert.ToInt64(sourceHeader("SaveUser")),
                .SheetID = Convert.ToInt64(sourceHeader("DocumentType")),
                .StoreID = Convert.ToInt64(sourceHeader("StoreID"))}
            If left = "" OrElse Not AllowsContext(connection, transaction, source, "View", viewKey) OrElse
               Not AllowsContext(connection, transaction, source, "View", left) OrElse Not AllowsCorrectionBranch(connection, transaction, sourceHeader, False, Nothing) Then Return False
            Using command As New SqlCommand("SELECT * FROM dbo.TblFatoraHaraka WITH(HOLDLOCK) WHERE FatoraID=@id AND DocumentType=@sheet", connection, transaction)
                Using adapter As New SqlDataAdapter(command)
                    command.Parameters.Add("@id", SqlDbType.BigInt).Value = Convert.ToInt64(sourceHeader("FatoraID"))
                    command.Parameters.Add("@sheet", SqlDbType.BigInt).Value = source.SheetID
                    Dim sourceLines As New DataTable() : adapter.Fill(sourceLines)
                    For Each line As DataRow In sourceLines.Rows
                        If line.IsNull("StoreID") Then Return False
                        source.StoreID = Convert.ToInt64(line("StoreID"))
                        If Not AllowsContext(connection, transaction, source, "View", viewKey) OrElse Not AllowsContext(connection, transaction, source, "View", left) OrElse
                           Not AllowsCorrectionBranch(connection, transaction, line, False, Nothing) Then Return False
                    Next
                End Using
            End Using
            Dim targetKey As String = SilaPermissionCatalog.DocumentPermissionKey(targetType, If(stage = "Known", "View", "Create"))
            Dim targetPermission As VelratoPermissionDefinition = SilaPermissionCatalog.Find(targetKey)
            If targetPermission Is Nothing Then Return False
            Dim target As New VelratoPermissionContext() With {.ResourceKey = targetPermission.ResourceKey,
                .OwnerUserNo = Actor, .SheetID = targetSheet,
                .StoreID = CLng(If(sourceHeader.Table.Columns.Contains("StoreID") AndAlso Not sourceHeader.IsNull("StoreID"), sourceHeader("StoreID"), CObj(0L)))}
            If Not AllowsContext(connection, transaction, target, "View", targetKey) OrElse
               (stage <> "Known" AndAlso Not AllowsContext(connection, transaction, target, "View", SilaPermissionCatalog.DocumentPermissionKey(targetType, "Approve"))) Then Return False
            If stock IsNot Nothing Then
                For Each row As DataRow In stock.Rows
                    ' Outside stage "Known", each stock row is checked as a creation placement
                    ' against the target book.
                    If row.IsNull("StoreID") OrElse Not AllowsCorrectionBranch(connection, transaction, row, stage <> "Known", targetBook) Then Return False
                    target.StoreID = Convert.ToInt64(row("StoreID"))
                    If Not AllowsContext(connection, transaction, target, "View", targetKey) OrElse
                       (stage <> "Known" AndAlso Not AllowsContext(connection, transaction, target, "View", SilaPermissionCatalog.DocumentPermissionKey(targetType, "Approve"))) Then Return False
                    If stage <> "Known" Then
                        If Convert.ToInt64(row("FatoraID")) <> Convert.ToInt64(sourceHeader("FatoraID")) OrElse
                           Convert.ToInt64(row("DocumentType")) <> source.SheetID Then
                            ' A row with FatoraID 0 and a positive JardSourceLineID is traced to
                            ' its memo line. Any other foreign row is traced to its TblFatora
                            ' header.
                            Dim jardLine As Boolean = Convert.ToInt64(row("FatoraID")) = 0 AndAlso
                                row.Table.Columns.Contains("JardSourceLineID") AndAlso Not row.IsNull("JardSourceLineID") AndAlso
                                Convert.ToInt64(row("JardSourceLineID")) > 0
                            Using command As New SqlCommand(If(jardLine,
                                "SELECT m.SaveUser,s.DocumentType AS BaseType FROM dbo.TblItemJardMemoLine l WITH(HOLDLOCK) JOIN dbo.TblItemJardMemo m WITH(HOLDLOCK) ON m.JardSessionID=l.SessionID JOIN dbo.TblSheet s WITH(HOLDLOCK) ON s.SheetID=m.SheetID WHERE l.JardSessionLineID=@id AND m.SheetID=@sheet AND ISNULL(m.FatoraID,0)=0",
                                "SELECT f.SaveUser,s.DocumentType AS BaseType FROM dbo.TblFatora f WITH(HOLDLOCK) JOIN dbo.TblSheet s WITH(HOLDLOCK) ON s.SheetID=f.DocumentType WHERE f.FatoraID=@id AND f.DocumentType=@sheet"), connection, transaction)
                                Using adapter As New SqlDataAdapter(command)
                                    command.Parameters.Add("@id", SqlDbType.BigInt).Value = If(jardLine, Convert.ToInt64(row("JardSourceLineID")), Convert.ToInt64(row("FatoraID")))
                                    command.Parameters.Add("@sheet", SqlDbType.BigInt).Value = Convert.ToInt64(row("DocumentType"))
                                    Dim found As New DataTable() : adapter.Fill(found)
                                    If found.Rows.Count <> 1 OrElse found.Rows(0).IsNull("SaveUser") Then Return False
                                    Dim baseType As Long = Convert.ToInt64(found.Rows(0)("BaseType"))
                                    ' Origin base types 7 and 24 use fixed keys, and 1, 3 and 14
                                    ' use catalog view keys. Any other type yields an empty key,
                                    ' which is left to SilaPermissionCatalog.Find.
                                    Dim key As String = If(baseType = 7, "inventory.count.view", If(baseType = 24, "inventory.countmemo.view", If(baseType = 1 OrElse baseType = 3 OrElse baseType = 14, SilaPermissionCatalog.DocumentPermissionKey(baseType, "View"), "")))
                                    Dim sourcePermission As VelratoPermissionDefinition = SilaPermissionCatalog.Find(key)
                                    If sourcePermission Is Nothing Then Return False
                                    Dim sourceContext As New VelratoPermissionContext() With {
                                        .ResourceKey = sourcePermission.ResourceKey,
                                        .OwnerUserNo = Convert.ToInt64(found.Rows(0)("SaveUser")),
                                        .SheetID = Convert.ToInt64(row("DocumentType")),
                                        .StoreID = Convert.ToInt64(row("StoreID"))}
                                    If Not AllowsContext(connection, transaction, sourceContext, "View", key) Then Return False
                                End Using
                            End Using
                        End If
                    End If
                Next
            End If
            ' Every journal row's account must be visible under the tree-selection predicate for
            ' that row's cost center.
            If journal IsNot Nothing Then
                If TelvaBexModule.ProgDr Is Nothing OrElse TelvaBexModule.UserDr Is Nothing Then Return False
                For Each row As DataRow In journal.Rows
                    Dim where As String = FrmSearchTree.NativeSelectionPredicate(
                        CLng(OBJ.ToDec(TelvaBexModule.ProgDr("TreeType"), Nothing)),
                        OBJ.ToDec(TelvaBexModule.UserDr("ShowHideTree"), Nothing) <> 0,
                        OBJ.ToDec(TelvaBexModule.ProgDr("ShowTreeAsTreeCost"), Nothing) = 1,
                        CLng(OBJ.ToDec(row("TreeCostID"), Nothing)), True)
                    Using command As New SqlCommand("SELECT COUNT(*) FROM dbo.TblTree a WITH(HOLDLOCK) WHERE a.TreeID=@id" & where, connection, transaction)
                        command.Parameters.Add("@id", SqlDbType.BigInt).Value = Convert.ToInt64(row("TreeID"))
                        If Convert.ToInt32(command.ExecuteScalar()) <> 1 Then Return False
                    End Using
                Next
            End If
            Return True
        End Function

        ''' <summary>
        ''' When branch sessions are inactive, only non-changes pass. Otherwise the header's locked
        ''' branch and the requested branch, with 0 meaning main, must both be in the actor's
        ''' allowed list unless the actor can see all branches. A change also requires change rights
        ''' and an active, unhidden target. For example, main 1, stored 0, target 4 and allowed
        ''' {0,4} give {1,4}, so the result is True.
        ''' </summary>
        Friend Function AllowsBranch(connection As SqlConnection, transaction As SqlTransaction, record As VelratoJournalCommandRecordContext, target As Long, changing As Boolean) As Boolean
            If record Is Nothing OrElse target < 0 Then Return False
            If Not SilaBranchSession.Active() Then Return Not changing
            If changing AndAlso Not SilaBranchSession.CanChangeBranch() Then Return False

            Dim mainBranch As Long = 0
            ' This main-branch query does not filter on HideBranch, while the other main-branch
            ' queries in this class do.
            Using main As New SqlCommand("SELECT TOP(1) BranchID FROM dbo.TblBranch WITH(HOLDLOCK) WHERE Del=0 AND ISNULL(IsMainBranch,0)<>0 ORDER BY BranchID", connection, transaction)
                Dim value As Object = main.ExecuteScalar()
                If value IsNot Nothing AndAlso value IsNot DBNull.Value Then mainBranch = Convert.ToInt64(value)
            End Using

            Dim current As Long
            ' Reads the stored branch from the locked header row. A missing header returns False
            ' rather than assuming the main branch.
            Using locked As New SqlCommand("SELECT ISNULL(BranchID,0) FROM dbo.TblQaidNo WITH(UPDLOCK,HOLDLOCK) WHERE QaidID=@qaid AND DocumentType=@sheet AND DocumentID=@document", connection, transaction)
                locked.Parameters.Add("@qaid", SqlDbType.BigInt).Value = record.QaidID
                locked.Parameters.Add("@sheet", SqlDbType.BigInt).Value = record.SheetID
                locked.Parameters.Add("@document", SqlDbType.BigInt).Value = record.DocumentID
                Dim value As Object = locked.ExecuteScalar()
                If value Is Nothing OrElse value Is DBNull.Value Then Return False
                current = Convert.ToInt64(value)
            End Using

            Dim requested As Long = If(target = 0, mainBranch, target)
            Dim effectiveCurrent As Long = If(current = 0, mainBranch, current)
            If changing Then
                Using active As New SqlCommand("SELECT COUNT(1) FROM dbo.TblBranch WITH(HOLDLOCK) WHERE BranchID=@id AND Del=0 AND ISNULL(HideBranch,0)=0", connection, transaction)
                    active.Parameters.Add("@id", SqlDbType.BigInt).Value = requested
                    If Convert.ToInt32(active.ExecuteScalar()) <> 1 Then Return False
                End Using
            End If
            If SilaBranchSession.CanSeeAllBranches() Then Return True
            Dim allowed As List(Of Long) = VelratoBranchService.AllowedBranchIds(connection, transaction, Actor)
            For index As Integer = 0 To allowed.Count - 1
                If allowed(index) = 0 Then allowed(index) = mainBranch
            Next
            If allowed.Count = 0 AndAlso mainBranch > 0 Then allowed.Add(mainBranch)
            Return allowed.Contains(effectiveCurrent) AndAlso allowed.Contains(requested)
        End Function

        ''' <summary>
        ''' Line reordering needs at least one line. AllowsInvoiceDraftEdit is the variant that also
        ''' accepts an empty draft.
        ''' </summary>
        Friend Function AllowsInvoiceLineOrder(connection As SqlConnection, transaction As SqlTransaction, header As DataRow, book As DataRow, lines As DataTable, formType As Integer) As Boolean
            Return AllowsInvoiceEditScope(connection, transaction, header, book, lines, formType, False)
        End Function

        Friend Function AllowsInvoiceDraftEdit(connection As SqlConnection, transaction As SqlTransaction, header As DataRow, book As DataRow, lines As DataTable, formType As Integer) As Boolean
            Return AllowsInvoiceEditScope(connection, transaction, header, book, lines, formType, True)
        End Function

        ''' <summary>
        ''' The header and book must agree on sheet and form type, neither may be deleted, and the
        ''' wait state must be 0 or 1. Wait 1 maps to EditDraft and wait 0 to EditApproved.
        ''' Empty-draft mode requires wait 1. The scoped check runs first, and the checks below are
        ''' fallbacks only for empty drafts.
        ''' </summary>
        Private Function AllowsInvoiceEditScope(connection As SqlConnection, transaction As SqlTransaction, header As DataRow, book As DataRow, lines As DataTable, formType As Integer, allowEmptyDraft As Boolean) As Boolean
            If header Is Nothing OrElse book Is Nothing OrElse lines Is Nothing OrElse (Not allowEmptyDraft AndAlso lines.Rows.Count = 0) OrElse
               header.IsNull("SaveUser") OrElse header.IsNull("DocumentType") OrElse book.IsNull("DocumentType") OrElse
               Convert.ToInt32(book("DocumentType")) <> formType OrElse
               Convert.ToInt64(header("DocumentType")) <> Convert.ToInt64(book("SheetID")) OrElse
               (Not header.IsNull("Del") AndAlso Convert.ToInt32(header("Del")) <> 0) OrElse
               (Not book.IsNull("Del") AndAlso Convert.ToInt32(book("Del")) <> 0) OrElse
               header.IsNull("DocumentWait") Then Return False
            Dim wait As Integer = Convert.ToInt32(header("DocumentWait"))
            If wait <> 0 AndAlso wait <> 1 Then Return False
            If allowEmptyDraft AndAlso wait <> 1 Then Return False
            Dim action As String = If(wait = 1, "EditDraft", "EditApproved")
            Dim key As String = SilaPermissionCatalog.DocumentPermissionKey(formType, action)
            Dim viewKey As String = SilaPermissionCatalog.DocumentPermissionKey(formType, "View")
            Dim definition As VelratoPermissionDefinition = SilaPermissionCatalog.Find(key)
            If definition Is Nothing OrElse SilaPermissionCatalog.Find(viewKey) Is Nothing Then Return False
            If ScopedInvoiceEditAllowed(connection, transaction, header, lines, definition, key, viewKey, action) Then Return True
            ' A newly generated draft has no persisted line yet; validate creation authority.
            If allowEmptyDraft AndAlso wait = 1 AndAlso lines.Rows.Count = 0 AndAlso Convert.ToInt64(header("SaveUser")) = Actor Then
                ' A header with no FatoraPrinted column, a NULL value, or 0 counts as unprinted.
                If Not header.Table.Columns.Contains("FatoraPrinted") OrElse header.IsNull("FatoraPrinted") OrElse Convert.ToInt32(header("FatoraPrinted")) = 0 Then
                    If SilaPermissionEvaluator.CanExecuteDocument(formType, "Create", False) Then Return True
                End If
            End If
            ' The last fallback for an empty draft uses the document-level permissions for the
            ' action and for View, without any owner, store or branch scope.
            Return allowEmptyDraft AndAlso lines.Rows.Count = 0 AndAlso SilaPermissionEvaluator.CanExecuteDocument(formType, action, False) AndAlso SilaPermissionEvaluator.CanExecuteDocument(formType, "View", False)
        End Function

        ''' <summary>
        ''' The header must pass the branch, view and action checks for its own store. Each line
        ''' must belong to this invoice and sheet and pass the same checks for its store and branch.
        ''' The branch memo is shared between the header check and the line checks.
        ''' </summary>
        Private Function ScopedInvoiceEditAllowed(connection As SqlConnection, transaction As SqlTransaction, header As DataRow, lines As DataTable, definition As VelratoPermissionDefinition, key As String, viewKey As String, action As String) As Boolean
            Dim owner As Long = Convert.ToInt64(header("SaveUser")), sheet As Long = Convert.ToInt64(header("DocumentType"))
            Dim currentStore As Long = If(header.Table.Columns.Contains("StoreID") AndAlso Not header.IsNull("StoreID"), Convert.ToInt64(header("StoreID")), 0)
            Dim core As New VelratoPermissionContext() With {.ResourceKey = definition.ResourceKey, .OwnerUserNo = owner, .SheetID = sheet, .StoreID = currentStore}
            Dim branchMemo As New CorrectionBranchMemo()
            If Not AllowsCorrectionBranch(connection, transaction, header, False, Nothing, branchMemo) OrElse
               Not AllowsContext(connection, transaction, core, "View", viewKey) OrElse Not AllowsContext(connection, transaction, core, action, key) Then Return False

            ' Results are cached by raw branch id and store id. For example, 50 lines in 2 stores
            ' under 1 branch need at most 2 store evaluations and 1 branch evaluation.
            Dim branchAccess As New Dictionary(Of Long, Boolean)()
            Dim storeAccess As New Dictionary(Of Long, Boolean)()
            For Each line As DataRow In lines.Rows
                If line.IsNull("StoreID") OrElse line.IsNull("FatoraID") OrElse line.IsNull("DocumentType") OrElse
                   Convert.ToInt64(line("FatoraID")) <> Convert.ToInt64(header("FatoraID")) OrElse
                   Convert.ToInt64(line("DocumentType")) <> sheet Then Return False
                Dim store As Long = Convert.ToInt64(line("StoreID"))
                Dim branchId As Long = 0
                If line.Table.Columns.Contains("BranchID") AndAlso Not SilaJournalHeaderEdit.TryBranchValue(line("BranchID"), branchId) Then Return False
                Dim branchOk As Boolean
                If Not branchAccess.TryGetValue(branchId, branchOk) Then
                    branchOk = AllowsCorrectionBranch(connection, transaction, line, False, Nothing, branchMemo)
                    branchAccess(branchId) = branchOk
                End If
                If Not branchOk Then Return False
                Dim storeOk As Boolean
                If Not storeAccess.TryGetValue(store, storeOk) Then
                    Dim storeContext As New VelratoPermissionContext() With {.ResourceKey = definition.ResourceKey, .OwnerUserNo = owner, .SheetID = sheet, .StoreID = store}
                    storeOk = AllowsContext(connection, transaction, storeContext, "View", viewKey) AndAlso AllowsContext(connection, transaction, storeContext, action, key)
                    storeAccess(store) = storeOk
                End If
                If Not storeOk Then Return False
            Next
            Return True
        End Function

        ''' <summary>
        ''' Suspension applies only to approved invoices (wait 0) with at least one line. It uses
        ''' the "Cancel" action and checks every line individually, without caching.
        ''' </summary>
        Friend Function AllowsInvoiceSuspension(connection As SqlConnection, transaction As SqlTransaction, header As DataRow, book As DataRow, lines As DataTable, formType As Integer) As Boolean
            If header Is Nothing OrElse book Is Nothing OrElse lines Is Nothing OrElse lines.Rows.Count = 0 OrElse
               header.IsNull("SaveUser") OrElse header.IsNull("DocumentType") OrElse book.IsNull("DocumentType") OrElse
               Convert.ToInt32(book("DocumentType")) <> formType OrElse
               Convert.ToInt64(header("DocumentType")) <> Convert.ToInt64(book("SheetID")) OrElse
               (Not header.IsNull("Del") AndAlso Convert.ToInt32(header("Del")) <> 0) OrElse
               (Not book.IsNull("Del") AndAlso Convert.ToInt32(book("Del")) <> 0) OrElse
               header.IsNull("DocumentWait") OrElse Convert.ToInt32(header("DocumentWait")) <> 0 Then Return False
            Dim action As String = "Cancel", key As String = SilaPermissionCatalog.DocumentPermissionKey(formType, action)
            Dim viewKey As String = SilaPermissionCatalog.DocumentPermissionKey(formType, "View")
            Dim definition As VelratoPermissionDefinition = SilaPermissionCatalog.Find(key)
            If definition Is Nothing OrElse SilaPermissionCatalog.Find(viewKey) Is Nothing Then Return False
            Dim owner As Long = Convert.ToInt64(header("SaveUser")), sheet As Long = Convert.ToInt64(header("DocumentType"))
            Dim currentStore As Long = If(header.Table.Columns.Contains("StoreID") AndAlso Not header.IsNull("StoreID"), Convert.ToInt64(header("StoreID")), 0)
            Dim core As New VelratoPermissionContext() With {.ResourceKey = definition.ResourceKey, .OwnerUserNo = owner, .SheetID = sheet, .StoreID = currentStore}
            If Not AllowsCorrectionBranch(connection, transaction, header, False, Nothing) OrElse Not AllowsContext(connection, transaction, core, "View", viewKey) OrElse Not AllowsContext(connection, transaction, core, action, key) Then Return False
            For Each line As DataRow In lines.Rows
                If line.IsNull("StoreID") OrElse line.IsNull("FatoraID") OrElse line.IsNull("DocumentType") OrElse
                   Convert.ToInt64(line("FatoraID")) <> Convert.ToInt64(header("FatoraID")) OrElse
                   Convert.ToInt64(line("DocumentType")) <> sheet Then Return False
                Dim lineCore As New VelratoPermissionContext() With {.ResourceKey = definition.ResourceKey, .OwnerUserNo = owner, .SheetID = sheet, .StoreID = Convert.ToInt64(line("StoreID"))}
                If Not AllowsCorrectionBranch(connection, transaction, line, False, Nothing) OrElse Not AllowsContext(connection, transaction, lineCore, "View", viewKey) OrElse Not AllowsContext(connection, transaction, lineCore, action, key) Then Return False
            Next
            Return True
        End Function

        ''' <summary>
        ''' Posting applies only to drafts (wait 1) with at least one line. It uses "Approve" with
        ''' the same cached per-branch and per-store line checks as ScopedInvoiceEditAllowed.
        ''' </summary>
        Friend Function AllowsInvoicePosting(connection As SqlConnection, transaction As SqlTransaction, header As DataRow, book As DataRow, lines As DataTable, formType As Integer) As Boolean
            If header Is Nothing OrElse book Is Nothing OrElse lines Is Nothing OrElse lines.Rows.Count = 0 OrElse
               header.IsNull("SaveUser") OrElse header.IsNull("DocumentType") OrElse book.IsNull("DocumentType") OrElse
               Convert.ToInt32(book("DocumentType")) <> formType OrElse
               Convert.ToInt64(header("DocumentType")) <> Convert.ToInt64(book("SheetID")) OrElse
               (Not header.IsNull("Del") AndAlso Convert.ToInt32(header("Del")) <> 0) OrElse
               (Not book.IsNull("Del") AndAlso Convert.ToInt32(book("Del")) <> 0) OrElse
               header.IsNull("DocumentWait") OrElse Convert.ToInt32(header("DocumentWait")) <> 1 Then Return False
            Dim action As String = "Approve", key As String = SilaPermissionCatalog.DocumentPermissionKey(formType, action)
            Dim viewKey As String = SilaPermissionCatalog.DocumentPermissionKey(formType, "View")
            Dim definition As VelratoPermissionDefinition = SilaPermissionCatalog.Find(key)
            If definition Is Nothing OrElse SilaPermissionCatalog.Find(viewKey) Is Nothing Then Return False
            Dim owner As Long = Convert.ToInt64(header("SaveUser")), sheet As Long = Convert.ToInt64(header("DocumentType"))
            Dim currentStore As Long = If(header.Table.Columns.Contains("StoreID") AndAlso Not header.IsNull("StoreID"), Convert.ToInt64(header("StoreID")), 0)
            Dim core As New VelratoPermissionContext() With {.ResourceKey = definition.ResourceKey, .OwnerUserNo = owner, .SheetID = sheet, .StoreID = currentStore}
            Dim branchMemo As New CorrectionBranchMemo()
            If Not AllowsCorrectionBranch(connection, transaction, header, False, Nothing, branchMemo) OrElse Not AllowsContext(connection, transaction, core, "View", viewKey) OrElse Not AllowsContext(connection, transaction, core, action, key) Then Return False
            Dim branchAccess As New Dictionary(Of Long, Boolean)(), storeAccess As New Dictionary(Of Long, Boolean)()
            For Each line As DataRow In lines.Rows
                If line.IsNull("StoreID") OrElse line.IsNull("FatoraID") OrElse line.IsNull("DocumentType") OrElse
                   Convert.ToInt64(line("FatoraID")) <> Convert.ToInt64(header("FatoraID")) OrElse
                   Convert.ToInt64(line("DocumentType")) <> sheet Then Return False
                Dim store As Long = Convert.ToInt64(line("StoreID"))
                Dim branchId As Long = 0
                If line.Table.Columns.Contains("BranchID") AndAlso Not SilaJournalHeaderEdit.TryBranchValue(line("BranchID"), branchId) Then Return False
                Dim branchOk As Boolean
                If Not branchAccess.TryGetValue(branchId, branchOk) Then
                    branchOk = AllowsCorrectionBranch(connection, transaction, line, False, Nothing, branchMemo)
                    branchAccess(branchId) = branchOk
                End If
                If Not branchOk Then Return False
                Dim storeOk As Boolean
                If Not storeAccess.TryGetValue(store, storeOk) Then
                    Dim storeContext As New VelratoPermissionContext() With {.ResourceKey = definition.ResourceKey, .OwnerUserNo = owner, .SheetID = sheet, .StoreID = store}
                    storeOk = AllowsContext(connection, transaction, storeContext, "View", viewKey) AndAlso AllowsContext(connection, transaction, storeContext, action, key)
                    storeAccess(store) = storeOk
                End If
                If Not storeOk Then Return False
            Next
            Return True
        End Function

        ''' <summary>
        ''' The record's own permission context is evaluated under the key accounting.journal plus
        ''' the lower-cased action. With active branch sessions, the stored header branch must also
        ''' pass AllowsBranch as a non-change; a header table without a BranchID column skips that
        ''' check.
        ''' </summary>
        Public Function Allows(connection As SqlConnection, transaction As SqlTransaction, record As VelratoJournalCommandRecordContext, action As String) As Boolean
            If record Is Nothing OrElse Not AllowsContext(connection, transaction, record.PermissionContext(), action, "") Then Return False
            If Not SilaBranchSession.Active() Then Return True

            Dim data As DataTable = SilaQaidDocumentCommandService.ReadManualHeader(connection, transaction, record.QaidID)
            If data.Rows.Count <> 1 Then Return False
            If Not data.Columns.Contains("BranchID") Then Return True

            Dim branch As Long
            Return SilaJournalHeaderEdit.TryBranchValue(data.Rows(0)("BranchID"), branch) AndAlso AllowsBranch(connection, transaction, record, branch, False)
        End Function

        ' Per-request cache so branch reads happen once per check.
        Private NotInheritable Class CorrectionBranchMemo
            ''' <summary>
            ''' Each Read flag tells a cached 0 or Nothing apart from a value not yet read, so a
            ''' genuine result of 0 is not queried again.
            ''' </summary>
            Public MainBranch As Long
            Public MainBranchRead As Boolean
            Public AllowedIds As List(Of Long)
            Public AllowedIdsRead As Boolean
            ''' <summary>
            ''' Maps an effective branch id to whether it is active and unhidden, filled on first
            ''' lookup by AllowsCorrectionBranch.
            ''' </summary>
            Public BranchCounts As New Dictionary(Of Long, Boolean)
        End Class
    End Class
End Class
