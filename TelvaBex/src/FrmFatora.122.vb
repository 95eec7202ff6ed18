' Turns whatever was typed or scanned into the item entry box into one filled invoice line. The
' entry can be a barcode, scale barcode, code, item ID, serial number, bundle of slabs or part of
' a name; a searched item ID or a preselected slab row can also be passed in. The routine first
' checks the form's state and that a product, store and account are chosen. It then builds the
' lookup SQL, keeps the first row found as ProddRow, and fills the unit, quantity and price
' editors from it. Last, it either merges the entry into a matching line already on the invoice or
' saves it as a new line, and moves focus. Every query goes through GetItemEntryDataTableAsync or
' GetItemEntryValueAsync with useAsyncHeader; in that mode a cancellable token guards each step
' and item pickers are deferred through flags instead of being opened.
Imports System.Globalization
Imports System.Threading
Imports DevExpress.XtraEditors

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' A nonzero SearchedItemID skips the entry text and loads that item with its default unit.
    ''' selectedSlab skips every lookup and ends in SaveItemCoreAsync. MardodUnitID chooses the unit
    ''' if it exists. A nonzero MardodSar replaces the computed price and turns a repeated item into
    ''' a saved line instead of a quantity increase. Most exits clear the line editors through
    ''' ClearItemDetails(False); a few return and leave them as they are.
    ''' </summary>
    Private Async Function EnterItemCoreAsync(useAsyncHeader As Boolean,
                                              Optional ByVal SearchedItemID As Long = 0,
                                              Optional ByVal MardodSar As Double = 0,
                                              Optional ByVal MardodUnitID As Long = 0,
                                              Optional selectedSlab As DataRow = Nothing) As Task
        Try
            ' Entry is refused while DonDocumentLable is shown, or when the invoice already has an
            ' ID and DocumentWait is not 1. Only new invoices and invoices in the wait state can
            ' take lines.
            If DonDocumentLable.Visible OrElse (OBJ.ToDec(FatoraID.Text) > 0 AndAlso OBJ.ToDec(DocumentWait.Text) <> 1) Then
                NotifyLockedEditAttempt()
                Return
            End If

            ' No branch below sets ReadOnly back, so the barcode editor stays read-only after this
            ' method returns.
            ItemBarcode.ReadOnly = True

            Dim cmd As List(Of SqlClient.SqlParameter)
            Dim ItemBarcodeText As String
            Dim ItemIDText As Long
            Dim UseMezanCode As Boolean
            Dim LinesDt As DataTable
            Dim CodeWhere As String
            Dim CodeItemCurrID As Boolean
            Dim hasItemEntryNameSearch As Boolean
            Dim itemEntryNameSearchText As String
            Dim entryNameSearchWords As List(Of String)
            Dim ProddRow As DataRow
            Dim default_Currsar As Boolean
            Dim Msg As String

            ' Without a document date nothing is looked up and the editors are left untouched.
            If DocumentDate.EditValue = Nothing Then Exit Function

            If SearchedItemID = 0 Then
                Dim entryText As String = ItemBarcode.Text.Trim()
                Dim commandQuantity As Decimal
                Dim commandTargetsSelection As Boolean
                ' The entry box also takes quantity commands. When TryReadInvoiceQuantityCommand
                ' recognises one, it either changes the selected grid line or reports an invalid
                ' quantity, and no item lookup happens in either case.
                If TryReadInvoiceQuantityCommand(entryText, commandQuantity, commandTargetsSelection) Then
                    If commandTargetsSelection Then
                        Await ChangeSelectedInvoiceQuantityCoreAsync(useAsyncHeader, commandQuantity)
                    Else
                        ShowInvalidInvoiceQuantity()
                    End If
                    Exit Function
                End If

                ' An empty entry clears the editors and opens the item picker. In async mode only
                ' _openItemPickerAfterEntry is raised, so the picker opens after the awaited work
                ' rather than in the middle of it. When SmartImportRejectLine returns True, the
                ' picker is skipped.
                If SearchedItemID = 0 And entryText = "" Then
                    ClearItemDetails(False)
                    If SmartImportRejectLine("تعذر تجهيز الصنف في شاشة الفاتورة.") Then
                        Exit Function
                    End If
                    If useAsyncHeader Then
                        _openItemPickerAfterEntry = True
                    Else
                        BtnSearchItem_Click(Nothing, Nothing)
                    End If
                    Exit Function
                End If
            End If

            ' Product and store checks run only outside POS. Form type 14 needs either an
            ' EntajItemID or, when the batch UI is active, at least one batch product; the product
            ' picker is opened and entry stops.
            If Sheet_Fatora_POS = 0 Then
                Dim needProductSelection As Boolean
                If FormType_Number = 14 Then
                    needProductSelection = If(Not IsManufacturingBatchUiActive,
                                              OBJ.ToDec(EntajItemID.Text) = 0,
                                              Not HasManufacturingBatchProducts)
                Else
                    needProductSelection = False
                End If
                If needProductSelection Then
                    If SmartImportRejectLine("الرجـاء إختـيار اسم المنتج أولاً") Then
                        ClearItemDetails(False)
                        Exit Function
                    End If
                    XtraMessageBox.Show("الرجـاء إختـيار اسم المنتج أولاً", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    ClearItemDetails(False)
                    BtnEntajSearchItem_Click(Nothing, Nothing)
                    Exit Function
                End If
                If OBJ.ToDec(StoreID.Text) = 0 Then
                    If SmartImportRejectLine("الرجـاء إختـيار المخـزن أولاً") Then
                        ClearItemDetails(False)
                        Exit Function
                    End If
                    XtraMessageBox.Show("الرجـاء إختـيار المخـزن أولاً", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    ClearItemDetails(False)
                    ' After the store picker the method goes on only if a store was actually
                    ' chosen; cancelling the picker leaves StoreID at 0 and ends entry.
                    StoreName_ButtonClick(Nothing, Nothing)
                    If OBJ.ToDec(StoreID.Text) = 0 Then
                        Exit Function
                    End If
                End If
            End If

            ' An account is demanded only for form types outside the listed ones, when SystemType
            ' is not 5 and no TreeID is set yet.
            If FormType_Number <> 5 And FormType_Number <> 17 And FormType_Number <> 6 And FormType_Number <> 10 And
                FormType_Number <> 13 And FormType_Number <> 18 And FormType_Number <> 14 And OBJ.ToDec(ProgDr("SystemType")) <> 5 And OBJ.ToDec(TreeID.Text) = 0 Then

                ' The empty branch lets a user with AllowFatoraNaqdy and a KhazenaID go on without
                ' an account, as long as Sheet_FatoraNaqdyAjel is not 2.
                If Sheet_FatoraNaqdyAjel <> 2 AndAlso Not IsNothing(UserDr) AndAlso OBJ.ToDec(UserDr("AllowFatoraNaqdy")) <> 0 AndAlso UserDr("KhazenaID") <> 0 Then


                Else
                    ' In every other case the account picker opens. Entry stops only when invoice
                    ' approval is required and the picker still leaves TreeID at 0; otherwise it
                    ' goes on without an account.
                    TreeName_ButtonClick(Nothing, Nothing)
                    Dim invoiceApproveRequired As Boolean = InvoiceApproveAllowed()

                    If Not IsNothing(UserDr) AndAlso invoiceApproveRequired = True Then
                        If OBJ.ToDec(TreeID.Text) = 0 Then
                            ShowAccountRequiredReason()
                            Exit Function
                        End If
                    End If

                End If

            End If


            ' Keeps the trimmed entry as the lookup text. A scale barcode later replaces it with
            ' its five-character item code, while ItemBarcode.Text keeps the full scan for the
            ' serial and name searches.
            ItemBarcodeText = ItemBarcode.Text.Trim()
            LinesDt = New DataTable()
            ProddRow = Nothing

            ' The token can be cancelled only in async mode, so entryToken.CanBeCanceled is used
            ' below to tell the async path from the synchronous one. GuardOperation after an await
            ' stops the entry once the company link has moved on.
            Dim entryToken As CancellationToken = If(useAsyncHeader, SilaCompanyLinkState.TokenFor(OBJ.SQLconn), CancellationToken.None)

            ' This runs only in async mode when the shown quantity is not 1.000 and an item is
            ' already loaded. It refreshes the max-unit cache for the previous item before the
            ' quantity is reset to 1.000 just below.
            If entryToken.CanBeCanceled AndAlso OBJ.ToDec(Sheet_ShowMaxUnityKmia) = 1 _
                AndAlso FatoraKmia.Text <> "1.000" AndAlso OBJ.ToDec(ItemID.Text) > 0 Then
                Await LoadMaxUnitCacheAsync(True, OBJ.ToDec(ItemID.Text))
                SilaCompanyLinkState.GuardOperation(entryToken)
            End If

            ' ===================== وحدة أو صنف المجموعة =====================
            FatoraKmia.Text = "1.000"
            ' CodeWhere gathers extra filters and is appended to most lookup queries. Each
            ' fragment must start with " AND " because it follows an existing WHERE.
            CodeWhere = ""


            ' When item groups per sheet are on, only items that ViewItemEffectiveSheetScope links
            ' to this sheet can be found.
            If Sheet_AllowFatoraItemGroupSheet <> 0 Then
                CodeWhere = " AND EXISTS(SELECT 1 FROM dbo.ViewItemEffectiveSheetScope sheet_scope WHERE sheet_scope.SheetID=" & DocumentType_Sheet & " AND sheet_scope.ItemID=a.ItemID) "
            End If


            Dim CodeColumn As String
            CodeColumn = ""

            ' ===================== سحب قيمة الإفتراضي =====================

            Dim codeColumn_StoreID As Object
            Dim codeColumn_FatoraID As Object

            ' These values are concatenated straight into the subqueries below. A form with no
            ' store or no invoice yet gives 0, and then the stock and existing-line subqueries
            ' return nothing.
            codeColumn_StoreID = OBJ.ToDec(StoreID.Text)
            codeColumn_FatoraID = OBJ.ToDec(FatoraID.Text)

            ' The a.* prices and c.UnitSar are multiplied by d.CurrSarf, and the Curr* columns
            ' keep the raw stored values; the price step later picks between them. The SilaEntry*
            ' columns bring store stock, the default unit and the largest non-default unit back in
            ' the same row. CodeColumn always ends with a comma, so every query must put further
            ' columns after it.
            CodeColumn &= " (c.UnitSar * d.CurrSarf) AS UnitSar ,(a.ItemSar * d.CurrSarf) AS ItemSar ,(a.ItemSarJ * d.CurrSarf) AS ItemSarJ ,(a.ItemSarJJ * d.CurrSarf) AS ItemSarJJ, (c.UnitSar) AS CurrUnitSar " &
                ",(a.ItemSar) AS CurrItemSar ,(a.ItemSarJ) AS CurrItemSarJ ,(a.ItemSarJJ) AS CurrItemSarJJ,a.ItemID AS SilaEntryItemID," & codeColumn_StoreID & " AS SilaEntryStoreID," &
                "a.ItemType AS SilaEntryItemType," &
                "a.ItemMelsavelLow AS SilaEntryItemMelsavelLow," &
                "a.ItemCost AS SilaEntryItemCost," &
                "(SELECT TOP(1) si.StoreMelsavel FROM TblStoreItem si WHERE si.ItemID=a.ItemID AND si.StoreID=" & codeColumn_StoreID & ") AS SilaEntryStoreMelsavel," &
                "(SELECT COUNT(*) FROM TblUnity du WHERE du.ItemID=a.ItemID AND du.UnitDefult=1) AS SilaEntryDefaultUnitCount," &
                "(SELECT TOP(1) du.UnitID FROM TblUnity du WHERE du.ItemID=a.ItemID AND du.UnitDefult=1) AS SilaEntryDefaultUnitID," &
                "(SELECT TOP(1) du.UnitKmia FROM TblUnity du WHERE du.ItemID=a.ItemID AND du.UnitDefult=1) AS SilaEntryDefaultUnitKmia," &
                "(SELECT TOP(1) du.UnitName FROM TblUnity du WHERE du.ItemID=a.ItemID AND du.UnitDefult=1) AS SilaEntryDefaultUnitName," &
                "(SELECT COUNT(*) FROM TblUnity mu WHERE mu.ItemID=a.ItemID) AS SilaEntryUnitCount," &
                "(SELECT TOP(1) mu.UnitID FROM TblUnity mu WHERE mu.ItemID=a.ItemID AND mu.UnitDefult=0 ORDER BY mu.UnitKmia DESC) AS SilaEntryMaxUnitID," &
                "(SELECT TOP(1) mu.UnitKmia FROM TblUnity mu WHERE mu.ItemID=a.ItemID AND mu.UnitDefult=0 ORDER BY mu.UnitKmia DESC) AS SilaEntryMaxUnitKmia," &
                "(SELECT TOP(1) mu.UnitName FROM TblUnity mu WHERE mu.ItemID=a.ItemID AND mu.UnitDefult=0 ORDER BY mu.UnitKmia DESC) AS SilaEntryMaxUnitName,"

            Dim tableName As String


            ' Only these form types limit the existing-line match to lines whose StoreID is 0 or
            ' the current store; other types match a line in any store.
            If FormType_Number = 1 OrElse FormType_Number = 2 OrElse FormType_Number = 3 OrElse
                   FormType_Number = 4 OrElse FormType_Number = 6 OrElse FormType_Number = 15 OrElse FormType_Number = 16 Then
                tableName = "fh"
            Else
                tableName = ""
            End If

            ' Finds the IDNumber of a line already on this invoice with the same item and unit. It
            ' has no expiry date filter, and the value is used later only when no valid expiry
            ' date is entered.
            CodeColumn &= "(SELECT TOP(1) fh.IDNumber FROM TblFatora f JOIN TblFatoraHaraka fh ON (f.FatoraID=fh.FatoraID AND f.DocumentType=" & DocumentType_Sheet & ") " &
                   "WHERE f.Del<>1 AND f.FatoraID=" & codeColumn_FatoraID & " AND fh.DocumentType=" & OBJ.ToDec(DocumentType_Sheet) &
                   " AND fh.ItemID=a.ItemID AND fh.UnitID=c.UnitID" & MarbleMergeExclusion("fh") & If(tableName = "fh", " AND ISNULL(fh.StoreID,0) IN (0," & codeColumn_StoreID & ")", "") & ") AS SilaEntryExistingLineIDNoExpiry,"

            ' ===================  ملئ المصفوفة بسعر الصنف ===================
            Dim MaxColumn As String = "*"
            ' With Sheet_ShowCysarex = 0 only the listed columns come back. Every optional column
            ' added below must match the guard under which ProddRow reads it:
            ' ItemStopPay/ItemWarning for restaurants, CarIDNo when SystemEdit_Car = 1 outside
            ' POS, and ItemHasSlahia when IsSlahiaForm is set. With "*", the barcode columns read
            ' by the slab code are present.
            If Sheet_ShowCysarex = 0 Then

                ' The short column list holds only the columns the rest of this method reads from
                ' ProddRow. Any new read of ProddRow must be added here under the same condition,
                ' or it will fail when Sheet_ShowCysarex is 0.
                MaxColumn = "a.ItemID,a.ItemName,a.ItemType,a.ItemStopHaraka,a.ItemCost,a.ItemCurrID,a.ItemOnPay,c.UnitID,c.UnitName,c.UnitKmia,ISNULL(d.CurrName,N'') AS CurrName"
                If Sheet_Fatora_Resturant = 1 Then
                    MaxColumn &= ",a.ItemStopPay,a.ItemWarning"
                End If

                If Sheet_Fatora_POS <> 1 Then
                    If OBJ.ToDec(ProgDr("SystemEdit_Car")) = 1 Then
                        MaxColumn &= ",a.CarIDNo"
                    End If
                End If

                If CBool(IsSlahiaForm) Then
                    MaxColumn &= ",a.ItemHasSlahia"
                End If


            End If

            ' UseMezanCode is set only when a scale barcode is split. It blocks the name search,
            ' and it stops a repeat scan from merging into an existing line, so each weighed scan
            ' stays a line of its own.
            UseMezanCode = False
            Dim ItemEntryCodeReady As Boolean

            ' In async mode the standard filter and the code-column check run on the thread pool
            ' with a copy of the connection string, so no control is touched off the UI thread.
            ' After the await the token and the invoice's company are checked again before the
            ' filter is used.
            If entryToken.CanBeCanceled Then

                Dim filterConnectionString As String = OBJ.SQLconn.ConnectionString
                ' The code-column check is done only for a plain typed lookup. A searched ID or a
                ' slab never reaches BuildItemEntryLookupSql, so for those the result stays False.
                Dim filterPrimaryLookup As Boolean = SearchedItemID = 0 AndAlso selectedSlab Is Nothing

                Dim entryFilter As Tuple(Of String, Boolean) = Await Task.Run(
                    Function()
                        entryToken.ThrowIfCancellationRequested()
                        Return Tuple.Create(SilaItemMasterQueryHelper.StandardItemFilter(filterConnectionString, "a"),
                                            filterPrimaryLookup AndAlso ItemEntryCodeColumnExists(filterConnectionString))
                    End Function)
                SilaCompanyLinkState.GuardOperation(entryToken)
                EnsureInvoiceEntryCompanyCurrent()
                CodeWhere &= entryFilter.Item1
                ItemEntryCodeReady = entryFilter.Item2

            Else
                ' The synchronous path builds the same filter on the UI thread and checks the code
                ' column later, only when it is needed.
                CodeWhere &= SilaItemMasterQueryHelper.StandardItemFilter(OBJ.SQLconn.ConnectionString, "a")
            End If
            ' On a hotel book the booked room is a line of the invoice (approval adds it by its number), so rooms stay in
            ' the lookup there.
            If Sheet_Fatora_Hotel = 1 AndAlso GlobalVariables.FormAccess("إدارة الغرف", False) Then CodeWhere = CodeWhere.Replace(" AND ISNULL(a.[IsRoom],0)=0", "")

            ' LinesDtShowAlbaad is raised only after the bundle (Alhozma) query. With more than
            ' one row it leads to the slab dialog below, and the code-lookup fallback lowers it
            ' again.
            Dim LinesDtShowAlbaad = False
            ' The name search is possible only for typed text, never for a searched ID or a passed
            ' slab row.
            hasItemEntryNameSearch = SearchedItemID = 0 AndAlso selectedSlab Is Nothing

            Dim itemEntryTextIsId As Boolean
            Dim ItemEntryHasCode As Boolean

            ' A passed slab row is copied into a one-row table with the same columns, so the code
            ' below reads it exactly like a lookup result.
            If Not selectedSlab Is Nothing Then
                LinesDt = selectedSlab.Table.Clone()
                LinesDt.ImportRow(selectedSlab)

            ElseIf SearchedItemID = 0 Then
                ' Checked again because the earlier empty-text check is skipped when an item ID
                ' was passed and then dropped.
                If ItemBarcode.Text.Trim() = "" Then
                    ClearItemDetails(False)
                    Exit Function
                End If

                If OBJ.ToDec(ProgDr("MezanCode")) <> 0 Then
                    If IsNumeric(ItemBarcode.Text.Trim()) Then
                        If ItemBarcode.Text.Trim().Length >= 12 Then
                            ' A scale barcode is split by position: characters 2–6 become the item
                            ' code, and characters 7–11 divided by 1000 become FatoraKmia. The
                            ' prefix is compared as a number with MezanCode. For example, with
                            ' MezanCode 21, "211234501250" gives code "12345" and FatoraKmia
                            ' 1.250. Text shorter than 12 characters is not split and is looked
                            ' up as typed.
                            If ItemBarcode.Text.Trim().Substring(0, 2) = OBJ.ToDec(ProgDr("MezanCode")) Then
                                ItemBarcodeText = ItemBarcode.Text.Trim().Substring(2, 5)
                                ' The weight digits go through OBJ.ToDec twice: once to a number
                                ' divided by 1000, then into "0.000" text for FatoraKmia.
                                FatoraKmia.Text = OBJ.ToDec(OBJ.ToDec(ItemBarcode.Text.Trim().Substring(7, 5)) / 1000, "0.000")
                                UseMezanCode = True
                            End If
                        End If
                    End If
                End If

                If ItemBarcodeText.Trim() = "" Then
                    ClearItemDetails(False)
                    Exit Function
                End If

                ' @sila_text is always sent as NVarChar(4000). @sila_id is added only when
                ' ItemEntryTextAsItemId accepts the text as an ID, and BuildItemEntryLookupSql is
                ' told the same through itemEntryTextIsId, so the SQL mentions @sila_id only when
                ' it exists.
                cmd = New List(Of SqlClient.SqlParameter) From {
                    New SqlClient.SqlParameter("@sila_text", SqlDbType.NVarChar, 4000) With {.Value = ItemBarcodeText}}
                itemEntryTextIsId = ItemEntryTextAsItemId(ItemBarcodeText, ItemIDText)

                If itemEntryTextIsId Then
                    cmd.Add(New SqlClient.SqlParameter("@sila_id", SqlDbType.BigInt) With {.Value = ItemIDText})
                End If

                ' The async path reuses the value computed on the thread pool; the synchronous
                ' path checks the code column now.
                ItemEntryHasCode = If(entryToken.CanBeCanceled, ItemEntryCodeReady, ItemEntryCodeColumnExists(OBJ.SQLconn.ConnectionString))

                ' On a barcode sheet with Sheet_ShowCysarex on, the text is first matched against
                ' the bundle code b.Alhozma. This can return every slab of the bundle, one row per
                ' barcode with its own unit.
                If Sheet_ChFatoraBarcode = 1 Then
                    If Sheet_ShowCysarex = 1 Then
                        LinesDt = Await GetItemEntryDataTableAsync(useAsyncHeader,
                                                                   "SELECT " & CodeColumn & " b.ItemBarcode, c.UnitID, * FROM TblItem a JOIN TblBarcode b On a.ItemID=b.ItemID JOIN TblUnity c On ( a.ItemID=c.ItemID And c.UnitID=b.BarcodeUnitID ) LEFT JOIN TblCurrency d ON a.ItemCurrID = d.CurrID WHERE b.Alhozma=@sila_text" & CodeWhere,
                                                                   cmd)

                        LinesDtShowAlbaad = True
                    End If

                    ' This fallback runs when Sheet_ShowCysarex is off, or when the bundle query
                    ' returned nothing. Without Sheet_ShowCysarex, BuildItemEntryLookupSql handles
                    ' the barcode lookup with the short column list.
                    If Sheet_ShowCysarex = 0 OrElse IsNothing(LinesDt) OrElse LinesDt.Rows.Count = 0 Then

                        If Sheet_ShowCysarex = 0 Then
                            LinesDt = Await GetItemEntryDataTableAsync(useAsyncHeader, BuildItemEntryLookupSql(CodeColumn, MaxColumn, CodeWhere, False, True, ItemEntryHasCode, itemEntryTextIsId), cmd)
                        Else
                            ' With Sheet_ShowCysarex on, an exact b.ItemBarcode match is tried
                            ' next. LinesDtShowAlbaad stays as the bundle query left it.
                            LinesDt = Await GetItemEntryDataTableAsync(useAsyncHeader, "SELECT " & CodeColumn & MaxColumn & " FROM TblItem a JOIN TblBarcode b On a.ItemID=b.ItemID JOIN TblUnity c On ( a.ItemID=c.ItemID And c.UnitID=b.BarcodeUnitID ) LEFT JOIN TblCurrency d ON a.ItemCurrID = d.CurrID WHERE b.ItemBarcode=@sila_text" & CodeWhere, cmd)

                            If Not IsNothing(LinesDt) AndAlso LinesDt.Rows.Count = 0 Then
                                ' If the barcode is still unknown, the item code lookup runs with
                                ' literal zero columns BarcodeSale, Altol, Alard and Alertefa. The
                                ' slab code below reads those columns from every row, so they must
                                ' exist even when no barcode row was joined.
                                Dim codeLinesDt As DataTable = Await GetItemEntryDataTableAsync(useAsyncHeader, BuildItemEntryLookupSql(CodeColumn, "*, BarcodeSale=0, Altol=0, Alard=0, Alertefa=0", CodeWhere, False, False, ItemEntryHasCode, itemEntryTextIsId), cmd)
                                If Not IsNothing(codeLinesDt) AndAlso codeLinesDt.Rows.Count > 0 Then
                                    LinesDt = codeLinesDt
                                    LinesDtShowAlbaad = False
                                End If
                            End If
                        End If

                    End If

                Else
                    ' Without barcode sheets one combined lookup runs. The zero columns are added
                    ' whenever Sheet_ShowCysarex is on, for the same reason as the fallback above.
                    Dim lookupColumns As String = If(Sheet_ShowCysarex = 0, MaxColumn, "*, BarcodeSale=0, Altol=0, Alard=0, Alertefa=0")
                    LinesDt = Await GetItemEntryDataTableAsync(useAsyncHeader, BuildItemEntryLookupSql(CodeColumn, lookupColumns, CodeWhere, True, True, ItemEntryHasCode, itemEntryTextIsId), cmd)
                End If

            Else
                ' A searched ID is matched on the item's default unit (UnitDefult=1) and needs no
                ' parameters, because the ID comes in as a Long.
                LinesDt = Await GetItemEntryDataTableAsync(useAsyncHeader, "SELECT " & CodeColumn & MaxColumn & " FROM TblItem a JOIN TblUnity c On ( a.ItemID=c.ItemID And UnitDefult=1 ) LEFT JOIN TblCurrency d ON a.ItemCurrID = d.CurrID WHERE a.ItemID=N'" & CStr(SearchedItemID) & "'" & CodeWhere, Nothing)
            End If

            If Sheet_Fatora_POS <> 1 Then

                ' A bundle scan that matched several slabs asks whether to take the whole bundle.
                ' Yes copies every row and needs FrmSlabSelection.ConfirmSold. No opens the
                ' selection dialog and fills in the sub-packs of the chosen slabs, where a Nothing
                ' result means cancel. Either way the slabs are inserted together and nothing
                ' below runs.
                If Sheet_ShowCysarex = 1 AndAlso LinesDtShowAlbaad AndAlso Not IsNothing(LinesDt) AndAlso LinesDt.Rows.Count > 1 Then
                    Dim selectedSlabs As DataTable = Nothing
                    If XtraMessageBox.Show(Me, "هـل تريد إدراج كامل الحزمــة ؟", "ألواح الحزمة", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                        selectedSlabs = LinesDt.Copy()
                        If Not FrmSlabSelection.ConfirmSold(Me, selectedSlabs) Then
                            Exit Function
                        End If
                    Else
                        Using slabForm As New FrmSlabSelection(LinesDt)
                            slabForm.Icon = Me.Icon
                            If slabForm.ShowDialog(Me) <> DialogResult.OK Then
                                Exit Function
                            End If
                            selectedSlabs = slabForm.SelectedSlabs
                        End Using
                        selectedSlabs = CompleteSlabSubPacks(LinesDt, SlabIdsOf(selectedSlabs))
                        If selectedSlabs Is Nothing Then
                            Exit Function
                        End If
                    End If

                    Await InsertSelectedSlabsAsync(selectedSlabs, useAsyncHeader)
                    ClearItemDetails(False)
                    Exit Function
                End If

                ' A single scanned slab that belongs to an unsold sub-pack is checked for sibling
                ' slabs. The siblings are read by item and SubPackCode, unsold only, in BarcodeID
                ' order.
                If Sheet_ShowCysarex = 1 AndAlso selectedSlab Is Nothing AndAlso SearchedItemID = 0 AndAlso Not IsNothing(LinesDt) AndAlso LinesDt.Rows.Count = 1 AndAlso LinesDt.Columns.Contains("SubPackCode") AndAlso LinesDt.Columns.Contains("BarcodeID") AndAlso Not IsDBNull(LinesDt.Rows(0)("SubPackCode")) AndAlso CStr(LinesDt.Rows(0)("SubPackCode")).Trim() <> "" AndAlso OBJ.ToDec(LinesDt.Rows(0)("BarcodeSale")) = 0 Then
                    Dim scannedBarcodeID As Long = OBJ.ToDec(LinesDt.Rows(0)("BarcodeID"))
                    Dim subPackParameters As New List(Of SqlClient.SqlParameter) From {
                        New SqlClient.SqlParameter("@sila_subpack", SqlDbType.NVarChar, 4000) With {.Value = CStr(LinesDt.Rows(0)("SubPackCode")).Trim()}}
                    Dim scannedLineDt As DataTable = Await GetItemEntryDataTableAsync(useAsyncHeader,
                        "SELECT " & CodeColumn & " b.ItemBarcode, c.UnitID, * FROM TblItem a JOIN TblBarcode b On a.ItemID=b.ItemID JOIN TblUnity c On ( a.ItemID=c.ItemID And c.UnitID=b.BarcodeUnitID ) LEFT JOIN TblCurrency d ON a.ItemCurrID = d.CurrID WHERE b.ItemID=" & CLng(OBJ.ToDec(LinesDt.Rows(0)("ItemID"))).ToString(CultureInfo.InvariantCulture) &
                        " AND b.SubPackCode=@sila_subpack AND ISNULL(b.BarcodeSale,0)=0" & CodeWhere & " ORDER BY b.BarcodeID",
                        subPackParameters)
                    ' Completion is attempted only if the sub-pack has other slabs besides the
                    ' scanned one. If CompleteSlabSubPacks returns more than one row, they are
                    ' inserted together. A single row falls through and is entered as the one
                    ' scanned slab.
                    If Not IsNothing(scannedLineDt) AndAlso scannedLineDt.Rows.Count > 1 AndAlso scannedLineDt.Columns.Contains("BarcodeID") AndAlso scannedLineDt.AsEnumerable().Any(Function(row) OBJ.ToDec(row("BarcodeID")) <> scannedBarcodeID) Then

                        Dim completedScannedLine As DataTable = CompleteSlabSubPacks(scannedLineDt, New HashSet(Of Long) From {scannedBarcodeID})
                        If completedScannedLine Is Nothing Then
                            ClearItemDetails(False)
                            Exit Function
                        End If

                        If completedScannedLine.Rows.Count > 1 Then
                            Await InsertSelectedSlabsAsync(completedScannedLine, useAsyncHeader)

                            ClearItemDetails(False)
                            Exit Function
                        End If
                    End If
                End If

            End If

            If Sheet_Fatora_POS <> 1 Then

                Dim IsSerialNumberValid = False

                ' An empty result on these form types, with serial-number access, is tried as a
                ' serial number using the full untrimmed scan from ItemBarcode.Text.
                If Not IsNothing(LinesDt) AndAlso LinesDt.Rows.Count = 0 Then
                    IsSerialNumberValid = GlobalVariables.FormAccess("الأرقام التسلسلية", False) AndAlso (FormType_Number = 1 Or FormType_Number = 2 Or FormType_Number = 3 Or FormType_Number = 4 Or FormType_Number = 6 Or FormType_Number = 10 Or FormType_Number = 15 Or FormType_Number = 16)
                End If

                If IsNothing(LinesDt) OrElse IsSerialNumberValid Then

                    Dim serialDt As DataTable = Await GetItemEntryDataTableAsync(useAsyncHeader,
                        "SELECT TOP(1) a.SerialItemID, b.ItemName FROM TblSerialNumber a JOIN TblItem b ON a.SerialItemID=b.ItemID WHERE SerialNumber=@sila_serial",
                        New List(Of SqlClient.SqlParameter) From {New SqlClient.SqlParameter("@sila_serial", SqlDbType.NVarChar, 4000) With {.Value = ItemBarcode.Text.Trim()}})

                    If Not IsNothing(serialDt) AndAlso serialDt.Rows.Count > 0 Then
                        ' The serial's item is reloaded with SELECT * and no CodeColumn or
                        ' CodeWhere. That row has no SilaEntry* columns, which is why later code
                        ' checks Columns.Contains before reading SilaEntryExistingLineIDNoExpiry.
                        ' Setting SearchedItemID also turns off the slab checks further down.
                        SearchedItemID = OBJ.ToDec(serialDt.Rows(0)("SerialItemID"))

                        LinesDt = Await GetItemEntryDataTableAsync(useAsyncHeader,
                            "SELECT * FROM TblItem a JOIN TblUnity c On ( a.ItemID=c.ItemID And UnitDefult=1 ) WHERE a.ItemID=N'" & CStr(SearchedItemID) & "'", Nothing)

                    End If
                End If

            End If

            ' The name search is the last fallback. It runs only after every code lookup found
            ' nothing, for typed text of two or more characters, and never for scale barcodes or
            ' during smart import.
            If hasItemEntryNameSearch AndAlso Not UseMezanCode AndAlso Not SmartImportActive AndAlso
               Not IsNothing(LinesDt) AndAlso LinesDt.Rows.Count = 0 AndAlso ItemBarcode.Text.Trim().Length >= 2 Then
                itemEntryNameSearchText = ItemBarcode.Text.Trim()
                ' With no usable words the simple name search SQL is used. Otherwise the wide
                ' search gets one parameter set per word and the searchable columns, which are
                ' fetched only in that case.
                entryNameSearchWords = ItemEntryNameSearchWords(itemEntryNameSearchText, Sheet_Fatora_POS = 1)
                Dim itemEntrySearchColumns As HashSet(Of String) = If(
                    entryNameSearchWords.Count > 0,
                    Await ItemEntrySearchColumnsAsync(useAsyncHeader),
                    Nothing)
                Dim itemEntryNameDt As DataTable = Await GetItemEntryDataTableAsync(useAsyncHeader,
                    If(entryNameSearchWords.Count <= 0,
                       BuildItemEntryNameSearchSql(CodeWhere),
                       BuildItemEntryWideNameSearchSql(CodeWhere, entryNameSearchWords.Count, itemEntrySearchColumns)),
                    ItemEntryNameSearchParameters(itemEntryNameSearchText, entryNameSearchWords))
                ' Exactly one match is reloaded with its default unit and the full column set, as
                ' if its ID had been searched. Several matches open the picker already filled with
                ' the typed text. No match falls through to the not-found handling.
                If Not IsNothing(itemEntryNameDt) AndAlso itemEntryNameDt.Rows.Count = 1 Then
                    SearchedItemID = OBJ.ToDec(itemEntryNameDt.Rows(0)("ItemID"))
                    LinesDt = Await GetItemEntryDataTableAsync(useAsyncHeader,
                        "SELECT " & CodeColumn & MaxColumn &
                        " FROM TblItem a JOIN TblUnity c On ( a.ItemID=c.ItemID And UnitDefult=1 )" &
                        " LEFT JOIN TblCurrency d ON a.ItemCurrID = d.CurrID" &
                        " WHERE a.ItemID=N'" & CStr(SearchedItemID) & "'" & CodeWhere, Nothing)

                ElseIf Not IsNothing(itemEntryNameDt) AndAlso itemEntryNameDt.Rows.Count > 1 Then
                    ClearItemDetails(False)
                    If useAsyncHeader Then
                        _openItemPickerAfterEntryText = itemEntryNameSearchText
                        _openItemPickerAfterEntry = True
                    Else
                        ' PendingSearchText is cleared in Finally, so a later picker opened any
                        ' other way does not start with this stale text.
                        TempFrmSearchItem.PendingSearchText = itemEntryNameSearchText
                        Try
                            BtnSearchItem_Click(Nothing, Nothing)
                        Finally
                            TempFrmSearchItem.PendingSearchText = Nothing
                        End Try
                    End If
                    Exit Function
                End If
            End If

            ' Nothing was found by any route. Smart import rejects the line quietly; otherwise a
            ' message is shown, except on the sheets handled next.
            If IsNothing(LinesDt) OrElse LinesDt.Rows.Count = 0 Then

                If SmartImportRejectLine("الصنف غير متاح في هذا الدفتر.") Then
                    ClearItemDetails(False)
                    Exit Function
                End If

                ' On barcode sheets of form types 2 and 16 the user may create the missing item.
                ' This also requires the BarItem permission when a user row is loaded.
                If (Sheet_ChFatoraBarcode = 1 And (FormType_Number = 2 Or FormType_Number = 16)) Then
                    If ShowEntryRejectDialog("هذا الصنف غير موجود, هل تريد فتح بطاقة صنـف لــه ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1) = DialogResult.No Then
                        ClearItemDetails(False)
                        Exit Function
                    End If

                    If Not IsNothing(UserDr) AndAlso UserDr("BarItem") = 0 Then

                        ShowEntryRejectDialog("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                        ClearItemDetails(False)
                        Exit Function

                    End If

                    Dim frmNewItem As New FrmItem()

                    frmNewItem.TempItemName = ItemName.Text.Trim()

                    If Sheet_ChFatoraBarcode = 1 Then
                        ' The unknown barcode is handed to the new item form through the Tag of
                        ' its barcode box, and the typed name through TempItemName.
                        frmNewItem.TxtItemBarcode.Tag = ItemBarcode.Text
                    End If

                    frmNewItem.MinimizeBox = False

                    frmNewItem.ShowDialog(Me)
                    frmNewItem.Dispose()

                    ' Entry then runs again from the start. ItemBarcode.Text still holds the
                    ' scanned barcode, so the new item is found if it was saved with that barcode.
                    Await EnterItemCoreAsync(useAsyncHeader, 0, 0, 0, Nothing)

                    Me.Focus()
                    FatoraKmia.Select()
                    FatoraKmia.SelectAll()

                    ' After the nested entry, focus moves to the quantity editor with its text
                    ' selected, and one Backspace is sent to it.
                    SendKeys.Send("{BACKSPACE}")
                    Exit Function

                Else
                    ShowEntryRejectDialog("هذا الصنف غير موجود, الرجاء التأكد من رقم الباركود", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                End If

                ClearItemDetails(False)
                Exit Function

            End If

            ' Only the first row is used from here on. Barcode lookups that match several units or
            ' items silently take the row the database returned first.
            ProddRow = LinesDt.Rows(0)
            default_Currsar = False

            ' ====================== التاكد من إيقاف الصنف =================
            If OBJ.ToDec(ProddRow("ItemStopHaraka")) = 1 Then
                ' A stopped item is refused in every mode; smart import rejects it without a
                ' dialog.
                If SmartImportRejectLine("تم إيقاف حركة هذا الصنف.") Then
                    ClearItemDetails(False)
                    Exit Function
                End If
                ShowEntryRejectDialog(" تم إيقاف حركة هذا الصنف, الرجاء التأكد من مسـؤول النظـام", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                ClearItemDetails(False)
                Exit Function
            End If

            If Sheet_Fatora_Resturant = 1 Then
                ' These three columns are in the short column list only for restaurant sheets,
                ' which is why they are read only here.
                If OBJ.ToDec(ProddRow("ItemStopPay")) = 1 Then
                    ShowEntryRejectDialog("هذا الصنف غير متــــاح للبيع حاليـاً, الرجاء التأكد من مسـؤول النظـام", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                    ClearItemDetails(False)
                    Exit Function
                End If
                If Not ProddRow("ItemWarning").ToString().Trim() = "" Then
                    Msg = " [ " & ProddRow("ItemWarning").ToString().Trim() & " ] " & vbCrLf & vbCrLf & " هـل تريد الإستـمــرار؟ "
                    ' Answering No to the warning returns without clearing, so the entry stays in
                    ' the box for the user to change.
                    If ShowEntryRejectDialog(Msg, "رسـالة تنبـيـــــــــه الزبون", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1) = DialogResult.No Then Exit Function
                End If

                ' Items of type 4 are dropped silently on restaurant sheets.
                If OBJ.ToDec(ProddRow("ItemType")) = 4 Then
                    ClearItemDetails(False)
                    Exit Function

                End If
            End If

            ' Type 1 items always allow price editing. Other items lock the price only for a
            ' loaded user whose ChangeSarPay is 0; otherwise the price keeps whatever ReadOnly
            ' state it had.
            If OBJ.ToDec(ProddRow("ItemType")) = 1 Then
                CurrSar.ReadOnly = False
            Else
                If Not IsNothing(UserDr) AndAlso UserDr("ChangeSarPay") = 0 Then CurrSar.ReadOnly = True
            End If

            ItemID.Text = ProddRow("ItemID")
            ItemName.Text = ProddRow("ItemName")

            ItemType.Text = ProddRow("ItemType")

            ' The max-unit cache is filled from the row's SilaEntry* columns when
            ' TryApplyMaxUnitCacheFromItemRow can do so. Only when it cannot is it loaded from the
            ' database.
            If (Sheet_StopAutoSelectUnity = 1 OrElse (Sheet_Fatora_POS <> 1 AndAlso OBJ.ToDec(Sheet_ShowMaxUnityKmia) = 1)) AndAlso
               Not TryApplyMaxUnitCacheFromItemRow(ProddRow) Then
                Await LoadMaxUnitCacheAsync(useAsyncHeader, OBJ.ToDec(ProddRow("ItemID")))
            End If

            ' A passed unit that no longer exists falls back to the row's unit without warning.
            If MardodUnitID <> 0 Then

                Dim UnitDt = Await GetItemEntryDataTableAsync(useAsyncHeader, "SELECT UnitName, UnitKmia FROM TblUnity WHERE UnitID=" & OBJ.ToDec(MardodUnitID) & "", Nothing)

                If Not IsNothing(UnitDt) AndAlso UnitDt.Rows.Count > 0 Then
                    UnitID.Text = MardodUnitID
                    UnitName.Text = UnitDt.Rows(0)("UnitName")
                    UnitKmia.Text = UnitDt.Rows(0)("UnitKmia")
                Else
                    UnitID.Text = ProddRow("UnitID")
                    UnitName.Text = ProddRow("UnitName")
                    UnitKmia.Text = ProddRow("UnitKmia")
                End If
            Else
                UnitID.Text = ProddRow("UnitID")
                UnitName.Text = ProddRow("UnitName")
                UnitKmia.Text = ProddRow("UnitKmia")
            End If

            If Sheet_Fatora_POS <> 1 Then

                ' The label shows the cached largest unit's name, or the current unit name when
                ' the cache has none.
                If OBJ.ToDec(Sheet_ShowMaxUnityKmia) = 1 Then
                    Dim maxQtyUnity As String = MaxUnitCacheUnitName
                    If maxQtyUnity = "" Then
                        maxQtyUnity = UnitName.Text
                    End If
                    LblMaxUnity.Text = "الكــمــيــة بـالـوحــدة  [ " & maxQtyUnity & " ] :"

                End If
                ' ===================== يتم أغلاق الصنف و الكمية في حالة ربط العميل بأصناف المعرض =====================
                If ProgDr("SystemEdit_Car") = 1 AndAlso Not IsNothing(ProddRow("CarIDNo").ToString) AndAlso ProddRow("CarIDNo").ToString() <> "" Then ' ================== ربط المعرض مفعل ====================
                    ' An item with a car number gets its unit and quantity locked. Any other item
                    ' enables them again, undoing a lock left by the previous item.
                    UnitName.Enabled = False
                    FatoraKmia.Enabled = False
                Else
                    UnitName.Enabled = True
                    FatoraKmia.Enabled = True
                End If


            End If

            ' Kmia is the quantity in base units, taken from the row's unit even when MardodUnitID
            ' chose another. For example, UnitKmia 12 and FatoraKmia 1.500 give 18.
            Kmia.Text = OBJ.ToDec(ProddRow("UnitKmia")) * OBJ.ToDec(FatoraKmia.Text)


            ' Only a typed or scanned slab outside POS is checked as sold and has its size turned
            ' into a quantity. A slab passed in as selectedSlab skips the sold warning, whose
            ' default answer is No.
            If Sheet_Fatora_POS <> 1 AndAlso SearchedItemID = 0 AndAlso Sheet_ShowCysarex = 1 Then
                If selectedSlab Is Nothing AndAlso OBJ.ToDec(ProddRow("BarcodeSale")) = 1 Then

                    Msg = "هذا الكود تم بيعه مسبقاً, هل تريد إدخاله على أي حال ؟"
                    If ShowEntryRejectDialog(Msg, "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) = DialogResult.No Then

                        ClearItemDetails(False)

                        Exit Function

                    End If

                End If


                Dim AltolV As Object
                Dim AlardV As Object
                Dim AlertefaV As Object
                AltolV = OBJ.ToDec(ProddRow("Altol"))
                AlardV = OBJ.ToDec(ProddRow("Alard"))
                AlertefaV = OBJ.ToDec(ProddRow("Alertefa"))
                Dim AladadV As Decimal = 0
                Dim KmiaV As Object
                ' Barcode fields and a count of 1 are filled only when at least one dimension is
                ' set; rows from the code lookup carry zeros and leave these fields alone.
                If AltolV + AlardV + AlertefaV <> 0 Then
                    AladadV = OBJ.ToDec(1, "0.000")
                    CysarexBarcodeID.Text = OBJ.ToDec(ProddRow("BarcodeID"))
                    CysarexBarcode.Text = ProddRow("ItemBarcode").ToString().Trim()
                    Alhozma.Text = ProddRow("Alhozma").ToString().Trim()
                End If
                Altol.Text = OBJ.ToDec(AltolV, "0.000")
                Alard.Text = OBJ.ToDec(AlardV, "0.000")
                Alertefa.Text = OBJ.ToDec(AlertefaV, "0.000")
                Aladad.Text = OBJ.ToDec(AladadV, "0.000")

                ' A missing dimension counts as 1 in the product, so FatoraKmia becomes the area
                ' or volume of the slab. For example, Altol 2.5, Alard 1.2 and Alertefa 0 give 2.5
                ' × 1.2 × 1 × 1 = 3.000. With every dimension at zero the result is 1.000.
                If AltolV = 0 Then AltolV = 1
                If AlardV = 0 Then AlardV = 1
                If AlertefaV = 0 Then AlertefaV = 1
                If AladadV = 0 Then AladadV = 1
                KmiaV = AltolV * AlardV * AlertefaV * AladadV
                FatoraKmia.Text = OBJ.ToDec(KmiaV, "0.000")


            End If


            ' The cost is shown with six decimals here and written again without a format after
            ' the price is chosen.
            ItemCost.Text = OBJ.ToDec(ProddRow("ItemCost"), "n6")

            ' A zero rate is replaced by 1 before the divisions below, so a price is never divided
            ' by zero.
            If OBJ.ToDec(CurrSarf.Text) = 0 Then CurrSarf.Text = 1

            ' When the item's currency equals the invoice currency, the raw Curr* prices are used
            ' as they are. Otherwise the converted prices are divided by the invoice rate in
            ' CurrSarf.
            CodeItemCurrID = False
            If OBJ.ToDec(ProddRow("ItemCurrID")) = OBJ.ToDec(CurrID.Text) Then
                CodeItemCurrID = True
            End If


            ' For these form types, FatoraSarType picks the price source. Index 4 is the last sale
            ' unit price for this account and currency, 3 is cost, 2 and 1 are ItemSarJJ and
            ' ItemSarJ, and anything else is the unit price. Item-level prices are multiplied by
            ' UnitKmia; c.UnitSar is already a unit price and is not. For example, ItemSarJ 5 with
            ' d.CurrSarf 2 comes back as 10; with CurrSarf 2 and UnitKmia 6 the price is 10 / 2 ×
            ' 6 = 30.
            If FormType_Number = 1 Or FormType_Number = 3 Or FormType_Number = 5 Or FormType_Number = 17 Or FormType_Number = 14 Or FormType_Number = 15 Then
                If FatoraSarType.SelectedIndex = 4 Then
                    Dim lastSaleItemID As Object = OBJ.ToDec(ProddRow("ItemID"))
                    Dim lastSaleTreeID As Object = OBJ.ToDec(TreeID.Text)
                    Dim lastSaleCurrID As Object = OBJ.ToDec(CurrID.Text)
                    Dim lastSaleConnectionString As String = OBJ.SQLconn.ConnectionString
                    Dim ItemLastSarShra As Decimal?
                    If useAsyncHeader Then
                        ' In async mode the last-price lookup runs on the thread pool with copied
                        ' IDs and connection string. Its base-unit price is multiplied by
                        ' UnitKmia. With no earlier sale it falls back to the unit price.
                        ItemLastSarShra = Await Task.Run(Function() VelratoFatoraLastSalePrice.TryGetLastSaleUnitPrice(lastSaleConnectionString, CLng(lastSaleItemID), CLng(lastSaleTreeID), CLng(lastSaleCurrID), 0, 0))
                    Else
                        ItemLastSarShra = VelratoFatoraLastSalePrice.TryGetLastSaleUnitPrice(lastSaleConnectionString, CLng(lastSaleItemID), CLng(lastSaleTreeID), CLng(lastSaleCurrID), 0, 0)
                    End If
                    If ItemLastSarShra.HasValue Then
                        CurrSar.Text = OBJ.ToDec(OBJ.ToDec(ItemLastSarShra.Value) * OBJ.ToDec(ProddRow("UnitKmia")), "n6")
                    Else
                        If Not CodeItemCurrID Then
                            CurrSar.Text = OBJ.ToDec((OBJ.ToDec(ProddRow("UnitSar")) / OBJ.ToDec(CurrSarf.Text)), "n3")
                        Else
                            CurrSar.Text = OBJ.ToDec(ProddRow("CurrUnitSar"))
                        End If
                    End If
                ElseIf FatoraSarType.SelectedIndex = 3 Then
                    CurrSar.Text = OBJ.ToDec((OBJ.ToDec(ProddRow("ItemCost")) / OBJ.ToDec(CurrSarf.Text)) * OBJ.ToDec(ProddRow("UnitKmia")), "n6")
                ElseIf FatoraSarType.SelectedIndex = 2 Then
                    If Not CodeItemCurrID Then
                        CurrSar.Text = OBJ.ToDec((OBJ.ToDec(ProddRow("ItemSarJJ")) / OBJ.ToDec(CurrSarf.Text)) * OBJ.ToDec(ProddRow("UnitKmia")), "n6")
                    Else
                        CurrSar.Text = OBJ.ToDec(OBJ.ToDec(ProddRow("CurrItemSarJJ")) * OBJ.ToDec(ProddRow("UnitKmia")), "n6")
                    End If
                ElseIf FatoraSarType.SelectedIndex = 1 Then
                    If Not CodeItemCurrID Then
                        CurrSar.Text = OBJ.ToDec((OBJ.ToDec(ProddRow("ItemSarJ")) / OBJ.ToDec(CurrSarf.Text)) * OBJ.ToDec(ProddRow("UnitKmia")), "n6")
                    Else
                        CurrSar.Text = OBJ.ToDec(OBJ.ToDec(ProddRow("CurrItemSarJ")) * OBJ.ToDec(ProddRow("UnitKmia")), "n6")
                    End If
                Else

                    If Not CodeItemCurrID Then
                        CurrSar.Text = OBJ.ToDec(OBJ.ToDec(ProddRow("UnitSar")) / OBJ.ToDec(CurrSarf.Text), "n3")
                    Else
                        CurrSar.Text = OBJ.ToDec(ProddRow("CurrUnitSar"))
                    End If

                End If

            ElseIf FormType_Number = 2 Or FormType_Number = 4 Or FormType_Number = 6 Or FormType_Number = 13 Or FormType_Number = 18 Or FormType_Number = 16 Then

                ' For these form types the price is the latest matching line's CurrSar divided by
                ' its UnitKmia, read as 1 when zero, so it is a base-unit price. Lines are
                ' filtered by item, invoice currency and the listed sheet types, skipping waiting
                ' and deleted invoices, newest date first and then highest IDNumber. For example,
                ' 120 for a unit of 12 gives 10, and for a unit of 6 the price is 60.
                Dim DatePricee = OBJ.ToDec(Await GetItemEntryValueAsync(useAsyncHeader, "SELECT TOP(1)  CAST(CurrSar AS FLOAT)/ISNULL(NULLIF(UnitKmia, 0), 1) As LastItemSarShra FROM TblFatoraHaraka a JOIN TblFatora b ON ( a.FatoraID=b.FatoraID AND a.DocumentType=b.DocumentType) " &
                                                                   "JOIN TblSheet s ON a.DocumentType=s.SheetID  " &
                                                                   " WHERE a.ItemID=" & ProddRow("ItemID") & " AND a.CurrID=" & OBJ.ToDec(CurrID.Text) &
                                                                   " AND (s.DocumentType=2 OR s.DocumentType=6 OR s.DocumentType=14) " &
                                                                   "AND a.KmiaShra>0 AND ISNULL(a.KmiaPay,0)=0 AND ISNULL(s.StopFatoraHaraka,0)<>1 " &
                                                                   "AND (s.DocumentType=2 OR s.DocumentType=6 OR s.DocumentType=14) " &
                                                                   "AND a.KmiaShra>0 AND ISNULL(a.KmiaPay,0)=0 AND ISNULL(s.StopFatoraHaraka,0)<>1 " &
                                                                   "AND b.DocumentWait<>1 AND b.Del<>1  " &
                                                                   "ORDER BY b.DocumentDate DESC, a.IDNumber DESC",
                                                                   "LastItemSarShra"))

                ' With no earlier line, the cost converted by the invoice rate is used as the
                ' base-unit price.
                If OBJ.ToDec(DatePricee) = 0 Then DatePricee = OBJ.ToDec(ProddRow("ItemCost")) / OBJ.ToDec(CurrSarf.Text)
                CurrSar.Text = OBJ.ToDec(DatePricee * OBJ.ToDec(ProddRow("UnitKmia")), "n6")

            Else

                ' Form type 10 uses cost. All other form types leave CurrSar as it was before this
                ' item.
                If FormType_Number = 10 Then CurrSar.Text = OBJ.ToDec((OBJ.ToDec(ProddRow("ItemCost")) / OBJ.ToDec(CurrSarf.Text)) * OBJ.ToDec(ProddRow("UnitKmia")), "n6")


            End If


            ' A passed price overrides every source above and is converted by the invoice rate.
            ' For example, 50 with CurrSarf 2 gives 25.
            If MardodSar <> 0 Then CurrSar.Text = MardodSar / OBJ.ToDec(CurrSarf.Text)

            ' These two run after the price source is chosen and before Sum, so Sum includes
            ' whatever they change.
            ApplyLinePriceMarkupAndRounding()
            ApplyLastInvoiceLinePriceWhenZero(0)

            ' For example, FatoraKmia 3.000 and CurrSar 25 give a Sum of 75.000.
            Sum.Text = OBJ.ToDec(OBJ.ToDec(FatoraKmia.Text) * OBJ.ToDec(CurrSar.Text), "n3")

            ItemCost.Text = OBJ.ToDec(ProddRow("ItemCost"))


            ' For forms with expiry dates, other than types 2, 6 and 10, the earliest expiry date
            ' that still has stock in this store is proposed. FORMAT returns it as yyyy-MM-dd
            ' text, and later code checks that text with IsDate.
            If IsSlahiaForm = True AndAlso FormType_Number <> 2 And FormType_Number <> 6 And FormType_Number <> 10 Then

                SlahiaDate.Text = Await GetItemEntryValueAsync(useAsyncHeader, "Select TOP(1) FORMAT(SlahiaDate, 'yyyy-MM-dd') AS SlahiaDate FROM TblSlahiaDate WHERE ItemID=" & OBJ.ToDec(ItemID.Text) & " AND StoreID=" & OBJ.ToDec(StoreID.Text) & " AND SlahiaMelsavel > 0 " &
                                                              "ORDER BY SlahiaDate ASC",
                                                              "SlahiaDate")

            End If

            ' These form types show the item's sale prices for reference. An item in a currency
            ' other than SysCurrID shows its raw prices under its currency name; otherwise the
            ' converted prices are shown under the unit name.
            If FormType_Number = 2 Or FormType_Number = 4 Or FormType_Number = 6 Or FormType_Number = 13 Then
                If OBJ.ToDec(ProddRow("ItemCurrID")) <> SysCurrID Then

                    GroupSar.Text = "أسعار البيع بـعمـلة [ " & ProddRow("CurrName").ToString().Trim() & " ]"

                    ItemSar.Text = OBJ.ToDec(ProddRow("CurrItemSar"), "n3")
                    ItemSarJ.Text = OBJ.ToDec(ProddRow("CurrItemSarJ"), "n3")
                    ItemSarJJ.Text = OBJ.ToDec(ProddRow("CurrItemSarJJ"), "n3")

                Else
                    GroupSar.Text = "أسعار البيع للوحدة : [ " & ProddRow("UnitName") & " ]"
                    ItemSar.Text = OBJ.ToDec(ProddRow("ItemSar"), "n3")
                    ItemSarJ.Text = OBJ.ToDec(ProddRow("ItemSarJ"), "n3")
                    ItemSarJJ.Text = OBJ.ToDec(ProddRow("ItemSarJJ"), "n3")
                End If

            End If

            If Sheet_StopAutoSelectUnity = 1 Then
                ' When the item has more than one unit, focus goes to the name or unit editor
                ' instead of the price or quantity. If the row landed on the default unit, the
                ' unit picker opens, except during smart import.
                If Await LoadMaxUnitCacheAsync(useAsyncHeader, OBJ.ToDec(ItemID.Text)) AndAlso MaxUnitCacheUnitsCount > 1 Then
                    default_Currsar = True
                    If MaxUnitCacheDefaultUnitID = OBJ.ToDec(UnitID.Text) AndAlso Not SmartImportActive Then
                        Await SelectItemUnitAsync(useAsyncHeader)
                    End If
                End If

                ' If unit selection left no unit, the row's unit is put back so the line never has
                ' unit 0.
                If OBJ.ToDec(UnitID.Text) = 0 Then
                    UnitID.Text = ProddRow("UnitID")
                    UnitName.Text = ProddRow("UnitName")
                    UnitKmia.Text = ProddRow("UnitKmia")

                End If
            End If


            ' For ItemOnPay items the cost follows the chosen price.
            If OBJ.ToDec(ProddRow("ItemOnPay")) = 1 Then
                ItemCost.Text = OBJ.ToDec(CurrSar.Text, "n6")
            End If

            ' A passed slab is saved at once and skips the duplicate and focus handling, which
            ' matters when a whole bundle is inserted slab by slab.
            If Not selectedSlab Is Nothing Then
                Await SaveItemCoreAsync(useAsyncHeader, False, ProddRow)

                Exit Function
            End If


            ' Only a saved invoice can already hold a matching line. Without a valid expiry date,
            ' the precomputed IDNumber is used when the row still carries that column and still
            ' matches the editors' item and unit. Unit selection or MardodUnitID may have changed
            ' the unit, and then the database is asked again.
            If OBJ.ToDec(FatoraID.Text) <> 0 Then
                Dim pcGridLineId As Integer = 0
                If Not IsDate(SlahiaDate.Text) Then
                    Dim limitedExistingLineMatch As Boolean = ProddRow.Table.Columns.Contains("SilaEntryExistingLineIDNoExpiry") AndAlso OBJ.ToDec(ProddRow("ItemID")) = OBJ.ToDec(ItemID.Text) AndAlso OBJ.ToDec(ProddRow("UnitID")) = OBJ.ToDec(UnitID.Text)
                    If limitedExistingLineMatch Then
                        pcGridLineId = CInt(OBJ.ToDec(ProddRow("SilaEntryExistingLineIDNoExpiry")))
                    Else
                        Dim pcExistingLineSql As String = "SELECT b.IDNumber FROM TblFatora a JOIN TblFatoraHaraka b ON ( a.FatoraID=b.FatoraID AND a.DocumentType=" & DocumentType_Sheet & " ) " &
                            "WHERE a.Del<>1 AND a.FatoraID=" & OBJ.ToDec(FatoraID.Text) &
                            " AND b.DocumentType=" & OBJ.ToDec(DocumentType_Sheet) &
                            " AND ItemID=" & OBJ.ToDec(ItemID.Text) &
                            " AND UnitID=" & OBJ.ToDec(UnitID.Text) &
                            If(FormType_Number = 1 OrElse FormType_Number = 2 OrElse FormType_Number = 3 OrElse FormType_Number = 4 OrElse FormType_Number = 6 OrElse FormType_Number = 15 OrElse FormType_Number = 16,
                               " AND ISNULL(b.StoreID,0) IN (0," & CLng(OBJ.ToDec(StoreID.Text)) & ")", "")
                        pcGridLineId = CInt(OBJ.ToDec(Await GetItemEntryValueAsync(useAsyncHeader, pcExistingLineSql & MarbleMergeExclusion("b"), "IDNumber")))
                    End If
                Else
                    ' With an expiry date the match must also have that SlahiaDate, so the same
                    ' item with another date becomes a separate line.
                    Dim pcExistingLineSql As String = "SELECT b.IDNumber FROM TblFatora a JOIN TblFatoraHaraka b ON ( a.FatoraID=b.FatoraID AND a.DocumentType=" & DocumentType_Sheet & " ) " &
                        "WHERE a.Del<>1 AND a.FatoraID=" & OBJ.ToDec(FatoraID.Text) &
                        " AND b.DocumentType=" & OBJ.ToDec(DocumentType_Sheet) &
                        " AND ItemID=" & OBJ.ToDec(ItemID.Text) &
                        " AND UnitID=" & OBJ.ToDec(UnitID.Text) &
                        If(FormType_Number = 1 OrElse FormType_Number = 2 OrElse FormType_Number = 3 OrElse FormType_Number = 4 OrElse FormType_Number = 6 OrElse FormType_Number = 15 OrElse FormType_Number = 16,
                           " AND ISNULL(b.StoreID,0) IN (0," & CLng(OBJ.ToDec(StoreID.Text)) & ")", "")
                    Dim pcSlahiaWhere As String = " AND SlahiaDate='" & Format(CDate(SlahiaDate.Text), "yyyy-MM-dd") & "'"
                    pcGridLineId = CInt(OBJ.ToDec(Await GetItemEntryValueAsync(useAsyncHeader, pcExistingLineSql & pcSlahiaWhere & MarbleMergeExclusion("b"), "IDNumber")))
                End If

                ' When PermitLinkedToOrderRepeatsAsNewLine allows it, a repeat is treated as a new
                ' line instead of a match.
                If pcGridLineId <> 0 AndAlso PermitLinkedToOrderRepeatsAsNewLine() Then pcGridLineId = 0


                ' ======================== اضافة او تعديل السطر ضمن تكرار الاصناف =======================
                If Not UseMezanCode AndAlso pcGridLineId <> 0 Then

                    ' Repeats of scale barcodes never merge. Without live entry, or for a slab
                    ' carrying a barcode ID, a repeat is refused unless the item is type 1,
                    ' Sheet_ShowCysarex is on, or AlowRepeateItem allows it; if refused, the grid
                    ' focuses the existing line.
                    If Sheet_ChFatoraLiveEnter = 0 OrElse (Sheet_ShowCysarex = 1 And CysarexBarcodeID.Text.Trim() <> "") Then

                        If ProddRow("ItemType") <> 1 AndAlso Sheet_ShowCysarex = 0 AndAlso ProgDr("AlowRepeateItem") = 0 Then
                            If SmartImportRejectLine("تم إدراج هذا الصنف في الفاتورة مسبقاً.") Then
                                ClearItemDetails(False)
                                Exit Function
                            End If
                            ShowEntryRejectDialog("تم إدراج هذا الصنف في الفاتورة, الرجاء التأكد", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
                            FocusRowByID(pcGridLineId)
                            ClearItemDetails(False)
                            Exit Function
                        End If

                        ' On hotel books the booked room may appear only once.
                        If Sheet_Fatora_Hotel = 1 AndAlso GlobalVariables.FormAccess("إدارة الغرف", False) AndAlso OBJ.ToDec(ProddRow("ItemID")) = OBJ.ToDec(RoomID.Text) Then
                            ShowEntryRejectDialog("تم إدراج سجـل الغرفة في الفاتورة, الرجاء التأكد", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
                            ClearItemDetails(False)
                            Exit Function
                        End If

                    Else

                        ' With live entry the scanned quantity is added to the existing line, only
                        ' for these form types and only when ChSkipAddKmia is off and no price was
                        ' passed. FatoraKmia is passed twice, and a sound confirms the change.
                        ' With a passed price the entry is saved as a line instead.
                        Dim IsAddKmiaAllowed As Boolean = Not ChSkipAddKmia.Checked And MardodSar = 0
                        Dim IsTrueForForm As Boolean = IsAddKmiaAllowed AndAlso
                                         (FormType_Number = 1 Or
                                          FormType_Number = 3 Or
                                          FormType_Number = 5 Or
                                          FormType_Number = 17 Or
                                          FormType_Number = 14 Or
                                          FormType_Number = 15)
                        If IsTrueForForm Then
                            Await SetKmiaCoreAsync(useAsyncHeader,
                                CLng(OBJ.ToDec(ItemID.Text)),
                                pcGridLineId,
                                OBJ.ToDec(FatoraKmia.Text),
                                OBJ.ToDec(FatoraKmia.Text),
                                False, "", 0, ProddRow, Nothing)
                            PlayWavRingtone()
                        End If
                        If MardodSar <> 0 Then
                            Await SaveItemCoreAsync(useAsyncHeader, False, ProddRow)
                        End If

                    End If

                    ' The grid then focuses the last line with this item and unit, whether it was
                    ' merged, saved or left alone.
                    GridView1.FocusedRowHandle = GetLastGridRowHandleByItemAndUnit(CLng(OBJ.ToDec(ProddRow("ItemID"))), CLng(OBJ.ToDec(ProddRow("UnitID"))))

                ElseIf Sheet_ChFatoraLiveEnter = 1 AndAlso Not SmartImportActive Then
                    ' With live entry and no matching line, the entry is saved at once; smart
                    ' import saves its lines elsewhere.
                    Await SaveItemCoreAsync(useAsyncHeader, False, ProddRow)

                End If

            ElseIf Sheet_ChFatoraLiveEnter = 1 AndAlso Not SmartImportActive Then
                ' A new invoice without an ID has no lines to match, so live entry saves directly.
                Await SaveItemCoreAsync(useAsyncHeader, False, ProddRow)

            End If

            ' ================ اضافة كمية بعدد1 =========================

            If Not ChSkipAddKmia.Checked AndAlso Sheet_ChFatoraLiveEnter = 1 Then

                ' With live entry and no ChSkipAddKmia, focus returns to the barcode box ready for
                ' the next scan.
                ItemBarcode.Select()

            Else

                ' Otherwise focus goes to the editor the user most likely fills next, unless
                ' EntryFocusFirstStopAfterPick has already moved it. That is the price when car
                ' linking is on, the length on slab sheets, and the quantity in other cases; items
                ' with several units go to the name or unit.
                If Not EntryFocusFirstStopAfterPick() Then
                    If default_Currsar = False Then
                        If ProgDr("SystemEdit_Car") = 1 Then
                            CurrSar.Select()
                            CurrSar.SelectAll()
                        ElseIf Sheet_ShowCysarex = 1 Then
                            Altol.Select()
                            Altol.SelectAll()
                        Else
                            FatoraKmia.Select()
                            FatoraKmia.SelectAll()
                        End If
                    Else
                        If ItemName.CanFocus Then
                            ItemName.Select()
                        Else
                            UnitName.Select()
                        End If
                    End If
                End If
            End If

            ' A typed slab whose size gives a quantity other than 1 is saved without waiting for
            ' the user.
            If SearchedItemID = 0 AndAlso Sheet_ShowCysarex = 1 And OBJ.ToDec(FatoraKmia.Text) <> 1 Then
                Await SaveItemCoreAsync(useAsyncHeader, False, ProddRow)
            End If

            ' The expiry editors take Tab only for items with ItemHasSlahia on expiry forms. That
            ' column is in the short list under the same IsSlahiaForm condition.
            If CBool(IsSlahiaForm) AndAlso OBJ.ToDec(ProddRow("ItemHasSlahia")) = 1 Then
                SlahiaDate.TabStop = True
                GroupSlahiaDate.TabStop = True
            Else
                SlahiaDate.TabStop = False
                GroupSlahiaDate.TabStop = False
            End If
            ' The detail tabs are refilled only while they are visible and an item is loaded.
            If XtraTabControlDetails.Visible AndAlso ItemID.Text.Trim().Length > 0 Then
                FillUnity("")
                FillSlahiaDate("")
                FillStore("")
            End If


        Catch operationCanceledEx As OperationCanceledException
            ' A cancelled entry ends without a message or clearing, so the editors keep whatever
            ' was filled before the cancellation.
            Return
        Catch ex As Exception
            ' In async mode an entry that EntryAbandoned reports as abandoned also fails silently.
            If useAsyncHeader AndAlso EntryAbandoned() Then
                Return
            End If

            ' Any other failure drops the deferred cashier command and records the exception.
            ' Smart import rejects the line without a dialog, and otherwise the error form is
            ' shown; the editors are cleared in both cases.
            RejectDeferredCashierCommand()
            VelratoFailureDiagnostics.Capture(ex, "Invoice.Import", "", Nothing)
            If SmartImportRejectLine("تعذر إكمال تحديث بيانات الصنف. راجع البيانات ثم أعد المحاولة.") Then
                ClearItemDetails(False)
                Exit Function
            End If
            FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", ex, NameOf(FrmFatora) & ".EnterItemCoreAsync", Me, "", "")
            ClearItemDetails(False)
        End Try
    End Function

End Class
