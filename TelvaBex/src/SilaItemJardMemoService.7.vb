' Approves, cancels and unapproves inventory-count memo sessions, and soft-deletes single draft
' lines, with each change made inside one SQL transaction. Approval holds the invoice-posting
' lock, checks that the session is a draft in the user's scope, and recalculates and validates the
' counted lines. It then either just marks the session approved or writes a TblFatora header with
' lines, an optional Qaid and refreshed balances. Unapproval deletes those rows, restores costs
' and balances, and returns the header to Draft. Work that touches other modules runs only after
' commit, and its failures become warning text merged with MergeWarning.
Option Strict On
Option Explicit On

Imports System.Data
Imports System.Globalization
Imports System.Text.Json
Imports System.Data.SqlClient

Partial Public NotInheritable Class SilaItemJardMemoService

    ''' <summary>
    ''' Written to SessionStatus by CancelSession, which also sets Del=1 on the session row.
    ''' </summary>
    Public Const StatusCancelled As String = "Cancelled"
    ''' <summary>
    ''' Used as column names of the counted-line tables. A line enters the approval movement only
    ''' when at least one of these two columns is above zero.
    ''' </summary>
    Public Const FilterAjez As String = "Ajez"
    Public Const FilterZyada As String = "Zyada"

    ''' <summary>
    ''' Runs the whole approval in one serializable transaction. Any exception rolls back and
    ''' rethrows, so either the session is approved with its movement or nothing is written. Steps
    ''' after the commit run outside the transaction, and their failures are swallowed or turned
    ''' into warnings.
    ''' </summary>
    Public Shared Function ApproveSession(ByVal sessionId As Long, ByVal shiftId As Long,
                                          ByVal acceptAccountingWarnings As Boolean,
                                          ByVal approvalMoment As DateTime?,
                                          ByVal allowUncounted As Boolean,
                                          ByVal setAsideProblemLines As Boolean) As SilaItemJardMemoSaveResult
        EnsureSchema()
        Dim setAsideCount As Integer = 0
        Dim autoUndatedCount As Integer = 0
        ' A supplied moment backdates the approval: its date becomes DocumentDate and SaveDate,
        ' and its time becomes SaveTime as HH:mm:ss. Without one, the current clock is used.
        Dim approvalDt As DateTime = If(approvalMoment.HasValue, approvalMoment.Value, DateTime.Now)
        Dim result As New SilaItemJardMemoSaveResult With {.SessionID = sessionId}
        Using connection As New SqlConnection(GetConnectionString())
            connection.Open()
            Using transaction As SqlTransaction = connection.BeginTransaction(IsolationLevel.Serializable)
                Try
                    ' Taken before the header is read, so the draft checks and every later write
                    ' happen while this lock is held.
                    SilaInventoryAtomicOperations.AcquireInvoicePostingLock(connection, transaction)
                    Dim header As JardSessionHeader = LoadHeader(connection, transaction, sessionId, False, False)
                    EnsureDraft(header)
                    EnsureSheetAllowedForCurrentUser(connection, transaction, header.SheetID)
                    EnsureUserStoreAndCostScope(header.StoreID, header.TreeCostID)
                    ' Passing 0 keeps the shift already stored on the header; any other value
                    ' replaces it. The resulting shift is validated in both cases.
                    If shiftId <> 0 Then
                        header.ShiftID = shiftId
                    End If
                    ValidateOperationalShift(header.ShiftID)
                    ' Totals are recomputed only when at least one line was actually set aside.
                    ' The count is reported to the caller through SetAsideNote.
                    If setAsideProblemLines Then
                        setAsideCount = SetAsideUnpostableLines(connection, transaction, header)
                        If setAsideCount > 0 Then UpdateSessionTotals(connection, transaction, sessionId)
                    End If
                    ' Re-anchoring always runs before the automatic undated count. Totals are
                    ' refreshed only if that count changed lines.
                    ReanchorLegacyUndatedExpiryLines(connection, transaction, header)
                    autoUndatedCount = AutoCountNegativeUndatedExpiry(connection, transaction, header)
                    If autoUndatedCount > 0 Then UpdateSessionTotals(connection, transaction, sessionId)
                    Dim countedLines As DataTable = LoadCountedLines(connection, transaction, sessionId)
                    ' Approval is refused when no valid counted line remains, for example after
                    ' every line was set aside.
                    If countedLines.Rows.Count = 0 Then
                        Throw New Exception("لا توجد سطور عد صالحة للترحيل في المسودة.")
                    End If

                    ' Items still uncounted in the store block approval unless allowUncounted is
                    ' True. The Arabic message reports how many remain, e.g. 3.
                    Dim inventoryItems As DataTable = LoadAutoFillCandidates(connection, transaction, header, "Uncounted")
                    If inventoryItems.Rows.Count > 0 AndAlso allowUncounted = False Then
                        Throw New Exception(
                            "لا يمكن اعتماد مذكرة الجرد قبل عد جميع أصناف المخزن المسموحة بالدفتر. " &
                            "المتبقي غير مجرود: " & inventoryItems.Rows.Count.ToString(CultureInfo.InvariantCulture) & ".")
                    End If
                    ValidateSheetItemsAllowed(connection, transaction, header, countedLines)
                    ValidateCountedLines(countedLines)
                    ' Returns the rows whose cached balance had to be repaired; they feed the
                    ' unallocated-expiry warning below.
                    Dim repairedBalanceRows As List(Of String) = ValidateCachedBalancesMatchLedger(connection, transaction, header, countedLines)
                    ' Recalculation writes to the database, so the table is reloaded and validated
                    ' again; otherwise the values posted would be the stale ones read before
                    ' recalculation.
                    RecalculateCountedLines(connection, transaction, header, countedLines, False)
                    countedLines = LoadCountedLines(connection, transaction, sessionId)
                    ValidateCountedLines(countedLines)

                    ' Three warning sources are merged into one text. A non-empty text stops
                    ' approval unless the caller has accepted warnings; when accepted, it is
                    ' stored on the result and the session.
                    Dim accountingWarning As String = BuildApprovalWarningText(countedLines)
                    accountingWarning = MergeWarning(accountingWarning, BuildUnallocatedExpiryApprovalWarning(repairedBalanceRows))
                    accountingWarning = MergeWarning(accountingWarning, BuildNegativeRolledApprovalWarning(countedLines))
                    If accountingWarning <> "" AndAlso acceptAccountingWarnings = False Then
                        Throw New Exception("توجد تحذيرات محاسبية تتطلب إقرار المستخدم قبل الاعتماد:" &
                                            Environment.NewLine & accountingWarning)
                    End If
                    result.ApprovedWithWarning = (accountingWarning <> "")
                    result.ApprovalWarningText = accountingWarning

                    ' Clone copies only the schema, and ImportRow adds each line with a
                    ' difference. A line with Ajez 0 and Zyada 0 is left out; one with Ajez 2 is
                    ' kept.
                    Dim inventoryLines As DataTable = countedLines.Clone()
                    For Each line As DataRow In countedLines.Rows
                        If SafeDec(line(FilterAjez)) > 0D OrElse SafeDec(line(FilterZyada)) > 0D Then
                            inventoryLines.ImportRow(line)
                        End If
                    Next

                    result.DocumentType = header.SheetID
                    Dim paidAccountId As Long = 0
                    Dim receiptAccountId As Long = 0
                    Dim discountAccountId As Long = 0
                    ' The three account ids come back through ByRef arguments and are stored by
                    ' UpdateApprovedSession on both the early-return path and the full path.
                    CaptureCountAccountProof(connection, transaction, header, paidAccountId, receiptAccountId, discountAccountId)

                    ' With no differences, costs are updated and the session is approved with
                    ' movement 0 and an empty document number. The warnings are assembled here
                    ' because this return skips the tail of the method.
                    If inventoryLines.Rows.Count = 0 Then
                        UpdateApprovedItemCosts(connection, transaction, countedLines)
                        UpdateApprovedSession(connection, transaction, header, result, 0L, "", accountingWarning, paidAccountId, receiptAccountId, discountAccountId, approvalDt)
                        transaction.Commit()
                        result.WarningMessage = "تم اعتماد المسودة بدون إنشاء حركة؛ لا توجد فروقات جرد."
                        If accountingWarning <> "" Then result.WarningMessage = MergeWarning(result.WarningMessage, accountingWarning)
                        If setAsideCount > 0 Then result.WarningMessage = MergeWarning(result.WarningMessage, SetAsideNote(setAsideCount))
                        If autoUndatedCount > 0 Then result.WarningMessage = MergeWarning(result.WarningMessage, AutoUndatedNote(autoUndatedCount))
                        Return result
                    End If

                    ' The table name comes from the header, so it is sanitized and checked against
                    ' the database before InsertRow uses it.
                    Dim fatoraNoTable As String = SafeSqlTableName(header.TblNoName)
                    If Not IsSafeFatoraNoTable(fatoraNoTable, connection, transaction) Then
                        Throw New Exception("جدول أرقام دفتر الجرد غير صالح.")
                    End If

                    ' Inserting a row that holds only SaveUser into the number table yields the
                    ' generated FatoraID. That id keys the TblFatora header and its lines.
                    result.FatoraID = CLng(SafeDec(InsertRow(connection, transaction, fatoraNoTable, New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
                        {"SaveUser", CurrentUserNo()}
                    }, "FatoraID")))

                    ' If no formatted number is produced, the FatoraID text is used, e.g. 1542
                    ' becomes "1542".
                    result.DocumentNo = GetNextDocumentNo(connection, transaction, CInt(header.SheetID), CInt(result.FatoraID))
                    If result.DocumentNo = "" Then result.DocumentNo = result.FatoraID.ToString(CultureInfo.InvariantCulture)

                    Dim documentDate As Date = approvalDt.Date
                    Dim currencyId As Integer = GetDefaultCurrencyId()
                    ' The total covers only the difference lines. It is written as both currency
                    ' and base amounts, with discount 0, net equal to total and CurrSarf 1.
                    Dim fatoraTotal As Decimal = CalculateTotalValue(inventoryLines)
                    InsertRow(connection, transaction, "TblFatora", New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
                        {"FatoraID", result.FatoraID},
                        {"QaidID", 0},
                        {"DocumentType", header.SheetID},
                        {"DocumentNo", result.DocumentNo},
                        {"DocumentDate", documentDate},
                        {"TreeID", 0},
                        {"TreeCostID", header.TreeCostID},
                        {"CurrFatoraTotal", fatoraTotal},
                        {"CurrFatoraAlkhasm", 0D},
                        {"CurrFatoraAlsafy", fatoraTotal},
                        {"FatoraTotal", fatoraTotal},
                        {"FatoraAlkhasm", 0D},
                        {"FatoraAlsafy", fatoraTotal},
                        {"DocumentWait", 0},
                        {"StoreID", header.StoreID},
                        {"FromStoreID", 0},
                        {"ToStoreID", 0},
                        {"ShiftID", header.ShiftID},
                        {"SaveUser", CurrentUserNo()},
                        {"SaveDate", documentDate},
                        {"SaveTime", approvalDt.ToString("HH:mm:ss", CultureInfo.InvariantCulture)},
                        {"CurrID", currencyId},
                        {"CurrSarf", 1D},
                        {"ShippingComID", 0},
                        {"GarmetraAmalID", 0},
                        {"TreeID_Mandob", 0},
                        {"MandobSarNisba", 0D},
                        {"FatoraSarType", 0},
                        {"FatoraType", 0},
                        {"FatoraNote", "مذكرة جرد رقم مسودة " & sessionId.ToString(CultureInfo.InvariantCulture) & If(accountingWarning = "", "", " - اعتماد بتحذير محاسبي")},
                        {"Del", 0}
                    }, "")

                    ' The header row must exist before its lines are inserted. The loop then
                    ' totals quantities per side, adding AljardQema to each side whose quantity is
                    ' positive; a line with both sides above zero adds its value to both.
                    InsertInventoryLinesBatched(connection, transaction, header, result, inventoryLines, currencyId)
                    For Each line As DataRow In inventoryLines.Rows
                        result.LineCount += 1
                        result.TotalAjez += SafeDec(line(FilterAjez))
                        result.TotalZyada += SafeDec(line(FilterZyada))
                        If SafeDec(line(FilterAjez)) > 0D Then result.TotalAjezValue += SafeDec(line("AljardQema"))
                        If SafeDec(line(FilterZyada)) > 0D Then result.TotalZyadaValue += SafeDec(line("AljardQema"))
                    Next

                    ' A Qaid is written only when the sheet calls for one and at least one line
                    ' has a non-zero value. Otherwise quantities are posted without one and a
                    ' warning says why.
                    If ShouldCreateInventoryQaid(connection, transaction, header) Then
                        If HasValuedAdjustmentLines(inventoryLines) Then
                            result.QaidID = InsertInventoryQaid(connection, transaction, header, result, inventoryLines, currencyId, approvalDt)
                        Else
                            result.WarningMessage = MergeWarning(result.WarningMessage, "تم ترحيل فروق الكميات بلا قيد مالي لأن جميع قيم التسوية صفرية.")
                        End If
                    End If
                    ' Balances are rebuilt only for the distinct items and the store of this
                    ' movement, after its lines are written.
                    UpdateItemBalancesBatched(connection, transaction, DistinctItemIds(inventoryLines), CInt(header.StoreID))
                    UpdateSlahiaBalancesBatched(connection, transaction, inventoryLines, header.StoreID)
                    UpdateApprovedItemCosts(connection, transaction, countedLines)
                    ' Stores the QaidID, which stays 0 when no Qaid was written, together with the
                    ' document number and warning text.
                    UpdateApprovedSession(connection, transaction, header, result, result.QaidID, result.DocumentNo, accountingWarning, paidAccountId, receiptAccountId, discountAccountId, approvalDt)
                    transaction.Commit()
                Catch
                    Try : transaction.Rollback() : Catch : End Try
                    Throw
                End Try
            End Using
        End Using
        ' FatoraID is above zero only when a movement was created. A failed notification is
        ' ignored, so the approval stands.
        If result.FatoraID > 0 Then
            Try
                SilaBackdatedCostReplay.NotifySaved(GetConnectionString(), result.FatoraID, result.DocumentType, Math.Max(0L, CurrentUserNo()))
            Catch
            End Try
        End If
        ' Account balances are refreshed only for a created Qaid on a session not marked to skip
        ' this step. A failure becomes a warning instead of an error.
        If result.QaidID > 0 AndAlso Not IsSkipSetItemOrHesabMelsavel(result.SessionID) Then
            Try
                TelvaBexModule.SetTreeMelsavelByQaidSync(result.QaidID)
            Catch
                result.WarningMessage = "تم اعتماد الجرد والقيد، لكن تعذر تحديث أرصدة الحسابات."
            End Try
        End If
        ' Notes are appended in a fixed order: the accounting warning, then set-aside lines, then
        ' automatic undated counts.
        If result.ApprovalWarningText <> "" Then
            result.WarningMessage = MergeWarning(result.WarningMessage, result.ApprovalWarningText)
        End If
        If setAsideCount > 0 Then
            result.WarningMessage = MergeWarning(result.WarningMessage, SetAsideNote(setAsideCount))
        End If
        If autoUndatedCount > 0 Then
            result.WarningMessage = MergeWarning(result.WarningMessage, AutoUndatedNote(autoUndatedCount))
        End If
        Return result
    End Function

    ''' <summary>
    ''' Builds the Arabic note that reports how many lines were left unposted.
    ''' </summary>
    Private Shared Function SetAsideNote(ByVal count As Integer) As String
        Return "تُرك " & count.ToString(CultureInfo.InvariantCulture) & " سطرًا بلا ترحيل لأن فيه ملاحظة (تجدها في المحذوف)."
    End Function

    Public Shared Function ApproveSession(ByVal sessionId As Long, ByVal shiftId As Long,
                                          Optional ByVal acceptAccountingWarnings As Boolean = False,
                                          Optional ByVal approvalMoment As DateTime? = Nothing) As SilaItemJardMemoSaveResult
        Return ApproveSession(sessionId, shiftId, acceptAccountingWarnings, approvalMoment, False)
    End Function

    ''' <summary>
    ''' Only drafts can be cancelled. There is no Catch here; if an exception escapes, disposing the
    ''' uncommitted transaction rolls it back. The header and every live line share one timestamp
    ''' and user.
    ''' </summary>
    Public Shared Sub CancelSession(ByVal sessionId As Long)
        EnsureSchema()
        Using connection As New SqlConnection(GetConnectionString())
            connection.Open()
            Using transaction As SqlTransaction = connection.BeginTransaction()
                Dim header As JardSessionHeader = LoadHeader(connection, transaction, sessionId, False, False)
                EnsureDraft(header)
                EnsureSheetAllowedForCurrentUser(connection, transaction, header.SheetID)
                EnsureUserStoreAndCostScope(header.StoreID, header.TreeCostID)
                Dim now As DateTime = DateTime.Now
                ExecuteNonQuery(connection, transaction, "
UPDATE dbo.TblItemJardMemo
SET SessionStatus=@status,
    DeleteUser=@delete_user,
    DeleteDate=@delete_date,
    DeleteTime=@delete_time,
    Del=1
WHERE JardSessionID=@session_id",
                    New SqlParameter("@status", SqlDbType.NVarChar) With {.Value = StatusCancelled},
                    New SqlParameter("@delete_user", SqlDbType.BigInt) With {.Value = CurrentUserNo()},
                    New SqlParameter("@delete_date", SqlDbType.Date) With {.Value = now.Date},
                    New SqlParameter("@delete_time", SqlDbType.Time) With {.Value = now.TimeOfDay},
                    New SqlParameter("@session_id", SqlDbType.BigInt) With {.Value = sessionId})
                ' Lines already marked deleted keep their original delete stamps.
                ExecuteNonQuery(connection, transaction, "
UPDATE dbo.TblItemJardMemoLine
SET DeleteUser=@delete_user,
    DeleteDate=@delete_date,
    DeleteTime=@delete_time,
    Del=1
WHERE SessionID=@session_id AND ISNULL(Del,0)<>1",
                    New SqlParameter("@delete_user", SqlDbType.BigInt) With {.Value = CurrentUserNo()},
                    New SqlParameter("@delete_date", SqlDbType.Date) With {.Value = now.Date},
                    New SqlParameter("@delete_time", SqlDbType.Time) With {.Value = now.TimeOfDay},
                    New SqlParameter("@session_id", SqlDbType.BigInt) With {.Value = sessionId})
                transaction.Commit()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Rejects a non-positive id before checking the delete-movement permission and the schema.
    ''' Only an approved session can be unapproved.
    ''' </summary>
    Public Shared Function UnapproveSession(ByVal sessionId As Long) As SilaItemJardMemoUnapproveResult
        If sessionId <= 0 Then Throw New Exception("مذكرة الجرد المطلوب إلغاء اعتمادها غير محددة.")
        EnsureDeleteMovementPermission()
        EnsureSchema()
        Dim result As New SilaItemJardMemoUnapproveResult With {.SessionID = sessionId}
        Dim treeIds As New List(Of Long)()
        Using connection As New SqlConnection(GetConnectionString())
            connection.Open()
            Using transaction As SqlTransaction = connection.BeginTransaction(IsolationLevel.Serializable)
                Try
                    Dim header As JardSessionHeader = LoadHeader(connection, transaction, sessionId, True, False)
                    If Not String.Equals(header.SessionStatus, StatusApproved, StringComparison.OrdinalIgnoreCase) Then
                        Throw New Exception("إلغاء الاعتماد متاح للمذكرة المعتمدة فقط.")
                    End If
                    EnsureSheetAllowedForCurrentUser(connection, transaction, header.SheetID)
                    EnsureUserStoreAndCostScope(header.StoreID, header.TreeCostID)

                    Dim countedLines As DataTable = LoadCountedLines(connection, transaction, sessionId)
                    ' أولاً: إعادة فحص صحة الأرصدة المخزنة قبل أي حذف.
                    ValidateCachedBalancesMatchLedger(connection, transaction, header, countedLines)
                    ' Both checks run before anything is deleted, so a failure leaves the approved
                    ' movement untouched.
                    ValidateUnapproveDependencies(connection, transaction, header, countedLines)

                    ' Old ids are kept for the caller and for the LastUnapprove columns, because
                    ' the header reset below clears them.
                    result.RemovedFatoraID = header.FatoraID
                    result.RemovedDocumentNo = header.DocumentNo
                    result.RemovedQaidID = header.QaidID
                    result.AffectedItemCount = DistinctItemIds(countedLines).Count

                    ' FatoraID is 0 when approval found no differences; then only costs, balances
                    ' and the header are reset.
                    If header.FatoraID > 0 Then
                        ' Account tree ids are read under UPDLOCK and HOLDLOCK before the Qaid
                        ' rows are deleted, so their balances can be refreshed after commit. Zero
                        ' ids and duplicates are skipped.
                        Dim treeRows As DataTable = ExecuteDataTable(connection, transaction,
                            "SELECT DISTINCT TreeID FROM dbo.TblQaid WITH (UPDLOCK,HOLDLOCK) WHERE DocumentID=@fatora_id AND DocumentType=@sheet_id",
                            New SqlParameter("@fatora_id", SqlDbType.BigInt) With {.Value = header.FatoraID},
                            New SqlParameter("@sheet_id", SqlDbType.BigInt) With {.Value = header.SheetID})
                        For Each treeRow As DataRow In treeRows.Rows
                            Dim treeId As Long = CLng(SafeDec(treeRow("TreeID")))
                            If treeId > 0 AndAlso treeIds.Contains(treeId) = False Then treeIds.Add(treeId)
                        Next
                        ' Every delete is filtered by both FatoraID and the sheet id used as
                        ' DocumentType, so another document type with the same id is not touched.
                        ExecuteNonQuery(connection, transaction, "DELETE FROM dbo.TblFatoraHaraka WHERE FatoraID=@fatora_id AND DocumentType=@sheet_id",
                            New SqlParameter("@fatora_id", SqlDbType.BigInt) With {.Value = header.FatoraID},
                            New SqlParameter("@sheet_id", SqlDbType.BigInt) With {.Value = header.SheetID})
                        ExecuteNonQuery(connection, transaction, "DELETE FROM dbo.TblQaid WHERE DocumentID=@fatora_id AND DocumentType=@sheet_id",
                            New SqlParameter("@fatora_id", SqlDbType.BigInt) With {.Value = header.FatoraID},
                            New SqlParameter("@sheet_id", SqlDbType.BigInt) With {.Value = header.SheetID})
                        ExecuteNonQuery(connection, transaction, "DELETE FROM dbo.TblQaidNo WHERE DocumentID=@fatora_id AND DocumentType=@sheet_id",
                            New SqlParameter("@fatora_id", SqlDbType.BigInt) With {.Value = header.FatoraID},
                            New SqlParameter("@sheet_id", SqlDbType.BigInt) With {.Value = header.SheetID})
                        ExecuteNonQuery(connection, transaction, "DELETE FROM dbo.TblFatora WHERE FatoraID=@fatora_id AND DocumentType=@sheet_id",
                            New SqlParameter("@fatora_id", SqlDbType.BigInt) With {.Value = header.FatoraID},
                            New SqlParameter("@sheet_id", SqlDbType.BigInt) With {.Value = header.SheetID})
                    End If

                    ' Returns how many items had no pre-approval cost stored in the memo and were
                    ' recalculated from the timeline instead. That count is reported as a warning.
                    Dim repairedItems As Integer = RestorePreviousItemCosts(connection, transaction, countedLines, sessionId)
                    If repairedItems > 0 Then
                        result.WarningMessage = MergeWarning(result.WarningMessage, "أعيد احتساب تكلفة " & repairedItems.ToString(CultureInfo.InvariantCulture) & " صنف من الخط الزمني لعدم توفر تكلفة ما قبل الاعتماد في المذكرة القديمة.")
                    End If
                    ' Balances are rebuilt for all counted items, not only those with differences,
                    ' because the movement lines were deleted.
                    UpdateItemBalancesBatched(connection, transaction, DistinctItemIds(countedLines), CInt(header.StoreID))
                    UpdateSlahiaBalancesBatched(connection, transaction, countedLines, header.StoreID)

                    Dim now As DateTime = DateTime.Now
                    ' Puts the session back to Draft, clears every approval and document link,
                    ' increments UnapproveCount and keeps the removed ids in the LastUnapprove
                    ' columns.
                    ExecuteNonQuery(connection, transaction, "
UPDATE dbo.TblItemJardMemo
SET SessionStatus=N'Draft',FatoraID=0,DocumentNo=N'',QaidID=0,ShiftID=0,CalcVersion=3,
    UnapproveCount=ISNULL(UnapproveCount,0)+1,
    LastUnapproveUser=@user_no,LastUnapproveDate=@unapprove_date,LastUnapproveTime=@unapprove_time,
    LastUnapproveFatoraID=@old_fatora_id,LastUnapproveDocumentNo=@old_document_no,LastUnapproveQaidID=@old_qaid_id,
    ApprovalMovementID=0,ApprovalDate=NULL,ApprovalTime=NULL,
    ApprovedWithWarning=0,ApprovalWarningText=N'',ApprovalWarningUser=0,
    ApprovalWarningDate=NULL,ApprovalWarningTime=NULL,
    EditUser=@user_no,EditDate=@unapprove_date,EditTime=@unapprove_time
WHERE JardSessionID=@session_id",
                        New SqlParameter("@user_no", SqlDbType.BigInt) With {.Value = CurrentUserNo()},
                        New SqlParameter("@unapprove_date", SqlDbType.Date) With {.Value = now.Date},
                        New SqlParameter("@unapprove_time", SqlDbType.Time) With {.Value = now.TimeOfDay},
                        New SqlParameter("@old_fatora_id", SqlDbType.BigInt) With {.Value = header.FatoraID},
                        New SqlParameter("@old_document_no", SqlDbType.NVarChar) With {.Value = header.DocumentNo},
                        New SqlParameter("@old_qaid_id", SqlDbType.BigInt) With {.Value = header.QaidID},
                        New SqlParameter("@session_id", SqlDbType.BigInt) With {.Value = sessionId})
                    ' Lines are reloaded and recalculated after the reset, so the draft reflects
                    ' the balances restored above; totals are then refreshed.
                    countedLines = LoadCountedLines(connection, transaction, sessionId)
                    RecalculateCountedLines(connection, transaction, header, countedLines, False)
                    UpdateSessionTotals(connection, transaction, sessionId)
                    transaction.Commit()
                Catch
                    Try : transaction.Rollback() : Catch : End Try
                    Throw
                End Try
            End Using
        End Using
        ' Runs after commit, refreshing each tree separately. A failed tree adds a warning and the
        ' loop continues with the next one.
        For Each treeId As Long In treeIds
            Try
                TelvaBexModule.SetTreeMelsavel(treeId)
            Catch
                result.WarningMessage = MergeWarning(result.WarningMessage, "تم إلغاء الاعتماد، لكن تعذر تحديث رصيد أحد الحسابات آلياً.")
            End Try
        Next
        Return result
    End Function

    ''' <summary>
    ''' Non-positive ids return silently without error. Only a draft line whose id belongs to this
    ''' session is soft-deleted, and session totals are recomputed in the same transaction.
    ''' </summary>
    Public Shared Sub DeleteLine(ByVal sessionId As Long, ByVal lineId As Long)
        If sessionId <= 0 OrElse lineId <= 0 Then Exit Sub
        EnsureSchema()
        Using connection As New SqlConnection(GetConnectionString())
            connection.Open()
            Using transaction As SqlTransaction = connection.BeginTransaction()
                Try
                    Dim header As JardSessionHeader = LoadHeader(connection, transaction, sessionId, False, False)
                    EnsureDraft(header)
                    EnsureSheetAllowedForCurrentUser(connection, transaction, header.SheetID)
                    EnsureUserStoreAndCostScope(header.StoreID, header.TreeCostID)
                    Dim now As DateTime = DateTime.Now
                    ExecuteNonQuery(connection, transaction, "
UPDATE dbo.TblItemJardMemoLine
SET DeleteUser=@delete_user,
    DeleteDate=@delete_date,
    DeleteTime=@delete_time,
    Del=1
WHERE SessionID=@session_id AND JardSessionLineID=@line_id AND ISNULL(Del,0)<>1",
                        New SqlParameter("@delete_user", SqlDbType.BigInt) With {.Value = CurrentUserNo()},
                        New SqlParameter("@delete_date", SqlDbType.Date) With {.Value = now.Date},
                        New SqlParameter("@delete_time", SqlDbType.Time) With {.Value = now.TimeOfDay},
                        New SqlParameter("@session_id", SqlDbType.BigInt) With {.Value = sessionId},
                        New SqlParameter("@line_id", SqlDbType.BigInt) With {.Value = lineId})
                    UpdateSessionTotals(connection, transaction, sessionId)
                    transaction.Commit()
                Catch
                    Try : transaction.Rollback() : Catch : End Try
                    Throw
                End Try
            End Using
        End Using
    End Sub

End Class
