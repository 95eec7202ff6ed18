' Reloads the invoice line grid and its totals for the current document, choosing the lightest
' refresh that still works: totals only, appending lines newer than the grid's highest line ID,
' replacing one edited line, or a full rebind. Each call bumps a shared request version and
' publishes its own read state, and every await is followed by a currency check, so a read
' overtaken by a newer call stops without touching the grid. A task completion source, exposed as
' the grid presentation task, reports whether the read was applied. The dirty flag is put back
' after every path that applies data.
Imports System.Globalization

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

#Region "Fill Grid"
    ''' <summary>
    ''' FastEditMode skips moving focus to the affected row. The two optional trace arguments only
    ''' drive a diagnostic log on the first readback line.
    ''' </summary>
    Private Async Sub FillGridCore(Query As String, focusedRowIDNumber As Integer, FastEditMode As Boolean, RefreshMode As FatoraGridRefreshMode, Optional traceFirstCashierItem As Long = 0, Optional entryHadPrice As Boolean = False)
        Dim requestVersion As Integer
        Dim fatoraIDValue As Object
        Dim documentType As Object
        Dim readState As FatoraGridReadState
        Dim isDirty As Boolean

        ' Full and append refreshes can replace the edited line order, so the user must agree to
        ' discard it first. If they decline, nothing is read and the request version is left
        ' unchanged.
        If (RefreshMode = FatoraGridRefreshMode.Full OrElse RefreshMode = FatoraGridRefreshMode.AppendNewRows) AndAlso Not ConfirmInvoiceLineOrderDiscard() Then Return
        ' Binding rows and totals can trip change handlers, so the flag is saved here and restored
        ' after each applied refresh.
        isDirty = is_Dirty

        FillGridRequestVersion += 1
        requestVersion = FillGridRequestVersion
        fatoraIDValue = OBJ.ToDec(FatoraID.Text, Nothing)
        documentType = DocumentType_Sheet
        ' Continuations run asynchronously so code awaiting this task does not run inline inside
        ' the Finally block's TrySetResult.
        Dim readCompletion As New TaskCompletionSource(Of Boolean)(TaskCreationOptions.RunContinuationsAsynchronously)
        _gridPresentationTask = readCompletion.Task
        Dim readCompleted As Boolean = False
        Dim gridReadLoadVisible As Boolean = False
        ' The document ID, type and connection string are captured now, so the background reads
        ' use the values from the start of the call.
        readState = New FatoraGridReadState With {
            .Version = requestVersion,
            .FatoraID = CLng(fatoraIDValue),
            .DocumentType = CInt(documentType),
            .ConnectionString = OBJ.SQLconn.ConnectionString
        }
        ' A newer call replaces this state, so the check after each await finds this read is no
        ' longer current.
        PendingFatoraGridRead = readState
        Try
            Dim ds As DataSet = Nothing
            Dim dt As DataTable = Nothing
            ' Form type 10 shows only lines with a nonzero KmiaPay.
            If FormType_Number = 10 Then Query += " AND b.KmiaPay<>0"
            Dim kmiaNisbaSql As String = ""
            ' Form type 14 first loads its output row into GroupEntaj, then adds ratio columns for
            ' each line.
            If FormType_Number = 14 Then
                Dim EntajSql As String = "SELECT b.IDNumber AS EntajIDNumber, b.ItemID AS EntajItemID, c.ItemType AS EntajItemType, (ISNULL(b.ItemName, c.ItemName)) AS EntajItemName, b.UnitID AS EntajUnitID, b.UnitKmia AS EntajUnitKmia, d.UnitName AS EntajUnitName, b.FatoraKmia AS EntajFatoraKmia, b.Kmia AS EntajKmia, b.StoreID AS EntajStoreID, e.StoreName AS EntajStoreName, b.CurrSar AS EntajCurrSar, b.Sum AS EntajSum, ISNULL(b.AltahmelQema,0) AS AltahmelQema FROM TblFatora a JOIN TblFatoraHaraka b ON ( a.FatoraID=b.FatoraID AND b.DocumentType=" & DocumentType_Sheet & " ) " &
                           "JOIN TblItem c ON b.ItemID=c.ItemID " &
                           "LEFT JOIN TblItemCategory cat ON cat.CategoryID=c.ItemCategoryID LEFT JOIN ViewItemCategoryPath categoryPath ON categoryPath.CategoryID=c.ItemCategoryID LEFT JOIN TblItemLegacyTaxonomy legacy ON legacy.ItemID=c.ItemID " &
                           "JOIN TblUnity d ON b.UnitID=d.UnitID " &
                           "JOIN TblStore e ON b.StoreID=e.StoreID " &
                           "WHERE  a.FatoraID=" & OBJ.ToDec(FatoraID.Text, Nothing) & "  AND  a.DocumentType=" & DocumentType_Sheet & " AND ( IsEntajRow=1 ) " & Query & " ORDER BY b.IDNumber ASC "
                ' The output row is not re-read during batch editing, for integrated expense
                ' documents, or while a production quantity is pending, so the header keeps what
                ' it shows.
                If Not IsManufacturingBatchUiActive AndAlso Not IsIntegratedExpenseDocument AndAlso Not _productionQuantityPending Then
                    ERR = OBJ.GetDataRowByQuery(EntajSql, GroupEntaj)
                    ' A document with no output line yet reads no row; that is not a failure.
                    If ERR.Trim <> "" AndAlso ERR.Trim <> "عذراً... هذا السجل غير موجود" Then Throw New Exception(ERR)
                    CaptureConfirmedProductionQuantity()
                End If
                ' The ratio subqueries look up TblTarkeba by the item ID in EntajItemID and each
                ' line's ItemID. The leading comma lets the string be appended to the select list.
                If Not IsManufacturingBatchUiActive Then kmiaNisbaSql = ", (SELECT ISNULL(kmia, 0) FROM TblTarkeba WHERE MontajID=" & OBJ.ToDec(EntajItemID.Text, Nothing) & " AND ItemID=b.ItemID) AS KmiaNisba, (SELECT ISNULL(ItemKmia, 0) FROM TblTarkeba  WHERE MontajID=" & OBJ.ToDec(EntajItemID.Text, Nothing) & " AND ItemID=b.ItemID) AS ItemKmiaNisba "
                ' Form type 14 never patches a single row; it always reloads fully.
                If RefreshMode = FatoraGridRefreshMode.SingleRow Then RefreshMode = FatoraGridRefreshMode.Full
            End If
            ' The totals-only path reads no grid rows and leaves the bound table as it is.
            If RefreshMode = FatoraGridRefreshMode.TotalsOnly Then
                readState.TotalsRead = GetFillGridTotalsDataAsync(Query, CLng(fatoraIDValue), CInt(documentType))
                dt = Await readState.TotalsRead
                ' The UI is resumed before the currency check and before any control is touched.
                Await ResumeFatoraUi()
                If Not IsCurrentFatoraGridRead(readState) Then Exit Sub
                ApplyFatoraTotalsForRead(readState, dt)
                is_Dirty = isDirty
                readCompleted = True
                Exit Sub
            ElseIf RefreshMode = FatoraGridRefreshMode.AppendNewRows Then
                Dim existingMaxIDNumber As Long = CurrentGridMaxIDNumber()
                If existingMaxIDNumber > 0 AndAlso Not IsIntegratedExpenseDocument AndAlso FormType_Number <> 14 AndAlso FormType_Number <> 10 Then
                    readState.RowsRead = GetFillGridNewRowsDataAsync(Query, kmiaNisbaSql, CLng(fatoraIDValue), CInt(documentType), existingMaxIDNumber)
                    ds = Await readState.RowsRead
                    Await ResumeFatoraUi()
                    If Not IsCurrentFatoraGridRead(readState) Then Exit Sub
                    ' The result must hold both a rows table and a totals table, with at least one
                    ' row. A result of 0 from the append falls through to a full reload.
                    Dim appendedRowID As Long = If(ds IsNot Nothing AndAlso ds.Tables.Count >= 2 AndAlso ds.Tables(0).Rows.Count > 0, TryAppendGridRows(ds.Tables(0)), 0)
                    If appendedRowID > 0 Then
                        InvalidateInvoiceLineOrderOpening()
                        ApplyFatoraTotalsForRead(readState, ds.Tables(1))
                        If Not FastEditMode Then FocusRowByID(CInt(appendedRowID))
                        is_Dirty = isDirty
                        readCompleted = True
                        Exit Sub
                    End If
                    ' The partial result is cleared so the full path cannot reuse it.
                    ds = Nothing
                End If
                RefreshMode = FatoraGridRefreshMode.Full
            End If
            ' Only a positive row ID can be patched in place; a failed patch falls through to a
            ' full reload.
            If RefreshMode = FatoraGridRefreshMode.SingleRow AndAlso focusedRowIDNumber > 0 Then
                readState.RowsRead = GetFillGridSingleRowDataAsync(Query, kmiaNisbaSql, CLng(fatoraIDValue), CInt(documentType), focusedRowIDNumber)
                ds = Await readState.RowsRead
                Await ResumeFatoraUi()
                If Not IsCurrentFatoraGridRead(readState) Then Exit Sub
                If ds IsNot Nothing AndAlso TryApplyGridSingleRow(ds.Tables(0), focusedRowIDNumber) Then
                    InvalidateInvoiceLineOrderOpening()
                    ApplyFatoraTotalsForRead(readState, ds.Tables(1))
                    If Not FastEditMode Then FocusRowByID(focusedRowIDNumber)
                    is_Dirty = isDirty
                    ' The pending set is keyed by Decimal, so the ID is converted before removal.
                    _fastGridRowReadPending.Remove(CDec(focusedRowIDNumber))
                    readCompleted = True
                    Exit Sub
                End If
                ds = Nothing
            End If
            ' Filters, grouping, sorting and selection are cleared so the rebound table shows in
            ' its read order and focusing by ID finds the row.
            GridView1.ClearColumnsFilter() : GridView1.ClearFindFilter() : GridView1.ClearGrouping() : GridView1.ClearSorting() : GridView1.ClearSelection() : GridView1.OptionsSelection.MultiSelect = False
            EntryRowGridLoading(True)
            ' Recorded so the Finally block hides the loading indicator only if it was shown.
            gridReadLoadVisible = True
            readState.RowsRead = GetFillGridDataAsync(Query, kmiaNisbaSql, CLng(fatoraIDValue), CInt(documentType))
            ds = Await readState.RowsRead
            Await ResumeFatoraUi()
            ' A missing dataset exits without applying anything, so readCompleted stays False.
            If ds Is Nothing OrElse Not IsCurrentFatoraGridRead(readState) Then Exit Sub
            GridView1.BeginDataUpdate()
            GridControl1.SuspendLayout()
            ' The binding flag is reset in the Finally block, so an exception during binding
            ' cannot leave it set.
            IsBindingGrid = True
            Try
                InvalidateSerialSelectionCache(False)
                GridControl1.DataSource = ds.Tables(0)
                ' Diagnostic only: when exactly one line is read back for the traced item with a
                ' zero CurrSar, even though the entry or the item card had a price, the case is
                ' logged with the price mode.
                If traceFirstCashierItem > 0 AndAlso ds.Tables(0).Rows.Count = 1 Then
                    Dim firstReadbackRow As DataRow = ds.Tables(0).Rows(0)
                    If CLng(OBJ.ToDec(firstReadbackRow("ItemID"), Nothing)) = traceFirstCashierItem AndAlso Not firstReadbackRow.IsNull("CurrSar") AndAlso OBJ.ToDec(firstReadbackRow("CurrSar"), Nothing) = 0D Then
                        Dim cardHadPrice As Object = OBJ.ToDec(firstReadbackRow("ItemSarPay"), Nothing) <> 0D
                        If entryHadPrice OrElse CBool(cardHadPrice) Then
                            SilaWorkspacePerformanceTrace.Write("SILA_ENTRY_ZERO_PRICE", "FrmFatora", "operation=" & If(_invoiceEntryTraceID, "standalone") & ";stage=first-line-readback;entryHadPrice=" & entryHadPrice.ToString() & ";cardHadPrice=" & cardHadPrice.ToString() & ";priceMode=" & FatoraSarType.SelectedIndex.ToString(CultureInfo.InvariantCulture))
                        End If
                    End If
                End If
                AcceptInvoiceLineOrderRows(ds.Tables(0), readState)
                If Not FastEditMode Then GridView1.RefreshRow(focusedRowIDNumber) : FocusRowByID(focusedRowIDNumber)
            Finally
                IsBindingGrid = False
                GridControl1.ResumeLayout()
                GridView1.EndDataUpdate()
            End Try
            ' Scrolls to the last line, where new entries land.
            If GridView1.RowCount > 0 Then GridView1.MakeRowVisible(GridView1.RowCount - 1)
            ApplyFatoraTotalsForRead(readState, ds.Tables(1))
            is_Dirty = isDirty
            ' A full reload covers every row, so no single-row read remains pending.
            _fastGridRowReadPending.Clear()
            readCompleted = True
        Catch ex As Exception
            ' An Async Sub cannot return an exception to its caller, so failures are reported here
            ' instead of rethrown.
            ReportFatoraGridReadFailure(readState, ex)
        Finally
            ' Any unapplied outcome (a stale read, a missing dataset or a failure) withdraws the
            ' discard approval, so the next full or append refresh asks again.
            If Not readCompleted Then _invoiceOrderDiscardApproved = False
            ' The task is resolved on every path, including stale exits, so awaiters are never
            ' left waiting.
            readCompletion.TrySetResult(readCompleted)
            If gridReadLoadVisible Then EntryRowGridLoading(False)
        End Try
    End Sub
#End Region

End Class
