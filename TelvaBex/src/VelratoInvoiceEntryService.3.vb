' Saves a sales invoice header, its lines and related rows inside a caller-supplied SQL
' transaction, in a desktop path (SaveStoreInvoice) and a web path (SaveWebInvoice). Both paths
' check the sheet, take a new FatoraID from the sheet's number table, derive the document number,
' insert the TblFatora header and insert each line. The desktop path either zeroes the line
' quantities for a preliminary save or posts through PostStoreSale. The web path always writes the
' header held, then adds commissions, expenses and an optional total check. It posts only when
' asked, through PostOrHoldDesktop, which can roll the posting back to a savepoint.
Option Strict On
Option Explicit On

Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text.RegularExpressions

Partial Public NotInheritable Class SilaInvoiceEntryService

    ''' <summary>
    ''' Must run inside an open transaction, because every lock taken here lasts until that
    ''' transaction ends. A preliminary save stops after the lines. A final save is inserted as held
    ''' and then released by PostStoreSale.
    ''' </summary>
    Friend Shared Function SaveStoreInvoice(c As SqlConnection, tx As SqlTransaction, draft As VelratoInvoiceEntryDraft, actor As Integer, preliminary As Boolean, Optional shift As Long = 0L) As VelratoInvoiceEntrySaveResult
        VelratoStoreRepository.DemandWritable(c, tx)
        ' The sheet must be registered under document type 5 for a preliminary save and under type
        ' 1 for a final one.
        Dim documentType As Integer = If(preliminary, 5, 1)
        ' UPDLOCK with HOLDLOCK keeps the sheet row locked until the transaction ends, so
        ' concurrent saves that read the same sheet this way wait for each other.
        Dim sheetRows = ExecuteDataTable(c, tx, "SELECT * FROM TblSheet WITH(UPDLOCK,HOLDLOCK) WHERE SheetID=@s AND DocumentType=@type AND ISNULL(Del,0)=0", New SqlParameter("@s", draft.SheetId), New SqlParameter("@type", documentType))
        If sheetRows.Rows.Count <> 1 Then Throw New InvalidOperationException("STORE_SHEET_INVALID")
        Dim numberTable = ReadString(sheetRows.Rows(0), "TblNoName")
        ' The number table name comes from data and is used as a table name, which cannot be a SQL
        ' parameter. Only "Tbl" followed by letters, digits and underscores is accepted.
        If Not Regex.IsMatch(numberTable, "^Tbl[A-Za-z0-9_]+$") Then Throw New InvalidOperationException("STORE_NUMBER_TABLE_INVALID")
        ' The number table must carry the FatoraID identity column.
        Dim identity = ExecuteDataTable(c, tx, "SELECT 1 FROM sys.identity_columns WHERE object_id=OBJECT_ID(@t) AND name='FatoraID'", New SqlParameter("@t", "dbo." & numberTable))
        If identity.Rows.Count <> 1 Then Throw New InvalidOperationException("STORE_NUMBER_TABLE_INVALID")

        Dim result As New VelratoInvoiceEntrySaveResult With {.DocumentType = draft.SheetId}
        ' Inserting a row into the number table issues the new FatoraID identity. That value
        ' becomes the invoice key for the header, the lines and posting.
        result.FatoraID = CInt(InsertRow(c, tx, numberTable, New Dictionary(Of String, Object) From {{"SaveUser", actor}}, "FatoraID"))
        ' result.DocumentType holds the sheet id, and the later queries filter on it together with
        ' FatoraID.
        result.DocumentNo = GetNextDocumentNo(c, tx, draft.SheetId, result.FatoraID)
        ' Example: line totals 10.1234 and 5.5 sum to 15.6234 and round to 15.623. With a discount
        ' of 0.623 the net is 15. At CurrSarf 3.75 the local fields become 58.586, 2.336 and
        ' 56.25.
        Dim documentTotal = Math.Round(draft.Items.Sum(Function(l) l.LineTotal), 3)
        Dim discount = draft.Discount
        Dim net = documentTotal - discount
        Dim rate = draft.CurrSarf
        Dim stamp = Date.Now
        ' The paid and remaining fields start at zero. Posting later sets the remaining amount to
        ' the net. DocumentWait is 1 for a final save, so the header stays held until
        ' PostStoreSale clears it.
        Dim head As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
            {"FatoraID", result.FatoraID}, {"DocumentType", draft.SheetId}, {"DocumentNo", result.DocumentNo},
            {"DocumentDate", stamp.Date}, {"TreeID", draft.AccountId}, {"TreeCostID", draft.CostCenterId},
            {"FromTreeCostID", 0}, {"ToTreeCostID", 0}, {"StoreID", draft.StoreId}, {"FromStoreID", 0},
            {"ToStoreID", 0}, {"FatoraSarType", draft.FatoraSarType}, {"FatoraType", 0}, {"FatoraNote", draft.Note},
            {"DocumentWait", If(Not preliminary, 1, 0)}, {"CurrID", draft.CurrID}, {"CurrSarf", rate},
            {"CurrFatoraTotal", documentTotal}, {"CurrFatoraAlkhasm", discount}, {"CurrFatoraAlsafy", net},
            {"FatoraTotal", Math.Round(documentTotal * rate, 3)}, {"FatoraAlkhasm", Math.Round(discount * rate, 3)},
            {"FatoraAlsafy", Math.Round(net * rate, 3)}, {"CurrFatoraAlmadfo", 0}, {"CurrFatoraAlmadfoCard", 0},
            {"CurrFatoraAlbaqy", 0}, {"FatoraAlmadfo", 0}, {"FatoraAlmadfoCard", 0}, {"FatoraAlbaqy", 0},
            {"TreeID_Card", 0}, {"QaidID", 0}, {"SaveUser", actor}, {"SaveDate", stamp.Date}, {"SaveTime", stamp.ToString("HH:mm:ss")},
            {"FatoraBusy", 0}, {"ShiftID", shift}, {"Del", 0}, {"ShippingComID", 0}, {"GarmetraAmalID", 0},
            {"TreeID_Mandob", 0}, {"MandobSarNisba", ""}
        }
        InsertRow(c, tx, "TblFatora", head, "")
        ' Set before the lines are inserted, so InsertInvoiceLine receives a draft tagged with
        ' form type 1.
        draft.MainFormType = 1
        ' Every line gets the same timestamp as the header.
        For Each line In draft.Items
            InsertInvoiceLine(c, tx, draft, result, line, stamp)
        Next

        If preliminary Then
            ' A preliminary save zeroes KmiaShra and KmiaPay on all of its lines and leaves
            ' balances and journal rows untouched.
            ExecuteNonQuery(c, tx, "UPDATE TblFatoraHaraka SET KmiaShra=0,KmiaPay=0 WHERE FatoraID=@f AND DocumentType=@s", New SqlParameter("@f", result.FatoraID), New SqlParameter("@s", result.DocumentType))
        Else
            PostStoreSale(c, tx, result, actor)
        End If
        Return result
    End Function

    ' Final posting of a desktop store sale.
    Private Shared Sub PostStoreSale(c As SqlConnection, tx As SqlTransaction, result As VelratoInvoiceEntrySaveResult, actor As Integer)
        ' Reloads the just-written header through the approval loader, keyed by FatoraID and the
        ' sheet id held in result.DocumentType.
        Dim head = LoadApprovalContextForUpdate(c, tx, New SilaInvoiceApprovalDraft With {.FatoraID = result.FatoraID, .SheetId = result.DocumentType})
        If head Is Nothing OrElse head.MainFormType <> 1 Then Throw New InvalidOperationException("STORE_POSTING_CONTEXT")
        ' Posting recalculates balances automatically, so a header flagged to skip that is refused
        ' rather than posted partly.
        If head.SkipSetItemOrHesabMelsavel Then Throw New InvalidOperationException("STORE_AUTOMATIC_BALANCES_DISABLED")

        ' Releases the hold and sets the remaining amount to the full net. The local value is
        ' round(Net × CurrSarf, 3); for example, a net of 15 at 3.75 gives 56.25.
        ExecuteNonQuery(c, tx, "UPDATE TblFatora SET DocumentWait=0,CurrFatoraAlbaqy=@n,FatoraAlbaqy=@l WHERE FatoraID=@f AND DocumentType=@s",
            New SqlParameter("@n", head.Net), New SqlParameter("@l", Math.Round(head.Net * head.CurrSarf, 3)),
            New SqlParameter("@f", result.FatoraID), New SqlParameter("@s", result.DocumentType))

        If ShouldCreateInvoiceQaid(head) Then
            ' The entry number is kept on the result, so callers can read it back after posting.
            result.QaidID = EnsureApprovalQaidNo(c, tx, head, actor, Date.Now)
            Dim lines = BuildApprovalQaidLines(head)
            ' All entry lines are validated before any of them is inserted.
            ValidateQaidLines(lines)
            For Each q In lines
                ' Each row takes its cost centre, currency and rate from the header and only its
                ' account, amounts and note from the line.
                InsertInvoiceQaidRow(c, tx, result.QaidID, head.SheetId, head.FatoraID, q.TreeID, head.TreeCostID, q.Ma, q.Da, q.CurrMa, q.CurrDa, head.CurrID, head.CurrSarf, q.Note)
            Next
            ' Each affected account is rebalanced once, in ascending TreeID order, so concurrent
            ' postings lock accounts in the same sequence.
            For Each treeId In lines.Select(Function(l) l.TreeID).Distinct().OrderBy(Function(x) x)
                ' The balance is SUM(ma-da) over rows that have a QaidID and are neither held nor
                ' deleted. With no such rows it is 0.
                VelratoStoreRepository.Exec(c, tx, "UPDATE dbo.TblTree WITH(UPDLOCK) SET TreeMelsavel=ISNULL((SELECT SUM(ma-da) FROM dbo.TblQaid WHERE QaidID<>0 AND TreeID=@t AND DocumentWait<>1 AND Del<>1),0) WHERE TreeID=@t", "@t", treeId)
            Next
        End If

        SilaMarbleWaste.SynchronizeWithin(c, tx, result.FatoraID, result.DocumentType, actor)
        ' DISTINCT makes each item and store pair recalculate once, however many lines share it.
        Dim items = ExecuteDataTable(c, tx, "SELECT DISTINCT ItemID,StoreID FROM TblFatoraHaraka WHERE FatoraID=@f AND DocumentType=@s", New SqlParameter("@f", result.FatoraID), New SqlParameter("@s", result.DocumentType))
        For Each row As DataRow In items.Rows
            RecalculateItemBalance(c, tx, CInt(row("ItemID")), CInt(row("StoreID")))
        Next
    End Sub

    ''' <summary>
    ''' Web save within the caller's transaction. treeOverride (no account on the draft) moves the
    ''' card account into TreeID_Card and passes the cash box on to the total check and to posting.
    ''' </summary>
    Friend Shared Function SaveWebInvoice(c As SqlConnection,
                                          tx As SqlTransaction,
                                          draft As VelratoInvoiceEntryDraft,
                                          actor As Integer,
                                          post As Boolean,
                                          shift As Long,
                                          cashBoxId As Integer,
                                          creditSale As Boolean,
                                          Optional cardTreeId As Integer = 0,
                                          Optional cardAmount As Decimal = 0D,
                                          Optional headerExtras As IDictionary(Of String, Object) = Nothing,
                                          Optional expenses As WebInvoiceExpenses = Nothing,
                                          Optional documentDate As Date? = Nothing,
                                          Optional commissionRows As List(Of SilaWebRequests.SilaWebCommissionRow) = Nothing,
                                          Optional asserted As SilaWebRequests.SilaWebAssertedTotals = Nothing) As VelratoInvoiceEntrySaveResult
        ' Web counterpart of the desktop header save: same invoice table, number table
        ' and header totals. The header is written held (DocumentWait=1) and posted
        ' afterwards when requested.
        If c Is Nothing OrElse tx Is Nothing Then Throw New InvalidOperationException("WEB_TRANSACTION_REQUIRED")
        VelratoStoreRepository.DemandWritable(c, tx)
        ' Unlike the desktop path, the allowed document type comes from draft.MainFormType.
        Dim sheetRows = ExecuteDataTable(c, tx, "SELECT * FROM TblSheet WITH(UPDLOCK,HOLDLOCK) WHERE SheetID=@s AND DocumentType=@type AND ISNULL(Del,0)=0", New SqlParameter("@s", draft.SheetId), New SqlParameter("@type", draft.MainFormType))
        If sheetRows.Rows.Count <> 1 Then Throw New InvalidOperationException("WEB_SHEET_NOT_ALLOWED")
        Dim numberTable = ReadString(sheetRows.Rows(0), "TblNoName")
        If Not Regex.IsMatch(numberTable, "^Tbl[A-Za-z0-9_]+$") Then Throw New InvalidOperationException("WEB_NUMBER_TABLE_INVALID")
        ' The number table must carry the FatoraID identity column.
        Dim identity = ExecuteDataTable(c, tx, "SELECT 1 FROM sys.identity_columns WHERE object_id=OBJECT_ID(@t) AND name='FatoraID'", New SqlParameter("@t", "dbo." & numberTable))
        If identity.Rows.Count <> 1 Then Throw New InvalidOperationException("WEB_NUMBER_TABLE_INVALID")
        ' An invoice needs either a customer account or a cash box.
        If draft.AccountId <= 0 AndAlso cashBoxId <= 0 Then Throw New InvalidOperationException("WEB_ACCOUNT_UNAVAILABLE")

        ' Serialize invoice-number issuance for this sheet. The lock is released at
        ' transaction end.
        ExecuteNonQuery(c, tx, "DECLARE @r int; EXEC @r=sys.sp_getapplock @Resource=@res,@LockMode='Exclusive',@LockOwner='Transaction',@LockTimeout=20000; IF @r<0 THROW 51420,'WEB_DOCUMENT_NUMBER_BUSY',1;",
            New SqlParameter("@res", "Velrato:WebDocNo:" & draft.SheetId.ToString(CultureInfo.InvariantCulture)))

        Dim result As New VelratoInvoiceEntrySaveResult With {.DocumentType = draft.SheetId}
        result.FatoraID = CInt(InsertRow(c, tx, numberTable, New Dictionary(Of String, Object) From {{"SaveUser", actor}}, "FatoraID"))
        result.DocumentNo = GetNextDocumentNo(c, tx, draft.SheetId, result.FatoraID)
        ' When the sheet yields no document number, the FatoraID text is used instead.
        If String.IsNullOrWhiteSpace(result.DocumentNo) Then result.DocumentNo = result.FatoraID.ToString(CultureInfo.InvariantCulture)

        ' TblTalabyaNo id when the sheet books restaurant orders.
        Dim talabyaId As Long = 0
        ' A TblTalabyaNo row is created only when WebRestaurantBook returns true. Otherwise
        ' talabyaId stays 0 and the header gets no TalabyaID.
        If WebRestaurantBook(c, tx, sheetRows.Rows(0), actor) Then talabyaId = InsertRow(c, tx, "TblTalabyaNo", New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {{"SaveUser", actor}}, "TalabyaID")

        Dim treeOverride = (draft.AccountId <= 0)
        Dim amounts = WebInvoiceHeaderAmounts(draft, treeOverride, cardAmount)
        Dim stamp = Date.Now
        ' The header is always inserted held (DocumentWait=1). FatoraType is 1 for a credit sale,
        ' and DocumentDate uses the date part of documentDate when one is given.
        Dim head As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
            {"FatoraID", result.FatoraID}, {"DocumentType", draft.SheetId}, {"DocumentNo", result.DocumentNo},
            {"DocumentDate", If(documentDate.HasValue, documentDate.Value.Date, stamp.Date)},
            {"TreeID", If(treeOverride, 0, draft.AccountId)}, {"TreeCostID", draft.CostCenterId},
            {"FromTreeCostID", 0}, {"ToTreeCostID", 0}, {"StoreID", draft.StoreId}, {"FromStoreID", 0},
            {"ToStoreID", 0}, {"FatoraSarType", draft.FatoraSarType}, {"FatoraType", If(creditSale, 1, 0)},
            {"FatoraNote", draft.Note}, {"DocumentWait", 1}, {"CurrID", draft.CurrID},
            {"CurrSarf", amounts.Rate}, {"CurrFatoraTotal", amounts.Total}, {"CurrFatoraAlkhasm", amounts.Discount},
            {"CurrFatoraAlsafy", amounts.Net}, {"FatoraTotal", amounts.LocalTotal}, {"FatoraAlkhasm", amounts.LocalDiscount},
            {"FatoraAlsafy", amounts.LocalNet}, {"CurrFatoraAlmadfo", amounts.Paid}, {"CurrFatoraAlmadfoCard", amounts.Card},
            {"CurrFatoraAlbaqy", amounts.Remaining}, {"FatoraAlmadfo", amounts.LocalPaid}, {"FatoraAlmadfoCard", amounts.LocalCard},
            {"FatoraAlbaqy", amounts.LocalRemaining}, {"TreeID_Card", If(treeOverride, cardTreeId, 0)}, {"TreeID_Khazena", cashBoxId},
            {"QaidID", 0}, {"SaveUser", actor}, {"SaveDate", stamp.Date}, {"SaveTime", stamp.ToString("HH:mm:ss")},
            {"FatoraBusy", 0}, {"ShiftID", shift}, {"Del", 0}, {"ShippingComID", 0}, {"GarmetraAmalID", 0},
            {"TreeID_Mandob", 0}, {"MandobSarNisba", ""}
        }
        If talabyaId > 0 Then head("TalabyaID") = talabyaId
        ' Optional header extras merged onto the header.
        MergeWebHeaderExtras(c, tx, head, headerExtras)
        ' The extras merge runs before this single insert, so anything it adds is written with the
        ' header.
        InsertRow(c, tx, "TblFatora", head, "")

        For Each line In draft.Items
            Dim lineId = InsertWebCarLine(c, tx, draft, result, line, stamp)
            ' LineIds keeps the draft's line order. A commission row's LineIndex refers to a
            ' position in this list.
            result.LineIds.Add(lineId)
            InsertWebSerials(c, tx, draft, result, line, lineId)
        Next
        ' Supplied commission rows are stored as given; without rows the item
        ' commissions are refreshed.
        If commissionRows Is Nothing Then
            ' The refresh receives MainFormType along with the saved invoice.
            RefreshWebItemCommissions(c, tx, result, draft.MainFormType, actor)
        Else
            SaveWebCommissionRows(c, tx, result, commissionRows)
        End If
        SaveWebExpenses(c, tx, result, expenses)
        SilaWebRequests.DesktopDocumentWritten(c, tx, result)
        ' Optional total assertion; a mismatch keeps the invoice held.
        If asserted IsNot Nothing Then
            ' A non-Nothing comparison result cancels posting, so a mismatched invoice stays held.
            If CompareWebAssertedTotals(c, tx, result, actor, If(treeOverride, cashBoxId, 0), asserted, False, Not post, False) IsNot Nothing Then post = False
        End If
        ' Posting runs through PostOrHoldDesktop, so a refusal it recognises leaves the held
        ' invoice saved instead of failing the whole save.
        If post Then PostOrHoldDesktop(c, tx, result, Sub() PostWebInvoice(c, tx, result, actor, If(treeOverride, cashBoxId, 0)))
        Return result
    End Function

    Private Shared Sub PostOrHoldDesktop(c As SqlConnection, tx As SqlTransaction, result As VelratoInvoiceEntrySaveResult, post As Action)
        ' Without the desktop lane, posting runs directly and any exception reaches the caller.
        If Not SilaWebRequests.DesktopLaneActive Then
            post.Invoke()
            Return
        End If
        ' The savepoint separates posting from the header and lines already written in the same
        ' transaction.
        tx.Save("VelratoDesktopPost")
        Try
            post.Invoke()
        Catch ex As InvalidOperationException When SilaWebRequests.DesktopPostingRefusal(ex) IsNot Nothing
            ' Rolling back to the savepoint undoes only the posting writes. The transaction stays
            ' open, and the invoice stays held with the refusal recorded.
            tx.Rollback("VelratoDesktopPost")
            result.PostingRefused = SilaWebRequests.DesktopPostingRefusal(ex)
            ' Posting may already have set QaidID before it was refused, so it is reset to match
            ' the rolled-back state.
            result.QaidID = 0
        End Try
    End Sub

    ''' <summary>
    ''' Does nothing for Nothing or an empty list. Rows are otherwise stored as given, except those
    ''' tied to a NisbaKind=1 item rule.
    ''' </summary>
    Private Shared Sub SaveWebCommissionRows(c As SqlConnection, tx As SqlTransaction, result As VelratoInvoiceEntrySaveResult, commissionRows As List(Of SilaWebRequests.SilaWebCommissionRow))
        If commissionRows IsNot Nothing AndAlso commissionRows.Count <> 0 Then
            ' Supplied rows are rejected outright when the database has no TblFatoraNisba table.
            If ReadInt(ExecuteDataTable(c, tx, "SELECT CASE WHEN OBJECT_ID(N'dbo.TblFatoraNisba',N'U') IS NULL THEN 0 ELSE 1 END R").Rows(0), "R") <> 1 Then
                Throw New SilaWebRejection("WEB_FIELD_NOT_AVAILABLE", "rep_commission_rows")
            End If
            Dim kindRuleIds As New HashSet(Of Long)()
            If commissionRows.Any(Function(r) r.ItemRuleId > 0) Then
                ' When NisbaKind is missing the set stays empty. The inner query goes through
                ' sp_executesql so the batch still compiles without that column.
                For Each row As DataRow In ExecuteDataTable(c, tx, "IF COL_LENGTH(N'dbo.TblItemNisba',N'NisbaKind') IS NULL SELECT CAST(NULL AS bigint) IDNumber WHERE 1=0 ELSE EXEC sys.sp_executesql N'SELECT IDNumber FROM dbo.TblItemNisba WHERE NisbaKind=1'").Rows
                    kindRuleIds.Add(Convert.ToInt64(ToDecimal(row("IDNumber"))))
                Next
            End If
            For Each commission In commissionRows
                ' Rows without an item rule are always stored. Rows whose item rule has
                ' NisbaKind=1 are skipped.
                If commission.ItemRuleId <= 0 OrElse Not kindRuleIds.Contains(commission.ItemRuleId) Then
                    Dim values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
                        {"FatoraID", result.FatoraID}, {"DocumentType", result.DocumentType}, {"TreeID", commission.AccountId},
                        {"NisbaQema", commission.Rule}, {"NisbaNote", If(commission.Note, "").Trim()}
                    }
                    If commission.ItemRuleId > 0 Then
                        values("ItemID") = commission.ItemId
                        values("ItemNisbaID") = commission.ItemRuleId
                        ' Example: with three saved lines, LineIndex 1 takes the second line's id,
                        ' while LineIndex 3 or -1 stores 0.
                        values("FatoraHarakaID") = If(commission.LineIndex >= 0 AndAlso commission.LineIndex < result.LineIds.Count, result.LineIds(commission.LineIndex), 0L)
                    End If
                    InsertRow(c, tx, "TblFatoraNisba", values, "")
                End If
            Next
        End If
    End Sub

End Class
