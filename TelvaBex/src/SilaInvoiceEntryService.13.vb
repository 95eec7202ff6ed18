' Saves, edits and posts stock documents entered from the web. Each document is a TblFatora header
' plus TblFatoraHaraka lines, and it stays a draft (DocumentWait=1, QaidID=0) until it is posted.
' SaveWebStockDocument reserves a number under an application lock, writes the header, lines and
' expenses, and can check client-asserted totals and then post. ReplaceWebStockDocument rewrites a
' still-waiting draft, either in place by native line ids or by deleting and reinserting its
' lines. ApproveWebInvoice posts an existing draft through PostWebDraft. The Friend entry points
' refuse to run without the caller's connection and transaction, and every statement runs inside
' that transaction.
Imports System.Text.RegularExpressions

Partial Public NotInheritable Class SilaInvoiceEntryService

    ''' <summary>
    ''' Posts an existing draft. UPDLOCK,HOLDLOCK keeps the header row locked until the caller's
    ''' transaction ends, so two concurrent approvals of the same document run one after the other
    ''' and the second one sees DocumentWait already changed.
    ''' </summary>
    Friend Shared Function ApproveWebInvoice(c As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction, sheetId As Integer, fatoraId As Integer, actor As Integer) As VelratoInvoiceEntrySaveResult
        If c Is Nothing OrElse tx Is Nothing Then Throw New InvalidOperationException("WEB_TRANSACTION_REQUIRED")
        VelratoStoreRepository.DemandWritable(c, tx)
        Dim header = ExecuteDataTable(c, tx, "SELECT DocumentNo,ISNULL(DocumentWait,0) DocumentWait,ISNULL(Del,0) Del,ISNULL(QaidID,0) QaidID,ISNULL(TreeID,0) TreeID,ISNULL(TreeID_Khazena,0) TreeID_Khazena FROM TblFatora WITH(UPDLOCK,HOLDLOCK) WHERE FatoraID=@f AND DocumentType=@s", New SqlClient.SqlParameter("@f", fatoraId), New SqlClient.SqlParameter("@s", sheetId))
        If header.Rows.Count <> 1 OrElse ReadInt(header.Rows(0), "Del") <> 0 Then Throw New InvalidOperationException("WEB_DOCUMENT_NOT_FOUND")
        If ReadInt(header.Rows(0), "DocumentWait") <> 1 Then Throw New InvalidOperationException("WEB_ALREADY_POSTED")
        ' A header without an account (TreeID <= 0) must name a cash box. For example, TreeID=0
        ' with TreeID_Khazena=7 gives cashBoxId 7, and TreeID=0 with TreeID_Khazena=0 is rejected.
        ' When TreeID=12, cashBoxId stays 0.
        Dim accountChosen = ReadInt(header.Rows(0), "TreeID") <= 0
        Dim cashBoxId = If(accountChosen, ReadInt(header.Rows(0), "TreeID_Khazena"), 0)
        If accountChosen AndAlso cashBoxId <= 0 Then Throw New InvalidOperationException("WEB_ACCOUNT_UNAVAILABLE")
        Dim result As New VelratoInvoiceEntrySaveResult With {.DocumentType = sheetId, .FatoraID = fatoraId, .DocumentNo = ReadString(header.Rows(0), "DocumentNo"), .QaidID = ReadInt(header.Rows(0), "QaidID")}
        PostWebDraft(c, tx, result, actor, cashBoxId)
        Return result
    End Function

    ''' <summary>
    ''' Any TblQaid row already tied to this document means posting has already happened or started,
    ''' so the call stops before PostWebDocument can write a second entry.
    ''' </summary>
    Private Shared Sub PostWebDraft(c As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction, result As VelratoInvoiceEntrySaveResult, actor As Integer, cashBoxId As Integer)
        If ReadInt(ExecuteDataTable(c, tx, "SELECT COUNT(*) N FROM TblQaid WHERE DocumentID=@f AND DocumentType=@s", New SqlClient.SqlParameter("@f", result.FatoraID), New SqlClient.SqlParameter("@s", result.DocumentType)).Rows(0), "N") > 0 Then Throw New InvalidOperationException("WEB_POSTING_CONTEXT")
        PostWebDocument(c, tx, result, actor, cashBoxId)
    End Sub

    ''' <summary>
    ''' Creates a new draft stock document. Numbering, the header, lines, expenses and optional
    ''' posting all happen in the caller's transaction, so a throw at any step leaves the caller to
    ''' roll the whole document back.
    ''' </summary>
    Friend Shared Function SaveWebStockDocument(c As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction, draft As VelratoInvoiceEntryDraft, actor As Integer, shift As Long, toStoreId As Integer, approveOrder As Boolean, approverCashBoxId As Integer, Optional headerExtras As IDictionary(Of String, Object) = Nothing, Optional expenses As WebInvoiceExpenses = Nothing, Optional inTransit As Boolean = False, Optional documentDate As Date? = Nothing, Optional asserted As SilaWebRequests.SilaWebAssertedTotals = Nothing) As VelratoInvoiceEntrySaveResult
        If c Is Nothing OrElse tx Is Nothing Then Throw New InvalidOperationException("WEB_TRANSACTION_REQUIRED")
        If draft Is Nothing OrElse draft.Items Is Nothing OrElse draft.Items.Count = 0 Then Throw New InvalidOperationException("WEB_LINES_REQUIRED")
        Select Case draft.MainFormType
            ' The empty Case lets only these MainFormType values through. Every other kind is
            ' refused before anything is written.
            Case 4, 5, 6, 10, 13, 15, 16, 17, 18
            Case Else
                Throw New InvalidOperationException("WEB_KIND_NOT_AVAILABLE")
        End Select
        ' Only kind 10 (transfer) takes a destination store, and that store must differ from the
        ' source store. Every other kind must pass toStoreId = 0.
        Dim isTransfer As Boolean = draft.MainFormType = 10
        If draft.StoreId <= 0 Then Throw New InvalidOperationException("WEB_STORE_NOT_ALLOWED")
        If isTransfer Then
            If toStoreId <= 0 OrElse toStoreId = draft.StoreId Then Throw New InvalidOperationException("WEB_TRANSFER_SAME_STORE")
        ElseIf toStoreId <> 0 Then
            Throw New InvalidOperationException("WEB_INVALID_ENVELOPE")
        End If
        VelratoStoreRepository.DemandWritable(c, tx)
        ' Locks the sheet row, which must match the document kind and not be deleted. Its
        ' TblNoName column names the table that issues FatoraIDs.
        Dim sheet = ExecuteDataTable(c, tx, "SELECT * FROM TblSheet WITH(UPDLOCK,HOLDLOCK) WHERE SheetID=@s AND DocumentType=@type AND ISNULL(Del,0)=0", New SqlClient.SqlParameter("@s", draft.SheetId), New SqlClient.SqlParameter("@type", draft.MainFormType))
        If sheet.Rows.Count <> 1 Then Throw New InvalidOperationException("WEB_SHEET_NOT_ALLOWED")
        Dim numberTable = ReadString(sheet.Rows(0), "TblNoName")
        ' The table name is joined into SQL text later, so it must be "Tbl" followed only by
        ' letters, digits or underscores. It must also really exist with an identity column named
        ' FatoraID.
        If Not Regex.IsMatch(numberTable, "^Tbl[A-Za-z0-9_]+$") Then Throw New InvalidOperationException("WEB_NUMBER_TABLE_INVALID")
        Dim numberingId = ExecuteDataTable(c, tx, "SELECT 1 FROM sys.identity_columns WHERE object_id=OBJECT_ID(@t) AND name='FatoraID'", New SqlClient.SqlParameter("@t", "dbo." & numberTable))
        If numberingId.Rows.Count <> 1 Then Throw New InvalidOperationException("WEB_NUMBER_TABLE_INVALID")
        ' Takes an exclusive lock per sheet, owned by the transaction and released at commit or
        ' rollback. Concurrent saves on the same sheet therefore draw numbers one at a time. After
        ' 20 seconds of waiting, sp_getapplock returns a negative code and the batch throws 51420.
        ExecuteNonQuery(c, tx, "DECLARE @r int; EXEC @r=sys.sp_getapplock @Resource=@res,@LockMode='Exclusive',@LockOwner='Transaction',@LockTimeout=20000; IF @r<0 THROW 51420,'WEB_DOCUMENT_NUMBER_BUSY',1;", New SqlClient.SqlParameter("@res", "Sila:WebDocNo:" & draft.SheetId.ToString(Globalization.CultureInfo.InvariantCulture)))
        Dim result As New VelratoInvoiceEntrySaveResult With {.DocumentType = draft.SheetId}
        ' Inserting a row into the numbering table produces the identity value that becomes this
        ' document's FatoraID.
        result.FatoraID = CInt(InsertRow(c, tx, numberTable, New Dictionary(Of String, Object) From {{"SaveUser", actor}}, "FatoraID"))
        result.DocumentNo = GetNextDocumentNo(c, tx, draft.SheetId, result.FatoraID)
        ' When no document number is produced, the FatoraID text is used instead. For example,
        ' FatoraID 5031 gives DocumentNo "5031".
        If String.IsNullOrWhiteSpace(result.DocumentNo) Then result.DocumentNo = result.FatoraID.ToString(Globalization.CultureInfo.InvariantCulture)

        ' One timestamp serves the header and every line, so their save date and time agree.
        Dim now = DateTime.Now
        Dim fields = WebStockHeaderValues(draft, toStoreId, isTransfer, inTransit)
        fields("FatoraID") = result.FatoraID
        fields("DocumentType") = draft.SheetId
        fields("DocumentNo") = result.DocumentNo
        fields("DocumentDate") = If(documentDate.HasValue, documentDate.Value.Date, now.Date)
        ' These values mark the row as an unposted draft. Approve and Replace both depend on
        ' DocumentWait=1, and UpdateWebHeaderRow only updates rows that have it.
        fields("DocumentWait") = 1
        fields("QaidID") = 0
        fields("SaveUser") = actor
        fields("SaveDate") = now.Date
        fields("SaveTime") = now.ToString("HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
        fields("FatoraBusy") = 0
        fields("ShiftID") = shift
        fields("Del") = 0
        ' Extras are merged after the fixed values, so a permitted extra column overrides them,
        ' including DocumentWait or TreeID_Khazena.
        MergeWebHeaderExtras(c, tx, fields, headerExtras)
        InsertRow(c, tx, "TblFatora", fields, "")

        InsertWebStockLines(c, tx, draft, result, now, toStoreId, isTransfer)
        SaveWebExpenses(c, tx, result, expenses)
        Call SilaWebRequests.DesktopDocumentWritten(c, tx, result)
        Dim diffCash As Integer = 0
        ' Kinds 5, 13, 17 and 18, transfers, and documents with an account never need a cash box
        ' for price differences.
        Dim noCash As Boolean = draft.MainFormType = 5 OrElse draft.MainFormType = 13 OrElse draft.MainFormType = 17 OrElse draft.MainFormType = 18
        If Not noCash AndAlso draft.MainFormType <> 10 AndAlso draft.AccountId <= 0 Then
            ' Reads the cash box back from the saved header. WebStockHeaderValues writes 0 there,
            ' so a nonzero value can only come from header extras.
            Dim chosen = ExecuteDataTable(c, tx, "SELECT ISNULL(TreeID_Khazena,0) TreeID_Khazena FROM TblFatora WHERE FatoraID=@f AND DocumentType=@s", New SqlClient.SqlParameter("@f", result.FatoraID), New SqlClient.SqlParameter("@s", result.DocumentType))
            If chosen.Rows.Count = 1 Then diffCash = ReadInt(chosen.Rows(0), "TreeID_Khazena")
            ' Falls back to the approver's cash box. If neither source gives one, the document is
            ' treated as having no cash side.
            If diffCash <= 0 Then diffCash = approverCashBoxId
            If diffCash <= 0 Then noCash = True
        End If
        If asserted IsNot Nothing Then
            CompareWebAssertedTotals(c, tx, result, actor, diffCash, asserted, True, True, noCash)
        End If
        ' Posts only when approval was asked for and the totals check recorded no difference.
        ' PostOrHoldDesktop receives the posting as a callback, using the cash box chosen above.
        If approveOrder AndAlso result.TotalsDiffer Is Nothing Then PostOrHoldDesktop(c, tx, result, Sub() PostWebDraft(c, tx, result, actor, diffCash))
        Return result
    End Function
    ''' <summary>
    ''' Builds the header values, with case-insensitive keys. For example, lines totalling 15.0004
    ''' round to 15.000. A discount of 1.5 gives net 13.500, and with CurrSarf 2 the local totals
    ''' become 30.000, 3.000 and 27.000. FatoraType is 3 in transit, 1 with an account and 0
    ''' otherwise. Paid and remaining amounts always start at zero.
    ''' </summary>
    Private Shared Function WebStockHeaderValues(draft As VelratoInvoiceEntryDraft, toStoreId As Integer, transfer As Boolean, Optional inTransit As Boolean = False) As Dictionary(Of String, Object)
        Dim total As Decimal = Decimal.Round(draft.Items.Sum(Function(l) l.LineTotal), 3)
        Dim net As Decimal = Decimal.Round(total - draft.Discount, 3)
        Dim sarf As Decimal = draft.CurrSarf
        Return New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
            {"TreeID", If(draft.AccountId > 0, draft.AccountId, 0)}, {"TreeCostID", draft.CostCenterId}, {"FromTreeCostID", 0},
            {"ToTreeCostID", 0}, {"StoreID", draft.StoreId}, {"FromStoreID", If(transfer, draft.StoreId, 0)}, {"ToStoreID", If(transfer, toStoreId, 0)},
            {"FatoraSarType", draft.FatoraSarType}, {"FatoraType", If(inTransit, 3, If(draft.AccountId > 0, 1, 0))}, {"FatoraNote", draft.Note}, {"CurrID", draft.CurrID},
            {"CurrSarf", sarf}, {"CurrFatoraTotal", total}, {"CurrFatoraAlkhasm", draft.Discount}, {"CurrFatoraAlsafy", net},
            {"FatoraTotal", Decimal.Round(total * sarf, 3)}, {"FatoraAlkhasm", Decimal.Round(draft.Discount * sarf, 3)}, {"FatoraAlsafy", Decimal.Round(net * sarf, 3)},
            {"CurrFatoraAlmadfo", Decimal.Zero}, {"CurrFatoraAlmadfoCard", Decimal.Zero}, {"CurrFatoraAlbaqy", Decimal.Zero}, {"FatoraAlmadfo", Decimal.Zero},
            {"FatoraAlmadfoCard", Decimal.Zero}, {"FatoraAlbaqy", Decimal.Zero}, {"TreeID_Card", 0}, {"TreeID_Khazena", 0}, {"ShippingComID", 0}, {"GarmetraAmalID", 0},
            {"TreeID_Mandob", 0}, {"MandobSarNisba", ""}
        }
    End Function

    ''' <summary>
    ''' A non-transfer line is inserted once and its id is added to result.LineIds. A transfer line
    ''' goes through InsertWebTransferPair, and its serials attach to the id that call returns.
    ''' </summary>
    Private Shared Sub InsertWebStockLines(c As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction, draft As VelratoInvoiceEntryDraft, result As VelratoInvoiceEntrySaveResult, now As Date, toStoreId As Integer, transfer As Boolean)
        For Each line In draft.Items
            If transfer Then
                Dim outId = InsertWebTransferPair(c, tx, draft, result, line, now, toStoreId)
                InsertWebSerials(c, tx, draft, result, line, outId)
            Else
                Dim carId = InsertWebCarLine(c, tx, draft, result, line, now)
                result.LineIds.Add(carId)
                InsertWebSerials(c, tx, draft, result, line, carId)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Rewrites a draft that is still waiting. It checks the same kind and store rules as the save
    ''' path, then replaces the header fields and lines, and approves only when asked.
    ''' </summary>
    Friend Shared Function ReplaceWebStockDocument(c As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction, sheetId As Integer, fatoraId As Integer, draft As VelratoInvoiceEntryDraft, actor As Integer, toStoreId As Integer, approve As Boolean, approverCashBoxId As Integer, Optional headerExtras As IDictionary(Of String, Object) = Nothing, Optional nativeIds As IList(Of Long) = Nothing, Optional expenses As WebInvoiceExpenses = Nothing, Optional inTransit As Boolean = False) As VelratoInvoiceEntrySaveResult
        If c Is Nothing OrElse tx Is Nothing Then Throw New InvalidOperationException("WEB_TRANSACTION_REQUIRED")
        VelratoStoreRepository.DemandWritable(c, tx)
        If draft Is Nothing OrElse draft.Items Is Nothing OrElse draft.Items.Count = 0 Then Throw New InvalidOperationException("WEB_LINES_REQUIRED")
        ' The draft must belong to the sheet being edited, so a document cannot move to another
        ' sheet this way.
        If draft.SheetId <> sheetId Then Throw New InvalidOperationException("WEB_SHEET_NOT_ALLOWED")
        Select Case draft.MainFormType
            Case 4, 5, 6, 10, 13, 15, 16, 17, 18
            Case Else : Throw New InvalidOperationException("WEB_KIND_NOT_AVAILABLE")
        End Select
        Dim isTransfer As Boolean = draft.MainFormType = 10
        If draft.StoreId <= 0 Then Throw New InvalidOperationException("WEB_STORE_NOT_ALLOWED")
        If isTransfer Then
            If toStoreId <= 0 OrElse toStoreId = draft.StoreId Then Throw New InvalidOperationException("WEB_TRANSFER_SAME_STORE")
        ElseIf toStoreId <> 0 Then
            Throw New InvalidOperationException("WEB_INVALID_ENVELOPE")
        End If
        ' Locks the header until the transaction ends. A deleted or already posted document fails
        ' with WEB_DOCUMENT_CHANGED instead of being edited.
        Dim header = ExecuteDataTable(c, tx, "SELECT DocumentNo,ISNULL(DocumentWait,0) DocumentWait,ISNULL(Del,0) Del,ISNULL(QaidID,0) QaidID,ISNULL(StoreID,0) HeaderStoreID FROM TblFatora WITH(UPDLOCK,HOLDLOCK) WHERE FatoraID=@f AND DocumentType=@s", New SqlClient.SqlParameter("@f", fatoraId), New SqlClient.SqlParameter("@s", sheetId))
        If header.Rows.Count <> 1 OrElse ReadInt(header.Rows(0), "Del") <> 0 OrElse ReadInt(header.Rows(0), "DocumentWait") <> 1 Then Throw New InvalidOperationException("WEB_DOCUMENT_CHANGED")
        Dim result As New VelratoInvoiceEntrySaveResult With {.DocumentType = sheetId, .FatoraID = fatoraId, .DocumentNo = ReadString(header.Rows(0), "DocumentNo"), .QaidID = ReadInt(header.Rows(0), "QaidID")}
        ' The header's store before the edit is passed to the in-place line update.
        Dim oldHeaderStore = ReadInt(header.Rows(0), "HeaderStoreID")

        Dim now = DateTime.Now
        Dim fields = WebStockHeaderValues(draft, toStoreId, isTransfer, inTransit)
        ' TreeID_Khazena is dropped so an edit keeps the stored cash box, unless header extras set
        ' it again.
        fields.Remove("TreeID_Khazena")
        fields("EditUser") = actor : fields("EditDate") = now.Date : fields("EditTime") = now.ToString("HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
        ' Clears any delete markers, so the edited row carries only edit information.
        fields("DeleteUser") = DBNull.Value : fields("DeleteDate") = DBNull.Value : fields("DeleteTime") = DBNull.Value
        ' With native line ids, the stored FatoraSarType is kept instead of the draft's value.
        If nativeIds IsNot Nothing Then fields.Remove("FatoraSarType")
        MergeWebHeaderExtras(c, tx, fields, headerExtras)
        UpdateWebHeaderRow(c, tx, fatoraId, sheetId, fields)

        ' Lines are read before they change so ClearRemovedWebCarLines can find the ones the edit
        ' removed.
        Dim oldCarLines = WebCarLineItems(c, tx, sheetId, fatoraId)
        ' Native ids let existing rows be updated in place. Without them, every line row of the
        ' document is deleted and the draft's lines are inserted again.
        If nativeIds IsNot Nothing Then
            If isTransfer Then
                UpsertWebTransferLines(c, tx, draft, result, nativeIds, now, toStoreId)
            Else
                UpsertWebLines(c, tx, draft, result, nativeIds, now,
                    Function(l) InsertWebCarLine(c, tx, draft, result, l, now), False, oldHeaderStore)
            End If
        Else
            ExecuteNonQuery(c, tx, "DELETE FROM TblFatoraHaraka WHERE FatoraID=@f AND DocumentType=@s", New SqlClient.SqlParameter("@f", fatoraId), New SqlClient.SqlParameter("@s", sheetId))
            InsertWebStockLines(c, tx, draft, result, now, toStoreId, isTransfer)
        End If
        ClearRemovedWebCarLines(c, tx, actor, sheetId, fatoraId, draft.MainFormType, oldCarLines)
        SaveWebExpenses(c, tx, result, expenses)

        ' Approval runs after all writes, and only its QaidID is copied into the result.
        If approve Then result.QaidID = ApproveWebStockDocument(c, tx, sheetId, fatoraId, actor, approverCashBoxId).QaidID
        Return result
    End Function

    ''' <summary>
    ''' Accepts only keys that FilterValuesForTable keeps for TblFatora. One unknown key rejects the
    ''' whole request, and a Nothing value is stored as DBNull.
    ''' </summary>
    Private Shared Sub MergeWebHeaderExtras(c As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction, fields As Dictionary(Of String, Object), extras As IDictionary(Of String, Object))
        If extras Is Nothing OrElse extras.Count = 0 Then Exit Sub
        Dim allowed = FilterValuesForTable(c, tx, "TblFatora", extras.ToDictionary(Function(p) p.Key, Function(p) p.Value, StringComparer.OrdinalIgnoreCase))
        For Each pair In extras
            If Not allowed.ContainsKey(pair.Key) Then Throw New SilaWebRejection("WEB_FIELD_NOT_AVAILABLE", "header")
            fields(pair.Key) = If(pair.Value, DBNull.Value)
        Next
    End Sub
    ''' <summary>
    ''' Builds a parameterised SET list, with each column name bracket-quoted and any "]" doubled.
    ''' The WHERE clause repeats the draft conditions, so a deleted or posted row is left unchanged.
    ''' </summary>
    Private Shared Sub UpdateWebHeaderRow(c As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction, fatoraId As Integer, sheetId As Integer, fields As Dictionary(Of String, Object))
        Dim values = FilterValuesForTable(c, tx, "TblFatora", fields)
        Dim sets As New List(Of String), pars As New List(Of SqlClient.SqlParameter), n As Integer = 0
        For Each pair In values
            Dim p = "@p" & n.ToString(Globalization.CultureInfo.InvariantCulture)
            sets.Add("[" & pair.Key.Replace("]", "]]") & "]=" & p) : pars.Add(New SqlClient.SqlParameter(p, If(pair.Value, DBNull.Value))) : n += 1
        Next
        pars.Add(New SqlClient.SqlParameter("@f", fatoraId)) : pars.Add(New SqlClient.SqlParameter("@s", sheetId))
        ExecuteNonQuery(c, tx, "UPDATE TblFatora SET " & String.Join(",", sets) & " WHERE FatoraID=@f AND DocumentType=@s AND ISNULL(Del,0)=0 AND ISNULL(DocumentWait,0)=1", pars.ToArray())
    End Sub
    ''' <summary>
    ''' Sar uses the stored local price when one is present, otherwise price times CurrSarf rounded
    ''' to 3 places. For example, 2.5 × 1.2 gives 3.000. CurrSar keeps 6 decimals for exact prices
    ''' and 3 otherwise. Dimension and barcode columns are set only when BarcodeId is nonzero.
    ''' </summary>
    Private Shared Function WebLineUpdateValues(draft As VelratoInvoiceEntryDraft, line As VelratoInvoiceEntryLineDraft, storeId As Integer, kmiaPay As Decimal, kmiaShra As Decimal) As Dictionary(Of String, Object)
        Dim result As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
            {"ItemID", line.ItemId}, {"ItemName", CleanNote(line.ItemName)}, {"UnitID", line.UnitID}, {"UnitKmia", line.UnitKmia}, {"FatoraKmia", line.FatoraKmia},
            {"MaxUnitKmia", line.Kmia}, {"Kmia", line.Kmia}, {"KmiaShra", kmiaShra}, {"KmiaPay", kmiaPay},
            {"Sar", If(line.StoredLocalPrice.HasValue, line.StoredLocalPrice.Value, Decimal.Round(If(line.Price, 0D) * draft.CurrSarf, 3))},
            {"CurrSar", Decimal.Round(If(line.Price, 0D), If(line.ExactPrice, 6, 3))}, {"Sum", Decimal.Round(line.LineTotal, 3)},
            {"CurrID", draft.CurrID}, {"CurrSarf", draft.CurrSarf}, {"ItemCost", line.ItemCost}, {"StoreID", storeId}, {"Note", CleanNote(line.Note)}
        }
        If line.ExpiryDate.HasValue Then result("SlahiaDate") = line.ExpiryDate.Value.Date
        If line.BarcodeId <> 0 Then result("Altol") = line.DimLength : result("Alard") = line.DimWidth : result("Alertefa") = line.DimHeight : result("Aladad") = line.DimCount : result("CysarexBarcodeID") = line.BarcodeId : result("CysarexBarcode") = CleanNote(line.BarcodeText)
        Return result
    End Function
    ''' <summary>
    ''' A line is protected when any dimension or MontajItemNisba column is nonzero, or any of
    ''' CarIDNo, ItemBayan or CysarexBarcode is not blank. Columns absent from the row's table are
    ''' skipped.
    ''' </summary>
    Private Shared Function ProtectedWebLine(row As DataRow) As Boolean
        For Each col In New String() {"Altol", "Alard", "Alertefa", "Aladad", "MontajItemNisba"}
            If row.Table.Columns.Contains(col) AndAlso Not IsDBNull(row(col)) AndAlso ToDecimal(row(col)) <> 0 Then Return True
        Next
        For Each col In New String() {"CarIDNo", "ItemBayan", "CysarexBarcode"}
            If row.Table.Columns.Contains(col) AndAlso Not IsDBNull(row(col)) AndAlso Convert.ToString(row(col), Globalization.CultureInfo.InvariantCulture).Trim() <> "" Then Return True
        Next
        Return False
    End Function
    ''' <summary>
    ''' For example, a price of 1.23456 without ExactPrice is compared as 1.235. With ExactPrice it
    ''' is compared as 1.23456.
    ''' </summary>
    Private Shared Function SameStoredLine(row As DataRow, line As VelratoInvoiceEntryLineDraft) As Boolean
        ' Lines match on item, unit, FatoraKmia and a price rounded as it is stored. A null price
        ' counts as 0.
        Return ReadInt(row, "ItemID") = line.ItemId AndAlso ReadInt(row, "UnitID") = line.UnitID AndAlso ToDecimal(row("FatoraKmia")) = line.FatoraKmia AndAlso ToDecimal(row("CurrSar")) = Decimal.Round(If(line.Price, 0D), If(line.ExactPrice, 6, 3))
    End Function
    Private Shared Sub UpdateWebLineRow(c As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction, idNumber As Long, values As Dictionary(Of String, Object), saveResult As VelratoInvoiceEntrySaveResult)
        Dim filtered = FilterValuesForTable(c, tx, "TblFatoraHaraka", values)
        Dim sets As New List(Of String), pars As New List(Of SqlClient.SqlParameter), n As Integer = 0
        For Each pair In filtered
            Dim p = "@p" & n.ToString(Globalization.CultureInfo.InvariantCulture)
            sets.Add("[" & pair.Key.Replace("]", "]]") & "]=" & p) : pars.Add(New SqlClient.SqlParameter(p, If(pair.Value, DBNull.Value))) : n += 1
        Next
        pars.Add(New SqlClient.SqlParameter("@id", idNumber)) : pars.Add(New SqlClient.SqlParameter("@f", saveResult.FatoraID)) : pars.Add(New SqlClient.SqlParameter("@s", saveResult.DocumentType))
        Dim affected = ExecuteDataTable(c, tx, "DECLARE @n int; UPDATE TblFatoraHaraka SET " & String.Join(",", sets) & " WHERE IDNumber=@id AND FatoraID=@f AND DocumentType=@s; SET @n=@@ROWCOUNT; SELECT @n N", pars.ToArray())
        If affected.Rows.Count <> 1 OrElse ReadInt(affected.Rows(0), "N") <> 1 Then Throw New InvalidOperationException("WEB_DOCUMENT_CHANGED")
    End Sub
    ''' <summary>
    ''' Writes the line position only when the SilaLineOrder column exists. Running the update
    ''' through sp_executesql means the statement is compiled only after that check passes.
    ''' </summary>
    Private Shared Sub WriteWebLineOrder(c As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction, idNumber As Long, position As Integer)
        ExecuteNonQuery(c, tx, "IF COL_LENGTH(N'dbo.TblFatoraHaraka',N'SilaLineOrder') IS NOT NULL EXEC sys.sp_executesql N'UPDATE dbo.TblFatoraHaraka SET SilaLineOrder=@o WHERE IDNumber=@id',N'@o int,@id bigint',@o=@o,@id=@id", New SqlClient.SqlParameter("@o", position), New SqlClient.SqlParameter("@id", idNumber))
    End Sub

End Class
