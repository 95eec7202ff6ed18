' Lets the user edit each invoice line's share of the invoice expenses, and queues inventory
' refreshes to run in the background one after another. It also loads the grid data and the
' document snapshot in a single transaction and applies them to the form, and tracks whether a
' typed production quantity has been confirmed. `ReadInvoiceGridWithSnapshotAsync` produces tables
' that carry the snapshot and manufacturing data in their extended properties.
' `ApplyInvoiceSnapshotRead` then consumes them and stores the snapshot through
' `UpdateInvoiceDocumentSnapshot`. `GetInvoiceDocumentSnapshot` hands that snapshot back only for
' the same invoice, sheet and connection string. The shared state is the snapshot key fields, the
' refresh tail task guarded by its gate, and the confirmed and pending production quantity fields.
Imports DevExpress.Utils
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraEditors
Imports System.Windows.Forms
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports System.Data.SqlClient
Imports System.Data
Imports System.Collections.Generic
Imports System.Threading
Imports System.Threading.Tasks
Imports System.Linq
Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Handles a double-click on `GridView1` for one line. A click on the allocated column edits a
    ''' fixed amount, and a click on the percent column edits a percentage. It returns silently
    ''' unless expense editing is allowed and the form type is 2 or 4.
    ''' </summary>
    Private Sub InvoiceAllocationPercentDoubleClick(ByVal sender As Object, ByVal e As EventArgs)
        If Not InvoiceExpenseCanEdit() Then
            Return
        End If
        If FormType_Number <> 2 AndAlso FormType_Number <> 4 Then
            Return
        End If
        Dim mouse = TryCast(e, DXMouseEventArgs)
        If mouse Is Nothing Then
            Return
        End If
        Dim hit As GridHitInfo = GridView1.CalcHitInfo(mouse.Location)
        If Not hit.InRowCell Then
            Return
        End If
        If hit.Column IsNot _expenseColumnPercent AndAlso hit.Column IsNot _expenseColumnAllocated Then
            Return
        End If
        Dim manualAmount As Boolean = hit.Column Is _expenseColumnAllocated
        ' A percentage can only be edited while the expense mode index is 2. A manual amount can
        ' be entered in any mode, and entering one switches the mode to 2 further down.
        If Not manualAmount AndAlso _expenseMode.SelectedIndex <> 2 Then
            Return
        End If
        Dim row As DataRow = GridView1.GetDataRow(hit.RowHandle)
        If row Is Nothing Then
            Return
        End If
        ' Uses `ExpenseItemType` when the table has it and falls back to `ItemType` otherwise.
        ' Lines with item type 1, or with a `Kmia` of zero or less, are refused with a message.
        Dim itemTypeColumn As String = If(row.Table.Columns.Contains("ExpenseItemType"), "ExpenseItemType", "ItemType")
        If (row.Table.Columns.Contains(itemTypeColumn) AndAlso OBJ.ToDec(row(itemTypeColumn), Nothing) = 1) OrElse OBJ.ToDec(row("Kmia"), Nothing) <= 0 Then
            XtraMessageBox.Show(Me, "لا تُحمّل المصاريف على الخدمات أو الكمية الصفرية.", "مصاريف الفاتورة", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            Return
        End If
        Dim allocationColumn As String = If(manualAmount, "ExpenseAllocated3", "CostAllocationPercent6")
        ' A null cell is offered as zero. It is shown with three decimals for amounts and up to
        ' six for percentages.
        Dim currentValue As Decimal = If(row.IsNull(allocationColumn), Decimal.Zero, Convert.ToDecimal(row(allocationColumn)))
        Dim input As String = XtraInputBox.Show(If(manualAmount,
            "أدخل المصروف المحمل على هذا السطر بالعملة الأساسية. المبلغ ثابت، وتُحسب نسبته من إجمالي مصاريف الفاتورة.",
            "أدخل نسبة توزيع التكلفة لهذا البند؛ 20 تعني 20%. مجموع التوزيع يجب أن يطابق المصاريف عند الاعتماد."),
            If(manualAmount, "المصاريف المحملة", "نسبة توزيع التكلفة"), currentValue.ToString(If(manualAmount, "0.000", "0.######")))
        ' `Nothing` from the input box means the user cancelled, so nothing changes.
        If input Is Nothing Then
            Return
        End If
        Dim validationError As String = Nothing
        Dim normalizedInput As String = Convert.ToString(input).Trim()
        Dim percentValue As Decimal = 0
        ' Only in percent mode is a trailing % removed, so "20%" and "20" give the same value.
        If Not manualAmount AndAlso normalizedInput.EndsWith("%", StringComparison.Ordinal) Then
            normalizedInput = normalizedInput.Substring(0, normalizedInput.Length - 1).Trim()
        End If
        ' The upper bound is the draft expense lines plus `_expenseLegacyTotal` for amounts, and
        ' 100 for percentages. With a total of 500, an amount of 600 is rejected and 125 is
        ' accepted; with a total of zero, only 0 passes.
        Dim totalExpenses As Decimal = VelratoInvoiceExpenseService.SumExpenseLines(InvoiceExpenseDraftLines) + _expenseLegacyTotal
        Dim maximumValue As Decimal = If(manualAmount, totalExpenses, 100D)
        If Not SilaDecimalExpression.TryCalculate(normalizedInput, percentValue, validationError) OrElse
            percentValue < 0 OrElse percentValue > maximumValue Then
            ' A parser error message takes precedence over the generic range message.
            XtraMessageBox.Show(Me, If(String.IsNullOrEmpty(validationError), If(manualAmount, "المبلغ بين صفر وإجمالي مصاريف الفاتورة (" & totalExpenses.ToString("n3") & ").", "النسبة بين صفر و100."), validationError), If(manualAmount, "المصاريف المحملة", "نسبة توزيع التكلفة"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        Dim id As Long = CLng(row("IDNumber"))
        If manualAmount Then
            ' The amount is rounded to three decimals, and the percent is derived from it. For
            ' example, 125.0004 against a total of 500 stores 125.000 and 25.000000. A zero total
            ' stores a percent of 0 instead of dividing.
            Dim roundedAmount As Decimal = Decimal.Round(percentValue, 3, MidpointRounding.AwayFromZero)
            _expenseManualAmounts(id) = roundedAmount
            row("ManualExpenseAllocation") = roundedAmount
            row("ExpenseAllocated3") = roundedAmount
            row("CostAllocationPercent6") = If(totalExpenses > Decimal.Zero,
                Decimal.Round((roundedAmount / totalExpenses) * 100D, 6, MidpointRounding.AwayFromZero),
                Decimal.Zero)
            ' `_expenseUpdating` is raised only while the mode is switched, and the `Finally`
            ' block resets it even if the change throws.
            _expenseUpdating = True
            Try
                _expenseMode.SelectedIndex = 2
            Finally
                _expenseUpdating = False
            End Try
        Else
            ' A percentage edit clears the line's manual amount in both the dictionary and the
            ' row. `ExpenseAllocated3` is left as it was.
            _expenseManualAmounts(id) = Nothing
            row("ManualExpenseAllocation") = DBNull.Value
            row("CostAllocationPercent6") = Decimal.Round(percentValue, 6, MidpointRounding.AwayFromZero)
        End If
        ' Both branches record the row's final percent under its `IDNumber`, then call
        ' `InvoiceExpenseChanged` so the rest of the expense state is recomputed.
        _expensePercentages(id) = Convert.ToDecimal(row("CostAllocationPercent6"))
        InvoiceExpenseChanged(sender, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Reads the tail under the same gate used for queuing, so it sees the latest queued refresh.
    ''' It is true until that refresh finishes.
    ''' </summary>
    Friend ReadOnly Property HasPendingIntegratedInventoryRefresh As Boolean
        Get
            SyncLock _integratedInventoryRefreshGate
                Return Not _integratedInventoryRefreshTail.IsCompleted
            End SyncLock
        End Get
    End Property

    ''' <summary>
    ''' Serializes inventory refreshes in user order; each refresh captures its invoice/store context independently.
    ''' </summary>
    Private Sub QueueIntegratedInvoiceInventoryRefresh(ByVal selectedItem As Long, ByVal selectedStore As Long, ByVal includeWaiting As Boolean)
        ' Nothing is queued while `Sheet_SkipSetItemOrHesabMelsavel` is nonzero or the invoice has
        ' no positive id.
        If Sheet_SkipSetItemOrHesabMelsavel <> 0 OrElse OBJ.ToDec(FatoraID.Text, Nothing) <= 0 Then
            Return
        End If

        ' The journal context, form type, stock flag and currency are captured here on the calling
        ' thread. The background work therefore uses the values from the moment of queuing, not
        ' later form state.
        Dim journalContext = CaptureFatoraJournalContext()
        Dim formType = CInt(FormType_Number)
        ' Integrated expense documents of type 2 or 4 are always refreshed through the non-waiting
        ' path.
        If includeWaiting AndAlso (formType = 2 OrElse formType = 4) AndAlso
            IsIntegratedExpenseDocument Then
            includeWaiting = False
        End If
        Dim integratedNetHasStock = OBJ.ToDec(ProgDr("CostAsSarShra"), Nothing) <> 0
        Dim defaultCurrencyId As Long = SysCurrID
        SyncLock _integratedInventoryRefreshGate
            ' Each call chains onto the previous tail, so refreshes run one at a time on the
            ' thread pool in call order. With `TaskContinuationOptions.None`, a refresh still runs
            ' after an earlier one faulted.
            _integratedInventoryRefreshTail = _integratedInventoryRefreshTail.ContinueWith(
            Sub()
                If includeWaiting Then
                    SilaInvoiceDocumentPostingService.RefreshLegacyWaitingInventory(journalContext.ConnectionString, journalContext.FatoraID, journalContext.DocumentType,
                        formType, integratedNetHasStock, defaultCurrencyId, "", selectedItem, selectedStore)
                Else
                    SilaInvoiceDocumentPostingService.RefreshLegacyInventory(journalContext.ConnectionString, journalContext.FatoraID, journalContext.DocumentType,
                        formType, integratedNetHasStock, defaultCurrencyId, "", selectedItem, selectedStore)
                End If
            End Sub, CancellationToken.None, TaskContinuationOptions.None, TaskScheduler.Default)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Returns the cached snapshot only when invoice, sheet and connection string (ordinal) all
    ''' match and the document is an integrated expense document. Otherwise it returns `Nothing`.
    ''' </summary>
    Friend Function GetInvoiceDocumentSnapshot(ByVal connection As String, ByVal invoice As Long, ByVal sheet As Long) As String
        If invoice <> _documentSnapshotInvoice OrElse sheet <> _documentSnapshotSheet OrElse
           Not String.Equals(connection, _documentSnapshotConnection, StringComparison.Ordinal) OrElse
           Not IsIntegratedExpenseDocument Then
            Return Nothing
        End If
        Return _documentSnapshot
    End Function

    ''' <summary>
    ''' Stores the snapshot with its key. It also copies the snapshot into the loaded manufacturing
    ''' batch document when that document belongs to the same invoice, sheet and connection.
    ''' </summary>
    Friend Sub UpdateInvoiceDocumentSnapshot(ByVal value As String, ByVal connection As String, ByVal invoice As Long, ByVal sheet As Long)
        _documentSnapshot = value
        _documentSnapshotConnection = connection
        _documentSnapshotInvoice = invoice
        _documentSnapshotSheet = sheet
        If _manufacturingBatchDocument IsNot Nothing AndAlso _manufacturingBatchInvoice = invoice AndAlso _manufacturingBatchSheet = sheet AndAlso
           String.Equals(_manufacturingBatchConnection, connection, StringComparison.Ordinal) Then
            _manufacturingBatchDocument.Snapshot = value
        End If
    End Sub

    ''' <summary>
    ''' Returns the document snapshot and every queued grid result from one connection and transaction.
    ''' </summary>
    Private Function ReadInvoiceGridWithSnapshotAsync(ByVal queries As IEnumerable(Of String), ByVal invoice As Long, ByVal sheet As Long) As Task(Of DataSet)
        ' The connection string, form type and queries are captured before `Task.Run`. `ToArray`
        ' materializes the query sequence on the calling thread.
        Dim connectionString = OBJ.SQLconn.ConnectionString
        Dim formType = CInt(FormType_Number)
        Dim commands = queries.ToArray()
        Return Task.Run(Function() ReadInvoiceGridWithSnapshotOnce(connectionString, formType, commands, invoice, sheet))
    End Function

    Private Shared Function ReadInvoiceGridWithSnapshotOnce(ByVal connectionString As String, ByVal formType As Integer, ByVal sqlQueries() As String,
                                                            ByVal invoice As Long, ByVal sheet As Long) As DataSet
        ' The session runs at low deadlock priority for this read. The `Finally` block resets it
        ' to normal before the connection is disposed, and if that reset fails the connection pool
        ' is cleared.
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Using priority As New SqlCommand("SET DEADLOCK_PRIORITY LOW", connection)
                priority.ExecuteNonQuery()
            End Using
            Try
                Using transaction = connection.BeginTransaction(IsolationLevel.ReadCommitted)
                    Dim rowData As New DataSet()
                    ' The stamp, order readiness, order SQL and snapshot are read inside the same
                    ' transaction as the grid queries, so the results come from one read.
                    Dim stateStamp = SilaInvoiceLineOrderService.ReadOpeningStamp(connection, transaction, invoice, sheet)
                    Dim orderReady = VelratoDocumentLineOrder.IsReady(connection, transaction, True)
                    Dim orderSql = VelratoDocumentLineOrder.OrderSql(connection, transaction, True, "b")
                    Dim snapshot = SilaInvoiceDocumentPostingService.CaptureSnapshot(connection, transaction, invoice, sheet, formType, False)
                    For Each sqlQuery In sqlQueries
                        Dim dt As New DataTable()
                        ' Each query is rewritten by `ApplyReadOrder` with the order SQL built for
                        ' alias "b". One table is added per query, in query order, so table
                        ' positions match the query array. The timeout comes from
                        ' `TypeAheadBarcodeLimit`.
                        Using command As New SqlCommand(SilaInvoiceLineOrderService.ApplyReadOrder(sqlQuery, orderSql), connection, transaction) With {.CommandTimeout = TypeAheadBarcodeLimit}
                            Using adapter As New SqlDataAdapter(command)
                                adapter.Fill(dt)
                            End Using
                        End Using
                        rowData.Tables.Add(dt)
                    Next
                    Dim manufacturingOutput As DataTable = Nothing
                    Dim manufacturingBatchDocument As VelratoManufacturingBatchDocument = Nothing
                    ' Form type 14 also loads the batch document and the output rows flagged
                    ' `IsEntajRow=1`, ordered by `IDNumber`.
                    If formType = 14 Then
                        manufacturingBatchDocument = SilaManufacturingBatchService.Load(connection, transaction, invoice, sheet, False)
                        manufacturingOutput = New DataTable()
                        Using command As New SqlCommand("SELECT b.IDNumber AS EntajIDNumber,b.ItemID AS EntajItemID,c.ItemType AS EntajItemType,ISNULL(b.ItemName,c.ItemName) AS EntajItemName,b.UnitID AS EntajUnitID,ISNULL(b.UnitKmia,1) AS EntajUnitKmia,d.UnitName AS EntajUnitName,ISNULL(b.FatoraKmia,b.Kmia/NULLIF(b.UnitKmia,0)) AS EntajFatoraKmia,ISNULL(b.Kmia,0) AS EntajKmia,b.StoreID AS EntajStoreID,e.StoreName AS EntajStoreName,ISNULL(b.CurrSar,0) AS EntajCurrSar,ISNULL(b.[Sum],0) AS EntajSum,ISNULL(b.AltahmelQema,0) AS AltahmelQema FROM dbo.TblFatoraHaraka b JOIN dbo.TblItem c ON c.ItemID=b.ItemID JOIN dbo.TblUnity d ON d.UnitID=b.UnitID LEFT JOIN dbo.TblStore e ON e.StoreID=b.StoreID WHERE b.FatoraID=@invoice AND b.DocumentType=@sheet AND b.IsEntajRow=1 ORDER BY b.IDNumber", connection, transaction)
                            Using adapter As New SqlDataAdapter(command)
                                ' The parameters are added to the same command the adapter wraps,
                                ' before `Fill` runs it.
                                command.Parameters.Add("@invoice", SqlDbType.BigInt).Value = invoice
                                command.Parameters.Add("@sheet", SqlDbType.BigInt).Value = sheet
                                adapter.Fill(manufacturingOutput)
                            End Using
                        End Using
                    End If
                    ' Every table carries the same snapshot and manufacturing data, so a consumer
                    ' can take the extended properties from any one of them.
                    ' `ManufacturingOutputNames` is set only when a batch document was loaded.
                    For Each loadedTable As DataTable In rowData.Tables
                        loadedTable.ExtendedProperties("InvoiceDocumentSnapshot") = snapshot
                        If manufacturingOutput IsNot Nothing Then
                            loadedTable.ExtendedProperties("ManufacturingOutput") = manufacturingOutput
                        End If
                        If manufacturingBatchDocument IsNot Nothing Then
                            loadedTable.ExtendedProperties("ManufacturingBatchDocument") = manufacturingBatchDocument
                            loadedTable.ExtendedProperties("ManufacturingOutputNames") = manufacturingOutput
                        End If
                    Next
                    SilaInvoiceLineOrderService.AttachReadOrder(rowData, stateStamp, orderReady)
                    ' The transaction is committed before returning the data set. The `Finally`
                    ' block below still runs afterward.
                    transaction.Commit()
                    Return rowData
                End Using
            Finally
                If connection.State = ConnectionState.Open Then
                    Try
                        Using priority As New SqlCommand("SET DEADLOCK_PRIORITY NORMAL", connection)
                            priority.ExecuteNonQuery()
                        End Using
                    Catch
                        SqlConnection.ClearPool(connection)
                    End Try
                End If
            End Try
        End Using
    End Function

    ''' <summary>
    ''' `AcceptSalesPostingRead` runs for every table. The remaining steps apply only to integrated
    ''' expense documents with a positive invoice, and a missing snapshot throws so the form is not
    ''' saved from an incomplete read.
    ''' </summary>
    Private Sub ApplyInvoiceSnapshotRead(ByVal table As DataTable, ByVal connection As String, ByVal invoice As Long, ByVal sheet As Long)
        AcceptSalesPostingRead(table, connection, invoice, sheet)
        If IsIntegratedExpenseDocument AndAlso invoice > 0 Then
            Dim snapshot = TryCast(table.ExtendedProperties("InvoiceDocumentSnapshot"), String)
            If String.IsNullOrWhiteSpace(snapshot) Then
                Throw New InvalidOperationException("لم تكتمل قراءة نسخة المستند؛ أعد تحميله قبل الحفظ.")
            End If
            Dim manufacturingBatchDocument = TryCast(table.ExtendedProperties("ManufacturingBatchDocument"), VelratoManufacturingBatchDocument)
            ' In the batch UI path, unit and store names are keyed by id, and a later row
            ' overwrites an earlier one with the same id. The batch document is applied only if no
            ' quantity edit is pending, but the snapshot is stored either way before returning.
            If FormType_Number = 14 AndAlso IsManufacturingBatchUiActive AndAlso manufacturingBatchDocument IsNot Nothing Then
                If Not _manufacturingProductsUi.HasPendingQuantity Then
                    Dim manufacturingOutputNames = TryCast(table.ExtendedProperties("ManufacturingOutputNames"), DataTable)
                    Dim outputUnits As New Dictionary(Of Long, String)()
                    Dim outputStores As New Dictionary(Of Long, String)()
                    If manufacturingOutputNames IsNot Nothing Then
                        For Each row As DataRow In manufacturingOutputNames.Rows
                            outputUnits(CLng(row("EntajUnitID"))) = Convert.ToString(row("EntajUnitName"))
                            outputStores(CLng(row("EntajStoreID"))) = Convert.ToString(row("EntajStoreName"))
                        Next
                    End If
                    ApplyManufacturingBatchDocument(manufacturingBatchDocument, connection, invoice, sheet, outputUnits, outputStores)
                End If
                UpdateInvoiceDocumentSnapshot(snapshot, connection, invoice, sheet)
                Return
            End If
            Dim manufacturingOutput = TryCast(table.ExtendedProperties("ManufacturingOutput"), DataTable)
            ' In the non-batch path, the step is skipped while a production quantity is pending so
            ' an unconfirmed edit is not overwritten. More than one output row throws, and zero
            ' rows leaves the fields unchanged.
            If FormType_Number = 14 AndAlso Not IsManufacturingBatchUiActive AndAlso manufacturingOutput IsNot Nothing AndAlso Not _productionQuantityPending Then
                If manufacturingOutput.Rows.Count > 1 Then
                    Throw New InvalidOperationException("توجد أكثر من حركة للمنتج النهائي؛ راجع المذكرة.")
                End If
                If manufacturingOutput.Rows.Count = 1 Then
                    Dim row = manufacturingOutput.Rows(0)
                    ' Fields are filled inside a programmatic-update scope. Ids use the invariant
                    ' culture, and quantities and sums use three decimals while `CurrSar` uses
                    ' six.
                    Using BeginProgrammaticUpdate(False)
                        EntajIDNumber.Text = Convert.ToString(row("EntajIDNumber"), Globalization.CultureInfo.InvariantCulture)
                        EntajItemID.Text = Convert.ToString(row("EntajItemID"), Globalization.CultureInfo.InvariantCulture)
                        EntajItemType.Text = Convert.ToString(row("EntajItemType"), Globalization.CultureInfo.InvariantCulture)
                        EntajItemName.Text = Convert.ToString(row("EntajItemName"))
                        EntajUnitID.Text = Convert.ToString(row("EntajUnitID"), Globalization.CultureInfo.InvariantCulture)
                        EntajUnitName.Text = Convert.ToString(row("EntajUnitName"))
                        EntajUnitKmia.Text = Convert.ToDecimal(row("EntajUnitKmia")).ToString("0.000")
                        EntajFatoraKmia.Text = Convert.ToDecimal(row("EntajFatoraKmia")).ToString("0.000")
                        EntajKmia.Text = Convert.ToDecimal(row("EntajKmia")).ToString("0.000")
                        EntajStoreID.Text = Convert.ToString(row("EntajStoreID"), Globalization.CultureInfo.InvariantCulture)
                        EntajStoreName.Text = Convert.ToString(row("EntajStoreName"))
                        EntajCurrSar.Text = Convert.ToDecimal(row("EntajCurrSar")).ToString("0.000000")
                        EntajSum.Text = Convert.ToDecimal(row("EntajSum")).ToString("0.000")
                        AltahmelQema.Text = Convert.ToDecimal(row("AltahmelQema")).ToString("0.000")
                    End Using
                    ' The loaded quantity becomes the confirmed baseline that later typing is
                    ' compared with.
                    CaptureConfirmedProductionQuantity()
                End If
            End If
            UpdateInvoiceDocumentSnapshot(snapshot, connection, invoice, sheet)
        End If
    End Sub

    Private ReadOnly Property IsIntegratedExpenseDocument As Boolean
        Get
            ' Type 14 always counts as integrated. Types 2 and 4 count only when `ProgDr` exists
            ' and its `TreeJardType` is 1.
            Return FormType_Number = 14 OrElse
                (ProgDr IsNot Nothing AndAlso OBJ.ToDec(ProgDr("TreeJardType"), Nothing) = 1 AndAlso
                 (FormType_Number = 2 OrElse FormType_Number = 4))
        End Get
    End Property

    ''' <summary>
    ''' On any exception it shows the error dialog and returns zero, so callers receive zero instead
    ''' of an exception.
    ''' </summary>
    Private Function ReadAvailableWorkOrderLoading() As Decimal
        Try
            Return VelratoInvoiceExpenseService.GetAvailableWorkOrderExpense(
                OBJ.SQLconn.ConnectionString, CLng(OBJ.ToDec(FatoraID.Text, Nothing)), CLng(DocumentType_Sheet), CLng(OBJ.ToDec(GarmetraAmalID.Text, Nothing)))
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("لم يتم تحميل مصروف أمر العمل.", ex, "FrmFatora.ReadAvailableWorkOrderLoading", Me, "لم يتم تحميل مصروف أمر العمل: " & ex.Message, MessageBoxIcon.Exclamation, "")
            Return Decimal.Zero
        End Try
    End Function

    ''' <summary>
    ''' An owned production batch overrides the generic post state for its generated Entaj row.
    ''' </summary>
    Private Sub RefreshManufacturingEditState()
        ' In the batch UI, state is delegated and the method returns. Otherwise the quantity is
        ' editable only when the invoice is unsaved or `DocumentWait` is 1 and `DonDocumentLable`
        ' is hidden. Changing the store also needs no user row or a nonzero `ChangeStore`.
        If FormType_Number <> 14 Then Return
        If IsManufacturingBatchUiActive Then
            ApplyManufacturingBatchUiState(False)
            Return
        End If
        Dim notPosted = OBJ.ToDec(FatoraID.Text, Nothing) <= 0 OrElse OBJ.ToDec(DocumentWait.Text, Nothing) = 1
        EntajFatoraKmia.ReadOnly = Not notPosted OrElse DonDocumentLable.Visible
        EntajStoreName.Enabled = notPosted AndAlso Not DonDocumentLable.Visible AndAlso
            (UserDr Is Nothing OrElse OBJ.ToDec(UserDr("ChangeStore"), Nothing) <> 0)
    End Sub

    Private Sub CaptureConfirmedProductionQuantity()
        ' This is skipped while a quantity is being applied. Otherwise it records the current item
        ' and quantity as confirmed and clears the pending flag.
        If IsManufacturingBatchUiActive OrElse FormType_Number <> 14 OrElse _productionQuantityApplying Then Return
        _confirmedProductionItem = OBJ.ToDec(EntajItemID.Text, Nothing)
        _confirmedProductionQuantity = OBJ.ToDec(EntajFatoraKmia.Text, Nothing)
        _productionQuantityPending = False
    End Sub

    ''' <summary>
    ''' Keyboard edits remain pending until Enter confirms the new quantity.
    ''' </summary>
    Private Sub TrackProductionQuantityText()
        If IsManufacturingBatchUiActive Then Return
        If FormType_Number <> 14 OrElse SkipEvent OrElse _productionQuantityApplying Then Return
        ' Pending is recomputed only while the item matches the confirmed one. For example, with
        ' confirmed quantity 10, typing 12 sets pending and typing 10 again clears it.
        If _confirmedProductionItem = CLng(OBJ.ToDec(EntajItemID.Text, Nothing)) Then
            _productionQuantityPending = OBJ.ToDec(EntajFatoraKmia.Text, Nothing) <> _confirmedProductionQuantity
        End If
    End Sub

    ''' <summary>
    ''' Reports whether work may proceed. A pending quantity is applied first, and the result is
    ''' true only if nothing remains pending and the typed text equals the confirmed quantity after
    ''' rounding.
    ''' </summary>
    Private Function ConfirmedProductionQuantityReady() As Boolean
        If IsManufacturingBatchUiActive Then
            Return ManufacturingBatchQuantityReady()
        End If
        If FormType_Number <> 14 Then Return True
        If _productionQuantityPending Then
            If _productionQuantityApplying Then Return False
            Dim candidate As Decimal = 0
            Dim validationError As String = Nothing
            ' The text is parsed before applying and rounded to three decimals. For example,
            ' "12.3456" becomes 12.346, and the method succeeds only if the confirmed quantity
            ' ends up as 12.346.
            Dim parsed = SilaDecimalExpression.TryCalculate(EntajFatoraKmia.Text, candidate, validationError)
            candidate = Decimal.Round(candidate, 3, MidpointRounding.AwayFromZero)
            Dim applyTask = ApplyProductionQuantityOnEnterAsync()
            ' The UI thread waits by pumping messages every 15 ms. It gives up with false if the
            ' form is disposed while waiting.
            Do Until applyTask.IsCompleted
                If IsDisposed OrElse Disposing Then Return False
                Application.DoEvents()
                Thread.Sleep(15)
            Loop
            Try
                applyTask.GetAwaiter().GetResult()
            Catch ex As Exception
                XtraMessageBox.Show(Me, ex.GetBaseException().Message, "كمية الإنتاج", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End Try
            If IsDisposed OrElse Disposing Then Return False
            ' Focus returns to the quantity box when parsing failed, the edit is still pending, or
            ' the confirmed value differs from the typed one.
            If _productionQuantityPending OrElse Not parsed OrElse _confirmedProductionQuantity <> candidate Then
                EntajFatoraKmia.Focus()
                Return False
            End If
        End If
        Return True
    End Function

End Class
