' Saves and soft-deletes currency exchange receipts inside a connection and transaction supplied
' by the caller. Both paths first require a writable store. Saving validates the draft and takes a
' per-sheet numbering lock. It then creates the receipt header and its journal header and links
' them. Next it writes the journal legs, plus optional charge legs and charge lines, and, unless
' the receipt is pending, recalculates currency costs and refreshes the journal. Deleting marks
' the receipt and its journal as deleted, then refreshes the settlement status.
Imports System.Data.SqlClient

Partial Public NotInheritable Class SilaReceiptEntryService
    ''' <summary>
    ''' Soft-deletes one receipt of the given sheet and its linked journal. Nothing is written
    ''' unless the receipt exists and has no currency charges.
    ''' </summary>
    Friend Shared Sub DeleteWebReceipt(c As SqlConnection, tx As SqlTransaction, sheetId As Integer, esalId As Integer, userId As Integer)
        If c Is Nothing OrElse tx Is Nothing Then Throw New InvalidOperationException("WEB_TRANSACTION_REQUIRED")
        VelratoStoreRepository.DemandWritable(c, tx)
        ' UPDLOCK with HOLDLOCK keeps the header row locked until the transaction ends, so a
        ' concurrent save or delete cannot change it meanwhile. Rows already marked deleted are
        ' excluded, so a second delete throws not-found.
        Dim h = VelratoStoreRepository.Table(c, tx, "SELECT ISNULL(QaidID,0) QaidID FROM dbo.TblEsal WITH(UPDLOCK,HOLDLOCK) WHERE EsalID=@e AND DocumentType=@s AND ISNULL(Del,0)<>1", "@e", esalId, "@s", sheetId)
        If h.Rows.Count <> 1 Then Throw New InvalidOperationException("WEB_DOCUMENT_NOT_FOUND")
        ' Receipts carrying charges are refused here, before any update, so the transaction has
        ' nothing to undo.
        If HasCurrencyEsalCharges(c, tx, esalId, sheetId) Then Throw New InvalidOperationException("هذا الإذن فيه عمولات ومصاريف؛ عدّله من برنامج سيلا.")
        ' ISNULL in the query turns a missing journal link into 0, which the check below treats as
        ' "no journal".
        Dim qaid = Convert.ToInt64(h.Rows(0)("QaidID"), Globalization.CultureInfo.InvariantCulture)
        Dim now = Date.Now
        ' The time is stored as an invariant HH:mm:ss string, separate from the date.
        VelratoStoreRepository.Exec(c, tx, "UPDATE dbo.TblEsal SET Del=1,DeleteUser=@u,DeleteDate=@date,DeleteTime=@time WHERE EsalID=@e AND DocumentType=@s", "@u", userId, "@date", now.Date, "@time", now.ToString("HH:mm:ss", Globalization.CultureInfo.InvariantCulture), "@e", esalId, "@s", sheetId)
        If qaid > 0 Then
            VelratoStoreRepository.Exec(c, tx, "UPDATE dbo.TblQaid SET Del=1 WHERE QaidID=@q; UPDATE dbo.TblQaidNo SET Del=1 WHERE QaidID=@q;", "@q", qaid)
            ' The journal refresh runs after both journal tables are flagged, so it sees the
            ' deleted state.
            SilaInventoryAtomicOperations.RefreshJournal(qaid, c, tx)
        End If
        ' The settlement refresh runs last, after the receipt row is already marked deleted.
        VelratoInvoiceSettlementStatus.RefreshForReceipt(c, tx, esalId, sheetId, True)
    End Sub

    ''' <summary>
    ''' Returns the new EsalID, document number and QaidID. The caller must commit or roll back the
    ''' transaction.
    ''' </summary>
    Friend Shared Function SaveWebCurrencyEsal(c As SqlConnection, tx As SqlTransaction, d As SilaCurrencyEsalDraft, userId As Integer, shift As Long, Optional documentDate As Date? = Nothing, Optional pending As Boolean = False, Optional charges As SilaCurrencyEsalCharges = Nothing) As VelratoReceiptEntrySaveResult
        If c Is Nothing OrElse tx Is Nothing Then Throw New InvalidOperationException("WEB_TRANSACTION_REQUIRED")
        VelratoStoreRepository.DemandWritable(c, tx)
        ' Only kinds 19 and 20 are accepted. InsertCurrencyLegs writes two legs for 19 and the
        ' fuller set for 20.
        If d.Kind <> 19 AndAlso d.Kind <> 20 Then Throw New InvalidOperationException("WEB_KIND_NOT_AVAILABLE")
        Dim myTable = SafeSqlTableName(d.NumberTable)
        ' The numbering table name must start with the TblCurrencyEsal prefix and own an identity
        ' column named EsalID. Otherwise the id insert below could not return an EsalID.
        If Not myTable.StartsWith("TblCurrencyEsal", StringComparison.OrdinalIgnoreCase) OrElse VelratoStoreRepository.Table(c, tx, "SELECT 1 FROM sys.identity_columns WHERE object_id=OBJECT_ID(@t) AND name='EsalID'", "@t", "dbo." & myTable).Rows.Count <> 1 Then Throw New InvalidOperationException("WEB_NUMBER_TABLE_INVALID")
        If d.DebitAccountId <= 0 OrElse d.CreditAccountId <= 0 Then Throw New InvalidOperationException("WEB_ACCOUNT_UNAVAILABLE")
        ' Debit and credit local values must be positive and exactly equal. The journal built
        ' below relies on that balance.
        If d.DebitLocal <= 0 OrElse d.DebitLocal <> d.CreditLocal Then Throw New InvalidOperationException("WEB_AMOUNT_REQUIRED")
        Dim debitSum = CurrencySumCost(d.DebitCurrAmount, d.DebitCost)
        Dim creditSum = CurrencySumCost(d.CreditCurrAmount, d.CreditCost)
        Dim now = Date.Now
        Dim date1 = If(documentDate.HasValue, documentDate.Value.Date, now.Date)
        Dim wait = If(pending, 1, 0)
        Dim result As New VelratoReceiptEntrySaveResult With {.DocumentType = d.SheetId}
        ' The application lock is keyed by sheet id and owned by the transaction, so it is held
        ' until commit or rollback. It serializes numbering per sheet. After 20 seconds of waiting
        ' it raises error 51420.
        ExecuteNonQuery(c, tx, "DECLARE @r int; EXEC @r=sys.sp_getapplock @Resource=@res,@LockMode='Exclusive',@LockOwner='Transaction',@LockTimeout=20000; IF @r<0 THROW 51420,'WEB_DOCUMENT_NUMBER_BUSY',1;", New SqlParameter("@res", "Sila:WebDocNo:" & d.SheetId.ToString(Globalization.CultureInfo.InvariantCulture)))
        ' Inserting only SaveUser into the numbering table yields a fresh identity. That value
        ' becomes the EsalID used in every row below.
        result.EsalID = CInt(InsertRow(c, tx, myTable, New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {{"SaveUser", userId}}, "EsalID"))
        Dim documentNo = GetNextDocumentNo(c, tx, d.SheetId, result.EsalID)
        ' An empty number from the numbering routine falls back to the EsalID text.
        If documentNo = "" Then documentNo = result.EsalID.ToString(Globalization.CultureInfo.InvariantCulture)
        result.DocumentNo = documentNo

        ' The header is written with QaidID 0 because the journal id does not exist yet. It is
        ' patched after the journal header insert. Cost centres and customer values of 0 or less
        ' are stored as NULL.
        InsertRow(c, tx, "TblEsal", New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {{"EsalID", result.EsalID}, {"QaidID", 0}, {"DocumentNo", documentNo}, {"DocumentType", d.SheetId}, {"DocumentDate", date1}, {"TreeID_ma", d.DebitAccountId}, {"TreeID_da", d.CreditAccountId}, {"TreeName_da", d.CreditAccountName}, {"TreeCostID_ma", If(d.DebitCostCenterId > 0, CType(d.DebitCostCenterId, Object), DBNull.Value)}, {"TreeCostID_da", If(d.CreditCostCenterId > 0, CType(d.CreditCostCenterId, Object), DBNull.Value)}, {"CurrID_ma", d.DebitCurrID}, {"CurrSarf_ma", d.DebitRate}, {"CurrCost_ma", d.DebitCost}, {"CurrEsalAlQema_ma", d.DebitCurrAmount}, {"EsalAlQema_ma", d.DebitLocal}, {"SumCurrCost_ma", debitSum}, {"CurrID_da", d.CreditCurrID}, {"CurrSarf_da", d.CreditRate}, {"CurrCost_da", d.CreditCost}, {"CurrEsalAlQema_da", d.CreditCurrAmount}, {"EsalAlQema_da", d.CreditLocal}, {"SumCurrCost_da", creditSum}, {"IsReEnterQema_ma", If(d.DirectValue, 1, 0)}, {"EsalNote", d.Note}, {"TreeID_Customer", If(d.CustomerAccountId > 0, CType(d.CustomerAccountId, Object), DBNull.Value)}, {"SaveUser", userId}, {"SaveDate", now.Date}, {"SaveTime", now.ToString("HH:mm:ss", Globalization.CultureInfo.InvariantCulture)}, {"Del", 0}, {"DocumentWait", wait}, {"ShiftID", shift}}, "")

        ' The journal note combines the sheet name with the EsalID, not the document number.
        Dim qaidHead As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {{"DocumentNo", documentNo}, {"DocumentType", d.SheetId}, {"DocumentID", result.EsalID}, {"DocumentDate", date1}, {"QaidDate", date1}, {"QaidNote", d.SheetName & " رقم: " & result.EsalID.ToString(Globalization.CultureInfo.InvariantCulture)}, {"SaveDate", now.Date}, {"SaveTime", now.ToString("HH:mm:ss", Globalization.CultureInfo.InvariantCulture)}, {"SaveUser", userId}, {"DocumentWait", wait}, {"Del", 0}, {"QaidDon", 0}, {"ShiftID", shift}}
        result.QaidID = CInt(InsertRow(c, tx, "TblQaidNo", qaidHead, "QaidID"))
        ExecuteNonQuery(c, tx, "UPDATE TblEsal SET QaidID=@q WHERE EsalID=@e AND DocumentType=@s",
                        New SqlParameter("@q", Data.SqlDbType.Int) With {.Value = result.QaidID},
                        New SqlParameter("@e", Data.SqlDbType.Int) With {.Value = result.EsalID},
                        New SqlParameter("@s", Data.SqlDbType.Int) With {.Value = d.SheetId})
        Dim adjBase?, adjSarf? As Decimal
        adjBase = Nothing : adjSarf = Nothing
        ' Only kind 19 with a non-zero loaded adjustment changes the debit leg. Example:
        ' DebitLocal 1000, adjustment 15 and DebitCurrAmount 272 give a total of 1015 and a rate
        ' of 3.7316 after rounding to four places.
        If d.Kind = 19 AndAlso charges IsNot Nothing AndAlso charges.Legs IsNot Nothing AndAlso charges.Legs.LoadedAdjustment <> 0 Then
            Dim newTotal = d.DebitLocal + charges.Legs.LoadedAdjustment
            ' This also guards the division above against a zero currency amount.
            If newTotal <= 0 OrElse d.DebitCurrAmount = 0 Then Throw New InvalidOperationException("قيمة شراء العملة بعد تحميل العمولات على التكلفة صفر أو سالبة؛ راجع السطور أو ألغِ التحميل.")
            adjBase = newTotal
            adjSarf = Math.Round(newTotal / d.DebitCurrAmount, 4)
        End If
        ' No id list is passed, so every leg gets 0 as its preassigned id.
        InsertCurrencyLegs(c, tx, d, result.QaidID, result.EsalID, creditSum, wait, Nothing, adjBase, adjSarf)
        If charges IsNot Nothing Then
            ' Charge legs are appended to the same journal after the main legs, and the charge
            ' lines themselves are then saved against the receipt.
            AppendCurrencyChargeLegRows(c, tx, d, result.QaidID, result.EsalID, wait, charges)
            SilaCurrencyEsalChargeService.Save(c, tx, CLng(result.EsalID), CLng(d.SheetId), charges.Lines, CLng(charges.UserNo))
        End If
        ' Pending receipts return before the cost recalculation and journal refresh.
        If pending Then Return result
        ' Both currencies are recalculated because the receipt moves one into the account and the
        ' other out.
        RecalculateCurrencyCost(c, tx, d.DebitCurrID, d.BaseCurrencyId)
        RecalculateCurrencyCost(c, tx, d.CreditCurrID, d.BaseCurrencyId)
        SilaInventoryAtomicOperations.RefreshJournal(result.QaidID, c, tx)
        Return result
    End Function

    ''' <summary>
    ''' Example: 12.5 × 3.6754 = 45.9425, which rounds away from zero to 45.943.
    ''' </summary>
    Private Shared Function CurrencySumCost(currencyAmount As Decimal, cost As Decimal) As Decimal
        Return Math.Round(currencyAmount * cost, 3, MidpointRounding.AwayFromZero)
    End Function

    ''' <summary>
    ''' Writes the journal rows for the receipt. When ids is given, each row takes the preassigned
    ''' id in creation order.
    ''' </summary>
    Private Shared Sub InsertCurrencyLegs(c As SqlConnection, tx As SqlTransaction, d As SilaCurrencyEsalDraft, qaidId As Integer, esalId As Integer, creditSumCost As Decimal, Optional wait As Integer = 0, Optional ids As List(Of Integer) = Nothing, Optional purchaseLoadedMa As Decimal? = Nothing, Optional purchaseLoadedCost As Decimal? = Nothing)
        If d.Kind = 19 Then
            ' The kind 19 debit leg uses the loaded total and rate when present, otherwise
            ' DebitLocal and DebitRate. DebitRate also fills the cost column, which here does not
            ' come from DebitCost.
            InsertCurrencyQaidRow(c, tx, qaidId, d.SheetId, esalId, d.DebitAccountId, d.DebitCostCenterId, purchaseLoadedMa.GetValueOrDefault(d.DebitLocal), 0D, d.DebitCurrAmount, 0D, d.DebitCurrID, d.DebitRate, purchaseLoadedCost.GetValueOrDefault(d.DebitRate), d.Note, wait, 0)
            InsertCurrencyQaidRow(c, tx, qaidId, d.SheetId, esalId, d.CreditAccountId, d.CreditCostCenterId, 0D, d.CreditLocal, 0D, d.CreditCurrAmount, d.CreditCurrID, d.CreditRate, d.CreditCost, d.Note, wait, 0)
            Return
        End If
        ' The counter picks the next preassigned id. LegId yields 0 once the list is missing or
        ' used up.
        Dim i = 0
        InsertCurrencyQaidRow(c, tx, qaidId, d.SheetId, esalId, d.DebitAccountId, d.DebitCostCenterId, d.DebitLocal, 0D, d.DebitCurrAmount, 0D, d.DebitCurrID, d.DebitRate, d.DebitCost, d.Note, wait, LegId(ids, i)) : i += 1
        ' The kind 20 credit leg is booked at the currency cost sum, not at CreditLocal. The
        ' difference is posted as profit or loss at the end.
        InsertCurrencyQaidRow(c, tx, qaidId, d.SheetId, esalId, d.CreditAccountId, d.CreditCostCenterId, 0D, creditSumCost, 0D, d.CreditCurrAmount, d.CreditCurrID, d.CreditRate, d.CreditCost, d.Note, wait, LegId(ids, i)) : i += 1
        ' Without DirectValue, two extra rows move the credit cost sum from the credit account to
        ' the debit account.
        If Not d.DirectValue Then
            InsertCurrencyQaidRow(c, tx, qaidId, d.SheetId, esalId, d.CreditAccountId, d.CreditCostCenterId, creditSumCost, 0D, d.CreditCurrAmount, 0D, d.CreditCurrID, d.CreditRate, d.CreditCost, "دخول مبلغ إلى الحساب", wait, LegId(ids, i)) : i += 1
            InsertCurrencyQaidRow(c, tx, qaidId, d.SheetId, esalId, d.DebitAccountId, d.DebitCostCenterId, 0D, creditSumCost, 0D, d.CreditCurrAmount, d.CreditCurrID, d.CreditRate, d.CreditCost, "دخول مبلغ إلى الحساب", wait, LegId(ids, i)) : i += 1
        End If
        ' A customer account gets a mirrored pair: debited with the credit side and credited with
        ' the debit side, so its net local effect is zero.
        If d.CustomerAccountId > 0 Then
            InsertCurrencyQaidRow(c, tx, qaidId, d.SheetId, esalId, d.CustomerAccountId, d.CreditCostCenterId, d.CreditLocal, 0D, d.CreditCurrAmount, 0D, d.CreditCurrID, d.CreditRate, d.CreditCost, d.Note, wait, LegId(ids, i)) : i += 1
            InsertCurrencyQaidRow(c, tx, qaidId, d.SheetId, esalId, d.CustomerAccountId, d.DebitCostCenterId, 0D, d.DebitLocal, 0D, d.DebitCurrAmount, d.DebitCurrID, d.DebitRate, d.DebitCost, d.Note, wait, LegId(ids, i)) : i += 1
        End If

        ' Example: CreditLocal 500 and cost sum 480 credit 20 to the profit account. A cost sum of
        ' 520 debits 20 to the loss account. Both rows use the base currency at rate 1. A zero
        ' difference writes no row.
        Dim profit = d.CreditLocal - creditSumCost
        If profit > 0 Then
            InsertCurrencyQaidRow(c, tx, qaidId, d.SheetId, esalId, d.ProfitAccountId, d.DebitCostCenterId, 0D, profit, 0D, profit, d.BaseCurrencyId, 1D, 1D, d.Note, wait, LegId(ids, i))
        ElseIf profit < 0 Then
            InsertCurrencyQaidRow(c, tx, qaidId, d.SheetId, esalId, d.LossAccountId, d.DebitCostCenterId, -profit, 0D, -profit, 0D, d.BaseCurrencyId, 1D, 1D, d.Note, wait, LegId(ids, i))
        End If
    End Sub

    Private Shared Function LegId(ids As List(Of Integer), index As Integer) As Integer
        If ids Is Nothing OrElse index >= ids.Count Then Return 0
        Return ids(index)
    End Function

    ''' <summary>
    ''' Adds one journal row per charge leg. Debit and credit are taken as absolute values, and
    ''' every row uses the charges' cash cost centre.
    ''' </summary>
    Private Shared Sub AppendCurrencyChargeLegRows(c As SqlConnection, tx As SqlTransaction, d As SilaCurrencyEsalDraft, qaidId As Integer, esalId As Integer, wait As Integer, charges As SilaCurrencyEsalCharges)
        For Each l As SilaCurrencyEsalChargeLeg In charges.Legs.Legs
            Dim ma = Math.Abs(l.Debit)
            Dim da = Math.Abs(l.Credit)
            ' A leg counts as foreign only when it names a currency other than the base one.
            ' Otherwise its currency amounts repeat the local ones and both rates are 1.
            Dim foreign = l.CurrID > 0 AndAlso l.CurrID <> d.BaseCurrencyId
            Dim currma = If(foreign, Math.Abs(l.CurrDebit), ma)
            Dim currda = If(foreign, Math.Abs(l.CurrCredit), da)
            ' For foreign legs the leg's CurrSarf fills both the rate and the cost column.
            InsertRow(c, tx, "TblQaid", New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {{"QaidID", qaidId}, {"DocumentType", d.SheetId}, {"DocumentID", esalId}, {"TreeID", l.TreeID}, {"TreeCostID", charges.CashCostId}, {"Currma", currma}, {"Currda", currda}, {"ma", ma}, {"da", da}, {"DocumentWait", wait}, {"Note", l.Note}, {"CurrID", If(foreign, CInt(l.CurrID), d.BaseCurrencyId)}, {"CurrSarf", If(foreign, l.CurrSarf, 1D)}, {"CurrCost", If(foreign, l.CurrSarf, 1D)}, {"Del", 0}}, "")
        Next
    End Sub

End Class
