' Saves web-submitted invoice lines into TblFatoraHaraka and handles delete, unpost and approval
' of legacy documents, always inside a SqlTransaction the caller supplies. The two upsert routines
' lock the document's existing line rows and match each draft line to a native id by position. A
' positive id updates its row, anything else inserts a new one, and rows the draft no longer
' references are deleted. Transfer documents keep each line as two adjacent rows: a visible row at
' IDNumber N and a row at N+1 with HideRow 1. InsertWebTransferPair creates that pairing, and the
' update and delete paths rely on it. The lifecycle methods reject a missing connection or
' transaction and demand a writable store before they touch headers, journals, stock or cost.
Imports System
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization

Partial Public NotInheritable Class SilaInvoiceEntryService

    ''' <summary>
    ''' Removes every serial row tied to one line id. The OBJECT_ID guard turns this into a no-op on
    ''' databases that have no TblSerialNumber table.
    ''' </summary>
    Private Shared Sub DeleteWebLineSerials(c As SqlConnection, tx As SqlTransaction, idNumber As Long)
        ExecuteNonQuery(c, tx, "IF OBJECT_ID(N'dbo.TblSerialNumber',N'U') IS NOT NULL DELETE FROM dbo.TblSerialNumber WHERE ItemIDNumber=@id", New SqlParameter("@id", idNumber))
    End Sub

    ''' <summary>
    ''' nativeIds runs parallel to draft.Items by index. The insert callback must return the new
    ''' IDNumber. oldHeaderStoreId defaults to -1, so with the default any positive stored store
    ''' counts as deliberately chosen.
    ''' </summary>
    Private Shared Sub UpsertWebLines(c As SqlConnection, tx As SqlTransaction, draft As VelratoInvoiceEntryDraft, result As VelratoInvoiceEntrySaveResult, nativeIds As IList(Of Long), now As Date, insert As Func(Of VelratoInvoiceEntryLineDraft, Long), withSerials As Boolean, Optional oldHeaderStoreId As Integer = -1)
        ' A length mismatch is a calling-code error rather than bad client input, so it throws
        ' InvalidOperationException instead of a SilaWebRejection.
        If nativeIds.Count <> draft.Items.Count Then Throw New InvalidOperationException("WEB_LINE_IDENTITY_ALIGNMENT")
        ' UPDLOCK,HOLDLOCK keeps these rows locked until the transaction ends, so concurrent saves
        ' of the same document run one after another. Hidden rows are filtered out, so they can be
        ' neither matched nor deleted below.
        Dim rows = ExecuteDataTable(c, tx, "SELECT * FROM TblFatoraHaraka WITH(UPDLOCK,HOLDLOCK) WHERE FatoraID=@f AND DocumentType=@s AND ISNULL(HideRow,0)=0", New SqlParameter("@f", result.FatoraID), New SqlParameter("@s", result.DocumentType))
        Dim existing As New Dictionary(Of Long, DataRow)
        For Each row As DataRow In rows.Rows : existing(Convert.ToInt64(row("IDNumber"), CultureInfo.InvariantCulture)) = row : Next
        Dim outgoing As Boolean = IsOutgoingMainFormType(draft.MainFormType), keptIds As New HashSet(Of Long)
        For i As Integer = 0 To draft.Items.Count - 1
            ' linePtr names the offending client field in rejections; for index 2 it is
            ' "lines[2].native_line_id".
            Dim line = draft.Items(i), nativeId = nativeIds(i), linePtr = "lines[" + i.ToString(CultureInfo.InvariantCulture) + "].native_line_id", savedId As Long
            If nativeId > 0 Then
                Dim before As DataRow = Nothing
                ' A positive id that is not a visible row of this document is rejected rather than
                ' treated as a new line.
                If Not existing.TryGetValue(nativeId, before) Then Throw New SilaWebRejection("WEB_LINE_NOT_FOUND", linePtr)
                keptIds.Add(nativeId) : savedId = nativeId
                ' A protected stored row with BarcodeId 0 must come back unchanged, and any
                ' difference is rejected. The id is already in keptIds, so an unchanged protected
                ' row survives the delete pass.
                If ProtectedWebLine(before) AndAlso line.BarcodeId = 0 Then
                    If Not SameStoredLine(before, line) Then Throw New SilaWebRejection("WEB_LINE_EDIT_IN_DESKTOP", linePtr)
                Else
                    ' A row keeps its own store when that store is set and differs from the
                    ' previous header store; otherwise it follows the new header store. Example:
                    ' oldStore 7, oldHeaderStoreId 3, draft.StoreId 5 keeps 7, while oldStore 3
                    ' moves to 5.
                    Dim oldStore = ReadInt(before, "StoreID"), targetStore = If(oldStore > 0 AndAlso oldStore <> oldHeaderStoreId, oldStore, draft.StoreId)
                    ' For outgoing form types the quantity goes in the first quantity argument,
                    ' otherwise in the second; the other slot gets zero.
                    Dim values = WebLineUpdateValues(draft, line, targetStore, If(outgoing, line.Kmia, 0D), If(outgoing, 0D, line.Kmia))
                    ' When the item is unchanged, ItemName is dropped from the update so the
                    ' stored name stays as it is.
                    If ReadInt(before, "ItemID") = line.ItemId Then values.Remove("ItemName")
                    UpdateWebLineRow(c, tx, nativeId, values, result)
                End If
                ' Serials are replaced only when the draft carries a Serials collection. A Nothing
                ' collection leaves existing serials untouched.
                If withSerials AndAlso line.Serials IsNot Nothing Then DeleteWebLineSerials(c, tx, nativeId) : InsertWebSerials(c, tx, draft, result, line, nativeId)
            Else
                savedId = insert(line)
                If withSerials Then InsertWebSerials(c, tx, draft, result, line, savedId)
            End If
            ' LineIds follows draft order, and the display order written next is 1-based.
            result.LineIds.Add(savedId)
            WriteWebLineOrder(c, tx, savedId, i + 1)
        Next
        ' Every visible row the draft did not reference is deleted, its serials first. The DELETE
        ' also checks FatoraID and DocumentType as a guard on the id.
        For Each entry In existing
            If Not keptIds.Contains(entry.Key) Then
                DeleteWebLineSerials(c, tx, entry.Key)
                ExecuteNonQuery(c, tx, "DELETE FROM TblFatoraHaraka WHERE IDNumber=@id AND FatoraID=@f AND DocumentType=@s", New SqlParameter("@id", entry.Key), New SqlParameter("@f", result.FatoraID), New SqlParameter("@s", result.DocumentType))
            End If
        Next
    End Sub

    ''' <summary>
    ''' nativeIds refer to the visible half of each pair, and the hidden half is always addressed as
    ''' id + 1. Serials are not handled on this path.
    ''' </summary>
    Private Shared Sub UpsertWebTransferLines(c As SqlConnection, tx As SqlTransaction, draft As VelratoInvoiceEntryDraft, result As VelratoInvoiceEntrySaveResult, nativeIds As IList(Of Long), now As Date, toStoreId As Integer)
        If nativeIds.Count <> draft.Items.Count Then Throw New InvalidOperationException("WEB_LINE_IDENTITY_ALIGNMENT")
        ' Unlike UpsertWebLines, hidden rows are loaded and locked as well, because each update or
        ' delete also touches the N+1 partner.
        Dim rows = ExecuteDataTable(c, tx, "SELECT * FROM TblFatoraHaraka WITH(UPDLOCK,HOLDLOCK) WHERE FatoraID=@f AND DocumentType=@s ORDER BY IDNumber", New SqlParameter("@f", result.FatoraID), New SqlParameter("@s", result.DocumentType))
        Dim existing As New Dictionary(Of Long, DataRow), seen As New HashSet(Of Long)
        For Each row As DataRow In rows.Rows : existing(Convert.ToInt64(row("IDNumber"), CultureInfo.InvariantCulture)) = row : Next
        For i As Integer = 0 To draft.Items.Count - 1
            Dim line = draft.Items(i), nativeId = nativeIds(i), linePtr = "lines[" + i.ToString(CultureInfo.InvariantCulture) + "].native_line_id"
            If nativeId > 0 Then
                Dim before As DataRow = Nothing
                ' Pointing at a hidden half is treated the same as an unknown id.
                If Not existing.TryGetValue(nativeId, before) OrElse ReadInt(before, "HideRow") <> 0 Then Throw New SilaWebRejection("WEB_LINE_NOT_FOUND", linePtr)
                seen.Add(nativeId)
                If ProtectedWebLine(before) AndAlso line.BarcodeId = 0 Then
                    If Not SameStoredLine(before, line) Then Throw New SilaWebRejection("WEB_LINE_EDIT_IN_DESKTOP", linePtr)
                Else
                    ' The visible half takes the line's own store (or the header store when it has
                    ' none) with the quantity in the first slot. The partner takes toStoreId with
                    ' the quantity in the second slot.
                    UpdateWebLineRow(c, tx, nativeId, WebLineUpdateValues(draft, line, If(line.StoreId > 0, line.StoreId, draft.StoreId), line.Kmia, 0D), result)
                    UpdateWebLineRow(c, tx, nativeId + 1L, WebLineUpdateValues(draft, line, toStoreId, 0D, line.Kmia), result)
                End If
                ' Only the visible half receives a display order.
                WriteWebLineOrder(c, tx, nativeId, i + 1)
            Else
                InsertWebTransferPair(c, tx, draft, result, line, now, toStoreId)
                ' After a pair is inserted, the largest visible IDNumber of the document is its
                ' new outgoing row, provided new identities exceed existing ones, because the N+1
                ' partner is hidden and excluded here.
                Dim maxTable = ExecuteDataTable(c, tx, "SELECT MAX(IDNumber) N FROM TblFatoraHaraka WHERE FatoraID=@f AND DocumentType=@s AND ISNULL(HideRow,0)=0", New SqlParameter("@f", result.FatoraID), New SqlParameter("@s", result.DocumentType))
                WriteWebLineOrder(c, tx, Convert.ToInt64(maxTable.Rows(0)("N"), CultureInfo.InvariantCulture), i + 1)
            End If
        Next
        For Each entry In existing
            ' Hidden rows are skipped in this pass because each one is removed together with its
            ' visible partner in a single DELETE.
            If ReadInt(entry.Value, "HideRow") = 0 AndAlso Not seen.Contains(entry.Key) Then
                ExecuteNonQuery(c, tx, "DELETE FROM TblFatoraHaraka WHERE IDNumber IN(@a,@b) AND FatoraID=@f AND DocumentType=@s", New SqlParameter("@a", entry.Key), New SqlParameter("@b", entry.Key + 1L), New SqlParameter("@f", result.FatoraID), New SqlParameter("@s", result.DocumentType))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Soft-deletes the document header and, when there is a journal, its TblQaid and TblQaidNo
    ''' rows. Line rows are left in place. skipBalances suppresses the journal refresh, and waiting
    ''' suppresses the stock and cost refresh.
    ''' </summary>
    Friend Shared Sub DeleteWebLegacyDocument(c As SqlConnection, tx As SqlTransaction, sheetId As Integer, fatoraId As Integer, actor As Integer, qaidId As Integer, waiting As Boolean, skipBalances As Boolean)
        If c Is Nothing OrElse tx Is Nothing Then Throw New InvalidOperationException("WEB_TRANSACTION_REQUIRED")
        VelratoStoreRepository.DemandWritable(c, tx)
        ' The item/store pairs are read without a HideRow filter, so both stores of a transfer
        ' pair are refreshed.
        Dim stockRows = ExecuteDataTable(c, tx, "SELECT DISTINCT ItemID,StoreID FROM TblFatoraHaraka WHERE FatoraID=@f AND DocumentType=@s", New SqlParameter("@f", fatoraId), New SqlParameter("@s", sheetId))
        Dim now = DateTime.Now
        ' The date and time go in separate columns; the time is formatted invariantly as
        ' "HH:mm:ss", for example 14:05:09.
        ExecuteNonQuery(c, tx, "UPDATE TblFatora SET Del=1,DeleteUser=@u,DeleteDate=@date,DeleteTime=@time WHERE FatoraID=@f AND DocumentType=@s", New SqlParameter("@u", actor), New SqlParameter("@date", now.Date), New SqlParameter("@time", now.ToString("HH:mm:ss", CultureInfo.InvariantCulture)), New SqlParameter("@f", fatoraId), New SqlParameter("@s", sheetId))
        If qaidId > 0 Then
            ExecuteNonQuery(c, tx, "UPDATE TblQaid SET Del=1 WHERE QaidID=@q; UPDATE TblQaidNo SET Del=1 WHERE QaidID=@q;", New SqlParameter("@q", qaidId))
            If Not skipBalances Then SilaInventoryAtomicOperations.RefreshJournal(qaidId, c, tx)
        End If
        If Not waiting Then
            Dim itemIds = SilaInventoryAtomicOperations.RefreshStockScope(stockRows, c, tx, False, fatoraId, sheetId, False, False)
            ' A nonzero CostAsSarShra program setting (0 when absent) makes the cost refresh
            ' include the default cost.
            Dim includeDefaultCost = LoadProgramSettingInt(c, tx, "CostAsSarShra", 0) <> 0
            Dim costResults = SilaItemCostService.RefreshItems(c, tx, itemIds, includeDefaultCost)
            ' Results are checked in ascending item id order, so the reported failure is the same
            ' across runs. The exception aborts the whole operation within the caller's
            ' transaction.
            For Each itemId In itemIds.OrderBy(Function(value) value)
                Dim result = costResults(itemId)
                If Not result.Success Then Throw New InvalidOperationException(result.ErrorMessage)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns a posted document to the waiting state and then recalculates stock and account
    ''' balances. The posting lock serializes this against posting, and every read takes update
    ''' locks so the state checked cannot change before the writes.
    ''' </summary>
    Friend Shared Sub UnpostWebLegacyDocument(c As SqlConnection, tx As SqlTransaction, sheetId As Integer, fatoraId As Integer, actor As Integer)
        If c Is Nothing OrElse tx Is Nothing Then Throw New InvalidOperationException("WEB_TRANSACTION_REQUIRED")
        VelratoStoreRepository.DemandWritable(c, tx) : SilaInventoryAtomicOperations.AcquireInvoicePostingLock(c, tx)
        Dim header = ExecuteDataTable(c, tx, "SELECT ISNULL(QaidID,0) QaidID FROM TblFatora WITH(UPDLOCK,HOLDLOCK) WHERE FatoraID=@f AND DocumentType=@s AND ISNULL(Del,0)=0", New SqlParameter("@f", fatoraId), New SqlParameter("@s", sheetId))
        ' Exactly one non-deleted header must match.
        If header.Rows.Count <> 1 Then Throw New InvalidOperationException("WEB_DOCUMENT_NOT_FOUND")
        Dim qaidId = ReadInt(header.Rows(0), "QaidID")
        If qaidId > 0 Then
            Dim qaidNo = ExecuteDataTable(c, tx, "SELECT DocumentID,DocumentType,ISNULL(QaidDon,0) QaidDon FROM TblQaidNo WITH(UPDLOCK,HOLDLOCK) WHERE QaidID=@q", New SqlParameter("@q", qaidId))
            ' A journal header must exist exactly once, belong to this document and have QaidDon
            ' 0; any other state is reported as locked.
            If qaidNo.Rows.Count <> 1 OrElse ReadInt(qaidNo.Rows(0), "DocumentID") <> fatoraId OrElse ReadInt(qaidNo.Rows(0), "DocumentType") <> sheetId OrElse ReadInt(qaidNo.Rows(0), "QaidDon") <> 0 Then Throw New InvalidOperationException("WEB_DOCUMENT_LOCKED")
        End If
        ' Affected accounts are collected before the journal rows are deleted, from the document's
        ' journal id and from any rows linked by document. When qaidId is 0, only the document
        ' link applies.
        Dim accounts = ExecuteDataTable(c, tx, "SELECT DISTINCT TreeID FROM TblQaid WITH(UPDLOCK,HOLDLOCK) WHERE (@q>0 AND QaidID=@q) OR (DocumentID=@f AND DocumentType=@s)", New SqlParameter("@q", qaidId), New SqlParameter("@f", fatoraId), New SqlParameter("@s", sheetId))
        ' Sorting by ItemID,StoreID gives the refresh a fixed order.
        Dim stockRows = ExecuteDataTable(c, tx, "SELECT DISTINCT ItemID,StoreID FROM TblFatoraHaraka WITH(UPDLOCK,HOLDLOCK) WHERE FatoraID=@f AND DocumentType=@s ORDER BY ItemID,StoreID", New SqlParameter("@f", fatoraId), New SqlParameter("@s", sheetId))
        Dim editDate = DateTime.Now
        Dim params As New List(Of SqlParameter) From {
            New SqlParameter("@f", fatoraId),
            New SqlParameter("@s", sheetId),
            New SqlParameter("@q", qaidId),
            New SqlParameter("@u", actor),
            New SqlParameter("@d", editDate.Date),
            New SqlParameter("@t", editDate.ToString("HH:mm:ss", CultureInfo.InvariantCulture))
        }
        ' One batch restores the header to waiting with all paid and remaining amounts zeroed. It
        ' then deletes the journal rows, marks the journal header waiting and soft-deletes the
        ' cost sources; each statement is also filtered by document.
        ExecuteNonQuery(c, tx, "UPDATE TblFatora SET Del=0,DocumentWait=1,CurrFatoraAlmadfo=0,CurrFatoraAlmadfoCard=0,CurrFatoraAlbaqy=0,FatoraAlmadfo=0,FatoraAlmadfoCard=0,FatoraAlbaqy=0,EditUser=@u,EditDate=@d,EditTime=@t WHERE FatoraID=@f AND DocumentType=@s; DELETE TblQaid WHERE QaidID=@q AND DocumentID=@f AND DocumentType=@s; UPDATE TblQaidNo SET Del=0,DocumentWait=1,EditUser=@u,EditDate=@d,EditTime=@t WHERE QaidID=@q AND DocumentID=@f AND DocumentType=@s; UPDATE TblFatoraCostSource SET Del=1 WHERE FatoraID=@f AND DocumentType=@s;", params.ToArray())
        SilaInventoryAtomicOperations.RefreshStockScope(stockRows, c, tx, True, fatoraId, sheetId, False, False)
        For Each account As DataRow In accounts.Rows
            Dim treeId = ReadInt(account, "TreeID")
            ' A non-positive TreeID aborts the whole unpost rather than skipping that account.
            If treeId <= 0 Then Throw New InvalidOperationException("WEB_POSTING_CONTEXT")
            SilaInventoryAtomicOperations.RefreshAccount(treeId, c, tx)
        Next
    End Sub

    ''' <summary>
    ''' Posts a waiting document, choosing the path by the form type of its sheet. Types 5, 13, 17
    ''' and 18 are posted through PostWebOrderDocument, types 4, 6, 10, 15 and 16 through
    ''' PostWebDocument after checks, and any other type is rejected.
    ''' </summary>
    Friend Shared Function ApproveWebStockDocument(c As SqlConnection, tx As SqlTransaction, sheetId As Integer, fatoraId As Integer, actor As Integer, approverCashBoxId As Integer) As VelratoInvoiceEntrySaveResult
        If c Is Nothing OrElse tx Is Nothing Then Throw New InvalidOperationException("WEB_TRANSACTION_REQUIRED")
        VelratoStoreRepository.DemandWritable(c, tx)
        ' FormType comes from TblSheet.DocumentType, whereas the header's DocumentType column
        ' holds the sheet id.
        Dim rows = ExecuteDataTable(c, tx, "SELECT f.DocumentNo,ISNULL(f.DocumentWait,0) DocumentWait,ISNULL(f.Del,0) Del,ISNULL(f.QaidID,0) QaidID,ISNULL(f.TreeID,0) TreeID,ISNULL(f.TreeID_Khazena,0) TreeID_Khazena,s.DocumentType FormType FROM TblFatora f WITH(UPDLOCK,HOLDLOCK) JOIN TblSheet s ON s.SheetID=f.DocumentType WHERE f.FatoraID=@f AND f.DocumentType=@s", New SqlParameter("@f", fatoraId), New SqlParameter("@s", sheetId))
        If rows.Rows.Count <> 1 OrElse ReadInt(rows.Rows(0), "Del") <> 0 Then Throw New InvalidOperationException("WEB_DOCUMENT_NOT_FOUND")
        ' Only documents with DocumentWait exactly 1 can be approved.
        If ReadInt(rows.Rows(0), "DocumentWait") <> 1 Then Throw New InvalidOperationException("WEB_ALREADY_POSTED")
        Dim formType = ReadInt(rows.Rows(0), "FormType"), result As New VelratoInvoiceEntrySaveResult With {.DocumentType = sheetId, .FatoraID = fatoraId, .DocumentNo = ReadString(rows.Rows(0), "DocumentNo"), .QaidID = ReadInt(rows.Rows(0), "QaidID")}
        Select Case formType
            Case 5, 13, 17, 18
                PostWebOrderDocument(c, tx, result, formType, approverCashBoxId)
            Case 4, 6, 10, 15, 16
                ' These types must have no journal rows yet before posting.
                If ReadInt(ExecuteDataTable(c, tx, "SELECT COUNT(*) N FROM TblQaid WHERE DocumentID=@f AND DocumentType=@s", New SqlParameter("@f", fatoraId), New SqlParameter("@s", sheetId)).Rows(0), "N") > 0 Then Throw New InvalidOperationException("WEB_POSTING_CONTEXT")
                ' Resets payments so the whole net total is outstanding, and fills the cash box
                ' only when the header has none.
                ExecuteNonQuery(c, tx, "UPDATE TblFatora SET CurrFatoraAlmadfo=0,CurrFatoraAlmadfoCard=0,CurrFatoraAlbaqy=ISNULL(CurrFatoraAlsafy,0),FatoraAlmadfo=0,FatoraAlmadfoCard=0,FatoraAlbaqy=ISNULL(FatoraAlsafy,0),TreeID_Khazena=CASE WHEN ISNULL(TreeID_Khazena,0)=0 THEN @k ELSE TreeID_Khazena END WHERE FatoraID=@f AND DocumentType=@s AND DocumentWait=1", New SqlParameter("@k", approverCashBoxId), New SqlParameter("@f", fatoraId), New SqlParameter("@s", sheetId))
                ' accountId is used only when the header has no TreeID, taking the stored
                ' TreeID_Khazena and falling back to the approver's cash box. Example: TreeID 0,
                ' TreeID_Khazena 0, approverCashBoxId 12 gives 12; TreeID 40 gives 0.
                Dim accountMissing = ReadInt(rows.Rows(0), "TreeID") <= 0, accountId = If(accountMissing, If(ReadInt(rows.Rows(0), "TreeID_Khazena") > 0, ReadInt(rows.Rows(0), "TreeID_Khazena"), approverCashBoxId), 0)
                ' Form type 10 may post without an account; the other types in this branch need
                ' one.
                If formType <> 10 AndAlso accountMissing AndAlso accountId <= 0 Then Throw New InvalidOperationException("WEB_ACCOUNT_UNAVAILABLE")
                PostWebDocument(c, tx, result, actor, If(formType <> 10 AndAlso accountMissing, accountId, 0))
            Case Else
                Throw New InvalidOperationException("WEB_POSTING_CONTEXT")
        End Select
        Return result
    End Function

    ''' <summary>
    ''' Repeats the form-type check so no other type can reach this path. For order documents,
    ''' posting is only this header update.
    ''' </summary>
    Private Shared Sub PostWebOrderDocument(c As SqlConnection, tx As SqlTransaction, result As VelratoInvoiceEntrySaveResult, mainFormType As Integer, cashBoxId As Integer)
        Select Case mainFormType
            Case 5, 13, 17, 18
            Case Else : Throw New InvalidOperationException("WEB_POSTING_CONTEXT")
        End Select
        ' Because of the DocumentWait=1 condition, a document that is no longer waiting matches no
        ' row and nothing changes, with no error.
        ExecuteNonQuery(c, tx, "UPDATE TblFatora SET DocumentWait=0,CurrFatoraAlmadfo=0,CurrFatoraAlmadfoCard=0,CurrFatoraAlbaqy=ISNULL(CurrFatoraAlsafy,0),FatoraAlmadfo=0,FatoraAlmadfoCard=0,FatoraAlbaqy=ISNULL(FatoraAlsafy,0),TreeID_Khazena=CASE WHEN ISNULL(TreeID_Khazena,0)=0 THEN @k ELSE TreeID_Khazena END WHERE FatoraID=@f AND DocumentType=@s AND DocumentWait=1", New SqlParameter("@k", cashBoxId), New SqlParameter("@f", result.FatoraID), New SqlParameter("@s", result.DocumentType))
    End Sub

    ''' <summary>
    ''' The outgoing row is inserted first and its hidden incoming partner second. The partner must
    ''' receive exactly out + 1, since the update and delete paths address it that way. Otherwise a
    ''' server error 51421 aborts the save.
    ''' </summary>
    Private Shared Function InsertWebTransferPair(c As SqlConnection, tx As SqlTransaction, draft As VelratoInvoiceEntryDraft, saveResult As VelratoInvoiceEntrySaveResult, line As VelratoInvoiceEntryLineDraft, nowValue As Date, toStoreId As Integer) As Long
        Dim fromStoreId = If(line.StoreId > 0, line.StoreId, draft.StoreId)
        Dim out = InsertRow(c, tx, "TblFatoraHaraka", WebTransferRow(draft, saveResult, line, nowValue, fromStoreId, line.Kmia, 0D, 0), "IDNumber")
        If InsertRow(c, tx, "TblFatoraHaraka", WebTransferRow(draft, saveResult, line, nowValue, toStoreId, 0D, line.Kmia, 1), "IDNumber") <> out + 1L Then ExecuteNonQuery(c, tx, "THROW 51421,'WEB_TRANSFER_PAIR_RETRY',1;")
        Return out
    End Function

    ''' <summary>
    ''' The expiry date, when present, is stored as a date without its time part.
    ''' </summary>
    Private Shared Function WebTransferRow(draft As VelratoInvoiceEntryDraft, saveResult As VelratoInvoiceEntrySaveResult, line As VelratoInvoiceEntryLineDraft, nowValue As Date, storeId As Integer, kmiaPay As Decimal, kmiaShra As Decimal, hideRow As Integer) As Dictionary(Of String, Object)
        Dim row = WebTransferRowCore(draft, saveResult, line, nowValue, storeId, kmiaPay, kmiaShra, hideRow)
        If line.ExpiryDate.HasValue Then row("SlahiaDate") = line.ExpiryDate.Value.Date
        Return row
    End Function

    ''' <summary>
    ''' Column names are matched case-insensitively. Sar is the stored local price when present,
    ''' else price times CurrSarf rounded to 3 places (2.5 × 3.75 = 9.375). CurrSar keeps 6 places
    ''' for exact prices and 3 otherwise, and a missing price counts as 0. RecNote stamps the save
    ''' time as yyMMddHHmmss.
    ''' </summary>
    Private Shared Function WebTransferRowCore(draft As VelratoInvoiceEntryDraft, saveResult As VelratoInvoiceEntrySaveResult, line As VelratoInvoiceEntryLineDraft, nowValue As Date, storeId As Integer, kmiaPay As Decimal, kmiaShra As Decimal, hideRow As Integer) As Dictionary(Of String, Object)
        Return New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
            {"FatoraID", saveResult.FatoraID}, {"DocumentType", saveResult.DocumentType}, {"TreeCostID", 0}, {"GarmetraAmalID", 0}, {"ItemID", line.ItemId}, {"ItemName", CleanNote(line.ItemName)}, {"UnitID", line.UnitID}, {"UnitKmia", line.UnitKmia}, {"FatoraKmia", line.FatoraKmia}, {"MaxUnitKmia", line.Kmia}, {"Kmia", line.Kmia}, {"KmiaShra", kmiaShra}, {"KmiaPay", kmiaPay}, {"Sar", If(line.StoredLocalPrice.HasValue, line.StoredLocalPrice.Value, Decimal.Round(line.Price.GetValueOrDefault * draft.CurrSarf, 3))}, {"CurrSar", Decimal.Round(line.Price.GetValueOrDefault, If(line.ExactPrice, 6, 3))}, {"Sum", Decimal.Round(line.LineTotal, 3)}, {"ItemAlKhasm", 0}, {"CurrID", draft.CurrID}, {"CurrSarf", draft.CurrSarf}, {"ItemCost", line.ItemCost}, {"StoreID", storeId}, {"Note", CleanNote(line.Note)}, {"RecNote", nowValue.ToString("yyMMddHHmmss", CultureInfo.InvariantCulture)}, {"IsEntajRow", 0}, {"HideRow", hideRow}, {"Aladad", 0}, {"Alertefa", 0}, {"Alard", 0}, {"Altol", 0}}
    End Function

    ''' <summary>
    ''' Returns the distinct item ids on this document whose item, or line when the column exists,
    ''' carries a non-blank CarIDNo.
    ''' </summary>
    Private Shared Function WebCarLineItems(c As SqlConnection, tx As SqlTransaction, sheetId As Integer, documentId As Integer) As HashSet(Of Long)
        ' The column is probed at run time so the query also works on schemas where
        ' TblFatoraHaraka has no CarIDNo.
        Dim scheme = ExecuteDataTable(c, tx, "SELECT CASE WHEN COL_LENGTH(N'dbo.TblFatoraHaraka',N'CarIDNo') IS NULL THEN 0 ELSE 1 END R")
        ' A value counts as blank when it is null or only spaces after trimming.
        Dim expr = "LTRIM(RTRIM(ISNULL(CONVERT(nvarchar(200),i.CarIDNo),N'')))<>N''" + If(ReadInt(scheme.Rows(0), "R") = 1, " OR LTRIM(RTRIM(ISNULL(CONVERT(nvarchar(200),h.CarIDNo),N'')))<>N''", String.Empty)
        Dim result As New HashSet(Of Long)
        Dim rows = ExecuteDataTable(c, tx, "SELECT DISTINCT h.ItemID FROM dbo.TblFatoraHaraka h JOIN dbo.TblItem i ON i.ItemID=h.ItemID WHERE h.FatoraID=@f AND h.DocumentType=@s AND (" + expr + ")", New SqlParameter("@f", documentId), New SqlParameter("@s", sheetId))
        For Each row As DataRow In rows.Rows : result.Add(Convert.ToInt64(ToDecimal(row("ItemID")))) : Next
        Return result
    End Function

    Private Shared Sub CarItemWrite(c As SqlConnection, tx As SqlTransaction, sql As String, itemId As Long, Optional owner As String = Nothing, Optional stamp As Date? = Nothing)
        Dim params As New List(Of SqlParameter) From {New SqlParameter("@i", itemId)}
        If owner IsNot Nothing Then params.Add(New SqlParameter("@n", owner))
        If stamp.HasValue Then params.Add(New SqlParameter("@d", stamp.Value))
        ExecuteNonQuery(c, tx, sql, params.ToArray())
    End Sub

End Class
