' Closes the current user's shift by checking approvals, permissions, amounts and configured
' accounts, then building a single T-SQL batch. The batch runs in one transaction: it writes the
' cash and bank settlement entries, marks the shift's journal entries as done, closes the shift
' row and closes its members. The account-based close shares the approval and open-shift checks
' and then hands off to CloseShiftByAccountsAsync. The batch's CATCH block re-raises errors with
' ShiftCloseSqlErrorMarker and the original error number, and the parsing helpers read that number
' back out of a SqlException. Other helpers build SQL that reopens a shift's journal entries or
' soft-deletes the settlement entries it already recorded.
Imports System.Data.SqlClient

Partial Public Module SilaShiftService
    ''' <summary>
    ''' Prefix placed in the re-raised CATCH message and followed by "number|".
    ''' ParseShiftCloseSqlErrorNumber searches for this exact text, so the two must stay identical.
    ''' </summary>
    Private Const ShiftCloseSqlErrorMarker As String = "SILA_SHIFT_CLOSE_SQL_ERROR|"

    ''' <summary>
    ''' Returns True only after the whole close batch commits. Any failed check sets message and
    ''' returns False before anything is written. The checks run in order: pending approvals, shift
    ''' management permission, close permission, open shift, negative amounts, required note, then
    ''' settlement accounts.
    ''' </summary>
    Public Function CloseCurrentUserShift(cashActualBefore As Decimal, cashRemaining As Decimal, bankActualBefore As Decimal, bankRemaining As Decimal, closeNote As String, ByRef message As String) As Boolean
        EnsureShiftSchema()
        message = ""
        Dim currentShiftID As Long

        ' The approval-ledger check is skipped entirely when there is no connection string, so
        ' closing then goes ahead on the remaining checks alone.
        If OBJ IsNot Nothing AndAlso OBJ.SQLconn IsNot Nothing AndAlso OBJ.SQLconn.ConnectionString <> "" Then
            If VelratoInvoiceApprovalLedger.PendingCount(OBJ.SQLconn.ConnectionString) > 0 OrElse VelratoInvoiceApprovalLedger.HasUnacknowledgedFailure(OBJ.SQLconn.ConnectionString) Then
                message = "توجد فواتير قيد الاعتماد أو لم تُعتمد. راجعها أولًا."
                Return False
            End If
        End If

        If Not CanCurrentUserManageShift(False) Then
            ' Picks the message by whether the user is a shift employee: employees are told a
            ' khazena is required, everyone else that a shift employee is required.
            message = If(IsCurrentUserShiftEmployee(), ShiftKhazenaRequiredMessage(), ShiftEmployeeRequiredMessage())
            Return False
        End If

        If Not CanCurrentUserCloseShift(False) Then
            message = "عذراً... ليس لديك صلاحية إقفال وردية."
            Return False
        End If

        ' GetOpenShiftID returns 0 when no shift is open, which is treated as the failure case.
        currentShiftID = GetOpenShiftID(-1)
        If currentShiftID = 0 Then
            message = "لا توجد وردية مفتوحة لهذا المستخدم"
            Return False
        End If

        Dim closeTotals As SilaShiftCashTotals = GetShiftCloseTotals(currentShiftID)
        Dim cashExpectedBeforeSettlement As Decimal = closeTotals.CashExpectedBeforeSettlement
        Dim bankExpectedBeforeSettlement As Decimal = closeTotals.BankExpectedBeforeSettlement
        ' The difference is delivered plus remaining minus expected. For example, expected 1000,
        ' delivered 900 and remaining 50 gives -50, a shortage, while 1000 and 30 give +30, an
        ' excess.
        Dim cashBeforeDifference = OBJ.ToDec(cashActualBefore, Nothing) + OBJ.ToDec(cashRemaining, Nothing) - OBJ.ToDec(cashExpectedBeforeSettlement, Nothing)
        Dim bankBeforeDifference = OBJ.ToDec(bankActualBefore, Nothing) + OBJ.ToDec(bankRemaining, Nothing) - OBJ.ToDec(bankExpectedBeforeSettlement, Nothing)
        Dim cashDelivered = OBJ.ToDec(cashActualBefore, Nothing)
        Dim bankDelivered = OBJ.ToDec(bankActualBefore, Nothing)

        ' Negative amounts are rejected before any of the derived values are used for settlement
        ' or saved.
        If cashActualBefore < 0 OrElse cashRemaining < 0 OrElse bankActualBefore < 0 OrElse bankRemaining < 0 Then
            message = "لا يمكن إدخال قيم سالبة في الفعلي أو الباقي"
            Return False
        End If

        ' A nonzero difference on either side, cash or bank, makes a close note required. A note
        ' made only of spaces counts as empty.
        If OBJ.ToDec(cashBeforeDifference, Nothing) <> 0 OrElse OBJ.ToDec(bankBeforeDifference, Nothing) <> 0 Then
            If closeNote.Trim = "" Then
                message = "يجب كتابة ملاحظة عند وجود فرق في الوردية"
                Return False
            End If
        End If

        Dim khazenaID As Long = GetUserKhazenaID(-1)
        Dim shiftRow As DataRow = GetShiftRow(currentShiftID)
        ' When the shift row has its own KhazenaID, that value replaces the user's khazena, so the
        ' settlement posts to the khazena the shift was opened on.
        If shiftRow IsNot Nothing AndAlso shiftRow.Table.Columns.Contains("KhazenaID") Then khazenaID = OBJ.ToDec(shiftRow("KhazenaID"), Nothing)
        Dim cardKhazenaID As Long = closeTotals.CardKhazenaID
        Dim cardKhazenaName = SqlText(GetTreeDisplayName(cardKhazenaID))
        Dim khazenaSettlementTreeID As Long = GetSystemTreeID("TreeID_EradKhazena")
        Dim cardSettlementTreeID As Long = GetSystemTreeID("TreeID_EradCard")
        Dim shortageExcessTreeID As Long = OBJ.ToDec(GetAjezFaiedTreeID(), Nothing)
        ' A settlement is needed when money was delivered or there is any difference. Delivered 0
        ' with a difference of 0 creates no entry, so the account checks below are skipped.
        Dim hasCashSettlement As Boolean = ShouldCreateSettlement(cashDelivered, cashBeforeDifference)
        Dim hasBankSettlement As Boolean = ShouldCreateSettlement(bankDelivered, bankBeforeDifference)

        If hasCashSettlement AndAlso khazenaID = 0 Then
            message = "لا توجد خزينة للوردية حتى يتم إنشاء تسوية الخزينة"
            Return False
        End If

        ' The settlement tree account is required only when something was delivered. A settlement
        ' made of a difference alone relies on the shortage/excess account checked below.
        If hasCashSettlement AndAlso khazenaSettlementTreeID = 0 AndAlso cashDelivered <> 0 Then
            message = "حساب تسوية الخزينة غير محدد في شجرة الحسابات"
            Return False
        End If

        If hasBankSettlement AndAlso cardKhazenaID = 0 Then
            message = "لا يوجد مصرف/بطاقة للوردية حتى يتم إنشاء تسوية المصرف"
            Return False
        End If

        If hasBankSettlement AndAlso cardSettlementTreeID = 0 AndAlso bankDelivered <> 0 Then
            message = "حساب تسوية البطاقة/المصرف غير محدد في شجرة الحسابات"
            Return False
        End If

        If cashBeforeDifference <> 0 OrElse bankBeforeDifference <> 0 Then
            If shortageExcessTreeID = 0 Then
                message = "حساب العجز والزيادة غير محدد في شجرة الحسابات"
                Return False
            End If
        End If

        Dim sb As New System.Text.StringBuilder
        ' With XACT_ABORT ON, a runtime error dooms the transaction, so the CATCH block appended
        ' at the end rolls everything back instead of leaving a partial close.
        sb.AppendLine("SET XACT_ABORT ON")
        sb.AppendLine("BEGIN TRY")
        sb.AppendLine("BEGIN TRAN")
        ' UPDLOCK and HOLDLOCK keep the shift row locked until commit, so a second concurrent
        ' close waits here instead of creating duplicate settlements.
        sb.AppendLine("DECLARE @CashSettlementQaidID bigint = ISNULL((SELECT CashSettlementQaidID FROM TblUserShift WITH (UPDLOCK, HOLDLOCK) WHERE ShiftID=" & SqlNumber(currentShiftID) & "),0)")
        sb.AppendLine("DECLARE @BankSettlementQaidID bigint = ISNULL((SELECT BankSettlementQaidID FROM TblUserShift WITH (UPDLOCK, HOLDLOCK) WHERE ShiftID=" & SqlNumber(currentShiftID) & "),0)")
        ' Both settlement builders are always appended, one for cash and one for bank, with only
        ' the bank call passing True. Each receives the note and the amounts computed above.
        sb.AppendLine(BuildSettlementSql("Cash", "تسوية خزينة", currentShiftID, khazenaID, khazenaSettlementTreeID, cashDelivered, cashBeforeDifference, False, closeNote, "", "", "", Nothing))
        sb.AppendLine(BuildSettlementSql("Bank", "تسوية بطاقة", currentShiftID, cardKhazenaID, cardSettlementTreeID, bankDelivered, bankBeforeDifference, True, closeNote, "", "", "", Nothing))
        ' Journal entries are marked done inside the same transaction, so a failed close leaves
        ' their done flag unchanged.
        AppendMarkShiftDocumentsDoneSql(sb, currentShiftID)
        ' The WHERE clause matches only a still-open shift (ShiftStatus 0 or null).
        ' ActualBeforeSettlement stores delivered plus remaining, and ExpectedCash and ActualCash
        ' both store the remaining cash. The NULLIF/ISNULL pair keeps the stored settlement IDs
        ' whenever the variables are still 0. Dates come from the client clock.
        Dim updateShiftSql As String = "UPDATE TblUserShift SET " &
           "CloseDate='" & Format(Now, "yyyy-MM-dd") & "', CloseTime='" & Format(Now, "HH:mm:ss") & "', " &
           "CardKhazenaID=" & SqlNumber(cardKhazenaID) & ", CardKhazenaName=N'" & cardKhazenaName & "', " &
           "ExpectedBeforeSettlement=" & SqlNumber(cashExpectedBeforeSettlement) & ", " &
           "ActualBeforeSettlement=" & SqlNumber(cashActualBefore + cashRemaining) & ", " &
           "DifferenceBeforeSettlement=" & SqlNumber(cashBeforeDifference) & ", " &
           "SettlementDelivered=" & SqlNumber(cashDelivered) & ", SettlementReceived=0, " &
           "ExpectedCash=" & SqlNumber(cashRemaining) & ", ActualCash=" & SqlNumber(cashRemaining) & ", ShiftDifference=" & SqlNumber(cashBeforeDifference) & ", " &
           "CashActualBeforeSettlement=" & SqlNumber(cashActualBefore) & ", CashRemainingAfterSettlement=" & SqlNumber(cashRemaining) & ", CashDifferenceBeforeSettlement=" & SqlNumber(cashBeforeDifference) & ", " &
           "BankExpectedBeforeSettlement=" & SqlNumber(bankExpectedBeforeSettlement) & ", BankActualBeforeSettlement=" & SqlNumber(bankActualBefore) & ", BankRemainingAfterSettlement=" & SqlNumber(bankRemaining) & ", BankDifferenceBeforeSettlement=" & SqlNumber(bankBeforeDifference) & ", " &
           "CashSettlementQaidID=ISNULL(NULLIF(@CashSettlementQaidID,0), CashSettlementQaidID), BankSettlementQaidID=ISNULL(NULLIF(@BankSettlementQaidID,0), BankSettlementQaidID), " &
           "ShiftStatus=1, CloseNote=N'" & SqlText(closeNote) & "', " &
           "EditUser=" & SqlNumber(User) & ", EditDate='" & Format(Now, "yyyy-MM-dd") & "', EditTime='" & Format(Now, "HH:mm:ss") & "' " &
           "WHERE ShiftID=" & SqlNumber(currentShiftID) & " AND ISNULL(ShiftStatus,0)=0"
        sb.AppendLine(updateShiftSql)
        ' The check must follow the UPDATE directly, because any statement in between would reset
        ' @@ROWCOUNT. A shift that was already closed raises here, jumps to CATCH and rolls back
        ' the settlements.
        sb.AppendLine("IF @@ROWCOUNT=0 RAISERROR(N'لم يتم إقفال الوردية، ربما تم إقفالها مسبقاً.', 16, 1)")
        sb.AppendLine("UPDATE TblUserShiftMember SET MemberStatus=1, LeaveDate='" & Format(Now, "yyyy-MM-dd") & "', LeaveTime='" & Format(Now, "HH:mm:ss") & "', EditUser=" & SqlNumber(User) & ", EditDate='" & Format(Now, "yyyy-MM-dd") & "', EditTime='" & Format(Now, "HH:mm:ss") & "' WHERE ShiftID=" & SqlNumber(currentShiftID) & " AND ISNULL(MemberStatus,0)=0")
        sb.AppendLine("COMMIT")
        ' The CATCH section is appended after COMMIT, so it closes the TRY block that opened at
        ' the start of the batch.
        AppendShiftCloseCatchSql(sb)

        ' The call runs on the thread pool and blocks for the result. This keeps the awaited work
        ' from resuming on the caller's synchronization context while that context is blocked.
        Dim updateShiftResult As SilaShiftCloseResult = Task.Run(
            Async Function() As Task(Of SilaShiftCloseResult)
                Return Await ExecuteShiftCloseCommandAsync(sb.ToString(), currentShiftID)
            End Function).GetAwaiter().GetResult()

        If Not updateShiftResult.IsSuccess Then
            message = updateShiftResult.Message
            Return False
        End If

        ' Balances are refreshed and history is written only after a successful commit. The
        ' history text records the shift number and both differences formatted with three
        ' decimals.
        RefreshSettlementTreeBalances(currentShiftID)
        SetUserHistory(0, currentShiftID, "إقفال وردية", "إقفال وردية رقم [ " & GetShiftNo(currentShiftID) & " ]" & " فرق الخزينة [ " & OBJ.ToDec(cashBeforeDifference, "n3") & " ]" & " فرق المصرف [ " & OBJ.ToDec(bankBeforeDifference, "n3") & " ]" & " عند الساعة: " & Now)
        Return True
    End Function

    ''' <summary>
    ''' Repeats the approval and open-shift checks but does no permission checks of its own before
    ''' delegating to CloseShiftByAccounts.
    ''' </summary>
    Public Function CloseCurrentUserShiftByAccounts(accountRows As DataTable, closeNote As String, ByRef message As String) As Boolean
        EnsureShiftSchema()
        message = ""
        Dim currentShiftID As Long

        If OBJ IsNot Nothing AndAlso OBJ.SQLconn IsNot Nothing AndAlso OBJ.SQLconn.ConnectionString <> "" Then
            If VelratoInvoiceApprovalLedger.PendingCount(OBJ.SQLconn.ConnectionString) > 0 OrElse VelratoInvoiceApprovalLedger.HasUnacknowledgedFailure(OBJ.SQLconn.ConnectionString) Then
                message = "توجد فواتير قيد الاعتماد أو لم تُعتمد. راجعها أولًا."
                Return False
            End If
        End If

        currentShiftID = GetOpenShiftID(-1)
        If currentShiftID = 0 Then
            message = "لا توجد وردية مفتوحة لهذا المستخدم"
            Return False
        End If

        Return CloseShiftByAccounts(currentShiftID, accountRows, closeNote, message)
    End Function

    ''' <summary>
    ''' Synchronous wrapper that blocks on the async account close and copies its message and
    ''' success flag out.
    ''' </summary>
    Public Function CloseShiftByAccounts(shiftID As Long, accountRows As DataTable, closeNote As String, ByRef message As String) As Boolean
        Dim shiftCloseResult As SilaShiftCloseResult = Task.Run(
            Function() CloseShiftByAccountsAsync(shiftID, accountRows, closeNote)).GetAwaiter().GetResult()
        message = shiftCloseResult.Message
        Return shiftCloseResult.IsSuccess
    End Function

    ''' <summary>
    ''' Rolls back only when a transaction is still open, then re-raises with severity 16. Passing
    ''' the text through %s stops percent signs in the original message from being read as format
    ''' codes. The already-closed error, number 50000, comes back as the marker followed by "50000|"
    ''' and its message.
    ''' </summary>
    Private Sub AppendShiftCloseCatchSql(sqlBuilder As System.Text.StringBuilder)
        sqlBuilder.AppendLine("END TRY")
        sqlBuilder.AppendLine("BEGIN CATCH")
        sqlBuilder.AppendLine("IF @@TRANCOUNT > 0 ROLLBACK")
        sqlBuilder.AppendLine("DECLARE @ShiftCloseError nvarchar(4000)")
        sqlBuilder.AppendLine("SET @ShiftCloseError=N'" & ShiftCloseSqlErrorMarker & "' + CONVERT(nvarchar(20), ERROR_NUMBER()) + N'|' + ERROR_MESSAGE()")
        sqlBuilder.AppendLine("RAISERROR(N'%s', 16, 1, @ShiftCloseError)")
        sqlBuilder.AppendLine("END CATCH")
    End Sub

    ''' <summary>
    ''' A re-raised error has its own number, so the marked original number is preferred. The
    ''' top-level message is tried first, then each inner error, and ex.Number is used only when no
    ''' marker is found.
    ''' </summary>
    Private Function GetShiftCloseSqlErrorNumber(ex As SqlException) As Integer
        If ex Is Nothing Then Return 0
        Dim markedNumber As Integer = ParseShiftCloseSqlErrorNumber(ex.Message)
        If markedNumber <> 0 Then Return markedNumber

        For Each sqlError As SqlError In ex.Errors
            markedNumber = ParseShiftCloseSqlErrorNumber(sqlError.Message)
            If markedNumber <> 0 Then Return markedNumber
        Next

        Return ex.Number
    End Function

    ''' <summary>
    ''' Reads the digits between the marker and the next "|". For the text marker plus "50000|text"
    ''' it returns 50000. It returns 0 when the marker, the closing pipe or a numeric value is
    ''' missing.
    ''' </summary>
    Private Function ParseShiftCloseSqlErrorNumber(errorText As String) As Integer
        If String.IsNullOrEmpty(errorText) Then Return 0
        Dim markerIndex As Integer = errorText.IndexOf(ShiftCloseSqlErrorMarker, StringComparison.Ordinal)
        If markerIndex < 0 Then Return 0
        Dim numberStart As Integer = markerIndex + ShiftCloseSqlErrorMarker.Length
        Dim numberEnd As Integer = errorText.IndexOf("|"c, numberStart)
        ' This covers both a missing closing pipe (-1) and an empty number, where the pipe follows
        ' the marker directly.
        If numberEnd <= numberStart Then Return 0
        Dim number As Integer
        If Integer.TryParse(errorText.Substring(numberStart, numberEnd - numberStart), number) Then Return number
        Return 0
    End Function

    ''' <summary>
    ''' Compares against a fixed set of error numbers, first on the exception itself and then on
    ''' each inner SqlError, so a match anywhere counts.
    ''' </summary>
    Private Function IsShiftCloseConnectionFailure(ex As SqlException) As Boolean
        If ex Is Nothing Then Return False
        If ex.Number = -2 OrElse ex.Number = 20 OrElse ex.Number = 53 OrElse ex.Number = 64 OrElse ex.Number = 233 OrElse ex.Number = 10053 OrElse ex.Number = 10054 OrElse ex.Number = 10060 Then Return True

        For Each sqlError As SqlError In ex.Errors
            If sqlError.Number = -2 OrElse sqlError.Number = 20 OrElse sqlError.Number = 53 OrElse sqlError.Number = 64 OrElse sqlError.Number = 233 OrElse sqlError.Number = 10053 OrElse sqlError.Number = 10054 OrElse sqlError.Number = 10060 Then Return True
        Next

        Return False
    End Function

    ''' <summary>
    ''' Treats a null row, a missing column, Nothing, DBNull and whitespace-only text as blank.
    ''' </summary>
    Private Function IsDataRowValueBlank(row As DataRow, fieldName As String) As Boolean
        If row Is Nothing OrElse Not row.Table.Columns.Contains(fieldName) Then Return True
        Dim value As Object = row(fieldName)
        If value Is Nothing OrElse IsDBNull(value) Then Return True
        Return Convert.ToString(value).Trim = ""
    End Function

    ''' <summary>
    ''' Gathers the shift's journal IDs from TblQaidNo, TblFatora and TblEsal, leaving out deleted
    ''' rows and zero IDs. UNION removes repeats. The leading semicolon ends whatever statement
    ''' precedes the CTE in the batch, since WITH requires that.
    ''' </summary>
    Private Sub AppendMarkShiftDocumentsDoneSql(sqlBuilder As System.Text.StringBuilder, shiftID As Long)
        Dim shiftParam As String = SqlNumber(shiftID)
        sqlBuilder.AppendLine(";WITH ShiftQaidIDs AS (")
        sqlBuilder.AppendLine("    SELECT n.QaidID")
        sqlBuilder.AppendLine("    FROM TblQaidNo n")
        sqlBuilder.AppendLine("    WHERE n.ShiftID=" & shiftParam)
        sqlBuilder.AppendLine("      AND ISNULL(n.Del,0)<>1")
        sqlBuilder.AppendLine("    UNION")
        sqlBuilder.AppendLine("    SELECT f.QaidID")
        sqlBuilder.AppendLine("    FROM TblFatora f")
        sqlBuilder.AppendLine("    WHERE f.ShiftID=" & shiftParam)
        sqlBuilder.AppendLine("      AND ISNULL(f.Del,0)<>1")
        sqlBuilder.AppendLine("      AND ISNULL(f.QaidID,0)<>0")
        sqlBuilder.AppendLine("    UNION")
        sqlBuilder.AppendLine("    SELECT e.QaidID")
        sqlBuilder.AppendLine("    FROM TblEsal e")
        sqlBuilder.AppendLine("    WHERE e.ShiftID=" & shiftParam)
        sqlBuilder.AppendLine("      AND ISNULL(e.Del,0)<>1")
        sqlBuilder.AppendLine("      AND ISNULL(e.QaidID,0)<>0")
        sqlBuilder.AppendLine(")")
        sqlBuilder.AppendLine("UPDATE n SET QaidDon=1")
        sqlBuilder.AppendLine("FROM TblQaidNo n")
        sqlBuilder.AppendLine("JOIN ShiftQaidIDs s ON s.QaidID=n.QaidID")
        sqlBuilder.AppendLine("WHERE ISNULL(n.Del,0)<>1")
        ' Already-done and deleted headers are skipped, so rerunning this changes nothing new.
        sqlBuilder.AppendLine("  AND ISNULL(n.QaidDon,0)<>1")
    End Sub

    ''' <summary>
    ''' Reverses the done marking for the same three sources. It has no QaidDon filter, so entries
    ''' that are already open are rewritten to 0 as well.
    ''' </summary>
    Private Sub AppendMarkShiftDocumentsOpenSql(sqlBuilder As System.Text.StringBuilder, shiftID As Long)
        Dim shiftParam As String = SqlNumber(shiftID)
        sqlBuilder.AppendLine("UPDATE n SET QaidDon=0")
        sqlBuilder.AppendLine("FROM TblQaidNo n")
        sqlBuilder.AppendLine("WHERE ISNULL(n.Del,0)<>1")
        sqlBuilder.AppendLine("  AND (")
        sqlBuilder.AppendLine("        ISNULL(n.ShiftID,0)=" & shiftParam)
        sqlBuilder.AppendLine("        OR EXISTS (")
        sqlBuilder.AppendLine("            SELECT 1")
        sqlBuilder.AppendLine("            FROM TblFatora f")
        sqlBuilder.AppendLine("            WHERE ISNULL(f.Del,0)<>1")
        sqlBuilder.AppendLine("              AND ISNULL(f.ShiftID,0)=" & shiftParam)
        sqlBuilder.AppendLine("              AND ISNULL(f.QaidID,0)=n.QaidID")
        sqlBuilder.AppendLine("        )")
        sqlBuilder.AppendLine("        OR EXISTS (")
        sqlBuilder.AppendLine("            SELECT 1")
        sqlBuilder.AppendLine("            FROM TblEsal e")
        sqlBuilder.AppendLine("            WHERE ISNULL(e.Del,0)<>1")
        sqlBuilder.AppendLine("              AND ISNULL(e.ShiftID,0)=" & shiftParam)
        sqlBuilder.AppendLine("              AND ISNULL(e.QaidID,0)=n.QaidID")
        sqlBuilder.AppendLine("        )")
        sqlBuilder.AppendLine("      )")
    End Sub

    ''' <summary>
    ''' Returns distinct nonzero settlement journal IDs from the account-close rows and from both
    ''' shift columns. Any failure is swallowed and returns whatever was collected, which may be an
    ''' empty list.
    ''' </summary>
    Private Function GetShiftSettlementQaidIDs(shiftID As Long) As List(Of Long)
        Dim result As New List(Of Long)
        Try
            Dim dt As DataTable = OBJ.GetDataTable("
SELECT DISTINCT QaidID
FROM (
    SELECT ISNULL(SettlementQaidID,0) AS QaidID
    FROM TblUserShiftAccountClose
    WHERE ShiftID=" & SqlNumber(shiftID) & " AND ISNULL(SettlementQaidID,0)<>0
    UNION ALL
    SELECT ISNULL(CashSettlementQaidID,0)
    FROM TblUserShift
    WHERE ShiftID=" & SqlNumber(shiftID) & " AND ISNULL(CashSettlementQaidID,0)<>0
    UNION ALL
    SELECT ISNULL(BankSettlementQaidID,0)
    FROM TblUserShift
    WHERE ShiftID=" & SqlNumber(shiftID) & " AND ISNULL(BankSettlementQaidID,0)<>0
) x
WHERE ISNULL(QaidID,0)<>0")
            If dt Is Nothing Then Return result
            For Each r As DataRow In dt.Rows
                Dim qaidID As Long = OBJ.ToDec(r("QaidID"), Nothing)
                ' Duplicates are also skipped here because the same ID can appear in more than one
                ' source column.
                If qaidID <> 0 AndAlso Not result.Contains(qaidID) Then result.Add(qaidID)
            Next
        Catch
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Soft-deletes the settlement lines and headers recorded for the shift. The subquery reads the
    ''' stored IDs when the batch runs, so this must come before any statement in the batch that
    ''' replaces those columns.
    ''' </summary>
    Private Sub AppendDeletePreviousShiftSettlementSql(sqlBuilder As System.Text.StringBuilder, shiftID As Long)
        Dim shiftParam As String = SqlNumber(shiftID)
        Dim settlementIDsSql As String = "
SELECT DISTINCT QaidID
FROM (
    SELECT ISNULL(SettlementQaidID,0) AS QaidID
    FROM TblUserShiftAccountClose
    WHERE ShiftID=" & shiftParam & " AND ISNULL(SettlementQaidID,0)<>0
    UNION ALL
    SELECT ISNULL(CashSettlementQaidID,0)
    FROM TblUserShift
    WHERE ShiftID=" & shiftParam & " AND ISNULL(CashSettlementQaidID,0)<>0
    UNION ALL
    SELECT ISNULL(BankSettlementQaidID,0)
    FROM TblUserShift
    WHERE ShiftID=" & shiftParam & " AND ISNULL(BankSettlementQaidID,0)<>0
) x
WHERE ISNULL(QaidID,0)<>0"

        sqlBuilder.AppendLine("UPDATE TblQaid SET Del=1 WHERE ISNULL(Del,0)<>1 AND QaidID IN (" & settlementIDsSql & ")")
        sqlBuilder.AppendLine("UPDATE TblQaidNo SET Del=1, EditUser=" & SqlNumber(User) & ", EditDate='" & Format(Now, "yyyy-MM-dd") & "', EditTime='" & Format(Now, "HH:mm:ss") & "' WHERE ISNULL(Del,0)<>1 AND QaidID IN (" & settlementIDsSql & ")")
    End Sub

    ''' <summary>
    ''' True when either amount is nonzero. For example, delivered 500 with difference 0 gives True,
    ''' and 0 with 0 gives False.
    ''' </summary>
    Private Function ShouldCreateSettlement(delivered As Decimal, difference As Decimal) As Boolean
        Return OBJ.ToDec(delivered, Nothing) <> 0 OrElse OBJ.ToDec(difference, Nothing) <> 0
    End Function

End Module
