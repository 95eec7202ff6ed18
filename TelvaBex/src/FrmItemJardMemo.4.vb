' Loads an inventory-memo sheet's settings into the form, picks the store and cost-centre
' defaults, and loads and binds the item rows shown in the grid. LoadSheetIntoFields must run
' first, because it sets the sheet-level store, cost-centre and item-group fields that the
' default, keep and item-group checks then read. Row loading is split in two: the Shared
' LoadRowsCore builds and prepares a DataTable from a LoadRequest alone, without reading form
' state. ApplyLookups and BindRows then copy that result into the form's lookup dictionaries and
' grid indexes. The empty-grid painter reads _noBook, _loadingRows and the store box to pick its
' hint.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

Partial Public Class FrmItemJardMemo
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Returns False and leaves every field unchanged when the sheet is missing or has the wrong
    ''' document type. Pass loadDefaults False to keep the current store and cost boxes, so that a
    ''' caller such as KeepStoreAndCostOrDefaults can decide them itself.
    ''' </summary>
    Private Function LoadSheetIntoFields(ByVal sheetNo As Long, Optional ByVal loadDefaults As Boolean = True) As Boolean
        Dim DT = VelratoInvoiceStartupCache.GetSheetById(sheetNo)

        If DT Is Nothing OrElse DT.Rows.Count = 0 Then
            XtraMessageBox.Show("دفتر مذكرة الجرد المحدد غير موجود.", "مذكرة الجرد", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        Dim Dr = DT.Rows(0)
        ' Only sheets whose DocumentType equals this form's FormType_Number are accepted; any
        ' other sheet is rejected with a warning.
        If OBJ.ToDec(Dr("DocumentType"), Nothing) <> FormType_Number Then
            XtraMessageBox.Show("الدفتر المحدد ليس دفتر مذكرة جرد.", "مذكرة الجرد", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        SheetID.Text = OBJ.ToDec(Dr("SheetID"), Nothing).ToString
        SheetName.Text = Convert.ToString(Dr("SheetName")).Trim
        SheetName.ToolTip = SheetName.Text & vbCrLf & "للاختيار من دفتر آخر اضغط السهم"
        ' The branch notice gets 0 when the cached row has no BranchID column or holds DBNull
        ' there.
        ShowBookBranchNoticeOnce(OBJ.ToDec(Dr("SheetID"), Nothing),
                                 If(Dr.Table.Columns.Contains("BranchID") AndAlso Not IsDBNull(Dr("BranchID")),
                                    CLng(OBJ.ToDec(Dr("BranchID"), Nothing)),
                                    0L))
        TblFatoraNo = Convert.ToString(Dr("TblNoName")).Trim
        DocumentType_Sheet = OBJ.ToDec(SheetID.Text, Nothing)
        SheetAllowFatoraItemGroupSheet = OBJ.ToDec(Dr("AllowFatoraItemGroupSheet"), Nothing) <> 0
        SheetFatoraStoreID = OBJ.ToDec(Dr("FatoraStoreID"), Nothing)
        SheetFatoraTreeCostID = OBJ.ToDec(Dr("FatoraTreeCostID"), Nothing)
        ' If the sheet does not limit items to item groups, this is True without a query.
        ' Otherwise it is True only when the effective-definitions view has at least one row for
        ' this sheet.
        SheetHasConfiguredItemGroups = Not SheetAllowFatoraItemGroupSheet OrElse OBJ.CheckRecordExsist("SELECT TOP(1) SheetID FROM dbo.ViewItemEffectiveSheetDefinitions WHERE SheetID=" & OBJ.ToDec(sheetNo, Nothing))
        ' Reset for each sheet load, so the empty-groups warning can appear once again for the
        ' newly chosen sheet.
        EmptyItemGroupsWarningShown = False

        If loadDefaults Then
            LoadStoreAndCostDefaults()
        End If

        Return True
    End Function

    ''' <summary>
    ''' Both boxes are cleared first, then filled in this order of precedence: the sheet's fixed
    ''' value, then the Initial value, then the user row's value. A zero at one level falls through
    ''' to the next; if all three are zero the box stays empty.
    ''' </summary>
    Private Sub LoadStoreAndCostDefaults()
        StoreID.Text = ""
        StoreName.Text = ""
        TreeCostID.Text = ""
        TreeCostName.Text = ""

        If SheetFatoraStoreID <> 0 Then
            StoreID.Text = SheetFatoraStoreID.ToString
            StoreName.Text = VelratoInvoiceStartupCache.GetStoreName(SheetFatoraStoreID)
        ElseIf InitialStoreID <> 0 Then
            StoreID.Text = OBJ.ToDec(InitialStoreID, Nothing).ToString
            ' A blank InitialStoreName is looked up from the cache by ID instead of being shown
            ' empty.
            StoreName.Text = If(InitialStoreName.Trim = "", VelratoInvoiceStartupCache.GetStoreName(InitialStoreID), InitialStoreName.Trim)
        ElseIf Not IsNothing(UserDr) AndAlso UserDr.Table.Columns.Contains("StoreID") AndAlso OBJ.ToDec(UserDr("StoreID"), Nothing) <> 0 Then
            StoreID.Text = OBJ.ToDec(UserDr("StoreID"), Nothing).ToString
            StoreName.Text = VelratoInvoiceStartupCache.GetStoreName(OBJ.ToDec(UserDr("StoreID"), Nothing))
        End If

        ' When the user row has no ChangeStore column, the default of 1 allows the change.
        CanChangeStore = SecurityValue("ChangeStore", 1) <> 0

        If SheetFatoraTreeCostID <> 0 Then
            TreeCostID.Text = SheetFatoraTreeCostID.ToString
            TreeCostName.Text = VelratoInvoiceStartupCache.GetTreeCostName(SheetFatoraTreeCostID)
        ElseIf InitialTreeCostID <> 0 Then
            TreeCostID.Text = OBJ.ToDec(InitialTreeCostID, Nothing).ToString
            TreeCostName.Text = If(InitialTreeCostName.Trim = "", VelratoInvoiceStartupCache.GetTreeCostName(InitialTreeCostID), InitialTreeCostName.Trim)
        ElseIf Not IsNothing(UserDr) AndAlso UserDr.Table.Columns.Contains("TreeCostID") AndAlso OBJ.ToDec(UserDr("TreeCostID"), Nothing) <> 0 Then
            TreeCostID.Text = OBJ.ToDec(UserDr("TreeCostID"), Nothing).ToString
            TreeCostName.Text = VelratoInvoiceStartupCache.GetTreeCostName(OBJ.ToDec(UserDr("TreeCostID"), Nothing))
        End If

        ' Changing the cost centre needs both form access to cost centres and a non-zero
        ' ChangeTreeCost value.
        CanChangeTreeCost = GlobalVariables.FormAccess("مراكز التكلفة", False) AndAlso SecurityValue("ChangeTreeCost", 1) <> 0
    End Sub

    ''' <summary>
    ''' Recomputes the defaults for the current sheet, then puts back the user's previous store or
    ''' cost centre. This happens only when the sheet fixes no value, the user may change it, and
    ''' the previous ID was non-zero; a sheet-fixed value always wins.
    ''' </summary>
    Private Sub KeepStoreAndCostOrDefaults()
        Dim currentStoreID = StoreID.Text
        Dim currentStoreName = StoreName.Text
        Dim currentTreeCostID = TreeCostID.Text
        Dim currentTreeCostName = TreeCostName.Text

        LoadStoreAndCostDefaults()

        If SheetFatoraStoreID = 0 AndAlso CanChangeStore AndAlso OBJ.ToDec(currentStoreID, Nothing) <> 0 Then
            StoreID.Text = currentStoreID
            StoreName.Text = currentStoreName
        End If

        If SheetFatoraTreeCostID = 0 AndAlso CanChangeTreeCost AndAlso OBJ.ToDec(currentTreeCostID, Nothing) <> 0 Then
            TreeCostID.Text = currentTreeCostID
            TreeCostName.Text = currentTreeCostName
        End If
    End Sub

    ''' <summary>
    ''' Blocks item use only for sheets restricted to item groups that have no configured groups;
    ''' every other sheet passes.
    ''' </summary>
    Private Function CanUseSheetItems(Optional ByVal showMessage As Boolean = True) As Boolean
        If SheetAllowFatoraItemGroupSheet AndAlso Not SheetHasConfiguredItemGroups Then
            If showMessage Then
                XtraMessageBox.Show("لا توجد فئات أصناف مربوطة بدفتر مذكرة الجرد الحالي.", "مذكرة الجرد", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
            Return False
        End If
        Return True
    End Function

    Private Sub ShowEmptyItemGroupsWarning()
        ' The first call checks silently; the second call shows the message. The flag limits the
        ' warning to once per sheet load.
        If EmptyItemGroupsWarningShown OrElse CanUseSheetItems(False) Then Return
        EmptyItemGroupsWarningShown = True
        CanUseSheetItems()
    End Sub

    ''' <summary>
    ''' Any missing UserDr, missing column or conversion exception yields defaultValue, so an absent
    ''' permission column never throws here.
    ''' </summary>
    Private Function SecurityValue(ByVal columnName As String, ByVal defaultValue As Long) As Long
        Try
            If UserDr IsNot Nothing AndAlso UserDr.Table IsNot Nothing AndAlso UserDr.Table.Columns.Contains(columnName) Then
                Return OBJ.ToDec(UserDr(columnName), Nothing)
            End If
        Catch
        End Try
        Return defaultValue
    End Function

    ''' <summary>
    ''' A non-zero SessionID loads that session's lines, or its deleted document lines when Deleted
    ''' is set. A zero SessionID loads the store's stock for the sheet instead.
    ''' </summary>
    Private Shared Function LoadRowsCore(ByVal request As LoadRequest) As LoadResult
        Dim watch = Stopwatch.StartNew()
        Dim table As DataTable

        If request.SessionID <> 0 Then
            If request.Deleted Then
                table = SilaItemJardMemoService.LoadDeletedDocumentLines(request.SessionID, "All", Nothing, Nothing, Nothing)
            Else
                table = SilaItemJardMemoService.LoadStockItemsForSession(request.SessionID, "All", Nothing, Nothing, Nothing)
            End If
        Else
            table = SilaItemJardMemoService.LoadStockItems(request.StoreID, request.TreeCostID, request.TreeCostName, request.SheetID, 0L, "All", Nothing, Nothing, Nothing)
        End If

        If Not request.Deleted Then
            ' Ledger book balances are applied to live lines only; deleted lines keep the values
            ' they were loaded with.
            SilaItemJardMemoService.ApplyLedgerBookBalances(table, request.StoreID, Nothing)
        End If

        Dim lookups As DataSet = Nothing
        Dim codes = request.ItemCodes
        ' When lookups are not loaded, the caller's ItemCodes are used. They may be Nothing, in
        ' which case DeriveRow falls back to the item ID as the code.
        If request.NeedLookups Then
            lookups = SilaItemJardMemoService.LoadScreenScanLookups(request.StoreID)
            codes = ReadItemCodes(lookups)
        End If

        PrepareScreenTable(table, codes)

        watch.Stop()
        Return New LoadResult With {
            .Rows = table,
            .Lookups = lookups,
            .StoreID = request.StoreID,
            .Milliseconds = watch.ElapsedMilliseconds
        }
    End Function

    ''' <summary>
    ''' Adds the display columns only when absent, unlocks every column so derived values can be
    ''' written, and derives each row. AcceptChanges then marks all rows Unchanged, so these writes
    ''' do not count as user edits.
    ''' </summary>
    Private Shared Sub PrepareScreenTable(ByVal table As DataTable, ByVal codes As Dictionary(Of Long, String))
        If table Is Nothing Then Return
        Dim extras = New KeyValuePair(Of String, Type)() {
            New KeyValuePair(Of String, Type)("ItemCode", GetType(String)),
            New KeyValuePair(Of String, Type)("BookUnit", GetType(Decimal)),
            New KeyValuePair(Of String, Type)("DiffUnit", GetType(Decimal)),
            New KeyValuePair(Of String, Type)("DiffValue", GetType(Decimal)),
            New KeyValuePair(Of String, Type)("SaveState", GetType(String))}
        For Each extra In extras
            If Not table.Columns.Contains(extra.Key) Then
                table.Columns.Add(extra.Key, extra.Value)
            End If
        Next
        For Each c As DataColumn In table.Columns
            c.ReadOnly = False
        Next
        For Each row As DataRow In table.Rows
            DeriveRow(row, codes)
        Next
        table.AcceptChanges()
    End Sub

    ''' <summary>
    ''' A UnitKmia of zero or less is treated as 1 to avoid dividing by zero. Example: UnitKmia 12
    ''' and BookKmia 30 give a BookUnit of 2.5. With JardDone 1, Ajez 6 and Zyada 0, DiffUnit
    ''' becomes -0.5 and DiffValue is the negated AljardQema.
    ''' </summary>
    Private Shared Sub DeriveRow(ByVal row As DataRow, ByVal codes As Dictionary(Of Long, String))
        Dim factor = Dec(row, "UnitKmia")
        If factor <= 0 Then factor = 1
        Dim itemNo = CLng(Dec(row, "ItemID"))

        Dim code As String = Nothing
        If codes IsNot Nothing AndAlso codes.TryGetValue(itemNo, code) AndAlso Not String.IsNullOrWhiteSpace(code) Then
            row("ItemCode") = code
        Else
            row("ItemCode") = itemNo.ToString(Globalization.CultureInfo.InvariantCulture)
        End If

        row("BookUnit") = Math.Round(Dec(row, "BookKmia") / factor, 3)
        If Dec(row, "JardDone") = 1 Then
            Dim ajez = Dec(row, "Ajez")
            Dim zyada = Dec(row, "Zyada")
            row("DiffUnit") = Math.Round((zyada - ajez) / factor, 3)
            Dim price = Dec(row, "AljardQema")
            ' A shortage gives a negative price, an excess gives a positive one, and neither gives
            ' 0. The price itself is used as is, not scaled by the quantity.
            row("DiffValue") = If(ajez > 0, -price, If(zyada > 0, price, 0D))
            row("SaveState") = StateSaved
        Else
            ' Rows not yet counted get null differences and an empty save state, so they stay
            ' apart from saved rows.
            row("DiffUnit") = DBNull.Value
            row("DiffValue") = DBNull.Value
            row("SaveState") = ""
        End If
    End Sub

    ''' <summary>
    ''' Reads the second lookup table only. A later row with the same ItemID overwrites the earlier
    ''' code, and blank codes are skipped.
    ''' </summary>
    Private Shared Function ReadItemCodes(ByVal lookups As DataSet) As Dictionary(Of Long, String)
        Dim codes As New Dictionary(Of Long, String)
        If lookups Is Nothing OrElse lookups.Tables.Count < 2 Then Return codes
        For Each row As DataRow In lookups.Tables(1).Rows
            Dim itemCode = Convert.ToString(row("ItemCode")).Trim
            If itemCode <> "" Then codes(CLng(Dec(row, "ItemID"))) = itemCode
        Next
        Return codes
    End Function

    ''' <summary>
    ''' The barcode table is read before the item table, so a unit barcode always wins over an
    ''' item's default barcode. Default-barcode targets carry only ItemID; their unit fields keep
    ''' their type defaults.
    ''' </summary>
    Private Sub ApplyLookups(ByVal lookups As DataSet, ByVal storeNo As Long)
        _scanBarcodes.Clear()
        _itemCodes.Clear()
        _codeToItem.Clear()

        If lookups.Tables.Count > 0 Then
            For Each row As DataRow In lookups.Tables(0).Rows
                Dim barcode = Convert.ToString(row("ItemBarcode")).Trim
                If barcode = "" OrElse _scanBarcodes.ContainsKey(barcode) Then Continue For
                _scanBarcodes(barcode) = New ScanTarget() With {
                    .ItemID = CLng(Dec(row, "ItemID")),
                    .UnitID = CLng(Dec(row, "UnitID")),
                    .UnitName = Convert.ToString(row("UnitName")).Trim,
                    .UnitFactor = If(Dec(row, "UnitKmia") > 0, Dec(row, "UnitKmia"), 1D)
                }
            Next
        End If

        If lookups.Tables.Count > 1 Then
            For Each row As DataRow In lookups.Tables(1).Rows
                Dim itemNo = CLng(Dec(row, "ItemID"))
                Dim defaultBarcode = Convert.ToString(row("DefultItemBarcode")).Trim
                If defaultBarcode <> "" AndAlso Not _scanBarcodes.ContainsKey(defaultBarcode) Then
                    _scanBarcodes(defaultBarcode) = New ScanTarget() With {.ItemID = itemNo}
                End If
                Dim itemCode = Convert.ToString(row("ItemCode")).Trim
                If itemCode <> "" Then
                    _itemCodes(itemNo) = itemCode
                    ' The item-to-code map takes the last code seen, while the code-to-item map
                    ' keeps the first item that claimed a code.
                    If Not _codeToItem.ContainsKey(itemCode) Then _codeToItem(itemCode) = itemNo
                End If
            Next
        End If

        ' Records which store these lookups belong to, so later code can tell whether they match
        ' the current store.
        _lookupStoreID = storeNo
    End Sub

    ' ──────────────── Grid binding / refresh ────────────────
    Private Sub BindRows(ByVal table As DataTable)
        Dim watch = Stopwatch.StartNew()
        ' The focused key is read before the DataSource changes, since rebinding loses the grid's
        ' focused row.
        Dim focusedKey = FocusedRowKey()

        _rows = table
        _rowIndex.Clear()
        _stickyKeys.Clear()
        If table IsNot Nothing Then
            For Each row As DataRow In table.Rows
                Dim key = RowKey(row)
                If Not _rowIndex.ContainsKey(key) Then _rowIndex(key) = row
            Next
        End If
        _saveStates.Clear()
        _saveErrors.Clear()
        _saveWarnings.Clear()
        _revealAfterSave.Clear()

        GridControl1.DataSource = table
        ApplyMoneyVisibility()
        If focusedKey <> "" Then FocusRowByKey(focusedKey)
        RefreshCountsAndFooter()

        _lastBindMilliseconds = watch.ElapsedMilliseconds
    End Sub

    Private Sub HideLoadingPanel()
        ' Only repaints the grid, so the empty-area text is redrawn from the current _loadingRows
        ' state.
        GridControl1.Invalidate()
    End Sub

    Private Sub GridView1_CustomDrawEmptyForeground(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.CustomDrawEventArgs) _
        Handles GridView1.CustomDrawEmptyForeground
        Dim message As String
        ' With no book chosen, nothing is drawn; otherwise a loading note or a prompt to choose a
        ' store is centred in the empty grid.
        If _noBook Then
            message = ""
        ElseIf _loadingRows Then
            message = "جارٍ التحميل…"
        ElseIf OBJ.ToDec(StoreID.Text, Nothing) = 0 Then
            message = "اختر المخزن لعرض أصنافه."
        Else
            message = ""
        End If

        If message <> "" Then
            Using drawFont As New Font("Segoe UI", 11.0!, FontStyle.Bold)
                Using format As New StringFormat() With {
                    .Alignment = StringAlignment.Center,
                    .LineAlignment = StringAlignment.Center}
                    e.Cache.DrawString(message, drawFont, e.Cache.GetSolidBrush(SystemColors.GrayText), e.Bounds, format)
                End Using
            End Using
            ' Marks the paint as handled so the grid's default empty drawing does not run over the
            ' text.
            e.Handled = True
        End If
    End Sub

End Class
