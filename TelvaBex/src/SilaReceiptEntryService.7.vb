' Writes new receipt vouchers and rewrites existing ones, always inside a connection and
' transaction the caller supplies and never commits. SaveWebReceipt takes an exclusive per-sheet
' application lock, gets an EsalID from the sheet's number table, and picks a document number. It
' then inserts the TblEsal receipt header and the TblQaidNo journal header, links them, and lets
' InsertQaidRows write the journal lines before adding optional tags, invoice links and a driver
' link and refreshing the journal. ReplaceWebReceipt locks the live receipt, updates its header,
' and deletes and rewrites its journal lines under the same QaidID. ApplyWebReceiptCurrency is a
' separate later step that takes a saved QaidID and EsalID, adds currency-difference pairs for
' budget accounts, and recalculates currency cost.
Imports System.Data.SqlClient
Imports System.Globalization

Partial Public NotInheritable Class SilaReceiptEntryService

#Region " Web save/replace "

    ''' <summary>واجهة تشغيل الويب: كتابة النسخة الحالية من جانب العميل بدون تحميل أي جلسة شاشة معارف.</summary>
    Friend Shared Function SaveWebReceipt(c As SqlConnection, tx As SqlTransaction, draft As VelratoReceiptEntryDraft,
                                          userId As Integer, shift As Long, Optional documentDate As DateTime? = Nothing,
                                          Optional desktopLane As Boolean = False,
                                          Optional replay As SilaReceiptReplayFields = Nothing) As VelratoReceiptEntrySaveResult
        ' The application lock below is owned by the transaction, and every partial insert relies
        ' on the caller's rollback, so both objects are required before anything is written.
        If c Is Nothing OrElse tx Is Nothing Then Throw New InvalidOperationException("WEB_TRANSACTION_REQUIRED")
        VelratoStoreRepository.DemandWritable(c, tx)
        ' The sheet's number table name becomes the target table of InsertRow, so it is normalised
        ' and checked before any write happens.
        Dim tableName = SafeSqlTableName(draft.SheetTblNoName)
        If Not IsSafeReceiptNoTable(tableName) Then Throw New InvalidOperationException("WEB_NUMBER_TABLE_INVALID")
        ' A debit and credit on the same account and effective cost center is rejected only for
        ' web calls; the desktop lane lets it through.
        If draft.DebitAccountId <= 0 OrElse draft.CreditAccountId <= 0 OrElse (SameSide(draft) AndAlso Not desktopLane) Then Throw New InvalidOperationException("WEB_ACCOUNT_UNAVAILABLE")
        ' Each side uses its own cost center when one is set, and otherwise the shared one:
        ' DebitCostCenterId Nothing with CostCenterId 5 gives debitCost 5.
        Dim debitCost = If(draft.DebitCostCenterId, draft.CostCenterId)
        Dim creditCost = If(draft.CreditCostCenterId, draft.CostCenterId)
        ' A missing Amount counts as zero, and all amounts are kept to three decimals, so 12.3456
        ' is stored as 12.346.
        Dim transAmount = Decimal.Round(If(draft.Amount, 0D), 3)
        Dim discAmount = Decimal.Round(draft.Discount, 3)
        ' Negative values always fail. A zero amount passes only on the desktop lane and only with
        ' a positive discount: desktop with amount 0 and discount 2 is accepted, while web with
        ' amount 0 is rejected.
        If transAmount < 0D OrElse discAmount < 0D OrElse (transAmount = 0D AndAlso (Not desktopLane OrElse discAmount <= 0D)) Then Throw New InvalidOperationException("WEB_AMOUNT_REQUIRED")
        ' The local value is the foreign amount times the rate, so 10 at CurrSarf 3.75 gives 37.5.
        ' A replayed LocalAmount replaces only this value; the local discount is still derived
        ' from the rate.
        Dim transLocal = Decimal.Round(transAmount * draft.CurrSarf, 3)
        If replay IsNot Nothing Then
            If replay.LocalAmount.HasValue Then transLocal = Decimal.Round(replay.LocalAmount.Value, 3)
        End If
        Dim discLocal = Decimal.Round(discAmount * draft.CurrSarf, 3)
        ' A single timestamp is shared by both header rows, so their SaveDate and SaveTime always
        ' agree.
        Dim now = DateTime.Now
        Dim cleanNote = CleanReceiptNote(draft.Note)
        Dim docNo As String
        ' The date comes from an import draft's own DocumentDate, then the documentDate argument,
        ' then today. Only the date part is kept.
        Dim docDate = If(TryCast(draft, SilaReceiptImportDraft)?.DocumentDate?.Date, If(documentDate?.Date, now.Date))
        Dim result As New VelratoReceiptEntrySaveResult
        ' sp_getapplock returns a negative code when it fails or times out after 20 seconds, and
        ' that code is turned into error 51420. Holding the lock until the transaction ends
        ' serialises number allocation for the same SheetId.
        ExecuteNonQuery(c, tx, "DECLARE @r int; EXEC @r=sys.sp_getapplock @Resource=@res,@LockMode='Exclusive',@LockOwner='Transaction',@LockTimeout=20000; IF @r<0 THROW 51420,'WEB_DOCUMENT_NUMBER_BUSY',1;", New SqlParameter("@res", "Sila:WebDocNo:" & draft.SheetId.ToString(CultureInfo.InvariantCulture)))
        ' The row holds only SaveUser. The EsalID value that InsertRow returns becomes the
        ' receipt's identity and the key for every later write.
        result.EsalID = CInt(InsertRow(c, tx, tableName, New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {{"SaveUser", userId}}, "EsalID"))
        Dim importDraft As SilaReceiptImportDraft = TryCast(draft, SilaReceiptImportDraft)
        ' An import draft keeps its own trimmed number. Any other draft gets the next number for
        ' the sheet, which is computed while the lock is held.
        docNo = If(importDraft IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(importDraft.DocumentNo), importDraft.DocumentNo.Trim(), GetNextDocumentNo(c, tx, draft.SheetId, result.EsalID))
        ' If no number comes back, the receipt id is used as text, so EsalID 418 becomes "418".
        If docNo = "" Then docNo = result.EsalID.ToString(CultureInfo.InvariantCulture)
        result.DocumentNo = docNo
        result.DocumentType = draft.SheetId
        ' QaidID and the invoice fields start at 0. QaidID is filled in after the journal header
        ' exists, and the invoice fields may be set by the replay fields or the invoice link
        ' update.
        Dim esalValues As Dictionary(Of String, Object) = New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
            {"EsalID", result.EsalID}, {"QaidID", 0}, {"DocumentNo", docNo}, {"DocumentType", draft.SheetId}, {"FatoraID", 0},
            {"FatoraType", 0}, {"FatoraMasrofID", 0}, {"ItemID", 0}, {"DocumentDate", docDate}, {"SaveDate", now.Date},
            {"SaveTime", now.ToString("HH:mm:ss", CultureInfo.InvariantCulture)}, {"SaveUser", userId}, {"Del", 0}, {"DocumentWait", 0},
            {"ShiftID", shift}, {"TreeID_ma", draft.DebitAccountId}, {"TreeID_da", draft.CreditAccountId},
            {"TreeCostID", draft.CostCenterId}, {"TreeCostID_ma", debitCost}, {"TreeCostID_da", creditCost},
            {"GarmetraAmalID", 0}, {"CurrID", draft.CurrID}, {"CurrSarf", draft.CurrSarf},
            {"CurrEsalAlQema", transAmount}, {"CurrEsalAlkhasm", discAmount},
            {"EsalAlQema", transLocal}, {"EsalAlkhasm", discLocal}, {"EsalNote", cleanNote}
        }
        ' Tags and replay fields are merged before the insert so they land in the same row.
        ' Passing True adds the receipt-only fields as well.
        AddImportTags(esalValues, importDraft)
        AddReplayHeader(esalValues, replay, True)
        InsertRow(c, tx, "TblEsal", esalValues, "")
        ' The journal note uses the sheet name plus the EsalID, not the document number, so
        ' "Receipt" with EsalID 418 reads "Receipt رقم: 418".
        Dim qaidNoValues As Dictionary(Of String, Object) = New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
            {"DocumentNo", docNo}, {"DocumentType", draft.SheetId}, {"DocumentID", result.EsalID}, {"DocumentDate", docDate},
            {"QaidDate", docDate},
            {"QaidNote", draft.SheetName & " رقم: " & result.EsalID.ToString(CultureInfo.InvariantCulture)},
            {"SaveDate", now.Date}, {"SaveTime", now.ToString("HH:mm:ss", CultureInfo.InvariantCulture)},
            {"SaveUser", userId}, {"DocumentWait", 0}, {"Del", 0}, {"QaidDon", 0}, {"ShiftID", shift}
        }
        AddImportTags(qaidNoValues, importDraft)
        ' Passing False means only the reminder fields reach the journal header.
        AddReplayHeader(qaidNoValues, replay, False)
        ' The journal header's generated QaidID ties the header rows to every journal line written
        ' next.
        result.QaidID = CInt(InsertRow(c, tx, "TblQaidNo", qaidNoValues, "QaidID"))
        ' The receipt header was inserted first with QaidID 0, so it is linked to its journal
        ' header here.
        ExecuteNonQuery(c, tx, "UPDATE TblEsal SET QaidID=@qaid_id WHERE EsalID=@esal_id AND DocumentType=@document_type",
            New SqlParameter("@qaid_id", SqlDbType.Int) With {.Value = result.QaidID},
            New SqlParameter("@esal_id", SqlDbType.Int) With {.Value = result.EsalID},
            New SqlParameter("@document_type", SqlDbType.Int) With {.Value = draft.SheetId})
        ' The journal lines receive the same rounded foreign and local amounts that were stored on
        ' the receipt header.
        InsertQaidRows(c, tx, draft, result.QaidID, result.EsalID, transAmount, discAmount, transLocal, discLocal, cleanNote)
        If importDraft IsNot Nothing Then
            ' Each update runs only if the column exists in TblQaid, so databases without
            ' ProjectID, ProjectItemID or BranchID skip it quietly. ProjectItemID is written only
            ' together with a positive ProjectID.
            If importDraft.ProjectID > 0 OrElse importDraft.BranchID > 0 Then ExecuteNonQuery(c, tx, "IF COL_LENGTH(N'dbo.TblQaid',N'ProjectID') IS NOT NULL AND @project>0 EXEC sys.sp_executesql N'UPDATE dbo.TblQaid SET ProjectID=@p WHERE QaidID=@q',N'@p bigint,@q bigint',@p=@project,@q=@qaid; IF COL_LENGTH(N'dbo.TblQaid',N'ProjectItemID') IS NOT NULL AND @project>0 AND @item>0 EXEC sys.sp_executesql N'UPDATE dbo.TblQaid SET ProjectItemID=@i WHERE QaidID=@q',N'@i bigint,@q bigint',@i=@item,@q=@qaid; IF COL_LENGTH(N'dbo.TblQaid',N'BranchID') IS NOT NULL AND @branch>0 EXEC sys.sp_executesql N'UPDATE dbo.TblQaid SET BranchID=@b WHERE QaidID=@q',N'@b bigint,@q bigint',@b=@branch,@q=@qaid;", New SqlParameter("@project", SqlDbType.BigInt) With {.Value = importDraft.ProjectID}, New SqlParameter("@item", SqlDbType.BigInt) With {.Value = importDraft.ProjectItemID}, New SqlParameter("@branch", SqlDbType.BigInt) With {.Value = importDraft.BranchID}, New SqlParameter("@qaid", SqlDbType.BigInt) With {.Value = result.QaidID})
        End If
        If replay IsNot Nothing Then
            ' Only replayed saves carry invoice references. This call may overwrite the FatoraType
            ' that AddReplayHeader already put in the row.
            WriteReceiptInvoiceLinks(c, tx, result.EsalID, draft.SheetId, replay.InvoiceSheetId, replay.InvoiceId, replay.ExpenseInvoiceId, replay.InvoiceLinks)
        End If
        If replay IsNot Nothing AndAlso replay.DriverReservationId > 0 AndAlso replay.DriverReservationSheetId > 0 Then
            ' The update targets the reservation's own TblEsal row, identified by the replay ids,
            ' and points it back at this new receipt and its sheet.
            VelratoStoreRepository.Exec(c, tx, "UPDATE dbo.TblEsal SET EsalSarfWelvezoDriver=@p,EsalSarfTypeWelvezoDriver=@ps WHERE EsalID=@e AND DocumentType=@s", "@p", result.EsalID, "@ps", draft.SheetId, "@e", replay.DriverReservationId, "@s", replay.DriverReservationSheetId)
        End If
        ' The refresh runs last, after every journal line and tag is in place.
        SilaInventoryAtomicOperations.RefreshJournal(result.QaidID, c, tx)
        Return result
    End Function

    ''' <summary>
    ''' FatoraType, TreeName_da and WelvezoDriverID belong to the receipt row only. Reminder fields
    ''' go to both headers, and a missing value leaves the column unset.
    ''' </summary>
    Private Shared Sub AddReplayHeader(values As Dictionary(Of String, Object), replay As SilaReceiptReplayFields, receiptRow As Boolean)
        If replay Is Nothing Then Return
        If receiptRow Then
            ' FatoraType is overwritten even when InvoiceSheetId is zero or negative, replacing
            ' the 0 placeholder from the header dictionary.
            values("FatoraType") = replay.InvoiceSheetId
            If replay.CreditAccountName IsNot Nothing Then values("TreeName_da") = replay.CreditAccountName
            If replay.DriverId > 0 Then values("WelvezoDriverID") = replay.DriverId
        End If
        ' Only the date part of the reminder date is stored.
        If replay.ReminderDate.HasValue Then values("ReminderDate") = replay.ReminderDate.Value.Date
        If replay.ReminderTime.HasValue Then values("ReminderTime") = replay.ReminderTime.Value
        If replay.ReminderNote IsNot Nothing Then values("ReminderNote") = replay.ReminderNote
    End Sub

    ''' <summary>
    ''' Update-based counterpart of AddReplayHeader used on replace. It writes the credit account
    ''' name only when one is given, but missing reminder values become NULL, so replacing clears
    ''' old reminders. Each column update is skipped if the column does not exist, and it writes
    ''' neither FatoraType nor WelvezoDriverID.
    ''' </summary>
    Private Shared Sub WriteReplayHeader(c As SqlConnection, tx As SqlTransaction, esalId As Integer, sheetId As Integer, qaidId As Integer, replay As SilaReceiptReplayFields)
        If replay.CreditAccountName IsNot Nothing Then VelratoStoreRepository.Exec(c, tx, "IF COL_LENGTH(N'dbo.TblEsal',N'TreeName_da') IS NOT NULL EXEC sys.sp_executesql N'UPDATE dbo.TblEsal SET TreeName_da=@n WHERE EsalID=@e AND DocumentType=@s',N'@n nvarchar(400),@e int,@s int',@n=@n,@e=@e,@s=@s", "@n", replay.CreditAccountName, "@e", esalId, "@s", sheetId)
        Dim d As Object = If(replay.ReminderDate.HasValue, CType(replay.ReminderDate.Value.Date, Object), DBNull.Value)
        Dim t As Object = If(replay.ReminderTime.HasValue, CType(replay.ReminderTime.Value, Object), DBNull.Value)
        Dim n As Object = If(replay.ReminderNote Is Nothing, CType(DBNull.Value, Object), replay.ReminderNote)
        ' Each entry gives a table and the WHERE clause that picks the voucher's row in it.
        For Each targetText As String In {"TblEsal|EsalID=@k AND DocumentType=@s", "TblQaidNo|QaidID=@k"}
            Dim target = targetText.Split("|"c)
            ' TblEsal rows are keyed by EsalID and TblQaidNo by QaidID, both passed as bigint.
            Dim key = If(target(0) = "TblEsal", CLng(esalId), CLng(qaidId))
            ' The first two parts give the column name and the SQL type declared for @v inside
            ' sp_executesql.
            For Each column As String In {"ReminderDate|date|@v", "ReminderTime|time(0)|@t", "ReminderNote|nvarchar(500)|@n"}
                Dim parts = column.Split("|"c)
                Dim value As Object = If(parts(0) = "ReminderDate", d, If(parts(0) = "ReminderTime", t, n))
                ' Column and table text comes only from the fixed literals above, while values go
                ' in as parameters. @s is passed to both tables but is only used by the TblEsal
                ' clause.
                VelratoStoreRepository.Exec(c, tx, "IF COL_LENGTH(N'dbo." & target(0) & "',N'" & parts(0) & "') IS NOT NULL EXEC sys.sp_executesql N'UPDATE dbo." & target(0) & " SET " & parts(0) & "=@v WHERE " & target(1) & "',N'@v " & parts(1) & ",@k bigint,@s int',@v=@v,@k=@k,@s=@s", "@v", value, "@k", key, "@s", sheetId)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Attaches a receipt to invoices: it updates the receipt's own invoice fields and then writes
    ''' pair rows into TblEsalAndFatora.
    ''' </summary>
    Friend Shared Sub WriteReceiptInvoiceLinks(c As SqlConnection, tx As SqlTransaction, esalId As Integer, sheetId As Integer, invoiceSheetId As Long, invoiceId As Long, expenseInvoiceId As Long, links As List(Of KeyValuePair(Of Long, Long)))
        ' Zero or negative arguments keep the stored value. For example, invoiceId 0 and
        ' expenseInvoiceId 9 change only FatoraMasrofID, plus FatoraType if the sheet id is
        ' positive.
        If invoiceId > 0 OrElse expenseInvoiceId > 0 Then VelratoStoreRepository.Exec(c, tx, "UPDATE dbo.TblEsal SET FatoraType=CASE WHEN @t>0 THEN @t ELSE FatoraType END,FatoraID=CASE WHEN @f>0 THEN @f ELSE FatoraID END,FatoraMasrofID=CASE WHEN @m>0 THEN @m ELSE FatoraMasrofID END WHERE EsalID=@e AND DocumentType=@s", "@t", invoiceSheetId, "@f", invoiceId, "@m", expenseInvoiceId, "@e", esalId, "@s", sheetId)
        If links IsNot Nothing Then
            For Each l In links
                ' Each pair's Key is the invoice sheet type and its Value is the invoice id.
                ' Deleting and then inserting leaves exactly one row per pair, and nothing happens
                ' if the table does not exist.
                If l.Key > 0 AndAlso l.Value > 0 Then VelratoStoreRepository.Exec(c, tx, "IF OBJECT_ID(N'dbo.TblEsalAndFatora',N'U') IS NOT NULL BEGIN DELETE FROM dbo.TblEsalAndFatora WHERE EsalID=@e AND EsalDocumentType=@s AND FatoraID=@f AND FatoraDocumentType=@t; INSERT dbo.TblEsalAndFatora(EsalID,EsalDocumentType,FatoraID,FatoraDocumentType) VALUES(@e,@s,@f,@t); END", "@e", esalId, "@s", sheetId, "@f", l.Value, "@t", l.Key)
            Next
            ' The settlement status is refreshed whenever the list is non-empty, even if every
            ' pair was skipped for non-positive ids.
            If links.Count > 0 Then VelratoInvoiceSettlementStatus.RefreshForReceipt(c, tx, esalId, sheetId, False)
        End If
    End Sub

    ''' <summary>
    ''' Project and branch tags are added only when positive, and ProjectItemID only alongside a
    ''' ProjectID.
    ''' </summary>
    Private Shared Sub AddImportTags(values As Dictionary(Of String, Object), imported As SilaReceiptImportDraft)
        If imported Is Nothing Then Return
        If imported.ProjectID > 0 Then
            values("ProjectID") = imported.ProjectID
            If imported.ProjectItemID > 0 Then values("ProjectItemID") = imported.ProjectItemID
        End If
        If imported.BranchID > 0 Then values("BranchID") = imported.BranchID
    End Sub

    Private Shared Function SameSide(draft As VelratoReceiptEntryDraft) As Boolean
        ' Cost centers are compared after the fallback to the shared one. Both sides on account
        ' 100, with the debit side Nothing, the credit side 7 and the shared value 7, count as the
        ' same side.
        Return draft.DebitAccountId = draft.CreditAccountId AndAlso (If(draft.DebitCostCenterId, draft.CostCenterId) = If(draft.CreditCostCenterId, draft.CostCenterId))
    End Function

    ''' <summary>Web foreign currency posting: mirrored difference pairs for the eligible budget accounts of
    ''' the voucher, followed by the currency cost recalculation.</summary>
    Friend Shared Sub ApplyWebReceiptCurrency(c As SqlConnection, tx As SqlTransaction, draft As VelratoReceiptEntryDraft,
                                              qaidId As Integer, esalId As Integer,
                                              baseCurrencyId As Integer, currencyLicensed As Boolean,
                                              Optional written As List(Of SilaReceiptCurrencySettlement) = Nothing)
        If c Is Nothing OrElse tx Is Nothing Then Throw New InvalidOperationException("WEB_TRANSACTION_REQUIRED")
        Dim differenceWritten = False
        ' Differences are posted only when currency is licensed and the voucher uses a non-base
        ' currency.
        If currencyLicensed AndAlso draft.CurrID <> 0 AndAlso draft.CurrID <> baseCurrencyId Then
            Dim accounts As New List(Of Long)
            ' Duplicate accounts are removed, so an account on both sides is settled only once.
            For Each treeId As Long In {draft.DebitAccountId, draft.CreditAccountId}
                If treeId <> 0 AndAlso Not accounts.Contains(treeId) Then accounts.Add(treeId)
            Next
            ' Form types 8 and 12 add an EnterNo of 0 to every difference line.
            Dim withEnterNo = draft.FormTypeNumber = 8 OrElse draft.FormTypeNumber = 12
            For Each treeId As Long In accounts
                If AddCurrencyDifferenceSettlement(c, tx, qaidId, draft.SheetId, esalId, treeId, draft.CurrID, draft.CurrSarf, CleanReceiptNote(draft.Note), withEnterNo, baseCurrencyId, written) Then differenceWritten = True
            Next
        End If
        ' Currency cost is recalculated on every call, even for base-currency vouchers.
        RecalculateCurrencyCost(c, tx, draft.CurrID, baseCurrencyId)
        ' The journal is refreshed only if at least one difference pair was inserted.
        If differenceWritten Then SilaInventoryAtomicOperations.RefreshJournal(qaidId, c, tx)
    End Sub

    ''' <summary>Foreign-currency account revaluation: one mirrored Qaid pair per cost-center balance group of an
    ''' eligible budget account, against the currency loss or profit account.</summary>
    Private Shared Function AddCurrencyDifferenceSettlement(c As SqlConnection, tx As SqlTransaction,
                                                            qaidId As Integer, documentType As Integer, documentId As Integer,
                                                            treeId As Long, currId As Integer, currSarf As Decimal, noteText As String,
                                                            withEnterNo As Boolean, baseCurrencyId As Integer,
                                                            Optional report As List(Of SilaReceiptCurrencySettlement) = Nothing) As Boolean
        If qaidId = 0 OrElse treeId = 0 OrElse currId = 0 OrElse currId = baseCurrencyId Then Return False
        ' Only accounts whose TreeType is the budget type get revaluation pairs.
        If Convert.ToDecimal(VelratoStoreRepository.Scalar(c, tx, "SELECT COUNT(*) AS TreeCount FROM TblTree WHERE TreeID=@t AND TreeType=N'ميزانية'", "@t", treeId), CultureInfo.InvariantCulture) = 0D Then Return False

        ' The first TblTreeStatic row by IDNumber supplies the loss and profit accounts. A missing
        ' row or a zero id rejects the call against currency_id.
        Dim tableStatic = VelratoStoreRepository.Table(c, tx, "SELECT TOP(1) ISNULL(TreeID_CurrencyKhasara,0) Loss,ISNULL(TreeID_CurrencyRebah,0) Profit FROM TblTreeStatic ORDER BY IDNumber")
        If tableStatic.Rows.Count = 0 Then Throw New SilaWebRejection("WEB_CURRENCY_SETUP", "currency_id")
        Dim treeIDKhasara = Convert.ToInt64(tableStatic.Rows(0)("Loss"), CultureInfo.InvariantCulture)
        Dim treeIDRebah = Convert.ToInt64(tableStatic.Rows(0)("Profit"), CultureInfo.InvariantCulture)
        If treeIDKhasara = 0 OrElse treeIDRebah = 0 Then Throw New SilaWebRejection("WEB_CURRENCY_SETUP", "currency_id")
        ' The rate falls back from the draft to TblCurrency and then to 1, so it is never zero on
        ' the written lines.
        If currSarf = 0D Then currSarf = CurrencyDecimal(VelratoStoreRepository.Scalar(c, tx, "SELECT CurrSarf FROM TblCurrency WHERE CurrID=@c", "@c", currId))
        If currSarf = 0D Then currSarf = 1D

        ' Commas and apostrophes become spaces. An empty note first becomes the default text, and
        ' then the suffix is appended to it as well.
        Dim note = If(noteText, "").Trim().Replace(",", " ").Replace("'", " ")
        If note = "" Then note = "تسوية فرق عملة"
        note &= " - تسوية فرق عملة"

        ' Balances are summed per cost center over every line of this account in this currency
        ' that is neither waiting nor deleted.
        Dim accountBalance = VelratoStoreRepository.Table(c, tx, "SELECT ISNULL(TreeCostID,0) AS TreeCostID, SUM(Currma-Currda) AS TreeCurrMelsavel, SUM(ma-da) AS TreeBaseMelsavel FROM TblQaid a WHERE TreeID=@t AND CurrID=@c AND a.DocumentWait<>1 AND a.Del<>1 GROUP BY ISNULL(TreeCostID,0)", "@t", treeId, "@c", currId)
        Dim accountAdded = False
        For Each balanceRow As DataRow In accountBalance.Rows
            Dim treeCostId = Convert.ToInt64(CurrencyDecimal(balanceRow("TreeCostID")))
            Dim treeCurrRase = Math.Round(CurrencyDecimal(balanceRow("TreeCurrMelsavel")), 3)
            Dim treeBaseMelsavel = Math.Round(CurrencyDecimal(balanceRow("TreeBaseMelsavel")), 3)
            ' Only a group whose foreign balance is zero but whose base balance is not is settled.
            ' For example, Currma-Currda of 0 with ma-da of 1.250 gives an amount of 1.250.
            If treeCurrRase <> 0D OrElse treeBaseMelsavel = 0D Then Continue For
            Dim amount = Math.Abs(treeBaseMelsavel)
            Dim baseMa = 0D, baseDa = 0D, localMa = 0D, localDa = 0D, oppositeTreeId As Long
            ' A debit remainder is cleared with a credit on the account against a debit to the
            ' loss account. A credit remainder, such as -0.4, puts ma 0.4 on the account and da
            ' 0.4 on the profit account.
            If treeBaseMelsavel > 0D Then
                baseDa = amount : localMa = amount : oppositeTreeId = treeIDKhasara
            Else
                baseMa = amount : localDa = amount : oppositeTreeId = treeIDRebah
            End If
            ' The account line keeps its foreign currency and rate but carries zero foreign
            ' amounts, so only the base balance moves and the foreign balance stays zero.
            Dim currenctValues As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
                {"QaidID", qaidId}, {"DocumentType", documentType}, {"DocumentID", documentId}, {"TreeID", treeId}, {"TreeCostID", treeCostId},
                {"GarmetraAmalID", 0}, {"Currma", 0D}, {"Currda", 0D}, {"ma", baseMa}, {"da", baseDa},
                {"DocumentWait", 0}, {"Note", note}, {"CurrID", currId}, {"CurrSarf", currSarf}, {"Del", 0}}
            ' The opposite line is in base currency at rate 1, with equal foreign and base
            ' amounts.
            Dim oppositeValues As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
                {"QaidID", qaidId}, {"DocumentType", documentType}, {"DocumentID", documentId}, {"TreeID", oppositeTreeId}, {"TreeCostID", treeCostId},
                {"GarmetraAmalID", 0}, {"Currma", localMa}, {"Currda", localDa}, {"ma", localMa}, {"da", localDa},
                {"DocumentWait", 0}, {"Note", note}, {"CurrID", baseCurrencyId}, {"CurrSarf", 1D}, {"Del", 0}}
            If withEnterNo Then
                currenctValues("EnterNo") = 0
                oppositeValues("EnterNo") = 0
            End If
            InsertRow(c, tx, "TblQaid", currenctValues, "")
            InsertRow(c, tx, "TblQaid", oppositeValues, "")
            accountAdded = True
            ' Loss is true when the base remainder was a debit and was therefore charged to the
            ' loss account.
            If report IsNot Nothing Then report.Add(New SilaReceiptCurrencySettlement With {
                .AccountId = treeId, .CostCenterId = treeCostId, .Amount = amount, .Loss = treeBaseMelsavel > 0D})
        Next
        Return accountAdded
    End Function

#End Region

#Region " Web replace "

    ''' <summary>واجهة خدمة الويب لاستبدال سند موجود.</summary>
    Friend Shared Function ReplaceWebReceipt(c As SqlConnection, tx As SqlTransaction,
                                             esalId As Integer, draft As VelratoReceiptEntryDraft,
                                             userId As Integer) As VelratoReceiptEntrySaveResult
        ' Overload that replaces a receipt without any replay fields.
        Return ReplaceWebReceipt(c, tx, esalId, draft, userId, Nothing)
    End Function

    ''' <summary>واجهة خدمة الويب لاستبدال سند موجود وسحب البيانات الإضافية نفسها.</summary>
    Friend Shared Function ReplaceWebReceipt(c As SqlConnection, tx As SqlTransaction,
                                             esalId As Integer, draft As VelratoReceiptEntryDraft,
                                             userId As Integer, replay As SilaReceiptReplayFields) As VelratoReceiptEntrySaveResult
        If c Is Nothing OrElse tx Is Nothing Then Throw New InvalidOperationException("WEB_TRANSACTION_REQUIRED")
        VelratoStoreRepository.DemandWritable(c, tx)
        ' Unlike save, there is no desktop-lane exemption here, so same-side postings always fail.
        If draft.DebitAccountId <= 0 OrElse draft.CreditAccountId <= 0 OrElse SameSide(draft) Then Throw New InvalidOperationException("WEB_ACCOUNT_UNAVAILABLE")
        Dim debitCost = If(draft.DebitCostCenterId, draft.CostCenterId)
        Dim creditCost = If(draft.CreditCostCenterId, draft.CostCenterId)
        Dim transAmount = Decimal.Round(If(draft.Amount, 0D), 3)
        Dim discAmount = Decimal.Round(draft.Discount, 3)
        ' A replace needs a strictly positive amount, so a zero amount with a discount is rejected
        ' here.
        If transAmount <= 0D OrElse discAmount < 0D Then Throw New InvalidOperationException("WEB_AMOUNT_REQUIRED")
        ' UPDLOCK and HOLDLOCK keep the receipt row locked until the transaction ends. Exactly one
        ' live, undeleted row must match.
        Dim existing = VelratoStoreRepository.Table(c, tx, "SELECT DocumentNo,ISNULL(QaidID,0) QaidID FROM dbo.TblEsal WITH(UPDLOCK,HOLDLOCK) WHERE EsalID=@e AND DocumentType=@s AND ISNULL(Del,0)=0", "@e", esalId, "@s", draft.SheetId)
        If existing.Rows.Count <> 1 Then Throw New InvalidOperationException("WEB_DOCUMENT_CHANGED")
        Dim qaidId = Convert.ToInt32(existing.Rows(0)("QaidID"), CultureInfo.InvariantCulture)
        If qaidId <= 0 Then Throw New InvalidOperationException("WEB_POSTING_CONTEXT")
        ' The accounts are read before the old lines are deleted, so accounts that only the old
        ' version used still get refreshed below.
        Dim touched = VelratoStoreRepository.Table(c, tx, "SELECT DISTINCT TreeID FROM dbo.TblQaid WHERE QaidID=@q AND TreeID>0", "@q", qaidId)
        Dim transLocal = Decimal.Round(transAmount * draft.CurrSarf, 3)
        If replay IsNot Nothing AndAlso replay.LocalAmount IsNot Nothing Then transLocal = Decimal.Round(replay.LocalAmount.Value, 3)
        Dim discLocal = Decimal.Round(discAmount * draft.CurrSarf, 3)
        Dim cleanNote = CleanReceiptNote(draft.Note)
        Dim now = DateTime.Now
        Dim affected As Integer
        ' The update leaves DocumentNo, DocumentDate and the sheet unchanged, and it clears any
        ' delete stamps.
        Using cmd = VelratoStoreRepository.Cmd(c, tx, "UPDATE dbo.TblEsal SET TreeID_ma=@ma,TreeID_da=@da,TreeCostID=@cc,TreeCostID_ma=@ccma,TreeCostID_da=@ccda,CurrID=@cur,CurrSarf=@rate,CurrEsalAlQema=@amt,CurrEsalAlkhasm=@dis,EsalAlQema=@lamt,EsalAlkhasm=@ldis,EsalNote=@note,EditUser=@u,EditDate=@date,EditTime=@time,DeleteUser=NULL,DeleteDate=NULL,DeleteTime=NULL WHERE EsalID=@e AND DocumentType=@s AND ISNULL(Del,0)=0",
                "@ma", draft.DebitAccountId, "@da", draft.CreditAccountId, "@cc", draft.CostCenterId, "@ccma", debitCost, "@ccda", creditCost, "@cur", draft.CurrID, "@rate", draft.CurrSarf,
                "@amt", transAmount, "@dis", discAmount, "@lamt", transLocal, "@ldis", discLocal, "@note", cleanNote, "@u", userId, "@date", now.Date, "@time", now.ToString("HH:mm:ss", CultureInfo.InvariantCulture), "@e", esalId, "@s", draft.SheetId)
            affected = cmd.ExecuteNonQuery()
        End Using
        ' The row is matched on Del again, so a receipt deleted after the read still fails here.
        If affected <> 1 Then Throw New InvalidOperationException("WEB_DOCUMENT_CHANGED")
        VelratoStoreRepository.Exec(c, tx, "UPDATE dbo.TblQaidNo SET EditUser=@u,EditDate=@date,EditTime=@time WHERE QaidID=@q", "@u", userId, "@date", now.Date, "@time", now.ToString("HH:mm:ss", CultureInfo.InvariantCulture), "@q", qaidId)
        ' Every old line is removed and then rewritten under the same QaidID, so the journal id
        ' stays stable.
        VelratoStoreRepository.Exec(c, tx, "DELETE FROM dbo.TblQaid WHERE QaidID=@q", "@q", qaidId)
        InsertQaidRows(c, tx, draft, qaidId, esalId, transAmount, discAmount, transLocal, discLocal, cleanNote)
        ' Invoice links and the driver link are not rewritten on replace, only the account name
        ' and reminder fields.
        If replay IsNot Nothing Then WriteReplayHeader(c, tx, esalId, draft.SheetId, qaidId, replay)
        For Each row As DataRow In touched.Rows
            SilaInventoryAtomicOperations.RefreshAccount(Convert.ToInt64(row("TreeID"), CultureInfo.InvariantCulture), c, tx)
        Next
        SilaInventoryAtomicOperations.RefreshJournal(qaidId, c, tx)
        ' The document number returned is the one read from the locked row.
        Return New VelratoReceiptEntrySaveResult With {.EsalID = esalId, .QaidID = qaidId, .DocumentType = draft.SheetId,
                                                   .DocumentNo = Convert.ToString(existing.Rows(0)("DocumentNo"), CultureInfo.InvariantCulture)}
    End Function

#End Region

End Class
