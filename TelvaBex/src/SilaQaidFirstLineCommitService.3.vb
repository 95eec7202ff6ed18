' Builds, checks and posts a cash settlement voucher that brings a cash account's counted amount
' into line with its recorded balance. The voucher books income, an optional card fee, and any
' over or short difference against a variance account. BuildCashSettlementLines derives the
' expected lines from a proposal and its five source tables, and
' RefreshCashSettlementSourcesWithin rereads those tables and rebuilds the proposal in place.
' SaveCashSettlement drives ExecuteCashSettlementWithin inside one serializable transaction, which
' compares fresh sources with the proposal's, saves and posts the batch, then rereads everything
' and rechecks authority before the caller commits. A stale-source failure leads to one refresh
' and one retry.
Imports System.Data.SqlClient

Partial Friend NotInheritable Class SilaQaidFirstLineCommitService

    ''' <summary>
    ''' Scans the Accounts table for the first row whose TreeID equals id. Returns Nothing when the
    ''' set, the table or a match is missing.
    ''' </summary>
    Private Shared Function CashAccountRow(sources As DataSet, id As Long) As DataRow
        If sources Is Nothing OrElse Not sources.Tables.Contains("Accounts") Then Return Nothing
        For Each row As DataRow In sources.Tables("Accounts").Rows
            If Convert.ToInt64(row("TreeID")) = id Then Return row
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns Nothing for any input it cannot settle, and otherwise the full line list headed by a
    ''' write-clone of proposal.First as the cash line. Callers treat Nothing as rejection: the
    ''' refresh reports it as SETTLEMENT_BALANCE_CHANGED and the execute path as
    ''' CASH_SETTLEMENT_PROPOSAL.
    ''' </summary>
    Friend Shared Function BuildCashSettlementLines(proposal As SilaCashSettlementProposal) As List(Of VelratoQaidLineDraft)
        If proposal Is Nothing OrElse proposal.First Is Nothing OrElse proposal.Sources Is Nothing Then Return Nothing
        ' Settings and Program must hold exactly one row each, because only Rows(0) of each is
        ' read below.
        If Not proposal.Sources.Tables.Contains("Settings") OrElse proposal.Sources.Tables("Settings").Rows.Count <> 1 Then Return Nothing
        If Not proposal.Sources.Tables.Contains("Program") OrElse proposal.Sources.Tables("Program").Rows.Count <> 1 Then Return Nothing
        ' The first line must sit on the cash account and carry a positive CurrSarf, because
        ' CurrSarf is the multiplier for every generated line and the divisor for the difference.
        If proposal.CashAccount <= 0 OrElse proposal.IncomeAccount <= 0 OrElse proposal.First.TreeID <> proposal.CashAccount OrElse proposal.First.CurrSarf <= 0D Then Return Nothing
        Dim settings = proposal.Sources.Tables("Settings").Rows(0)
        Dim program = proposal.Sources.Tables("Program").Rows(0)
        ' The program's currency must equal the proposal's positive base currency.
        If proposal.BaseCurrency <= 0 OrElse Convert.ToInt64(program("CurrID")) <> proposal.BaseCurrency Then Return Nothing
        ' variance comes from TreeID_AjezFaied and must be positive (checked below). A null
        ' TreeID_CardMasrof gives fee 0, which later keeps the commission at 0.
        Dim variance As Long = Convert.ToInt64(settings("TreeID_AjezFaied")), fee As Long = If(settings.IsNull("TreeID_CardMasrof"), 0L, Convert.ToInt64(settings("TreeID_CardMasrof")))
        Dim cash = CashAccountRow(proposal.Sources, proposal.CashAccount)
        If cash Is Nothing OrElse CashAccountRow(proposal.Sources, proposal.IncomeAccount) Is Nothing OrElse variance <= 0 Then Return Nothing

        ' With UntilExclusive set, the balance is the sum of ma minus da over the Ledger rows,
        ' skipping any row with either side null. Otherwise it is the cash row's TreeMelsavel,
        ' with null read as 0.
        Dim actual As Decimal = 0D
        If proposal.UntilExclusive.HasValue Then
            If Not proposal.Sources.Tables.Contains("Ledger") Then Return Nothing
            For Each row As DataRow In proposal.Sources.Tables("Ledger").Rows
                If row.IsNull("ma") OrElse row.IsNull("da") Then Continue For
                actual += Convert.ToDecimal(row("ma")) - Convert.ToDecimal(row("da"))
            Next
        Else : actual = If(cash.IsNull("TreeMelsavel"), 0D, Convert.ToDecimal(cash("TreeMelsavel")))
        End If
        ' Exact decimal equality is required, so any movement in the balance since the proposal
        ' was priced makes the build fail.
        If actual <> proposal.ExpectedBalance Then Return Nothing
        ' rate is the first line's Currda, the counted credit in currency units, and amount is its
        ' CurrSarf.
        Dim rate = proposal.First.Currda, amount = proposal.First.CurrSarf, commission As Decimal = 0D
        ' A card percentage is read only for card settlements, and any "%" sign is stripped before
        ' the value goes through OBJ.ToDec.
        Dim feePercent As Double = 0R : If proposal.Card Then feePercent = CDbl(OBJ.ToDec(Convert.ToString(program("CardMasrofNisba")).Replace("%", ""), Nothing))
        ' commission is feePercent / 100 * rate, passed through OBJ.ToDec with "n3". It stays 0
        ' when either the percentage or the fee account is 0.
        If feePercent <> 0R AndAlso fee <> 0 Then commission = CDec(OBJ.ToDec(CDec(OBJ.ToDec(feePercent, Nothing)) / 100D * rate, "n3"))

        Dim lines As New List(Of VelratoQaidLineDraft) From {proposal.First.CloneForSqlWrite()}
        ' Each generated line clones the first line and moves it to account v with currency
        ' amounts m and d. Its base amounts are those values times amount, and an empty note keeps
        ' the first line's note.
        Dim add As Action(Of Long, Decimal, Decimal, String) = Sub(v As Long, m As Decimal, d As Decimal, note As String)
                                                                   Dim n = proposal.First.CloneForSqlWrite()
                                                                   n.TreeID = v : n.Currma = m : n.Currda = d : n.ma = m * amount : n.da = d * amount
                                                                   If note <> "" Then n.Note = note
                                                                   lines.Add(n)
                                                               End Sub
        ' Income gets the rate less the commission, so the income and fee lines together equal
        ' rate. For example, rate 100 at 2% gives income Currma 98 and a fee line of Currma 2.
        add(proposal.IncomeAccount, rate - commission, 0D, proposal.OriginalNote)
        If commission <> 0D Then add(fee, commission, 0D, proposal.OriginalNote)
        ' Worked example: rate 100, Remaining 380, actual 500 and amount 2 give counted 480 and
        ' difference round(20 / 2, 4) = 10. Counted is below actual, so variance is debited 10 and
        ' cash credited 10, each with base value 20. When counted equals actual, no variance lines
        ' are added.
        Dim counted = rate + proposal.Remaining, difference As Decimal = Math.Round(Math.Abs(counted - actual) / amount, 4, MidpointRounding.AwayFromZero)
        ' When counted is above the recorded balance, cash is debited and variance credited under
        ' OverNote. The short case reverses both sides under ShortNote.
        If counted > actual Then
            add(proposal.CashAccount, difference, 0D, proposal.OverNote) : add(variance, 0D, difference, proposal.OverNote)
        ElseIf counted < actual Then
            add(variance, difference, 0D, proposal.ShortNote) : add(proposal.CashAccount, 0D, difference, proposal.ShortNote)
        End If
        Return lines
    End Function

    ''' <summary>
    ''' Returns AUTHORITY_NOT_AVAILABLE unless an authority is captured and the header's SaveUser is
    ''' that same actor.
    ''' </summary>
    Friend Function SaveCashSettlement(proposal As SilaCashSettlementProposal) As SilaQaidBatchCommitResult
        Dim actor = SilaQaidDocumentCommandService.CurrentAuthority.TryCapture()
        If actor Is Nothing OrElse proposal Is Nothing OrElse proposal.Header Is Nothing OrElse proposal.Header.SaveUser <> actor.Actor Then Return SilaQaidBatchCommitResult.Failure(-1, "AUTHORITY_NOT_AVAILABLE", "", "")
        ' The settlement's checks are the authority's own: card or cash keys, with "Approve" taken
        ' as a new settlement for the record's sheet, as in PostCashSettlementWithin.
        Dim createNew As Func(Of SqlConnection, SqlTransaction, Long, Long, Boolean) = Function(c, t, sheet, owner) actor.AllowsNewCashSettlement(c, t, sheet, owner, proposal.Card)
        Dim storedNewManual As Func(Of SqlConnection, SqlTransaction, VelratoJournalCommandRecordContext, String, Boolean) =
            Function(c, t, r, a) If(String.Equals(a, "Approve", StringComparison.OrdinalIgnoreCase),
                                    actor.AllowsNewCashSettlement(c, t, If(r Is Nothing, proposal.Header.DocumentType, r.SheetID), actor.Actor, proposal.Card),
                                    actor.AllowsCashSettlement(c, t, r, a, proposal.Card))
        ' outcomeUnknown is set just before Commit and frozenSuccess just after it. This lets the
        ' catch blocks tell apart a failure before the commit, one during it, and one after a
        ' commit that already succeeded.
        Dim outcomeUnknown As Boolean = False, frozenSuccess As Boolean = False, frozen As SilaQaidBatchCommitResult = Nothing
        Try
            Using conn As New SqlConnection(_connectionString)
                conn.Open()
                ' The new-settlement permission is checked here outside any transaction.
                ' ExecuteCashSettlementWithin checks it again inside the transaction.
                Dim err = CheckNewManual(conn, Nothing, proposal.Header.DocumentType, actor.Actor, createNew)
                If err <> "" Then Return SilaQaidBatchCommitResult.Failure(-1, err, "", "")
                Dim number = EnsureNumberAllocator(conn)
                If number <> "" Then Return SilaQaidBatchCommitResult.Failure(-1, "NUMBER_ALLOCATOR_UNAVAILABLE", number, "")
                Dim refreshed As Boolean = False
                Do
                    ' Each pass opens a fresh serializable transaction. Leaving the Using block
                    ' without Commit, whether on failure or through Continue Do, disposes the
                    ' transaction and so rolls it back.
                    Using tr = conn.BeginTransaction(IsolationLevel.Serializable)
                        Dim result = ExecuteCashSettlementWithin(proposal, conn, tr, createNew, storedNewManual,
                            Function(line) actor.AllowsCashSettlementLine(conn, tr, proposal.Header.DocumentType, proposal.Card, line, proposal.CashAccount, proposal.IncomeAccount),
                            Function(rows) actor.AllowsCashSettlementSources(conn, tr, proposal.Header.DocumentType, proposal.Card, rows),
                            Function(committed)
                                ' Posting runs in the same transaction after the batch is saved
                                ' and verified. An empty failure reason becomes
                                ' CASH_SETTLEMENT_POST_FAILED.
                                Dim reason As String = ""
                                If SilaQaidDocumentCommandService.PostCashSettlementWithin(conn, tr, committed.QaidID, proposal.Header.DocumentType, actor, proposal.Card, reason) Then Return ""
                                Return If(reason = "", "CASH_SETTLEMENT_POST_FAILED", reason)
                            End Function)
                        If Not result.Succeeded Then
                            ' Only one retry is made. The first stale-source failure refreshes the
                            ' proposal and loops, while a second stale result or any other failure
                            ' is returned as is. The refresh's database work is rolled back with
                            ' the discarded transaction, but its changes to the proposal object
                            ' remain and feed the retry.
                            If String.Equals(result.ErrorCode, "CASH_SETTLEMENT_STALE", StringComparison.Ordinal) AndAlso Not refreshed Then
                                refreshed = True
                                Dim refreshError = RefreshCashSettlementSourcesWithin(proposal, conn, tr)
                                If refreshError = "" Then Continue Do
                                Return SilaQaidBatchCommitResult.Failure(-1, "CASH_SETTLEMENT_PROPOSAL", refreshError, "")
                            End If
                            Return result
                        End If
                        ' Because outcomeUnknown is set before Commit, an exception raised by
                        ' Commit itself is reported as COMMIT_OUTCOME_UNKNOWN rather than as a
                        ' plain SQL error.
                        outcomeUnknown = True : tr.Commit() : frozen = result : frozenSuccess = True : Return result
                    End Using
                Loop
            End Using
        Catch ex As SqlException
            Dim failure = VelratoFailureDiagnostics.Capture(ex, "settlement.commit", "", Nothing)
            ' If the commit already succeeded, an exception raised afterwards, for example while
            ' disposing, still returns the committed result.
            If frozenSuccess Then Return frozen
            ' Other SQL failures map to "SQL_" followed by the server error number, with the
            ' diagnostic reference attached.
            Dim result = SilaQaidBatchCommitResult.Failure(-1, If(outcomeUnknown, "COMMIT_OUTCOME_UNKNOWN", "SQL_" & ex.Number.ToString(System.Globalization.CultureInfo.InvariantCulture)), "", "")
            result.CapturedReference = failure.Reference : Return result
        Catch ex As Exception
            Dim failure = VelratoFailureDiagnostics.Capture(ex, "settlement.commit", "", Nothing)
            If frozenSuccess Then Return frozen
            Dim result = SilaQaidBatchCommitResult.Failure(-1, If(outcomeUnknown, "COMMIT_OUTCOME_UNKNOWN", "CASH_SETTLEMENT_EXCEPTION"), "", "")
            result.CapturedReference = failure.Reference : Return result
        End Try
    End Function

    ''' <summary>
    ''' Refreshes the proposal in its own serializable transaction and returns the refresh's error
    ''' code, or "" on success. The transaction is committed whichever of these the refresh returns.
    ''' </summary>
    Friend Function RefreshCashSettlementProposal(proposal As SilaCashSettlementProposal) As String
        If proposal Is Nothing OrElse proposal.Header Is Nothing Then Return "SETTLEMENT_PROPOSAL_CONTEXT"
        Using conn As New SqlConnection(_connectionString)
            conn.Open()
            Using tr = conn.BeginTransaction(IsolationLevel.Serializable)
                Dim result = RefreshCashSettlementSourcesWithin(proposal, conn, tr)
                tr.Commit() : Return result
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Rereads the sources and rebuilds ExpectedBalance, Sources and Lines in place. By the time a
    ''' later step returns an error, ExpectedBalance and Sources have already been replaced.
    ''' </summary>
    Private Shared Function RefreshCashSettlementSourcesWithin(proposal As SilaCashSettlementProposal, connection As SqlConnection, transaction As SqlTransaction) As String
        If proposal Is Nothing OrElse proposal.Header Is Nothing OrElse proposal.Sources Is Nothing OrElse proposal.Lines Is Nothing Then Return "SETTLEMENT_PROPOSAL_CONTEXT"
        Dim existing = proposal.Lines
        Dim rows = ReadCashSettlementSources(connection, transaction, proposal.CashAccount, proposal.IncomeAccount, proposal.UntilExclusive, 0L)
        ' Exactly five tables are required, the same count ExecuteCashSettlementWithin demands of
        ' both the current and the proposal sources.
        If rows.Tables.Count <> 5 Then Return "SETTLEMENT_SOURCE"
        Dim cash = CashAccountRow(rows, proposal.CashAccount)
        If cash Is Nothing Then Return "SETTLEMENT_ACCOUNT_MISSING"
        Dim actual As Decimal = 0D
        If proposal.UntilExclusive.HasValue Then
            If Not rows.Tables.Contains("Ledger") Then Return "SETTLEMENT_SOURCE"
            For Each row As DataRow In rows.Tables("Ledger").Rows
                If row.IsNull("ma") OrElse row.IsNull("da") Then Continue For
                actual += Convert.ToDecimal(row("ma")) - Convert.ToDecimal(row("da"))
            Next
        Else : actual = If(cash.IsNull("TreeMelsavel"), 0D, Convert.ToDecimal(cash("TreeMelsavel")))
        End If
        ' The balance is computed the same way BuildCashSettlementLines computes it and is then
        ' taken as the new expectation. A rejected rebuild therefore comes from the builder's
        ' other checks, yet it is still reported as SETTLEMENT_BALANCE_CHANGED.
        proposal.ExpectedBalance = actual
        proposal.Sources = rows
        Dim lines = BuildCashSettlementLines(proposal)
        If lines Is Nothing Then Return "SETTLEMENT_BALANCE_CHANGED"
        ' Project choices survive the rebuild by account. Each new line takes the project fields
        ' of the first old line on the same TreeID with a nonzero ProjectID. If the old cash line
        ' had project 7, the rebuilt cash line and any cash variance line both get project 7.
        For index = 0 To lines.Count - 1
            For Each draft In existing
                If draft.TreeID = lines(index).TreeID AndAlso draft.ProjectID <> 0 Then
                    lines(index).ProjectID = draft.ProjectID
                    lines(index).ProjectName = draft.ProjectName
                    lines(index).ProjectItemID = draft.ProjectItemID
                    Exit For
                End If
            Next
        Next
        proposal.Lines = lines
        Return ""
    End Function

    ''' <summary>
    ''' Requires a serializable transaction bound to the given connection. It returns failure
    ''' results without committing or rolling back, leaving that to the caller.
    ''' </summary>
    Private Shared Function ExecuteCashSettlementWithin(proposal As SilaCashSettlementProposal,
                                                        connection As SqlConnection,
                                                        transaction As SqlTransaction,
                                                        create As Func(Of SqlConnection, SqlTransaction, Long, Long, Boolean),
                                                        stored As Func(Of SqlConnection, SqlTransaction, VelratoJournalCommandRecordContext, String, Boolean),
                                                        lineAllowed As Func(Of VelratoQaidLineDraft, Boolean),
                                                        sourceAllowed As Func(Of DataTable, Boolean),
                                                        post As Func(Of SilaQaidBatchCommitResult, String)) As SilaQaidBatchCommitResult
        If proposal Is Nothing OrElse proposal.Header Is Nothing OrElse proposal.Header.ReservedDocumentID < 0 OrElse proposal.Sources Is Nothing OrElse proposal.Lines Is Nothing OrElse lineAllowed Is Nothing OrElse sourceAllowed Is Nothing OrElse post Is Nothing OrElse connection Is Nothing OrElse transaction Is Nothing OrElse transaction.Connection IsNot connection OrElse transaction.IsolationLevel <> IsolationLevel.Serializable Then Return SilaQaidBatchCommitResult.Failure(-1, "CASH_SETTLEMENT_CONTEXT", "", "")
        ' The header is snapshotted and the new-settlement permission checked again, this time
        ' inside the transaction.
        Dim request = SnapshotRequest(proposal.Header), number = CheckNewManual(connection, transaction, request.DocumentType, request.SaveUser, create)
        If number <> "" Then Return SilaQaidBatchCommitResult.Failure(-1, number, "", "")
        Dim numberTable = ResolveTrustedNumberTable(connection, transaction, request.DocumentType, request.NumberTableName)
        ' The numbering table is resolved and its sequences locked before the sources are reread.
        If numberTable = "" OrElse Not LockCopyNativeSequences(connection, transaction, request.DocumentType, numberTable, request.DocumentType, numberTable) Then Return SilaQaidBatchCommitResult.Failure(-1, "CASH_SETTLEMENT_SEQUENCE", "", "")
        Dim current = ReadCashSettlementSources(connection, transaction, proposal.CashAccount, proposal.IncomeAccount, proposal.UntilExclusive, 0L)
        If current.Tables.Count <> 5 OrElse proposal.Sources.Tables.Count <> 5 Then Return SilaQaidBatchCommitResult.Failure(-1, "CASH_SETTLEMENT_SOURCE", "", "")
        ' The variance and fee accounts come from the current settings, so the Accounts comparison
        ' relaxes exactly the accounts the database names now.
        Dim variance As Long = Convert.ToInt64(current.Tables("Settings").Rows(0)("TreeID_AjezFaied")), fee As Long = If(current.Tables("Settings").Rows(0).IsNull("TreeID_CardMasrof"), 0L, Convert.ToInt64(current.Tables("Settings").Rows(0)("TreeID_CardMasrof")))
        ' Every current table must exist in the proposal's sources and match it. Otherwise the
        ' result is CASH_SETTLEMENT_STALE, which SaveCashSettlement answers with one refresh and
        ' retry.
        For Each table As DataTable In current.Tables
            If Not proposal.Sources.Tables.Contains(table.TableName) OrElse Not SameCashSettlementSources(table.TableName, table, proposal.Sources.Tables(table.TableName), proposal.CashAccount, proposal.IncomeAccount, variance, fee) Then Return SilaQaidBatchCommitResult.Failure(-1, "CASH_SETTLEMENT_STALE", "", "")
        Next
        If Not sourceAllowed(current.Tables("Ledger")) Then Return SilaQaidBatchCommitResult.Failure(-1, "CASH_SETTLEMENT_SOURCE_SCOPE", "", "")
        ' Expected lines are rebuilt from the proposal's own sources, now shown to agree with the
        ' database. They must be as many as the proposal's lines.
        Dim expected = BuildCashSettlementLines(proposal), lines As New List(Of VelratoQaidLineDraft), values As New List(Of Dictionary(Of String, Object))
        If expected Is Nothing OrElse expected.Count <> proposal.Lines.Count Then Return SilaQaidBatchCommitResult.Failure(-1, "CASH_SETTLEMENT_PROPOSAL", "", "")
        For row = 0 To expected.Count - 1
            ' Project fields are copied from the expected line into a second clone, so the
            ' comparison ignores them, while the candidate with the user's project choices is the
            ' line that gets saved. The failure code names the row and the account, for example
            ' "CASH_SETTLEMENT_ACCOUNT_L2_T4105" for row 2 on account 4105.
            Dim candidate = proposal.Lines(row).CloneForSqlWrite(), rebuilt = candidate.CloneForSqlWrite()
            rebuilt.ProjectID = expected(row).ProjectID : rebuilt.ProjectItemID = expected(row).ProjectItemID
            If Not SameCashSettlementLine(rebuilt, expected(row)) OrElse Not lineAllowed(candidate) Then Return SilaQaidBatchCommitResult.Failure(row, "CASH_SETTLEMENT_ACCOUNT_L" & row.ToString(System.Globalization.CultureInfo.InvariantCulture) & "_T" & candidate.TreeID.ToString(System.Globalization.CultureInfo.InvariantCulture), "", "")
            ' One empty value dictionary is added per line, keeping values aligned index by index
            ' with lines for ExecuteCommitBatchCore.
            lines.Add(candidate) : values.Add(New Dictionary(Of String, Object)())
        Next
        Dim committed = ExecuteCommitBatchCore(request, lines, connection, transaction, create, stored, True, values, 0L, False, False, True)
        If Not committed.Succeeded Then Return committed
        ' The saved batch must read back as it was written before posting is attempted.
        If Not VerifySavedBatchWithin(committed, connection, transaction) Then Return SilaQaidBatchCommitResult.Failure(-1, "CASH_SETTLEMENT_SAVE_CHANGED", "", "")
        Dim publication = post(committed)
        If publication <> "" Then Return SilaQaidBatchCommitResult.Failure(-1, publication, "", "")
        ' The journal and currency-cost refreshes run before the reread below, so the reread sees
        ' their effect.
        SilaInventoryAtomicOperations.RefreshJournal(committed.QaidID, connection, transaction)
        SilaInventoryAtomicOperations.RefreshCurrencyCost(proposal.First.CurrID, Convert.ToInt64(current.Tables("Program").Rows(0)("CurrID")), connection, transaction)
        ' Sources are reread with the new voucher's ID. Ledger, Headers, Settings and Program must
        ' equal the reads taken before saving, and the ledger scope and the new-settlement
        ' permission must still hold.
        Dim posted = ReadCashSettlementSources(connection, transaction, proposal.CashAccount, proposal.IncomeAccount, proposal.UntilExclusive, committed.QaidID)
        If Not RevaluationPostedMatches(connection, transaction, committed, request.SaveUser) OrElse Not SameNativeCopyTable(current.Tables("Ledger"), posted.Tables("Ledger")) OrElse Not SameNativeCopyTable(current.Tables("Headers"), posted.Tables("Headers")) OrElse Not SameNativeCopyTable(current.Tables("Settings"), posted.Tables("Settings")) OrElse Not SameNativeCopyTable(current.Tables("Program"), posted.Tables("Program")) OrElse Not sourceAllowed(posted.Tables("Ledger")) OrElse CheckNewManual(connection, transaction, request.DocumentType, request.SaveUser, create) <> "" Then Return SilaQaidBatchCommitResult.Failure(-1, "CASH_SETTLEMENT_CHANGED_BEFORE_COMMIT", "", "")
        ' TreeMelsavel is counted as generated because posting this voucher is expected to change
        ' account balances.
        Dim generatedTree = RevaluationGeneratedColumns(connection, transaction, "TblTree") : generatedTree.Add("TreeMelsavel")
        ' Accounts must keep their lifecycle apart from generated columns, with TreeMelsavel added
        ' to that list.
        If Not RevaluationLifecycleTable(current.Tables("Accounts"), posted.Tables("Accounts"), generatedTree, "TreeID") Then Return SilaQaidBatchCommitResult.Failure(-1, "CASH_SETTLEMENT_ACCOUNT_CHANGED", "", "")
        ' Line authority is asked again after posting, so a permission lost during the transaction
        ' fails the whole voucher.
        For Each saved In lines
            If Not lineAllowed(saved) Then Return SilaQaidBatchCommitResult.Failure(-1, "CASH_SETTLEMENT_ACCOUNT_CHANGED", "", "")
        Next
        ' The stored stamp is checked with "Approve", which SaveCashSettlement maps to the
        ' new-settlement permission for the stamp's sheet.
        Dim stamp = SilaQaidDocumentCommandService.ReadManual(connection, transaction, committed.QaidID, request.DocumentType)
        If stamp Is Nothing OrElse Not stored(connection, transaction, stamp, "Approve") Then Return SilaQaidBatchCommitResult.Failure(-1, "CASH_SETTLEMENT_AUTHORITY_CHANGED", "", "")
        ' The reservation check runs only when a document ID is reserved. The reserved number must
        ' match, and the number row must equal the witness captured at save time.
        If request.ReservedDocumentID > 0 AndAlso (Not ReservedNumberMatches(connection, transaction, numberTable, request, committed.QaidID, 0L, committed.LineCount) OrElse Not SameNativeCopyTable(committed.NumberRowWitness, ReadNativeNumberRow(connection, transaction, numberTable, committed.QaidMalyID))) Then Return SilaQaidBatchCommitResult.Failure(-1, "NUMBER_RESERVATION", "", "")
        ' On success, the result records the posted sheet, a zero publication wait and a fixed
        ' success note.
        committed.PostedSheet = request.DocumentType : committed.PublicationWait = 0 : committed.PublicationNote = "تم حفظ وترحيل تسوية الحساب بنجاح."
        Return committed
    End Function

    ''' <summary>
    ''' Compares 19 fields element by element through StructuralEqualityComparer, and ProjectName is
    ''' not among them. Decimals compare by value, so 98.0 equals 98.00, while Note compares as an
    ''' exact, case-sensitive string.
    ''' </summary>
    Private Shared Function SameCashSettlementLine(left As VelratoQaidLineDraft, right As VelratoQaidLineDraft) As Boolean
        If left Is Nothing OrElse right Is Nothing Then Return False
        Return StructuralComparisons.StructuralEqualityComparer.Equals(New Object() {left.IDNumber, left.QaidID, left.DocumentType, left.DocumentID, left.TreeID, left.TreeCostID, left.ProjectID, left.ProjectItemID, left.GarmetraAmalID, left.GarmetraAmalHarakaType, left.Currma, left.Currda, left.ma, left.da, left.DocumentWait, left.Note, left.CurrID, left.CurrSarf, left.Del}, New Object() {right.IDNumber, right.QaidID, right.DocumentType, right.DocumentID, right.TreeID, right.TreeCostID, right.ProjectID, right.ProjectItemID, right.GarmetraAmalID, right.GarmetraAmalHarakaType, right.Currma, right.Currda, right.ma, right.da, right.DocumentWait, right.Note, right.CurrID, right.CurrSarf, right.Del})
    End Function

    Private Shared Function SameCashSettlementSources(tableName As String, before As DataTable, after As DataTable, cash As Long, income As Long, variance As Long, fee As Long) As Boolean
        ' Every table other than Accounts must match exactly through SameNativeCopyTable.
        If Not String.Equals(tableName, "Accounts", StringComparison.Ordinal) Then Return SameNativeCopyTable(before, after)
        If before Is Nothing OrElse after Is Nothing OrElse before.Rows.Count <> after.Rows.Count Then Return False
        For index = 0 To before.Rows.Count - 1
            Dim tree = Convert.ToInt64(before.Rows(index)("TreeID")), afterTree = Convert.ToInt64(after.Rows(index)("TreeID"))
            If tree <> afterTree Then Return False
            ' Rows are paired by position, so the account order returned by
            ' ReadCashSettlementSources must be stable. Income, variance and fee rows only need
            ' the same TreeID, while every other row, including cash, must match on all columns
            ' except TreeMelsavel.
            If tree <> income AndAlso tree <> variance AndAlso tree <> fee Then
                ' Only the columns of before are checked, so a column present only in after does
                ' not cause a mismatch.
                For Each column As DataColumn In before.Columns
                    If String.Equals(column.ColumnName, "TreeMelsavel", StringComparison.Ordinal) Then Continue For
                    If Not after.Columns.Contains(column.ColumnName) OrElse Not StructuralComparisons.StructuralEqualityComparer.Equals(before.Rows(index)(column), after.Rows(index)(column.ColumnName)) Then Return False
                Next
            End If
        Next
        Return True
    End Function
End Class
