' Saves an opening journal entry as an unposted draft inside one serializable transaction, after
' checking the caller's captured authority and making sure a number-allocation stored procedure
' exists. SaveOpeningDraft owns the connection, the transaction and the commit, and passes the
' authority checks as delegates to ExecuteOpeningWithin. ExecuteOpeningWithin rebuilds the lines
' from the opening source, matches them against the reviewed proposal, and writes them through the
' shared batch path. In currency mode it then resets the rates of non-base currencies, and it
' re-verifies the source, the saved batch and the authority before handing back a result to
' commit. The remaining helpers compare DataSet snapshots, validate lines and requests, resolve
' the permitted number table, and check or allocate document numbers under locks.
Partial Friend NotInheritable Class SilaQaidFirstLineCommitService

    Friend Function SaveOpeningDraft(
        request As SilaQaidFirstLineCommitRequest,
        source As DataSet,
        currencyMode As Boolean,
        defaultCurrency As Long,
        defaultCost As Long,
        proposal As IList(Of VelratoQaidLineDraft)) As SilaQaidBatchCommitResult
        ' Authority is captured once, and the call fails unless the captured actor is the same
        ' user as the request's SaveUser.
        Dim authority = SilaQaidDocumentCommandService.CurrentAuthority.TryCapture()
        If authority Is Nothing OrElse request Is Nothing OrElse authority.Actor <> request.SaveUser Then
            Return SilaQaidBatchCommitResult.Failure(-1, "AUTHORITY_NOT_AVAILABLE", "", "")
        End If
        ' committed marks that Commit was reached, and committedResult is set only after Commit
        ' returns. Together they let the catch tell apart a failure before commit, an uncertain
        ' commit, and an exception raised after a completed commit.
        Dim committed = False
        Dim committedResult As SilaQaidBatchCommitResult = Nothing
        Try
            Using connection As New SqlClient.SqlConnection(_connectionString)
                connection.Open()
                ' This is a pre-check outside any transaction (Nothing). ExecuteOpeningWithin
                ' repeats the same check inside the transaction.
                Dim authorityFailure = CheckNewManual(connection, Nothing, request.DocumentType, request.SaveUser, AddressOf authority.AllowsNewManual)
                If authorityFailure <> "" Then Return SilaQaidBatchCommitResult.Failure(-1, authorityFailure, "", "")
                ' The allocator is ensured before the transaction opens because it may run a setup
                ' script on the bare connection. Any non-empty code from it is reported as
                ' NUMBER_ALLOCATOR_UNAVAILABLE.
                If EnsureNumberAllocator(connection) <> "" Then Return SilaQaidBatchCommitResult.Failure(-1, "NUMBER_ALLOCATOR_UNAVAILABLE", "", "")
                ' The isolation level must be Serializable, because ExecuteOpeningWithin rejects
                ' any other level with OPENING_CONTEXT.
                Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                    ' This closure bundles the new-manual check and the stored-manual check
                    ' against this same transaction. ExecuteOpeningWithin can then re-run both
                    ' before and after it writes.
                    Dim sourceAuthorized = Function()
                                               Return authority.AllowsNewManual(connection, transaction, request.DocumentType, request.SaveUser) AndAlso
                                                      authority.AllowsNewStoredManual(connection, transaction, CreateStoredCommandRecord(request.NumberTableName), request.QaidNote)
                                           End Function
                    Dim result = ExecuteOpeningWithin(request, source, currencyMode, defaultCurrency, defaultCost, proposal, connection, transaction,
                                                    AddressOf authority.AllowsNewManual, AddressOf authority.AllowsNewStoredManual,
                                                    Function(line) authority.AllowsCopyLine(connection, transaction, request.DocumentType, request.SaveUser, line), sourceAuthorized)
                    ' Returning here skips Commit, so disposing the transaction rolls back
                    ' everything ExecuteOpeningWithin wrote.
                    If Not result.Succeeded Then Return result
                    ' The flag is set before Commit, so an exception thrown by Commit itself is
                    ' reported as COMMIT_OUTCOME_UNKNOWN rather than as a mapped SQL failure.
                    committed = True
                    transaction.Commit()
                    committedResult = result
                    Return result
                End Using
            End Using
        Catch ex As Exception
            ' If Commit completed and a later dispose threw, the committed result is still
            ' returned.
            If committedResult IsNot Nothing Then Return committedResult
            Return SilaQaidBatchCommitResult.Failure(-1,
                If(committed, "COMMIT_OUTCOME_UNKNOWN", SilaQaidSqlFailureCode.FromException(ex)), "", "")
        End Try
    End Function

    ''' <summary>
    ''' Works only on the caller's connection and serializable transaction, and never commits. Every
    ''' failure returns a coded result: index -1 for whole-entry problems, or the proposal index for
    ''' a rejected line. Rollback is left to the caller.
    ''' </summary>
    Private Shared Function ExecuteOpeningWithin(
            request As SilaQaidFirstLineCommitRequest,
            source As DataSet,
            currencyMode As Boolean,
            defaultCurrency As Long,
            defaultCost As Long,
            proposal As IList(Of VelratoQaidLineDraft),
            connection As SqlClient.SqlConnection,
            transaction As SqlClient.SqlTransaction,
            createAuthorize As Func(Of SqlClient.SqlConnection, SqlClient.SqlTransaction, Long, Long, Boolean),
            storedAuthorize As Func(Of SqlClient.SqlConnection, SqlClient.SqlTransaction, VelratoJournalCommandRecordContext, String, Boolean),
            lineAuthorize As Func(Of VelratoQaidLineDraft, Boolean),
            sourceAuthorize As Func(Of Boolean)) As SilaQaidBatchCommitResult
        ' Besides the null and transaction checks, ReservedDocumentID must be exactly 0, so no
        ' pre-reserved number is accepted here.
        If request Is Nothing OrElse source Is Nothing OrElse proposal Is Nothing OrElse
           transaction Is Nothing OrElse transaction.Connection IsNot connection OrElse
           transaction.IsolationLevel <> IsolationLevel.Serializable OrElse
           request.ReservedDocumentID <> 0L OrElse lineAuthorize Is Nothing OrElse
           sourceAuthorize Is Nothing Then Return SilaQaidBatchCommitResult.Failure(-1, "OPENING_CONTEXT", "", "")
        ' The caller's DataSet is deep-copied with DataSet.Copy. The currency reset and the
        ' comparisons below therefore only touch this method's own copy.
        request = SnapshotRequest(request)
        source = source.Copy()
        Dim authorityFailure = CheckNewManual(connection, transaction, request.DocumentType, request.SaveUser, createAuthorize)
        If authorityFailure <> "" Then Return SilaQaidBatchCommitResult.Failure(-1, authorityFailure, "", "")
        ' An empty table name means the requested name did not match the sheet's number table. The
        ' same type and table pair is passed both as the source and as the target of the sequence
        ' lock.
        Dim tableName = ResolveTrustedNumberTable(connection, transaction, request.DocumentType, request.NumberTableName)
        If tableName = "" OrElse Not LockCopyNativeSequences(connection, transaction, request.DocumentType, tableName,
                                                             request.DocumentType, tableName) Then
            Return SilaQaidBatchCommitResult.Failure(-1, "OPENING_SEQUENCE", "", "")
        End If
        ' The source is read again inside the transaction and must equal the caller's snapshot
        ' table by table, and the source authority must still hold.
        If Not SameOpeningSource(source, CaptureOpeningSource(connection, transaction, currencyMode)) OrElse
           Not sourceAuthorize() Then Return SilaQaidBatchCommitResult.Failure(-1, "OPENING_SOURCE_CHANGED", "", "")
        Dim lines = BuildOpeningLines(source, currencyMode, defaultCurrency, defaultCost)
        ' Proposal entries pair with rebuilt lines by index, so the counts must match exactly. An
        ' empty build is rejected even if the proposal is empty too.
        If lines.Count = 0 OrElse proposal.Count <> lines.Count Then Return SilaQaidBatchCommitResult.Failure(-1, "OPENING_LINES", "", "")
        For index = 0 To lines.Count - 1
            Dim line = lines(index)
            Dim reviewed = proposal(index)
            ' Each reviewed entry must be new (zero IDNumber, QaidID and GarmetraAmalID) and must
            ' not require reconciliation. It must agree with the rebuilt line on TreeID,
            ' TreeCostID, CurrID, Currma, Currda and GarmetraAmalHarakaType. Its CurrSarf must be
            ' positive and, when the rebuilt rate is non-zero, equal to that rate.
            If reviewed Is Nothing OrElse reviewed.IDNumber <> 0 OrElse reviewed.QaidID <> 0 OrElse reviewed.RequiresReconcile OrElse
               reviewed.TreeID <> line.TreeID OrElse reviewed.TreeCostID <> line.TreeCostID OrElse
               reviewed.CurrID <> line.CurrID OrElse reviewed.Currma <> line.Currma OrElse reviewed.Currda <> line.Currda OrElse
               reviewed.GarmetraAmalID <> 0 OrElse reviewed.GarmetraAmalHarakaType <> line.GarmetraAmalHarakaType OrElse
               reviewed.CurrSarf <= 0D OrElse (line.CurrSarf <> 0D AndAlso reviewed.CurrSarf <> line.CurrSarf) Then
                Return SilaQaidBatchCommitResult.Failure(index, "OPENING_PROPOSAL_CHANGED", "", "")
            End If
            ' Only the rate and the project fields come from the proposal; the base amounts are
            ' recomputed here. For example, Currma 100 and Currda 0 at CurrSarf 3.5 give ma 350
            ' and da 0.
            line.CurrSarf = reviewed.CurrSarf
            line.ma = line.Currma * line.CurrSarf
            line.da = line.Currda * line.CurrSarf
            line.ProjectID = reviewed.ProjectID
            line.ProjectItemID = reviewed.ProjectItemID
            ' The permission check runs after the proposal values are applied, so it judges the
            ' line as it will be written.
            If Not lineAuthorize(line) Then Return SilaQaidBatchCommitResult.Failure(index, "OPENING_ACCOUNT_DENIED", "", "")
        Next
        ' The header fields are forced to a fixed note and to first-entry flags, whatever the
        ' caller supplied.
        request.QaidNote = "القيد الإفتتاحي"
        request.IsQaidFirst = 1
        request.IsQaidLast = 0
        ' The header and lines are written through the shared batch path in this same transaction.
        ' A failed result is returned unchanged for the caller to roll back.
        Dim saveResult = ExecuteCommitBatchCore(request, lines, connection, transaction, createAuthorize,
                                                storedAuthorize, False, Nothing, 0L, True, False, False)
        If Not saveResult.Succeeded Then Return saveResult
        ' The source is checked again after the write and before the currency reset, because the
        ' reset would otherwise make the snapshots differ.
        If Not SameOpeningSource(source, CaptureOpeningSource(connection, transaction, currencyMode)) OrElse
           Not sourceAuthorize() Then Return SilaQaidBatchCommitResult.Failure(-1, "OPENING_SOURCE_CHANGED", "", "")
        ' The base currency is the CurrID in the first Prog row, so Prog must have at least one
        ' row. If it does not, the exception surfaces in SaveOpeningDraft's catch.
        If currencyMode Then
            Using command As New SqlClient.SqlCommand(
                "UPDATE dbo.TblCurrency SET CurrSarf=0 WHERE CurrID<>@base", connection, transaction)
                command.Parameters.Add("@base", SqlDbType.BigInt).Value =
                    CLng(OBJ.ToDec(source.Tables("Prog").Rows(0)("CurrID"), Nothing))
                command.ExecuteNonQuery()
            End Using
            ' The same zeroing is applied to the local copy, so the comparison after the reset
            ' expects the new rates.
            For Each row As DataRow In source.Tables("Currency").Rows
                If CLng(OBJ.ToDec(row("CurrID"), Nothing)) <> CLng(OBJ.ToDec(source.Tables("Prog").Rows(0)("CurrID"), Nothing)) Then row("CurrSarf") = 0D
            Next
        End If
        ' This is the final gate before success. It compares the source after the reset and
        ' verifies the saved batch. It then re-runs the source, new-manual and created-entry
        ' authority checks. Any failure returns OPENING_CHANGED_BEFORE_COMMIT, so the caller never
        ' commits.
        If Not OpeningSourceAfterResetMatches(connection, transaction, source, CaptureOpeningSource(connection, transaction, currencyMode),
                                              currencyMode) OrElse
           Not VerifySavedBatchWithin(saveResult, connection, transaction) OrElse Not sourceAuthorize() OrElse
           CheckNewManual(connection, transaction, request.DocumentType, request.SaveUser, createAuthorize) <> "" OrElse
           Not CreatedAuthorityAllows(connection, transaction, saveResult.QaidID, request.DocumentType, storedAuthorize) Then
            Return SilaQaidBatchCommitResult.Failure(-1, "OPENING_CHANGED_BEFORE_COMMIT", "", "")
        End If
        ' Each line's permission is checked once more after every write, so a change made during
        ' the transaction still blocks the commit.
        For Each line In lines
            If Not lineAuthorize(line) Then Return SilaQaidBatchCommitResult.Failure(-1, "OPENING_ACCOUNT_CHANGED", "", "")
        Next
        ' The result is tagged with the sheet and PublicationWait 1, plus a fixed note about a
        ' draft saved without posting.
        saveResult.PostedSheet = request.DocumentType
        saveResult.PublicationWait = 1
        saveResult.PublicationNote = "تم حفظ القيد الافتتاحي كمسودة دون ترحيل."
        Return saveResult
    End Function

    ''' <summary>
    ''' In currency mode this compares the snapshots while ignoring TblCurrency columns the server
    ''' itself fills in, so those values cannot cause a mismatch. Both inputs are copied first, so
    ''' the caller's DataSets keep every column.
    ''' </summary>
    Private Shared Function OpeningSourceAfterResetMatches(
            connection As SqlClient.SqlConnection,
            transaction As SqlClient.SqlTransaction,
            before As DataSet,
            after As DataSet,
            currencyMode As Boolean) As Boolean
        ' Without currency mode no reset happened, so a plain comparison is enough.
        If Not currencyMode Then Return SameOpeningSource(before, after)
        Dim resultBefore = before.Copy()
        Dim resultAfter = after.Copy()
        ' This filter picks computed columns and columns whose system type id is 189. It is built
        ' only from constants, so string concatenation into the query is limited to fixed text.
        Dim predicate = "is_computed=1 OR system_type_id=189"
        Using check As New SqlClient.SqlCommand(
            "SELECT COUNT(*) FROM sys.all_columns WHERE object_id=OBJECT_ID(N'sys.columns') AND name=N'generated_always_type'",
            connection, transaction)
            ' generated_always_type is added to the filter only when sys.columns exposes that
            ' column, so the query never names a missing column.
            If Convert.ToInt32(check.ExecuteScalar()) > 0 Then predicate += " OR generated_always_type<>0"
        End Using
        For Each table In {resultBefore.Tables("Currency"), resultAfter.Tables("Currency")}
            ' The primary key and constraints are cleared because Columns.Remove throws for a
            ' column that takes part in a constraint.
            table.PrimaryKey = New DataColumn(-1) {}
            table.Constraints.Clear()
        Next
        Using columns As New SqlClient.SqlCommand(
            "SELECT name FROM sys.columns WHERE object_id=OBJECT_ID(N'dbo.TblCurrency') AND (" &
            predicate & ")", connection, transaction)
            Using reader = columns.ExecuteReader()
                While reader.Read()
                    Dim columnName = reader.GetString(0)
                    For Each table In {resultBefore.Tables("Currency"), resultAfter.Tables("Currency")}
                        ' A listed column is removed only where the Currency table actually has
                        ' it, so a schema difference does not throw here.
                        If table.Columns.Contains(columnName) Then table.Columns.Remove(columnName)
                    Next
                End While
            End Using
        End Using
        Return SameOpeningSource(resultBefore, resultAfter)
    End Function

    ''' <summary>
    ''' Tables are matched by name, so their order is irrelevant. A missing name or a different
    ''' table count returns False. For example, a before snapshot with Prog and Currency against an
    ''' after snapshot with only Prog fails on the count.
    ''' </summary>
    Private Shared Function SameOpeningSource(before As DataSet, after As DataSet) As Boolean
        If before.Tables.Count <> after.Tables.Count Then Return False
        For Each table As DataTable In before.Tables
            If Not after.Tables.Contains(table.TableName) OrElse
               Not SameNativeCopyTable(table, after.Tables(table.TableName)) Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' After rejecting negative amounts, this validates two probes: one on the Currma side (Currma
    ''' at least 1, Currda 0) and one on the Currda side (the reverse). The line therefore passes
    ''' only if either side would be valid. For example, Currma 0 and Currda 0 are probed as (1, 0)
    ''' and (0, 1). The first non-valid result is returned.
    ''' </summary>
    Private Shared Function ValidateOpeningLine(
        line As VelratoQaidLineDraft,
        context As VelratoQaidLineValidationContext) As VelratoQaidLineValidationResult
        If line.Currma < 0D OrElse line.Currda < 0D OrElse line.ma < 0D OrElse line.da < 0D Then
            Return VelratoQaidLineValidationResult.IncompleteResult("OPENING_AMOUNT", "", "Currma")
        End If
        For Each creditLine In {True, False}
            Dim probe = line.CloneForSqlWrite()
            probe.Currma = If(creditLine, Math.Max(line.Currma, 1D), 0D)
            probe.Currda = If(creditLine, 0D, Math.Max(line.Currda, 1D))
            Dim result = VelratoQaidLineValidator.Validate(probe, context)
            If result.State <> SilaQaidLineValidationState.Valid Then Return result
        Next
        Return VelratoQaidLineValidationResult.ValidResult()
    End Function

    ''' <summary>
    ''' Requires a positive base currency and exactly one positive base amount. A foreign-currency
    ''' line with zero currency amounts is validated with its base amounts copied into Currma and
    ''' Currda. Otherwise the line must be in the base currency at rate 1, with currency amounts
    ''' equal to its base amounts.
    ''' </summary>
    Private Shared Function ValidateRevaluationLine(
        line As VelratoQaidLineDraft,
        context As VelratoQaidLineValidationContext,
        baseCurrency As Long) As VelratoQaidLineValidationResult
        If line Is Nothing OrElse baseCurrency <= 0 Then
            Return VelratoQaidLineValidationResult.IncompleteResult("REVALUATION_CONTEXT", "", "CurrName")
        End If
        ' The equality test rejects both a line with both amounts zero and a line with both
        ' positive; for example, ma 10 and da 10 fails.
        If line.ma < 0D OrElse line.da < 0D OrElse
           (line.ma > 0D) = (line.da > 0D) Then
            Return VelratoQaidLineValidationResult.IncompleteResult("REVALUATION_AMOUNT", "", "Currma")
        End If
        Dim probe = line.CloneForSqlWrite()
        ' For example, a foreign line with Currma 0, Currda 0, ma 0 and da 20 is probed with
        ' Currda 20. A base-currency line with ma 50, Currma 50 and CurrSarf 1 is probed
        ' unchanged.
        If line.CurrID <> baseCurrency AndAlso line.Currma = 0D AndAlso line.Currda = 0D Then
            probe.Currma = line.ma
            probe.Currda = line.da
        ElseIf line.CurrID <> baseCurrency OrElse line.CurrSarf <> 1D OrElse
               line.Currma <> line.ma OrElse line.Currda <> line.da Then
            Return VelratoQaidLineValidationResult.IncompleteResult("REVALUATION_AMOUNT", "", "Currma")
        End If
        Return VelratoQaidLineValidator.Validate(probe, context)
    End Function

    ''' <summary>
    ''' Checks run in a fixed order and the first failure is returned; Nothing means the request is
    ''' acceptable. A ReservedDocumentID of 0 and a BranchID of 0 both pass, but negative values
    ''' fail.
    ''' </summary>
    Private Shared Function ValidateRequest(request As SilaQaidFirstLineCommitRequest) As SilaQaidFirstLineCommitResult
        If request Is Nothing Then Return SilaQaidFirstLineCommitResult.Failure("REQUEST", "The first-line request is missing.", "")
        If request.Line Is Nothing Then Return SilaQaidFirstLineCommitResult.Failure("LINE", "The first journal line is missing.", "Currma")
        If request.ReservedDocumentID < 0 Then Return SilaQaidFirstLineCommitResult.Failure("NUMBER_RESERVATION", "", "")
        If request.BranchID < 0 Then Return SilaQaidFirstLineCommitResult.Failure("INVALID_BRANCH", "", "")
        If request.Line.IDNumber > 0 OrElse request.Line.QaidID > 0 Then Return SilaQaidFirstLineCommitResult.Failure("INVALID_NEW_LINE", "", "")
        If request.DocumentType <= 0 Then Return SilaQaidFirstLineCommitResult.Failure("DOCUMENT_TYPE", "The journal sheet is missing.", "")
        If String.IsNullOrWhiteSpace(request.NumberTableName) Then Return SilaQaidFirstLineCommitResult.Failure("NUMBER_TABLE", "The journal number table is missing.", "")
        If String.IsNullOrWhiteSpace(request.QaidNote) Then Return SilaQaidFirstLineCommitResult.Failure("QAID_NOTE", "The journal description is missing.", "Note")
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the sheet's own spelling of the number table, or "" when the requested name is not a
    ''' plain identifier or differs case-insensitively from the sheet's non-deleted TblNoName.
    ''' HOLDLOCK keeps that sheet row locked until the transaction ends.
    ''' </summary>
    Private Shared Function ResolveTrustedNumberTable(
            connection As SqlClient.SqlConnection,
            transaction As SqlClient.SqlTransaction,
            documentType As Long,
            requestedTable As String) As String
        Dim requested = If(requestedTable, "").Trim()
        If Not Text.RegularExpressions.Regex.IsMatch(requested, "^[A-Za-z_][A-Za-z0-9_]*$") Then Return ""
        Dim trustedTable As String
        Using command As New SqlClient.SqlCommand(
            "SELECT TOP(1) TblNoName FROM TblSheet WITH (HOLDLOCK) WHERE SheetID=@DocumentType AND ISNULL(Del,0)<>1",
            connection, transaction)
            command.Parameters.Add("@DocumentType", SqlDbType.BigInt).Value = documentType
            ' When no sheet row matches, ExecuteScalar returns Nothing, which converts to "". An
            ' empty name cannot equal a name that passed the identifier pattern, so the method
            ' returns "".
            trustedTable = Convert.ToString(command.ExecuteScalar()).Trim()
            If Not String.Equals(requested, trustedTable, StringComparison.OrdinalIgnoreCase) Then Return ""
        End Using
        Return trustedTable
    End Function

    Private Shared Function EnsureNumberAllocator(connection As SqlClient.SqlConnection) As String
        Using exists As New SqlClient.SqlCommand(
            "SELECT CASE WHEN OBJECT_ID(N'dbo.SilaQaidAllocateNumber',N'P') IS NOT NULL AND " &
            "HAS_PERMS_BY_NAME(N'dbo.SilaQaidAllocateNumber',N'OBJECT',N'EXECUTE')=1 AND " &
            "EXISTS(SELECT 1 FROM sys.parameters WHERE object_id=OBJECT_ID(N'dbo.SilaQaidAllocateNumber') " &
            "AND name=N'@AllocatedNumber' AND is_output=1) THEN 1 ELSE 0 END;", connection)
            If Convert.ToInt32(exists.ExecuteScalar()) = 1 Then Return ""
        End Using
        Using authority As New SqlClient.SqlCommand(
            "SELECT HAS_PERMS_BY_NAME(DB_NAME(),N'DATABASE',N'CONTROL');", connection)
            If Convert.ToInt32(authority.ExecuteScalar()) <> 1 Then Return "SEQUENCE_SETUP_REQUIRED"
        End Using
        Using stream = GetType(SilaQaidFirstLineCommitService).Assembly.GetManifestResourceStream(
            "TelvaBex.SilaQaidNumberAllocator.sql")
            If stream Is Nothing Then Return "SEQUENCE_SETUP_RESOURCE"
            Using reader As New IO.StreamReader(stream)
                Using command As New SqlClient.SqlCommand(reader.ReadToEnd(), connection)
                    command.CommandTimeout = 60
                    command.ExecuteNonQuery()
                End Using
            End Using
        End Using
        Return ""
    End Function

    ''' <summary>
    ''' Takes a transaction-owned exclusive app lock keyed by document type and table, waiting up to
    ''' 15 seconds; a negative return means it was not granted. One query then requires exactly one
    ''' number row for the reserved ID, owned by SaveUser. Header and line rows for that document,
    ''' under the sheet or any sheet sharing the table, must match the counts and IDs exactly. With
    ''' savedHeader 0 both counts must be zero.
    ''' </summary>
    Private Shared Function ReservedNumberMatches(
            connection As SqlClient.SqlConnection,
            transaction As SqlClient.SqlTransaction,
            tableName As String,
            request As SilaQaidFirstLineCommitRequest,
            savedHeader As Long,
            savedLine As Long,
            Optional savedLineCount As Long = 1) As Boolean
        Dim sequenceResource = "Sila:QaidSequence:" & request.DocumentType.ToString(Globalization.CultureInfo.InvariantCulture) & ":" & tableName
        Using applock As New SqlClient.SqlCommand(
            "DECLARE @lock int; EXEC @lock=sys.sp_getapplock @Resource=@resource,@LockMode='Exclusive',@LockOwner='Transaction',@LockTimeout=15000; SELECT @lock;",
            connection, transaction)
            applock.Parameters.Add("@resource", SqlDbType.NVarChar, 255).Value = sequenceResource
            If Convert.ToInt32(applock.ExecuteScalar()) < 0 Then Return False
        End Using
        ' The table name is bracket-quoted with ] doubled, because it is concatenated into the
        ' query text rather than passed as a parameter.
        Dim type = "[dbo].[" & tableName.Replace("]", "]]") & "]"
        Using command As New SqlClient.SqlCommand(
            "SELECT CASE WHEN (SELECT COUNT_BIG(*) FROM " & type & " WITH(UPDLOCK,HOLDLOCK) WHERE QaidMalyID=@document)=1 " &
            "AND EXISTS(SELECT 1 FROM " & type & " WITH(UPDLOCK,HOLDLOCK) WHERE QaidMalyID=@document AND SaveUser=@owner) " &
            "AND (SELECT COUNT_BIG(*) FROM dbo.TblQaidNo WITH(UPDLOCK,HOLDLOCK) WHERE DocumentID=@document " &
            "AND (DocumentType=@sheet OR DocumentType IN(SELECT SheetID FROM dbo.TblSheet WITH(HOLDLOCK) " &
            "WHERE LTRIM(RTRIM(TblNoName))=@numberTable)))=@count " &
            "AND NOT EXISTS(SELECT 1 FROM dbo.TblQaidNo WITH(UPDLOCK,HOLDLOCK) WHERE DocumentID=@document " &
            "AND (DocumentType=@sheet OR DocumentType IN(SELECT SheetID FROM dbo.TblSheet WITH(HOLDLOCK) " &
            "WHERE LTRIM(RTRIM(TblNoName))=@numberTable)) AND QaidID<>@header) " &
            "AND (SELECT COUNT_BIG(*) FROM dbo.TblQaid WITH(UPDLOCK,HOLDLOCK) WHERE DocumentID=@document " &
            "AND (DocumentType=@sheet OR DocumentType IN(SELECT SheetID FROM dbo.TblSheet WITH(HOLDLOCK) " &
            "WHERE LTRIM(RTRIM(TblNoName))=@numberTable)))=@lineCount " &
            "AND NOT EXISTS(SELECT 1 FROM dbo.TblQaid WITH(UPDLOCK,HOLDLOCK) WHERE DocumentID=@document " &
            "AND (DocumentType=@sheet OR DocumentType IN(SELECT SheetID FROM dbo.TblSheet WITH(HOLDLOCK) " &
            "WHERE LTRIM(RTRIM(TblNoName))=@numberTable)) AND (QaidID<>@header OR (@line>0 AND IDNumber<>@line))) " &
            "THEN 1 ELSE 0 END", connection, transaction)
            command.Parameters.Add("@numberTable", SqlDbType.NVarChar, 128).Value = tableName
            command.Parameters.Add("@document", SqlDbType.BigInt).Value = request.ReservedDocumentID
            command.Parameters.Add("@owner", SqlDbType.BigInt).Value = request.SaveUser
            command.Parameters.Add("@sheet", SqlDbType.BigInt).Value = request.DocumentType
            command.Parameters.Add("@count", SqlDbType.BigInt).Value = CLng(If(savedHeader > 0, 1, 0))
            command.Parameters.Add("@lineCount", SqlDbType.BigInt).Value = If(savedHeader > 0, savedLineCount, 0L)
            command.Parameters.Add("@header", SqlDbType.BigInt).Value = savedHeader
            command.Parameters.Add("@line", SqlDbType.BigInt).Value = savedLine
            Return Convert.ToInt32(command.ExecuteScalar()) = 1
        End Using
    End Function

    ''' <summary>
    ''' Calls the allocator procedure inside the caller's transaction. A missing, null or
    ''' non-positive output throws InvalidOperationException instead of returning a number.
    ''' </summary>
    Private Shared Function AllocateDocumentID(
            connection As SqlClient.SqlConnection,
            transaction As SqlClient.SqlTransaction,
            tableName As String,
            documentType As Long,
            saveUser As Long) As Long
        Using command As New SqlClient.SqlCommand("dbo.SilaQaidAllocateNumber", connection, transaction)
            command.CommandType = CommandType.StoredProcedure
            command.Parameters.Add("@DocumentType", SqlDbType.BigInt).Value = documentType
            command.Parameters.Add("@NumberTableName", SqlDbType.NVarChar, 128).Value = tableName
            command.Parameters.Add("@SaveUser", SqlDbType.BigInt).Value = saveUser
            Dim outputParameter = command.Parameters.Add("@AllocatedNumber", SqlDbType.BigInt)
            outputParameter.Direction = ParameterDirection.Output
            command.ExecuteNonQuery()
            Dim value = outputParameter.Value
            If value Is Nothing OrElse value Is DBNull.Value OrElse Convert.ToInt64(value) <= 0 Then
                Throw New InvalidOperationException("The journal sequence could not be verified.")
            End If
            Return Convert.ToInt64(value)
        End Using
    End Function

End Class
